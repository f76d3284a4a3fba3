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
        Me.TextBox1 = New System.Windows.Forms.TextBox()
        Me.TextBox2 = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.TxbBDWebServer = New System.Windows.Forms.TextBox()
        Me.CboMes = New System.Windows.Forms.ComboBox()
        Me.CboAño = New System.Windows.Forms.ComboBox()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.CboDia1 = New System.Windows.Forms.ComboBox()
        Me.CboDia2 = New System.Windows.Forms.ComboBox()
        Me.ChkTot = New System.Windows.Forms.CheckBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxbBDPdvServer = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TxbBDRfcServer = New System.Windows.Forms.TextBox()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.TxbRfcLic = New System.Windows.Forms.TextBox()
        Me.CboRfcAño = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(28, 20)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.Size = New System.Drawing.Size(100, 20)
        Me.TextBox1.TabIndex = 0
        Me.TextBox1.Text = "123456789012"
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(28, 55)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.ReadOnly = True
        Me.TextBox2.Size = New System.Drawing.Size(100, 20)
        Me.TextBox2.TabIndex = 1
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(150, 20)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(75, 23)
        Me.Button1.TabIndex = 2
        Me.Button1.Text = "Generar"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'TxbBDWebServer
        '
        Me.TxbBDWebServer.Location = New System.Drawing.Point(239, 83)
        Me.TxbBDWebServer.Name = "TxbBDWebServer"
        Me.TxbBDWebServer.Size = New System.Drawing.Size(204, 20)
        Me.TxbBDWebServer.TabIndex = 3
        Me.TxbBDWebServer.Text = "WS2012\SQLEXPRESS,1433"
        '
        'CboMes
        '
        Me.CboMes.FormattingEnabled = True
        Me.CboMes.Items.AddRange(New Object() {"Todos", "Enero", "Febrero", "Marzo", "Abril", "Mayo", "Junio", "Julio", "Agosto", "Septiembre", "Octubre", "Noviembre", "Diciembre"})
        Me.CboMes.Location = New System.Drawing.Point(239, 109)
        Me.CboMes.Name = "CboMes"
        Me.CboMes.Size = New System.Drawing.Size(121, 21)
        Me.CboMes.TabIndex = 4
        '
        'CboAño
        '
        Me.CboAño.FormattingEnabled = True
        Me.CboAño.Items.AddRange(New Object() {"Todos", "2018", "2019", "2020", "2021", "2022", "2023", "2024", "2025", "2026", "2027", "2028", "2029", "2030", "2031", "2032", "2033", "2034", "2035", "2036", "2037", "2038", "2039", "2040"})
        Me.CboAño.Location = New System.Drawing.Point(366, 109)
        Me.CboAño.Name = "CboAño"
        Me.CboAño.Size = New System.Drawing.Size(77, 21)
        Me.CboAño.TabIndex = 5
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(368, 158)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(75, 23)
        Me.Button2.TabIndex = 6
        Me.Button2.Text = "Exportar"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'CboDia1
        '
        Me.CboDia1.FormattingEnabled = True
        Me.CboDia1.Location = New System.Drawing.Point(239, 136)
        Me.CboDia1.Name = "CboDia1"
        Me.CboDia1.Size = New System.Drawing.Size(48, 21)
        Me.CboDia1.TabIndex = 7
        '
        'CboDia2
        '
        Me.CboDia2.FormattingEnabled = True
        Me.CboDia2.Location = New System.Drawing.Point(312, 136)
        Me.CboDia2.Name = "CboDia2"
        Me.CboDia2.Size = New System.Drawing.Size(48, 21)
        Me.CboDia2.TabIndex = 8
        '
        'ChkTot
        '
        Me.ChkTot.AutoSize = True
        Me.ChkTot.Location = New System.Drawing.Point(239, 164)
        Me.ChkTot.Name = "ChkTot"
        Me.ChkTot.Size = New System.Drawing.Size(116, 17)
        Me.ChkTot.TabIndex = 9
        Me.ChkTot.Text = "Incluye Totales"
        Me.ChkTot.UseVisualStyleBackColor = True
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(239, 68)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(97, 13)
        Me.Label1.TabIndex = 10
        Me.Label1.Text = "Instancia BDWeb"
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(150, 63)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(75, 40)
        Me.Button3.TabIndex = 11
        Me.Button3.Text = "Codigos Barras RFC"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(150, 123)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(75, 45)
        Me.Button4.TabIndex = 12
        Me.Button4.Text = "Codigos Barras Pdv"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(239, 20)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(97, 13)
        Me.Label2.TabIndex = 14
        Me.Label2.Text = "Instancia BDPdv"
        '
        'TxbBDPdvServer
        '
        Me.TxbBDPdvServer.Location = New System.Drawing.Point(239, 35)
        Me.TxbBDPdvServer.Name = "TxbBDPdvServer"
        Me.TxbBDPdvServer.Size = New System.Drawing.Size(204, 20)
        Me.TxbBDPdvServer.TabIndex = 13
        Me.TxbBDPdvServer.Text = "WS2012\SQLEXPRESS,1433"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(6, 15)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(61, 13)
        Me.Label3.TabIndex = 16
        Me.Label3.Text = "Instancia"
        '
        'TxbBDRfcServer
        '
        Me.TxbBDRfcServer.Location = New System.Drawing.Point(6, 30)
        Me.TxbBDRfcServer.Name = "TxbBDRfcServer"
        Me.TxbBDRfcServer.Size = New System.Drawing.Size(204, 20)
        Me.TxbBDRfcServer.TabIndex = 15
        Me.TxbBDRfcServer.Text = "WS2012\SQLEXPRESS,1433"
        '
        'Button5
        '
        Me.Button5.Location = New System.Drawing.Point(150, 213)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(75, 55)
        Me.Button5.TabIndex = 17
        Me.Button5.Text = "Borra Folios Facturados"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label4)
        Me.GroupBox1.Controls.Add(Me.CboRfcAño)
        Me.GroupBox1.Controls.Add(Me.TxbRfcLic)
        Me.GroupBox1.Controls.Add(Me.TxbBDRfcServer)
        Me.GroupBox1.Controls.Add(Me.Label3)
        Me.GroupBox1.Location = New System.Drawing.Point(239, 191)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(221, 85)
        Me.GroupBox1.TabIndex = 18
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "BDRfc"
        '
        'TxbRfcLic
        '
        Me.TxbRfcLic.Location = New System.Drawing.Point(66, 57)
        Me.TxbRfcLic.Name = "TxbRfcLic"
        Me.TxbRfcLic.Size = New System.Drawing.Size(50, 20)
        Me.TxbRfcLic.TabIndex = 17
        Me.TxbRfcLic.Text = "000999"
        Me.TxbRfcLic.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'CboRfcAño
        '
        Me.CboRfcAño.FormattingEnabled = True
        Me.CboRfcAño.Items.AddRange(New Object() {"2020", "2021", "2022", "2023", "2024", "2025", "2026", "2027", "2028", "2029", "2030", "2031", "2032", "2033", "2034", "2035", "2036", "2037", "2038", "2039", "2040"})
        Me.CboRfcAño.Location = New System.Drawing.Point(133, 56)
        Me.CboRfcAño.Name = "CboRfcAño"
        Me.CboRfcAño.Size = New System.Drawing.Size(77, 21)
        Me.CboRfcAño.TabIndex = 19
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(6, 60)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(55, 13)
        Me.Label4.TabIndex = 20
        Me.Label4.Text = "Licencia"
        '
        'FrmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(474, 301)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.Button5)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TxbBDPdvServer)
        Me.Controls.Add(Me.Button4)
        Me.Controls.Add(Me.Button3)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.ChkTot)
        Me.Controls.Add(Me.CboDia2)
        Me.Controls.Add(Me.CboDia1)
        Me.Controls.Add(Me.Button2)
        Me.Controls.Add(Me.CboAño)
        Me.Controls.Add(Me.CboMes)
        Me.Controls.Add(Me.TxbBDWebServer)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.TextBox2)
        Me.Controls.Add(Me.TextBox1)
        Me.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Name = "FrmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Revision BDWeb"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TextBox1 As TextBox
    Friend WithEvents TextBox2 As TextBox
    Friend WithEvents Button1 As Button
    Friend WithEvents TxbBDWebServer As TextBox
    Friend WithEvents CboMes As ComboBox
    Friend WithEvents CboAño As ComboBox
    Friend WithEvents Button2 As Button
    Friend WithEvents CboDia1 As ComboBox
    Friend WithEvents CboDia2 As ComboBox
    Friend WithEvents ChkTot As CheckBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Button3 As Button
    Friend WithEvents Button4 As Button
    Friend WithEvents Label2 As Label
    Friend WithEvents TxbBDPdvServer As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents TxbBDRfcServer As TextBox
    Friend WithEvents Button5 As Button
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents TxbRfcLic As TextBox
    Friend WithEvents Label4 As Label
    Friend WithEvents CboRfcAño As ComboBox
End Class
