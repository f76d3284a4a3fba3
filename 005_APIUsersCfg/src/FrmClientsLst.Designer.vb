<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmClientsLst
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TxbUserClients = New System.Windows.Forms.TextBox()
        Me.TxbUserID = New System.Windows.Forms.TextBox()
        Me.BtnDel = New System.Windows.Forms.Button()
        Me.DgvUsers = New System.Windows.Forms.DataGridView()
        Me.BtnSucAdicionales = New System.Windows.Forms.Button()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.TxbUserName = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        CType(Me.DgvUsers, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TxbUserClients
        '
        Me.TxbUserClients.Location = New System.Drawing.Point(34, 234)
        Me.TxbUserClients.Name = "TxbUserClients"
        Me.TxbUserClients.Size = New System.Drawing.Size(58, 20)
        Me.TxbUserClients.TabIndex = 75
        '
        'TxbUserID
        '
        Me.TxbUserID.Location = New System.Drawing.Point(55, 29)
        Me.TxbUserID.MaxLength = 12
        Me.TxbUserID.Name = "TxbUserID"
        Me.TxbUserID.ReadOnly = True
        Me.TxbUserID.Size = New System.Drawing.Size(37, 20)
        Me.TxbUserID.TabIndex = 67
        Me.TxbUserID.Text = "1"
        Me.TxbUserID.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'BtnDel
        '
        Me.BtnDel.Location = New System.Drawing.Point(162, 218)
        Me.BtnDel.Name = "BtnDel"
        Me.BtnDel.Size = New System.Drawing.Size(55, 36)
        Me.BtnDel.TabIndex = 72
        Me.BtnDel.Text = "Borrar"
        Me.BtnDel.UseVisualStyleBackColor = True
        '
        'DgvUsers
        '
        Me.DgvUsers.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DgvUsers.Location = New System.Drawing.Point(10, 55)
        Me.DgvUsers.Name = "DgvUsers"
        Me.DgvUsers.Size = New System.Drawing.Size(207, 159)
        Me.DgvUsers.TabIndex = 71
        '
        'BtnSucAdicionales
        '
        Me.BtnSucAdicionales.Location = New System.Drawing.Point(101, 218)
        Me.BtnSucAdicionales.Name = "BtnSucAdicionales"
        Me.BtnSucAdicionales.Size = New System.Drawing.Size(55, 36)
        Me.BtnSucAdicionales.TabIndex = 64
        Me.BtnSucAdicionales.Text = "Añadir"
        Me.BtnSucAdicionales.UseVisualStyleBackColor = True
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(31, 218)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(39, 13)
        Me.Label25.TabIndex = 69
        Me.Label25.Text = "Cliente"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(13, 32)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(40, 13)
        Me.Label11.TabIndex = 68
        Me.Label11.Text = "UserID"
        '
        'TxbUserName
        '
        Me.TxbUserName.Location = New System.Drawing.Point(55, 6)
        Me.TxbUserName.MaxLength = 50
        Me.TxbUserName.Name = "TxbUserName"
        Me.TxbUserName.ReadOnly = True
        Me.TxbUserName.Size = New System.Drawing.Size(162, 20)
        Me.TxbUserName.TabIndex = 65
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(7, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(43, 13)
        Me.Label1.TabIndex = 66
        Me.Label1.Text = "Usuario"
        '
        'FrmClientsLst
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(227, 264)
        Me.Controls.Add(Me.TxbUserClients)
        Me.Controls.Add(Me.TxbUserID)
        Me.Controls.Add(Me.BtnDel)
        Me.Controls.Add(Me.DgvUsers)
        Me.Controls.Add(Me.BtnSucAdicionales)
        Me.Controls.Add(Me.Label25)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.TxbUserName)
        Me.Controls.Add(Me.Label1)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmClientsLst"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Listado de clientes autorizados"
        CType(Me.DgvUsers, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TxbUserClients As TextBox
    Friend WithEvents TxbUserID As TextBox
    Friend WithEvents BtnDel As Button
    Friend WithEvents DgvUsers As DataGridView
    Friend WithEvents BtnSucAdicionales As Button
    Friend WithEvents Label25 As Label
    Friend WithEvents Label11 As Label
    Friend WithEvents TxbUserName As TextBox
    Friend WithEvents Label1 As Label
End Class
