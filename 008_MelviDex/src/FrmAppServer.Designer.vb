<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmAppServer
    Inherits System.Windows.Forms.Form

    Private WithEvents Label31 As Label
    Private WithEvents TxbAppServer As TextBox
    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()>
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
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.TxbAppServer = New System.Windows.Forms.TextBox()
        Me.SuspendLayout()
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Location = New System.Drawing.Point(6, 20)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(73, 13)
        Me.Label31.TabIndex = 157
        Me.Label31.Text = "Servidor SQL:"
        '
        'TxbAppServer
        '
        Me.TxbAppServer.Location = New System.Drawing.Point(81, 17)
        Me.TxbAppServer.Name = "TxbAppServer"
        Me.TxbAppServer.Size = New System.Drawing.Size(268, 20)
        Me.TxbAppServer.TabIndex = 156
        '
        'FrmAppServer
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(358, 52)
        Me.Controls.Add(Me.Label31)
        Me.Controls.Add(Me.TxbAppServer)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmAppServer"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Alta de Instancia de Servidor SQL"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
