<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmTokens
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.DGVTokens = New System.Windows.Forms.DataGridView()
        Me.BtnDel = New System.Windows.Forms.Button()
        Me.ChkAll = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.CboUsers = New System.Windows.Forms.ComboBox()
        Me.TxbUsername = New System.Windows.Forms.TextBox()
        Me.ChkUtc = New System.Windows.Forms.CheckBox()
        CType(Me.DGVTokens, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DGVTokens
        '
        Me.DGVTokens.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGVTokens.Location = New System.Drawing.Point(12, 12)
        Me.DGVTokens.Name = "DGVTokens"
        Me.DGVTokens.Size = New System.Drawing.Size(563, 446)
        Me.DGVTokens.TabIndex = 0
        '
        'BtnDel
        '
        Me.BtnDel.Location = New System.Drawing.Point(500, 464)
        Me.BtnDel.Name = "BtnDel"
        Me.BtnDel.Size = New System.Drawing.Size(75, 46)
        Me.BtnDel.TabIndex = 2
        Me.BtnDel.Text = "Desactivar tokens"
        Me.BtnDel.UseVisualStyleBackColor = True
        '
        'ChkAll
        '
        Me.ChkAll.Location = New System.Drawing.Point(424, 464)
        Me.ChkAll.Name = "ChkAll"
        Me.ChkAll.Size = New System.Drawing.Size(70, 46)
        Me.ChkAll.TabIndex = 3
        Me.ChkAll.Text = "Mostrar Activos"
        Me.ChkAll.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(23, 492)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(43, 13)
        Me.Label1.TabIndex = 5
        Me.Label1.Text = "UserID"
        '
        'CboUsers
        '
        Me.CboUsers.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboUsers.FormattingEnabled = True
        Me.CboUsers.Location = New System.Drawing.Point(72, 489)
        Me.CboUsers.Name = "CboUsers"
        Me.CboUsers.Size = New System.Drawing.Size(55, 21)
        Me.CboUsers.TabIndex = 6
        '
        'TxbUsername
        '
        Me.TxbUsername.Location = New System.Drawing.Point(133, 489)
        Me.TxbUsername.Name = "TxbUsername"
        Me.TxbUsername.ReadOnly = True
        Me.TxbUsername.Size = New System.Drawing.Size(100, 20)
        Me.TxbUsername.TabIndex = 7
        '
        'ChkUtc
        '
        Me.ChkUtc.AutoSize = True
        Me.ChkUtc.Location = New System.Drawing.Point(26, 466)
        Me.ChkUtc.Name = "ChkUtc"
        Me.ChkUtc.Size = New System.Drawing.Size(86, 17)
        Me.ChkUtc.TabIndex = 8
        Me.ChkUtc.Text = "Hora Local"
        Me.ChkUtc.UseVisualStyleBackColor = True
        '
        'FrmTokens
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(590, 529)
        Me.Controls.Add(Me.ChkUtc)
        Me.Controls.Add(Me.TxbUsername)
        Me.Controls.Add(Me.CboUsers)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ChkAll)
        Me.Controls.Add(Me.BtnDel)
        Me.Controls.Add(Me.DGVTokens)
        Me.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmTokens"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Refresh_Tokens"
        CType(Me.DGVTokens, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents DGVTokens As DataGridView
    Friend WithEvents BtnDel As Button
    Friend WithEvents ChkAll As CheckBox
    Friend WithEvents Label1 As Label
    Friend WithEvents CboUsers As ComboBox
    Friend WithEvents TxbUsername As TextBox
    Friend WithEvents ChkUtc As CheckBox
End Class
