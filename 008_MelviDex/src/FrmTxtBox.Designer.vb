<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmTxtBox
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

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TxbJSON = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'TxbJSON
        '
        Me.TxbJSON.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TxbJSON.Multiline = True
        Me.TxbJSON.Name = "TxbJSON"
        Me.TxbJSON.ReadOnly = True
        Me.TxbJSON.ScrollBars = System.Windows.Forms.ScrollBars.Both
        Me.TxbJSON.TabIndex = 0
        Me.TxbJSON.TabStop = False
        Me.TxbJSON.WordWrap = False
        '
        'FrmTxtBox
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(716, 480)
        Me.Controls.Add(Me.TxbJSON)
        Me.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmTxtBox"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Menu Rappi JSON"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TxbJSON As TextBox
End Class
