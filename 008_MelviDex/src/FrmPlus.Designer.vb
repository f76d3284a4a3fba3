<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmPlus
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
        Me.DGVPlusList = New System.Windows.Forms.DataGridView()
        Me.BtnSend = New System.Windows.Forms.Button()
        Me.BtnRefresh = New System.Windows.Forms.Button()
        CType(Me.DGVPlusList, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DGVPlusList
        '
        Me.DGVPlusList.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGVPlusList.Location = New System.Drawing.Point(12, 12)
        Me.DGVPlusList.Name = "DGVPlusList"
        Me.DGVPlusList.Size = New System.Drawing.Size(344, 597)
        Me.DGVPlusList.TabIndex = 0
        '
        'BtnSend
        '
        Me.BtnSend.Location = New System.Drawing.Point(390, 277)
        Me.BtnSend.Name = "BtnSend"
        Me.BtnSend.Size = New System.Drawing.Size(85, 53)
        Me.BtnSend.TabIndex = 1
        Me.BtnSend.Text = "==>" & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Enviar"
        Me.BtnSend.UseVisualStyleBackColor = True
        '
        'BtnRefresh
        '
        Me.BtnRefresh.Location = New System.Drawing.Point(390, 12)
        Me.BtnRefresh.Name = "BtnRefresh"
        Me.BtnRefresh.Size = New System.Drawing.Size(85, 53)
        Me.BtnRefresh.TabIndex = 2
        Me.BtnRefresh.Text = "Actualizar Listado"
        Me.BtnRefresh.UseVisualStyleBackColor = True
        '
        'FrmPlus
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(504, 621)
        Me.ControlBox = False
        Me.Controls.Add(Me.BtnRefresh)
        Me.Controls.Add(Me.BtnSend)
        Me.Controls.Add(Me.DGVPlusList)
        Me.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmPlus"
        Me.Text = "Catalogo de Plus Punto de Venta Nortia"
        CType(Me.DGVPlusList, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents DGVPlusList As DataGridView
    Friend WithEvents BtnSend As Button
    Friend WithEvents BtnRefresh As Button
End Class
