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
        Me.TxbPlus = New System.Windows.Forms.TextBox()
        Me.BtnPrepData = New System.Windows.Forms.Button()
        Me.BtnAdd = New System.Windows.Forms.Button()
        Me.label7 = New System.Windows.Forms.Label()
        Me.label3 = New System.Windows.Forms.Label()
        Me.label2 = New System.Windows.Forms.Label()
        Me.TxbCta = New System.Windows.Forms.TextBox()
        Me.label1 = New System.Windows.Forms.Label()
        Me.TxbServidor = New System.Windows.Forms.TextBox()
        Me.CboTpoVta = New System.Windows.Forms.ComboBox()
        Me.TxbClave = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TxbNombre = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TxbDomicilio = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.TxbColonia = New System.Windows.Forms.TextBox()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.TxbCiudad = New System.Windows.Forms.TextBox()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.TxbCP = New System.Windows.Forms.TextBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.TxbTel = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.TxbCel = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.TxbMemo4 = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.TxbMemo3 = New System.Windows.Forms.TextBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.TxbMemo2 = New System.Windows.Forms.TextBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.TxbMemo1 = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.TxbPagos = New System.Windows.Forms.TextBox()
        Me.ChkIvaInc = New System.Windows.Forms.CheckBox()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.PnlClients = New System.Windows.Forms.Panel()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.TxbCorreo = New System.Windows.Forms.TextBox()
        Me.ChkClients = New System.Windows.Forms.CheckBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.BGWPrep = New System.ComponentModel.BackgroundWorker()
        Me.LstResults = New System.Windows.Forms.ListBox()
        Me.TxbAbr = New System.Windows.Forms.TextBox()
        Me.TxbCaj = New System.Windows.Forms.TextBox()
        Me.TxbSubTotal = New System.Windows.Forms.TextBox()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.TxbIva = New System.Windows.Forms.TextBox()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.TxbCreditos = New System.Windows.Forms.TextBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.TxbCambio = New System.Windows.Forms.TextBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.TxbFolio = New System.Windows.Forms.TextBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.TxbCuenta = New System.Windows.Forms.TextBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.BtnRequest = New System.Windows.Forms.Button()
        Me.BtnSend = New System.Windows.Forms.Button()
        Me.TxbDate = New System.Windows.Forms.TextBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.TxbStatus = New System.Windows.Forms.TextBox()
        Me.Label28 = New System.Windows.Forms.Label()
        Me.Label29 = New System.Windows.Forms.Label()
        Me.TxbUser = New System.Windows.Forms.TextBox()
        Me.Label30 = New System.Windows.Forms.Label()
        Me.TxbPass = New System.Windows.Forms.TextBox()
        Me.GroupBox2 = New System.Windows.Forms.GroupBox()
        Me.Button5 = New System.Windows.Forms.Button()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.TxbPref = New System.Windows.Forms.TextBox()
        Me.ChkEmp = New System.Windows.Forms.CheckBox()
        Me.ChkPagos = New System.Windows.Forms.CheckBox()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox()
        Me.BtnCleanPLUs = New System.Windows.Forms.Button()
        Me.BtnCatPlus = New System.Windows.Forms.Button()
        Me.BtnTest = New System.Windows.Forms.Button()
        Me.Button4 = New System.Windows.Forms.Button()
        Me.Button3 = New System.Windows.Forms.Button()
        Me.Button2 = New System.Windows.Forms.Button()
        Me.BtnAuth = New System.Windows.Forms.Button()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.ChkRandomPlus = New System.Windows.Forms.CheckBox()
        Me.Label32 = New System.Windows.Forms.Label()
        Me.TxbTerminal = New System.Windows.Forms.TextBox()
        Me.GroupBox1.SuspendLayout()
        Me.PnlClients.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.SuspendLayout()
        '
        'TxbPlus
        '
        Me.TxbPlus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxbPlus.Location = New System.Drawing.Point(6, 32)
        Me.TxbPlus.Multiline = True
        Me.TxbPlus.Name = "TxbPlus"
        Me.TxbPlus.ReadOnly = True
        Me.TxbPlus.Size = New System.Drawing.Size(288, 195)
        Me.TxbPlus.TabIndex = 57
        Me.TxbPlus.WordWrap = False
        '
        'BtnPrepData
        '
        Me.BtnPrepData.Location = New System.Drawing.Point(373, 6)
        Me.BtnPrepData.Name = "BtnPrepData"
        Me.BtnPrepData.Size = New System.Drawing.Size(73, 36)
        Me.BtnPrepData.TabIndex = 56
        Me.BtnPrepData.Text = "Iniciar"
        Me.BtnPrepData.UseVisualStyleBackColor = True
        '
        'BtnAdd
        '
        Me.BtnAdd.Location = New System.Drawing.Point(450, 6)
        Me.BtnAdd.Name = "BtnAdd"
        Me.BtnAdd.Size = New System.Drawing.Size(73, 36)
        Me.BtnAdd.TabIndex = 55
        Me.BtnAdd.Text = "Genera Cuenta"
        Me.BtnAdd.UseVisualStyleBackColor = True
        '
        'label7
        '
        Me.label7.AutoSize = True
        Me.label7.Location = New System.Drawing.Point(292, 16)
        Me.label7.Name = "label7"
        Me.label7.Size = New System.Drawing.Size(49, 13)
        Me.label7.TabIndex = 54
        Me.label7.Text = "TipoVta"
        '
        'label3
        '
        Me.label3.AutoSize = True
        Me.label3.Location = New System.Drawing.Point(138, 17)
        Me.label3.Name = "label3"
        Me.label3.Size = New System.Drawing.Size(43, 13)
        Me.label3.TabIndex = 50
        Me.label3.Text = "Mesero"
        '
        'label2
        '
        Me.label2.AutoSize = True
        Me.label2.Location = New System.Drawing.Point(67, 18)
        Me.label2.Name = "label2"
        Me.label2.Size = New System.Drawing.Size(43, 13)
        Me.label2.TabIndex = 49
        Me.label2.Text = "Cuenta"
        '
        'TxbCta
        '
        Me.TxbCta.Location = New System.Drawing.Point(70, 34)
        Me.TxbCta.MaxLength = 8
        Me.TxbCta.Name = "TxbCta"
        Me.TxbCta.Size = New System.Drawing.Size(55, 20)
        Me.TxbCta.TabIndex = 45
        Me.TxbCta.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'label1
        '
        Me.label1.AutoSize = True
        Me.label1.Location = New System.Drawing.Point(12, 9)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(61, 13)
        Me.label1.TabIndex = 44
        Me.label1.Text = "Servidor:"
        '
        'TxbServidor
        '
        Me.TxbServidor.Location = New System.Drawing.Point(79, 6)
        Me.TxbServidor.Name = "TxbServidor"
        Me.TxbServidor.Size = New System.Drawing.Size(279, 20)
        Me.TxbServidor.TabIndex = 43
        '
        'CboTpoVta
        '
        Me.CboTpoVta.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboTpoVta.FormattingEnabled = True
        Me.CboTpoVta.Location = New System.Drawing.Point(295, 32)
        Me.CboTpoVta.Name = "CboTpoVta"
        Me.CboTpoVta.Size = New System.Drawing.Size(121, 21)
        Me.CboTpoVta.TabIndex = 68
        '
        'TxbClave
        '
        Me.TxbClave.Location = New System.Drawing.Point(77, 9)
        Me.TxbClave.Name = "TxbClave"
        Me.TxbClave.ReadOnly = True
        Me.TxbClave.Size = New System.Drawing.Size(79, 20)
        Me.TxbClave.TabIndex = 69
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(37, 12)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(37, 13)
        Me.Label4.TabIndex = 76
        Me.Label4.Text = "Clave"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(31, 34)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(43, 13)
        Me.Label5.TabIndex = 78
        Me.Label5.Text = "Nombre"
        '
        'TxbNombre
        '
        Me.TxbNombre.Location = New System.Drawing.Point(77, 31)
        Me.TxbNombre.Name = "TxbNombre"
        Me.TxbNombre.Size = New System.Drawing.Size(250, 20)
        Me.TxbNombre.TabIndex = 77
        Me.TxbNombre.Text = "Juan Ejemplo"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(13, 56)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(61, 13)
        Me.Label8.TabIndex = 80
        Me.Label8.Text = "Domicilio"
        '
        'TxbDomicilio
        '
        Me.TxbDomicilio.Location = New System.Drawing.Point(77, 53)
        Me.TxbDomicilio.Name = "TxbDomicilio"
        Me.TxbDomicilio.Size = New System.Drawing.Size(250, 20)
        Me.TxbDomicilio.TabIndex = 79
        Me.TxbDomicilio.Text = "Calle Ejemplo 100"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(25, 78)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(49, 13)
        Me.Label9.TabIndex = 82
        Me.Label9.Text = "Colonia"
        '
        'TxbColonia
        '
        Me.TxbColonia.Location = New System.Drawing.Point(77, 75)
        Me.TxbColonia.Name = "TxbColonia"
        Me.TxbColonia.Size = New System.Drawing.Size(250, 20)
        Me.TxbColonia.TabIndex = 81
        Me.TxbColonia.Text = "Colonia Ejemplo"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(31, 100)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(43, 13)
        Me.Label10.TabIndex = 84
        Me.Label10.Text = "Ciudad"
        '
        'TxbCiudad
        '
        Me.TxbCiudad.Location = New System.Drawing.Point(77, 97)
        Me.TxbCiudad.Name = "TxbCiudad"
        Me.TxbCiudad.Size = New System.Drawing.Size(250, 20)
        Me.TxbCiudad.TabIndex = 83
        Me.TxbCiudad.Text = "Mexicali, Baja California"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(43, 122)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(31, 13)
        Me.Label11.TabIndex = 86
        Me.Label11.Text = "C.P."
        '
        'TxbCP
        '
        Me.TxbCP.Location = New System.Drawing.Point(77, 119)
        Me.TxbCP.Name = "TxbCP"
        Me.TxbCP.Size = New System.Drawing.Size(58, 20)
        Me.TxbCP.TabIndex = 85
        Me.TxbCP.Text = "00000"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(220, 12)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(25, 13)
        Me.Label12.TabIndex = 88
        Me.Label12.Text = "Tel"
        '
        'TxbTel
        '
        Me.TxbTel.Location = New System.Drawing.Point(248, 9)
        Me.TxbTel.Name = "TxbTel"
        Me.TxbTel.Size = New System.Drawing.Size(79, 20)
        Me.TxbTel.TabIndex = 87
        Me.TxbTel.Text = "5550100001"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(49, 144)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(25, 13)
        Me.Label13.TabIndex = 90
        Me.Label13.Text = "Cel"
        '
        'TxbCel
        '
        Me.TxbCel.Location = New System.Drawing.Point(77, 141)
        Me.TxbCel.Name = "TxbCel"
        Me.TxbCel.Size = New System.Drawing.Size(79, 20)
        Me.TxbCel.TabIndex = 89
        Me.TxbCel.Text = "5550100002"
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(34, 232)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(37, 13)
        Me.Label14.TabIndex = 98
        Me.Label14.Text = "Memo4"
        '
        'TxbMemo4
        '
        Me.TxbMemo4.Location = New System.Drawing.Point(77, 229)
        Me.TxbMemo4.Name = "TxbMemo4"
        Me.TxbMemo4.Size = New System.Drawing.Size(190, 20)
        Me.TxbMemo4.TabIndex = 97
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(34, 210)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(37, 13)
        Me.Label15.TabIndex = 96
        Me.Label15.Text = "Memo3"
        '
        'TxbMemo3
        '
        Me.TxbMemo3.Location = New System.Drawing.Point(77, 207)
        Me.TxbMemo3.Name = "TxbMemo3"
        Me.TxbMemo3.Size = New System.Drawing.Size(190, 20)
        Me.TxbMemo3.TabIndex = 95
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(34, 188)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(37, 13)
        Me.Label16.TabIndex = 94
        Me.Label16.Text = "Memo2"
        '
        'TxbMemo2
        '
        Me.TxbMemo2.Location = New System.Drawing.Point(77, 185)
        Me.TxbMemo2.Name = "TxbMemo2"
        Me.TxbMemo2.Size = New System.Drawing.Size(190, 20)
        Me.TxbMemo2.TabIndex = 93
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(34, 166)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(37, 13)
        Me.Label17.TabIndex = 92
        Me.Label17.Text = "Memo1"
        '
        'TxbMemo1
        '
        Me.TxbMemo1.Location = New System.Drawing.Point(77, 163)
        Me.TxbMemo1.Name = "TxbMemo1"
        Me.TxbMemo1.Size = New System.Drawing.Size(190, 20)
        Me.TxbMemo1.TabIndex = 91
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(238, 16)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(43, 13)
        Me.Label18.TabIndex = 99
        Me.Label18.Text = "Cajero"
        '
        'TxbPagos
        '
        Me.TxbPagos.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.TxbPagos.Location = New System.Drawing.Point(302, 32)
        Me.TxbPagos.Multiline = True
        Me.TxbPagos.Name = "TxbPagos"
        Me.TxbPagos.ReadOnly = True
        Me.TxbPagos.Size = New System.Drawing.Size(285, 98)
        Me.TxbPagos.TabIndex = 101
        Me.TxbPagos.WordWrap = False
        '
        'ChkIvaInc
        '
        Me.ChkIvaInc.Location = New System.Drawing.Point(431, 14)
        Me.ChkIvaInc.Name = "ChkIvaInc"
        Me.ChkIvaInc.Size = New System.Drawing.Size(158, 20)
        Me.ChkIvaInc.TabIndex = 102
        Me.ChkIvaInc.Text = "Iva Incluido en precio"
        Me.ChkIvaInc.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.PnlClients)
        Me.GroupBox1.Controls.Add(Me.ChkClients)
        Me.GroupBox1.Location = New System.Drawing.Point(632, 58)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(346, 338)
        Me.GroupBox1.TabIndex = 103
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Cliente"
        '
        'PnlClients
        '
        Me.PnlClients.Controls.Add(Me.Label20)
        Me.PnlClients.Controls.Add(Me.TxbCel)
        Me.PnlClients.Controls.Add(Me.Label4)
        Me.PnlClients.Controls.Add(Me.Label12)
        Me.PnlClients.Controls.Add(Me.TxbCorreo)
        Me.PnlClients.Controls.Add(Me.Label13)
        Me.PnlClients.Controls.Add(Me.TxbClave)
        Me.PnlClients.Controls.Add(Me.TxbTel)
        Me.PnlClients.Controls.Add(Me.TxbNombre)
        Me.PnlClients.Controls.Add(Me.TxbMemo1)
        Me.PnlClients.Controls.Add(Me.Label5)
        Me.PnlClients.Controls.Add(Me.Label11)
        Me.PnlClients.Controls.Add(Me.TxbDomicilio)
        Me.PnlClients.Controls.Add(Me.Label17)
        Me.PnlClients.Controls.Add(Me.Label14)
        Me.PnlClients.Controls.Add(Me.TxbCP)
        Me.PnlClients.Controls.Add(Me.Label8)
        Me.PnlClients.Controls.Add(Me.TxbMemo2)
        Me.PnlClients.Controls.Add(Me.TxbMemo4)
        Me.PnlClients.Controls.Add(Me.Label10)
        Me.PnlClients.Controls.Add(Me.TxbColonia)
        Me.PnlClients.Controls.Add(Me.Label16)
        Me.PnlClients.Controls.Add(Me.Label15)
        Me.PnlClients.Controls.Add(Me.TxbCiudad)
        Me.PnlClients.Controls.Add(Me.Label9)
        Me.PnlClients.Controls.Add(Me.TxbMemo3)
        Me.PnlClients.Location = New System.Drawing.Point(6, 40)
        Me.PnlClients.Name = "PnlClients"
        Me.PnlClients.Size = New System.Drawing.Size(333, 281)
        Me.PnlClients.TabIndex = 136
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(31, 254)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(43, 13)
        Me.Label20.TabIndex = 100
        Me.Label20.Text = "Correo"
        '
        'TxbCorreo
        '
        Me.TxbCorreo.Location = New System.Drawing.Point(77, 251)
        Me.TxbCorreo.Name = "TxbCorreo"
        Me.TxbCorreo.Size = New System.Drawing.Size(190, 20)
        Me.TxbCorreo.TabIndex = 99
        Me.TxbCorreo.Text = "cliente@pdv.example"
        '
        'ChkClients
        '
        Me.ChkClients.AutoSize = True
        Me.ChkClients.Location = New System.Drawing.Point(22, 19)
        Me.ChkClients.Name = "ChkClients"
        Me.ChkClients.Size = New System.Drawing.Size(134, 17)
        Me.ChkClients.TabIndex = 101
        Me.ChkClients.Text = "Habilitar Clientes"
        Me.ChkClients.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(3, 16)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(31, 13)
        Me.Label6.TabIndex = 99
        Me.Label6.Text = "PLUS"
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(299, 16)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(37, 13)
        Me.Label19.TabIndex = 104
        Me.Label19.Text = "Pagos"
        '
        'BGWPrep
        '
        Me.BGWPrep.WorkerReportsProgress = True
        Me.BGWPrep.WorkerSupportsCancellation = True
        '
        'LstResults
        '
        Me.LstResults.FormattingEnabled = True
        Me.LstResults.Location = New System.Drawing.Point(15, 352)
        Me.LstResults.Name = "LstResults"
        Me.LstResults.Size = New System.Drawing.Size(586, 160)
        Me.LstResults.TabIndex = 105
        '
        'TxbAbr
        '
        Me.TxbAbr.Location = New System.Drawing.Point(141, 33)
        Me.TxbAbr.MaxLength = 4
        Me.TxbAbr.Name = "TxbAbr"
        Me.TxbAbr.Size = New System.Drawing.Size(30, 20)
        Me.TxbAbr.TabIndex = 106
        Me.TxbAbr.Text = "1070"
        Me.TxbAbr.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TxbCaj
        '
        Me.TxbCaj.Location = New System.Drawing.Point(241, 32)
        Me.TxbCaj.MaxLength = 4
        Me.TxbCaj.Name = "TxbCaj"
        Me.TxbCaj.Size = New System.Drawing.Size(30, 20)
        Me.TxbCaj.TabIndex = 107
        Me.TxbCaj.Text = "1070"
        Me.TxbCaj.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TxbSubTotal
        '
        Me.TxbSubTotal.Location = New System.Drawing.Point(369, 166)
        Me.TxbSubTotal.Name = "TxbSubTotal"
        Me.TxbSubTotal.ReadOnly = True
        Me.TxbSubTotal.Size = New System.Drawing.Size(58, 20)
        Me.TxbSubTotal.TabIndex = 108
        Me.TxbSubTotal.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(308, 169)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(55, 13)
        Me.Label21.TabIndex = 109
        Me.Label21.Text = "SubTotal"
        '
        'TxbIva
        '
        Me.TxbIva.Location = New System.Drawing.Point(369, 189)
        Me.TxbIva.Name = "TxbIva"
        Me.TxbIva.ReadOnly = True
        Me.TxbIva.Size = New System.Drawing.Size(58, 20)
        Me.TxbIva.TabIndex = 110
        Me.TxbIva.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(338, 192)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(25, 13)
        Me.Label22.TabIndex = 111
        Me.Label22.Text = "Iva"
        '
        'TxbCreditos
        '
        Me.TxbCreditos.Location = New System.Drawing.Point(520, 166)
        Me.TxbCreditos.Name = "TxbCreditos"
        Me.TxbCreditos.ReadOnly = True
        Me.TxbCreditos.Size = New System.Drawing.Size(58, 20)
        Me.TxbCreditos.TabIndex = 112
        Me.TxbCreditos.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(459, 169)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(55, 13)
        Me.Label23.TabIndex = 113
        Me.Label23.Text = "Creditos"
        '
        'TxbCambio
        '
        Me.TxbCambio.Location = New System.Drawing.Point(520, 189)
        Me.TxbCambio.Name = "TxbCambio"
        Me.TxbCambio.ReadOnly = True
        Me.TxbCambio.Size = New System.Drawing.Size(58, 20)
        Me.TxbCambio.TabIndex = 114
        Me.TxbCambio.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(471, 192)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(43, 13)
        Me.Label24.TabIndex = 115
        Me.Label24.Text = "Cambio"
        '
        'TxbFolio
        '
        Me.TxbFolio.Location = New System.Drawing.Point(520, 212)
        Me.TxbFolio.Name = "TxbFolio"
        Me.TxbFolio.ReadOnly = True
        Me.TxbFolio.Size = New System.Drawing.Size(58, 20)
        Me.TxbFolio.TabIndex = 116
        Me.TxbFolio.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(477, 215)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(37, 13)
        Me.Label25.TabIndex = 117
        Me.Label25.Text = "Folio"
        '
        'TxbCuenta
        '
        Me.TxbCuenta.Location = New System.Drawing.Point(369, 212)
        Me.TxbCuenta.Name = "TxbCuenta"
        Me.TxbCuenta.ReadOnly = True
        Me.TxbCuenta.Size = New System.Drawing.Size(58, 20)
        Me.TxbCuenta.TabIndex = 118
        Me.TxbCuenta.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(320, 215)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(43, 13)
        Me.Label26.TabIndex = 119
        Me.Label26.Text = "Cuenta"
        '
        'BtnRequest
        '
        Me.BtnRequest.Location = New System.Drawing.Point(747, 6)
        Me.BtnRequest.Name = "BtnRequest"
        Me.BtnRequest.Size = New System.Drawing.Size(73, 36)
        Me.BtnRequest.TabIndex = 121
        Me.BtnRequest.Text = "Request json"
        Me.BtnRequest.UseVisualStyleBackColor = True
        '
        'BtnSend
        '
        Me.BtnSend.Location = New System.Drawing.Point(631, 6)
        Me.BtnSend.Name = "BtnSend"
        Me.BtnSend.Size = New System.Drawing.Size(73, 36)
        Me.BtnSend.TabIndex = 122
        Me.BtnSend.Text = "Envia Cuenta"
        Me.BtnSend.UseVisualStyleBackColor = True
        '
        'TxbDate
        '
        Me.TxbDate.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxbDate.Location = New System.Drawing.Point(369, 235)
        Me.TxbDate.Name = "TxbDate"
        Me.TxbDate.ReadOnly = True
        Me.TxbDate.Size = New System.Drawing.Size(209, 20)
        Me.TxbDate.TabIndex = 123
        Me.TxbDate.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(326, 238)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(37, 13)
        Me.Label27.TabIndex = 124
        Me.Label27.Text = "Fecha"
        '
        'TxbStatus
        '
        Me.TxbStatus.Location = New System.Drawing.Point(369, 143)
        Me.TxbStatus.Name = "TxbStatus"
        Me.TxbStatus.ReadOnly = True
        Me.TxbStatus.Size = New System.Drawing.Size(58, 20)
        Me.TxbStatus.TabIndex = 125
        Me.TxbStatus.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.Location = New System.Drawing.Point(320, 146)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(43, 13)
        Me.Label28.TabIndex = 126
        Me.Label28.Text = "Status"
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Location = New System.Drawing.Point(117, 32)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(61, 13)
        Me.Label29.TabIndex = 128
        Me.Label29.Text = "Empleado:"
        '
        'TxbUser
        '
        Me.TxbUser.Location = New System.Drawing.Point(184, 29)
        Me.TxbUser.Name = "TxbUser"
        Me.TxbUser.Size = New System.Drawing.Size(30, 20)
        Me.TxbUser.TabIndex = 127
        Me.TxbUser.Text = "9999"
        '
        'Label30
        '
        Me.Label30.AutoSize = True
        Me.Label30.Location = New System.Drawing.Point(220, 32)
        Me.Label30.Name = "Label30"
        Me.Label30.Size = New System.Drawing.Size(73, 13)
        Me.Label30.TabIndex = 130
        Me.Label30.Text = "Contraseña:"
        '
        'TxbPass
        '
        Me.TxbPass.Location = New System.Drawing.Point(299, 29)
        Me.TxbPass.Name = "TxbPass"
        Me.TxbPass.Size = New System.Drawing.Size(40, 20)
        Me.TxbPass.TabIndex = 129
        Me.TxbPass.UseSystemPasswordChar = True
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Button5)
        Me.GroupBox2.Controls.Add(Me.Label31)
        Me.GroupBox2.Controls.Add(Me.TxbPref)
        Me.GroupBox2.Controls.Add(Me.ChkEmp)
        Me.GroupBox2.Controls.Add(Me.ChkPagos)
        Me.GroupBox2.Controls.Add(Me.ChkIvaInc)
        Me.GroupBox2.Controls.Add(Me.GroupBox3)
        Me.GroupBox2.Controls.Add(Me.BtnTest)
        Me.GroupBox2.Controls.Add(Me.LstResults)
        Me.GroupBox2.Controls.Add(Me.TxbCta)
        Me.GroupBox2.Controls.Add(Me.label2)
        Me.GroupBox2.Controls.Add(Me.label3)
        Me.GroupBox2.Controls.Add(Me.Button4)
        Me.GroupBox2.Controls.Add(Me.label7)
        Me.GroupBox2.Controls.Add(Me.CboTpoVta)
        Me.GroupBox2.Controls.Add(Me.Button3)
        Me.GroupBox2.Controls.Add(Me.Label18)
        Me.GroupBox2.Controls.Add(Me.Button2)
        Me.GroupBox2.Controls.Add(Me.TxbAbr)
        Me.GroupBox2.Controls.Add(Me.TxbCaj)
        Me.GroupBox2.Location = New System.Drawing.Point(12, 58)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(610, 550)
        Me.GroupBox2.TabIndex = 131
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Datos a Enviar"
        '
        'Button5
        '
        Me.Button5.Location = New System.Drawing.Point(258, 518)
        Me.Button5.Name = "Button5"
        Me.Button5.Size = New System.Drawing.Size(75, 23)
        Me.Button5.TabIndex = 140
        Me.Button5.Text = "Empleados"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Location = New System.Drawing.Point(18, 19)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(49, 13)
        Me.Label31.TabIndex = 139
        Me.Label31.Text = "Prefijo"
        '
        'TxbPref
        '
        Me.TxbPref.Location = New System.Drawing.Point(19, 34)
        Me.TxbPref.MaxLength = 3
        Me.TxbPref.Name = "TxbPref"
        Me.TxbPref.Size = New System.Drawing.Size(24, 20)
        Me.TxbPref.TabIndex = 138
        Me.TxbPref.Text = "SO"
        Me.TxbPref.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'ChkEmp
        '
        Me.ChkEmp.Location = New System.Drawing.Point(191, 59)
        Me.ChkEmp.Name = "ChkEmp"
        Me.ChkEmp.Size = New System.Drawing.Size(122, 20)
        Me.ChkEmp.TabIndex = 137
        Me.ChkEmp.Text = "Enviar Empleados"
        Me.ChkEmp.UseVisualStyleBackColor = True
        '
        'ChkPagos
        '
        Me.ChkPagos.Location = New System.Drawing.Point(431, 40)
        Me.ChkPagos.Name = "ChkPagos"
        Me.ChkPagos.Size = New System.Drawing.Size(98, 20)
        Me.ChkPagos.TabIndex = 132
        Me.ChkPagos.Text = "Enviar pagos"
        Me.ChkPagos.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.Label6)
        Me.GroupBox3.Controls.Add(Me.BtnCleanPLUs)
        Me.GroupBox3.Controls.Add(Me.TxbIva)
        Me.GroupBox3.Controls.Add(Me.BtnCatPlus)
        Me.GroupBox3.Controls.Add(Me.Label23)
        Me.GroupBox3.Controls.Add(Me.Label22)
        Me.GroupBox3.Controls.Add(Me.TxbCreditos)
        Me.GroupBox3.Controls.Add(Me.TxbSubTotal)
        Me.GroupBox3.Controls.Add(Me.Label24)
        Me.GroupBox3.Controls.Add(Me.Label21)
        Me.GroupBox3.Controls.Add(Me.TxbCambio)
        Me.GroupBox3.Controls.Add(Me.Label25)
        Me.GroupBox3.Controls.Add(Me.TxbFolio)
        Me.GroupBox3.Controls.Add(Me.Label19)
        Me.GroupBox3.Controls.Add(Me.Label26)
        Me.GroupBox3.Controls.Add(Me.TxbCuenta)
        Me.GroupBox3.Controls.Add(Me.TxbStatus)
        Me.GroupBox3.Controls.Add(Me.TxbPagos)
        Me.GroupBox3.Controls.Add(Me.TxbPlus)
        Me.GroupBox3.Controls.Add(Me.TxbDate)
        Me.GroupBox3.Controls.Add(Me.Label28)
        Me.GroupBox3.Controls.Add(Me.Label27)
        Me.GroupBox3.Location = New System.Drawing.Point(11, 85)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(593, 264)
        Me.GroupBox3.TabIndex = 136
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "Datos"
        '
        'BtnCleanPLUs
        '
        Me.BtnCleanPLUs.Location = New System.Drawing.Point(207, 233)
        Me.BtnCleanPLUs.Name = "BtnCleanPLUs"
        Me.BtnCleanPLUs.Size = New System.Drawing.Size(87, 23)
        Me.BtnCleanPLUs.TabIndex = 135
        Me.BtnCleanPLUs.Text = "Limpia PLUs"
        Me.BtnCleanPLUs.UseVisualStyleBackColor = True
        '
        'BtnCatPlus
        '
        Me.BtnCatPlus.Location = New System.Drawing.Point(6, 233)
        Me.BtnCatPlus.Name = "BtnCatPlus"
        Me.BtnCatPlus.Size = New System.Drawing.Size(87, 23)
        Me.BtnCatPlus.TabIndex = 134
        Me.BtnCatPlus.Text = "Añade PLUs"
        Me.BtnCatPlus.UseVisualStyleBackColor = True
        '
        'BtnTest
        '
        Me.BtnTest.Location = New System.Drawing.Point(523, 19)
        Me.BtnTest.Name = "BtnTest"
        Me.BtnTest.Size = New System.Drawing.Size(72, 36)
        Me.BtnTest.TabIndex = 127
        Me.BtnTest.Text = "Test"
        Me.BtnTest.UseVisualStyleBackColor = True
        '
        'Button4
        '
        Me.Button4.Location = New System.Drawing.Point(15, 518)
        Me.Button4.Name = "Button4"
        Me.Button4.Size = New System.Drawing.Size(75, 23)
        Me.Button4.TabIndex = 131
        Me.Button4.Text = "PLUs"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.Location = New System.Drawing.Point(177, 518)
        Me.Button3.Name = "Button3"
        Me.Button3.Size = New System.Drawing.Size(75, 23)
        Me.Button3.TabIndex = 130
        Me.Button3.Text = "Tablas Iva"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'Button2
        '
        Me.Button2.Location = New System.Drawing.Point(96, 518)
        Me.Button2.Name = "Button2"
        Me.Button2.Size = New System.Drawing.Size(75, 23)
        Me.Button2.TabIndex = 129
        Me.Button2.Text = "Tps Venta"
        Me.Button2.UseVisualStyleBackColor = True
        '
        'BtnAuth
        '
        Me.BtnAuth.Location = New System.Drawing.Point(905, 6)
        Me.BtnAuth.Name = "BtnAuth"
        Me.BtnAuth.Size = New System.Drawing.Size(73, 36)
        Me.BtnAuth.TabIndex = 133
        Me.BtnAuth.Text = "Auth json"
        Me.BtnAuth.UseVisualStyleBackColor = True
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(826, 6)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(73, 36)
        Me.Button1.TabIndex = 128
        Me.Button1.Text = "Response json"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'ChkRandomPlus
        '
        Me.ChkRandomPlus.Location = New System.Drawing.Point(529, 6)
        Me.ChkRandomPlus.Name = "ChkRandomPlus"
        Me.ChkRandomPlus.Size = New System.Drawing.Size(87, 36)
        Me.ChkRandomPlus.TabIndex = 135
        Me.ChkRandomPlus.Text = "Auto añade Plus"
        Me.ChkRandomPlus.UseVisualStyleBackColor = True
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Location = New System.Drawing.Point(12, 32)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(61, 13)
        Me.Label32.TabIndex = 137
        Me.Label32.Text = "Terminal:"
        '
        'TxbTerminal
        '
        Me.TxbTerminal.Location = New System.Drawing.Point(79, 29)
        Me.TxbTerminal.Name = "TxbTerminal"
        Me.TxbTerminal.Size = New System.Drawing.Size(18, 20)
        Me.TxbTerminal.TabIndex = 136
        Me.TxbTerminal.Text = "05"
        '
        'FrmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1003, 620)
        Me.Controls.Add(Me.Label32)
        Me.Controls.Add(Me.TxbTerminal)
        Me.Controls.Add(Me.ChkRandomPlus)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.Label30)
        Me.Controls.Add(Me.TxbPass)
        Me.Controls.Add(Me.BtnAuth)
        Me.Controls.Add(Me.Label29)
        Me.Controls.Add(Me.TxbUser)
        Me.Controls.Add(Me.BtnSend)
        Me.Controls.Add(Me.BtnPrepData)
        Me.Controls.Add(Me.BtnAdd)
        Me.Controls.Add(Me.label1)
        Me.Controls.Add(Me.TxbServidor)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.BtnRequest)
        Me.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Test PdvAPI"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.PnlClients.ResumeLayout(False)
        Me.PnlClients.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents TxbPlus As System.Windows.Forms.TextBox
    Private WithEvents BtnPrepData As System.Windows.Forms.Button
    Private WithEvents BtnAdd As System.Windows.Forms.Button
    Private WithEvents label7 As System.Windows.Forms.Label
    Private WithEvents label3 As System.Windows.Forms.Label
    Private WithEvents label2 As System.Windows.Forms.Label
    Private WithEvents TxbCta As System.Windows.Forms.TextBox
    Private WithEvents label1 As System.Windows.Forms.Label
    Private WithEvents TxbServidor As System.Windows.Forms.TextBox
    Friend WithEvents CboTpoVta As System.Windows.Forms.ComboBox
    Private WithEvents TxbClave As System.Windows.Forms.TextBox
    Private WithEvents Label4 As System.Windows.Forms.Label
    Private WithEvents Label5 As System.Windows.Forms.Label
    Private WithEvents TxbNombre As System.Windows.Forms.TextBox
    Private WithEvents Label8 As System.Windows.Forms.Label
    Private WithEvents TxbDomicilio As System.Windows.Forms.TextBox
    Private WithEvents Label9 As System.Windows.Forms.Label
    Private WithEvents TxbColonia As System.Windows.Forms.TextBox
    Private WithEvents Label10 As System.Windows.Forms.Label
    Private WithEvents TxbCiudad As System.Windows.Forms.TextBox
    Private WithEvents Label11 As System.Windows.Forms.Label
    Private WithEvents TxbCP As System.Windows.Forms.TextBox
    Private WithEvents Label12 As System.Windows.Forms.Label
    Private WithEvents TxbTel As System.Windows.Forms.TextBox
    Private WithEvents Label13 As System.Windows.Forms.Label
    Private WithEvents TxbCel As System.Windows.Forms.TextBox
    Private WithEvents Label14 As System.Windows.Forms.Label
    Private WithEvents TxbMemo4 As System.Windows.Forms.TextBox
    Private WithEvents Label15 As System.Windows.Forms.Label
    Private WithEvents TxbMemo3 As System.Windows.Forms.TextBox
    Private WithEvents Label16 As System.Windows.Forms.Label
    Private WithEvents TxbMemo2 As System.Windows.Forms.TextBox
    Private WithEvents Label17 As System.Windows.Forms.Label
    Private WithEvents TxbMemo1 As System.Windows.Forms.TextBox
    Private WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents TxbPagos As System.Windows.Forms.TextBox
    Friend WithEvents ChkIvaInc As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Private WithEvents Label6 As System.Windows.Forms.Label
    Private WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents BGWPrep As System.ComponentModel.BackgroundWorker
    Friend WithEvents LstResults As System.Windows.Forms.ListBox
    Private WithEvents TxbAbr As System.Windows.Forms.TextBox
    Private WithEvents TxbCaj As System.Windows.Forms.TextBox
    Private WithEvents Label20 As System.Windows.Forms.Label
    Private WithEvents TxbCorreo As System.Windows.Forms.TextBox
    Private WithEvents TxbSubTotal As System.Windows.Forms.TextBox
    Private WithEvents Label21 As System.Windows.Forms.Label
    Private WithEvents TxbIva As System.Windows.Forms.TextBox
    Private WithEvents Label22 As System.Windows.Forms.Label
    Private WithEvents TxbCreditos As System.Windows.Forms.TextBox
    Private WithEvents Label23 As System.Windows.Forms.Label
    Private WithEvents TxbCambio As System.Windows.Forms.TextBox
    Private WithEvents Label24 As System.Windows.Forms.Label
    Private WithEvents TxbFolio As System.Windows.Forms.TextBox
    Private WithEvents Label25 As System.Windows.Forms.Label
    Private WithEvents TxbCuenta As System.Windows.Forms.TextBox
    Private WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents BtnRequest As System.Windows.Forms.Button
    Private WithEvents BtnSend As System.Windows.Forms.Button
    Private WithEvents TxbDate As System.Windows.Forms.TextBox
    Private WithEvents Label27 As System.Windows.Forms.Label
    Private WithEvents TxbStatus As System.Windows.Forms.TextBox
    Private WithEvents Label28 As System.Windows.Forms.Label
    Private WithEvents Label29 As System.Windows.Forms.Label
    Private WithEvents TxbUser As System.Windows.Forms.TextBox
    Private WithEvents Label30 As System.Windows.Forms.Label
    Private WithEvents TxbPass As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents BtnTest As System.Windows.Forms.Button
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents ChkPagos As System.Windows.Forms.CheckBox
    Friend WithEvents BtnAuth As System.Windows.Forms.Button
    Friend WithEvents BtnCatPlus As System.Windows.Forms.Button
    Friend WithEvents ChkRandomPlus As System.Windows.Forms.CheckBox
    Friend WithEvents BtnCleanPLUs As System.Windows.Forms.Button
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents ChkEmp As System.Windows.Forms.CheckBox
    Friend WithEvents PnlClients As System.Windows.Forms.Panel
    Friend WithEvents ChkClients As System.Windows.Forms.CheckBox
    Private WithEvents Label31 As System.Windows.Forms.Label
    Private WithEvents TxbPref As System.Windows.Forms.TextBox
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Private WithEvents Label32 As System.Windows.Forms.Label
    Private WithEvents TxbTerminal As System.Windows.Forms.TextBox
End Class
