<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmMain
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
        Me.components = New System.ComponentModel.Container()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxbPort = New System.Windows.Forms.TextBox()
        Me.BtnStartWebSvc = New System.Windows.Forms.Button()
        Me.LblCount = New System.Windows.Forms.Label()
        Me.LstResult = New System.Windows.Forms.ListBox()
        Me.TmrLog = New System.Windows.Forms.Timer(Me.components)
        Me.CboHTTP = New System.Windows.Forms.ComboBox()
        Me.BtnRegCert = New System.Windows.Forms.Button()
        Me.BtnStopWebSvc = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(77, 26)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(43, 13)
        Me.Label2.TabIndex = 13
        Me.Label2.Text = "Puerto"
        '
        'TxbPort
        '
        Me.TxbPort.Location = New System.Drawing.Point(126, 23)
        Me.TxbPort.MaxLength = 5
        Me.TxbPort.Name = "TxbPort"
        Me.TxbPort.Size = New System.Drawing.Size(39, 20)
        Me.TxbPort.TabIndex = 12
        Me.TxbPort.Text = "9000"
        Me.TxbPort.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'BtnStartWebSvc
        '
        Me.BtnStartWebSvc.Location = New System.Drawing.Point(171, 12)
        Me.BtnStartWebSvc.Name = "BtnStartWebSvc"
        Me.BtnStartWebSvc.Size = New System.Drawing.Size(75, 40)
        Me.BtnStartWebSvc.TabIndex = 9
        Me.BtnStartWebSvc.Text = "Inicia Servicio"
        Me.BtnStartWebSvc.UseVisualStyleBackColor = True
        '
        'LblCount
        '
        Me.LblCount.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.LblCount.Location = New System.Drawing.Point(732, 338)
        Me.LblCount.Name = "LblCount"
        Me.LblCount.Size = New System.Drawing.Size(56, 19)
        Me.LblCount.TabIndex = 8
        Me.LblCount.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LstResult
        '
        Me.LstResult.FormattingEnabled = True
        Me.LstResult.Location = New System.Drawing.Point(12, 58)
        Me.LstResult.Name = "LstResult"
        Me.LstResult.Size = New System.Drawing.Size(776, 277)
        Me.LstResult.TabIndex = 7
        '
        'TmrLog
        '
        '
        'CboHTTP
        '
        Me.CboHTTP.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboHTTP.FormattingEnabled = True
        Me.CboHTTP.Items.AddRange(New Object() {"http", "https"})
        Me.CboHTTP.Location = New System.Drawing.Point(12, 23)
        Me.CboHTTP.Name = "CboHTTP"
        Me.CboHTTP.Size = New System.Drawing.Size(59, 21)
        Me.CboHTTP.TabIndex = 14
        '
        'BtnRegCert
        '
        Me.BtnRegCert.AccessibleRole = System.Windows.Forms.AccessibleRole.IpAddress
        Me.BtnRegCert.Location = New System.Drawing.Point(713, 12)
        Me.BtnRegCert.Name = "BtnRegCert"
        Me.BtnRegCert.Size = New System.Drawing.Size(75, 40)
        Me.BtnRegCert.TabIndex = 15
        Me.BtnRegCert.Text = "Registrar Cert"
        Me.BtnRegCert.UseVisualStyleBackColor = True
        '
        'BtnStopWebSvc
        '
        Me.BtnStopWebSvc.Location = New System.Drawing.Point(265, 12)
        Me.BtnStopWebSvc.Name = "BtnStopWebSvc"
        Me.BtnStopWebSvc.Size = New System.Drawing.Size(75, 40)
        Me.BtnStopWebSvc.TabIndex = 16
        Me.BtnStopWebSvc.Text = "Detiene Servicio"
        Me.BtnStopWebSvc.UseVisualStyleBackColor = True
        '
        'FrmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(800, 370)
        Me.Controls.Add(Me.BtnStopWebSvc)
        Me.Controls.Add(Me.BtnRegCert)
        Me.Controls.Add(Me.CboHTTP)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TxbPort)
        Me.Controls.Add(Me.BtnStartWebSvc)
        Me.Controls.Add(Me.LblCount)
        Me.Controls.Add(Me.LstResult)
        Me.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "FrmMain"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label2 As Label
    Friend WithEvents TxbPort As TextBox
    Friend WithEvents BtnStartWebSvc As Button
    Friend WithEvents LblCount As Label
    Friend WithEvents LstResult As ListBox
    Friend WithEvents TmrLog As Timer
    Friend WithEvents CboHTTP As ComboBox
    Friend WithEvents BtnRegCert As Button
    Friend WithEvents BtnStopWebSvc As Button
End Class
