Partial Class FrmCfg
    Inherits System.Windows.Forms.Form

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        BtnReadData = New Button()
        BtnSaveData = New Button()
        LblMsg = New Label()
        TabPage6 = New TabPage()
        TabPage2 = New TabPage()
        GroupBox7 = New GroupBox()
        TxbRappiTermPtoTcp = New TextBox()
        Label40 = New Label()
        Label41 = New Label()
        Label35 = New Label()
        TxbRappiPluCobro = New TextBox()
        TxbRappiTpoVta = New TextBox()
        Label36 = New Label()
        Label37 = New Label()
        TxbRappiPrefNomCta = New TextBox()
        TxbRappiAbr = New TextBox()
        Label38 = New Label()
        TxbRappiCaj = New TextBox()
        Label39 = New Label()
        TxbRappiPos = New TextBox()
        ChkRappiPayment = New CheckBox()
        TxbRappiStoreId = New TextBox()
        Label34 = New Label()
        BtnPdv_Ord = New Button()
        GroupBox2 = New GroupBox()
        ChkWebOrdersDemo = New CheckBox()
        Label15 = New Label()
        TxbVta = New TextBox()
        ChkPaypal = New CheckBox()
        label3 = New Label()
        Label18 = New Label()
        TxbPrefNomCta = New TextBox()
        TxbAbr = New TextBox()
        Label4 = New Label()
        TxbCaj = New TextBox()
        Label2 = New Label()
        TxbPos = New TextBox()
        Label16 = New Label()
        TabPage9 = New TabPage()
        GroupBox10 = New GroupBox()
        Button4 = New Button()
        Label43 = New Label()
        CboCfdiVer = New ComboBox()
        Label42 = New Label()
        TxbRfcImp = New TextBox()
        TabPage3 = New TabPage()
        TxbUserId = New TextBox()
        ChkUsuario_Rec = New CheckBox()
        BtnApp_Cer = New Button()
        GroupBox4 = New GroupBox()
        GroupBox6 = New GroupBox()
        TxbRwFolio = New TextBox()
        Label14 = New Label()
        TxbRwCashier = New TextBox()
        Label13 = New Label()
        Label11 = New Label()
        TxbRwNote = New TextBox()
        TxbRwStore = New TextBox()
        Label12 = New Label()
        GroupBox5 = New GroupBox()
        Label9 = New Label()
        TxbRwCat = New TextBox()
        Label10 = New Label()
        TxbRwGroup = New TextBox()
        BtnTomcatCer = New Button()
        BtnBDAppCer = New Button()
        BtnPdv_Cer = New Button()
        GroupBox3 = New GroupBox()
        GroupBox9 = New GroupBox()
        TxbGCCertPlu = New TextBox()
        Label26 = New Label()
        ChkGCFolPayPal = New CheckBox()
        TxbGCPayPlu = New TextBox()
        Label25 = New Label()
        TxbGCCashier = New TextBox()
        TxbGCPref = New TextBox()
        Label22 = New Label()
        Label24 = New Label()
        ChkGCPOST = New CheckBox()
        Label23 = New Label()
        TxbGCPos = New TextBox()
        Label6 = New Label()
        Label7 = New Label()
        TxbGCName = New TextBox()
        TxbGCGroup = New TextBox()
        Label8 = New Label()
        TxbGCStore = New TextBox()
        TabPage7 = New TabPage()
        BtnModSuc = New Button()
        BtnDelSuc = New Button()
        BtnAddSuc = New Button()
        DGVSucursales = New DataGridView()
        TabPage8 = New TabPage()
        GroupBox11 = New GroupBox()
        DgvReports = New DataGridView()
        TabPage5 = New TabPage()
        gpbVtasSuc = New GroupBox()
        Button3 = New Button()
        TxbTask = New TextBox()
        Label30 = New Label()
        Label29 = New Label()
        BtnCrear = New Button()
        NUpDw = New NumericUpDown()
        gpbCloud = New GroupBox()
        ChkDailyStats = New CheckBox()
        ChkUploadRepsFiles = New CheckBox()
        ChkPdfGen = New CheckBox()
        Label33 = New Label()
        TxbBDSvc = New TextBox()
        ChkCloudReportServer = New CheckBox()
        gpbReports = New GroupBox()
        ChkReportsSucBDPdv = New CheckBox()
        ChkPDFReports = New CheckBox()
        Label28 = New Label()
        TxbRepImp = New TextBox()
        Label27 = New Label()
        TxbRepNomFiscal = New TextBox()
        LblId = New Label()
        TabPage1 = New TabPage()
        GroupBox8 = New GroupBox()
        Label47 = New Label()
        TxbBDAppCer = New TextBox()
        TxbOpeLic = New TextBox()
        Label45 = New Label()
        TxbOpeSvr = New TextBox()
        TxbAnvLic = New TextBox()
        Label31 = New Label()
        TxbAnvSvr = New TextBox()
        ChkInstancias = New CheckBox()
        Label5 = New Label()
        TxbRfcLic = New TextBox()
        Label21 = New Label()
        TxbRfcSvr = New TextBox()
        Label19 = New Label()
        TxbSuc = New TextBox()
        LblOpeYear = New Label()
        LblRfcYear = New Label()
        LblAnvYear = New Label()
        Label46 = New Label()
        TxbWebSvr = New TextBox()
        Label44 = New Label()
        TxbSegSvr = New TextBox()
        Label32 = New Label()
        TxbDelSvr = New TextBox()
        Label20 = New Label()
        TxbVipSvr = New TextBox()
        Label17 = New Label()
        TxbCerSvr = New TextBox()
        label1 = New Label()
        TxbPdvSvr = New TextBox()
        GroupBox1 = New GroupBox()
        Label48 = New Label()
        BtnApp = New Button()
        TxbSQLTimeout = New TextBox()
        Button2 = New Button()
        Button1 = New Button()
        BtnCardex = New Button()
        TabControl1 = New TabControl()
        TabPage4 = New TabPage()
        BtnPdv_PdvApi = New Button()
        GroupBox12 = New GroupBox()
        ChkPdvApiServerSignOn = New CheckBox()
        ChkWebOrdersDemoPdvApi = New CheckBox()
        TxbPrefNomCtaPdvApi = New TextBox()
        Label51 = New Label()
        ChkRfcErrorMsg = New CheckBox()
        TabPage2.SuspendLayout()
        GroupBox7.SuspendLayout()
        GroupBox2.SuspendLayout()
        TabPage9.SuspendLayout()
        GroupBox10.SuspendLayout()
        TabPage3.SuspendLayout()
        GroupBox4.SuspendLayout()
        GroupBox6.SuspendLayout()
        GroupBox5.SuspendLayout()
        GroupBox3.SuspendLayout()
        GroupBox9.SuspendLayout()
        TabPage7.SuspendLayout()
        CType(DGVSucursales, ComponentModel.ISupportInitialize).BeginInit()
        TabPage8.SuspendLayout()
        GroupBox11.SuspendLayout()
        CType(DgvReports, ComponentModel.ISupportInitialize).BeginInit()
        TabPage5.SuspendLayout()
        gpbVtasSuc.SuspendLayout()
        CType(NUpDw, ComponentModel.ISupportInitialize).BeginInit()
        gpbCloud.SuspendLayout()
        gpbReports.SuspendLayout()
        TabPage1.SuspendLayout()
        GroupBox8.SuspendLayout()
        GroupBox1.SuspendLayout()
        TabControl1.SuspendLayout()
        TabPage4.SuspendLayout()
        GroupBox12.SuspendLayout()
        SuspendLayout()
        ' 
        ' BtnReadData
        ' 
        BtnReadData.Location = New Point(461, 317)
        BtnReadData.Name = "BtnReadData"
        BtnReadData.Size = New Size(63, 49)
        BtnReadData.TabIndex = 0
        BtnReadData.Text = "Leer Datos"
        BtnReadData.UseVisualStyleBackColor = True
        ' 
        ' BtnSaveData
        ' 
        BtnSaveData.Location = New Point(530, 317)
        BtnSaveData.Name = "BtnSaveData"
        BtnSaveData.Size = New Size(63, 49)
        BtnSaveData.TabIndex = 1
        BtnSaveData.Text = "Grabar Datos"
        BtnSaveData.UseVisualStyleBackColor = True
        ' 
        ' LblMsg
        ' 
        LblMsg.BorderStyle = BorderStyle.FixedSingle
        LblMsg.Location = New Point(8, 317)
        LblMsg.Name = "LblMsg"
        LblMsg.Size = New Size(440, 49)
        LblMsg.TabIndex = 6
        ' 
        ' TabPage6
        ' 
        TabPage6.Location = New Point(4, 22)
        TabPage6.Name = "TabPage6"
        TabPage6.Size = New Size(577, 276)
        TabPage6.TabIndex = 5
        TabPage6.Text = "Tarea Programada"
        TabPage6.UseVisualStyleBackColor = True
        ' 
        ' TabPage2
        ' 
        TabPage2.Controls.Add(GroupBox7)
        TabPage2.Controls.Add(BtnPdv_Ord)
        TabPage2.Controls.Add(GroupBox2)
        TabPage2.Location = New Point(4, 22)
        TabPage2.Name = "TabPage2"
        TabPage2.Padding = New Padding(3)
        TabPage2.Size = New Size(577, 276)
        TabPage2.TabIndex = 1
        TabPage2.Text = "Ordenes Web"
        TabPage2.UseVisualStyleBackColor = True
        ' 
        ' GroupBox7
        ' 
        GroupBox7.Controls.Add(TxbRappiTermPtoTcp)
        GroupBox7.Controls.Add(Label40)
        GroupBox7.Controls.Add(Label41)
        GroupBox7.Controls.Add(Label35)
        GroupBox7.Controls.Add(TxbRappiPluCobro)
        GroupBox7.Controls.Add(TxbRappiTpoVta)
        GroupBox7.Controls.Add(Label36)
        GroupBox7.Controls.Add(Label37)
        GroupBox7.Controls.Add(TxbRappiPrefNomCta)
        GroupBox7.Controls.Add(TxbRappiAbr)
        GroupBox7.Controls.Add(Label38)
        GroupBox7.Controls.Add(TxbRappiCaj)
        GroupBox7.Controls.Add(Label39)
        GroupBox7.Controls.Add(TxbRappiPos)
        GroupBox7.Controls.Add(ChkRappiPayment)
        GroupBox7.Controls.Add(TxbRappiStoreId)
        GroupBox7.Controls.Add(Label34)
        GroupBox7.Location = New Point(28, 144)
        GroupBox7.Name = "GroupBox7"
        GroupBox7.Size = New Size(520, 119)
        GroupBox7.TabIndex = 7
        GroupBox7.TabStop = False
        GroupBox7.Text = "Rappi"
        ' 
        ' TxbRappiTermPtoTcp
        ' 
        TxbRappiTermPtoTcp.Location = New Point(19, 46)
        TxbRappiTermPtoTcp.MaxLength = 20
        TxbRappiTermPtoTcp.Name = "TxbRappiTermPtoTcp"
        TxbRappiTermPtoTcp.Size = New Size(40, 20)
        TxbRappiTermPtoTcp.TabIndex = 137
        ' 
        ' Label40
        ' 
        Label40.Location = New Point(16, 16)
        Label40.Name = "Label40"
        Label40.Size = New Size(67, 27)
        Label40.TabIndex = 138
        Label40.Text = "Puerto TCP Terminales"
        ' 
        ' Label41
        ' 
        Label41.AutoSize = True
        Label41.Location = New Point(376, 73)
        Label41.Name = "Label41"
        Label41.Size = New Size(61, 13)
        Label41.TabIndex = 126
        Label41.Text = "Plu Cobro"
        ' 
        ' Label35
        ' 
        Label35.AutoSize = True
        Label35.Location = New Point(441, 73)
        Label35.Name = "Label35"
        Label35.Size = New Size(67, 13)
        Label35.TabIndex = 136
        Label35.Text = "Tipo Venta"
        ' 
        ' TxbRappiPluCobro
        ' 
        TxbRappiPluCobro.Location = New Point(379, 89)
        TxbRappiPluCobro.MaxLength = 5
        TxbRappiPluCobro.Name = "TxbRappiPluCobro"
        TxbRappiPluCobro.Size = New Size(40, 20)
        TxbRappiPluCobro.TabIndex = 125
        TxbRappiPluCobro.TextAlign = HorizontalAlignment.Center
        ' 
        ' TxbRappiTpoVta
        ' 
        TxbRappiTpoVta.Location = New Point(444, 89)
        TxbRappiTpoVta.MaxLength = 4
        TxbRappiTpoVta.Name = "TxbRappiTpoVta"
        TxbRappiTpoVta.Size = New Size(14, 20)
        TxbRappiTpoVta.TabIndex = 131
        TxbRappiTpoVta.TextAlign = HorizontalAlignment.Center
        ' 
        ' Label36
        ' 
        Label36.AutoSize = True
        Label36.Location = New Point(16, 73)
        Label36.Name = "Label36"
        Label36.Size = New Size(43, 13)
        Label36.TabIndex = 132
        Label36.Text = "Mesero"
        ' 
        ' Label37
        ' 
        Label37.AutoSize = True
        Label37.Location = New Point(65, 73)
        Label37.Name = "Label37"
        Label37.Size = New Size(43, 13)
        Label37.TabIndex = 133
        Label37.Text = "Cajero"
        ' 
        ' TxbRappiPrefNomCta
        ' 
        TxbRappiPrefNomCta.Location = New Point(184, 89)
        TxbRappiPrefNomCta.MaxLength = 50
        TxbRappiPrefNomCta.Name = "TxbRappiPrefNomCta"
        TxbRappiPrefNomCta.Size = New Size(178, 20)
        TxbRappiPrefNomCta.TabIndex = 130
        ' 
        ' TxbRappiAbr
        ' 
        TxbRappiAbr.Location = New Point(19, 89)
        TxbRappiAbr.MaxLength = 4
        TxbRappiAbr.Name = "TxbRappiAbr"
        TxbRappiAbr.Size = New Size(30, 20)
        TxbRappiAbr.TabIndex = 127
        TxbRappiAbr.TextAlign = HorizontalAlignment.Center
        ' 
        ' Label38
        ' 
        Label38.AutoSize = True
        Label38.Location = New Point(181, 73)
        Label38.Name = "Label38"
        Label38.Size = New Size(133, 13)
        Label38.TabIndex = 135
        Label38.Text = "Prefijo Nombre Cuenta"
        ' 
        ' TxbRappiCaj
        ' 
        TxbRappiCaj.Location = New Point(68, 89)
        TxbRappiCaj.MaxLength = 4
        TxbRappiCaj.Name = "TxbRappiCaj"
        TxbRappiCaj.Size = New Size(30, 20)
        TxbRappiCaj.TabIndex = 128
        TxbRappiCaj.TextAlign = HorizontalAlignment.Center
        ' 
        ' Label39
        ' 
        Label39.AutoSize = True
        Label39.Location = New Point(119, 73)
        Label39.Name = "Label39"
        Label39.Size = New Size(55, 13)
        Label39.TabIndex = 134
        Label39.Text = "Terminal"
        ' 
        ' TxbRappiPos
        ' 
        TxbRappiPos.Location = New Point(122, 89)
        TxbRappiPos.MaxLength = 4
        TxbRappiPos.Name = "TxbRappiPos"
        TxbRappiPos.Size = New Size(30, 20)
        TxbRappiPos.TabIndex = 129
        TxbRappiPos.TextAlign = HorizontalAlignment.Center
        ' 
        ' ChkRappiPayment
        ' 
        ChkRappiPayment.Location = New Point(379, 24)
        ChkRappiPayment.Name = "ChkRappiPayment"
        ChkRappiPayment.Size = New Size(129, 42)
        ChkRappiPayment.TabIndex = 125
        ChkRappiPayment.Text = "Cerrar Cuenta al registrarla"
        ChkRappiPayment.UseVisualStyleBackColor = True
        ' 
        ' TxbRappiStoreId
        ' 
        TxbRappiStoreId.Location = New Point(129, 46)
        TxbRappiStoreId.MaxLength = 20
        TxbRappiStoreId.Name = "TxbRappiStoreId"
        TxbRappiStoreId.Size = New Size(69, 20)
        TxbRappiStoreId.TabIndex = 125
        ' 
        ' Label34
        ' 
        Label34.AutoSize = True
        Label34.Location = New Point(126, 30)
        Label34.Name = "Label34"
        Label34.Size = New Size(103, 13)
        Label34.TabIndex = 126
        Label34.Text = "Tienda / StoreId"
        ' 
        ' BtnPdv_Ord
        ' 
        BtnPdv_Ord.Location = New Point(28, 110)
        BtnPdv_Ord.Name = "BtnPdv_Ord"
        BtnPdv_Ord.Size = New Size(80, 35)
        BtnPdv_Ord.TabIndex = 6
        BtnPdv_Ord.Text = "Catalogos BDPdv"
        BtnPdv_Ord.UseVisualStyleBackColor = True
        ' 
        ' GroupBox2
        ' 
        GroupBox2.Controls.Add(ChkWebOrdersDemo)
        GroupBox2.Controls.Add(Label15)
        GroupBox2.Controls.Add(TxbVta)
        GroupBox2.Controls.Add(ChkPaypal)
        GroupBox2.Controls.Add(label3)
        GroupBox2.Controls.Add(Label18)
        GroupBox2.Controls.Add(TxbPrefNomCta)
        GroupBox2.Controls.Add(TxbAbr)
        GroupBox2.Controls.Add(Label4)
        GroupBox2.Controls.Add(TxbCaj)
        GroupBox2.Controls.Add(Label2)
        GroupBox2.Controls.Add(TxbPos)
        GroupBox2.Controls.Add(Label16)
        GroupBox2.Location = New Point(28, 15)
        GroupBox2.Name = "GroupBox2"
        GroupBox2.Size = New Size(520, 92)
        GroupBox2.TabIndex = 2
        GroupBox2.TabStop = False
        GroupBox2.Text = "Punto de Venta Ordenes Web Cfg"
        ' 
        ' ChkWebOrdersDemo
        ' 
        ChkWebOrdersDemo.AutoSize = True
        ChkWebOrdersDemo.Location = New Point(19, 61)
        ChkWebOrdersDemo.Name = "ChkWebOrdersDemo"
        ChkWebOrdersDemo.Size = New Size(116, 17)
        ChkWebOrdersDemo.TabIndex = 125
        ChkWebOrdersDemo.Text = "Ordenes en Demo"
        ChkWebOrdersDemo.UseVisualStyleBackColor = True
        ' 
        ' Label15
        ' 
        Label15.AutoSize = True
        Label15.Location = New Point(418, 14)
        Label15.Name = "Label15"
        Label15.Size = New Size(91, 26)
        Label15.TabIndex = 123
        Label15.Text = "Tipo de venta " & vbCrLf & "(Comandas)"
        ' 
        ' TxbVta
        ' 
        TxbVta.Location = New Point(421, 45)
        TxbVta.MaxLength = 4
        TxbVta.Name = "TxbVta"
        TxbVta.Size = New Size(14, 20)
        TxbVta.TabIndex = 4
        TxbVta.TextAlign = HorizontalAlignment.Center
        ' 
        ' ChkPaypal
        ' 
        ChkPaypal.AutoSize = True
        ChkPaypal.Location = New Point(213, 61)
        ChkPaypal.Name = "ChkPaypal"
        ChkPaypal.Size = New Size(146, 17)
        ChkPaypal.TabIndex = 5
        ChkPaypal.Text = "Folio Paypal en Memo"
        ChkPaypal.UseVisualStyleBackColor = True
        ' 
        ' label3
        ' 
        label3.AutoSize = True
        label3.Location = New Point(16, 19)
        label3.Name = "label3"
        label3.Size = New Size(43, 13)
        label3.TabIndex = 108
        label3.Text = "Mesero"
        ' 
        ' Label18
        ' 
        Label18.AutoSize = True
        Label18.Location = New Point(71, 19)
        Label18.Name = "Label18"
        Label18.Size = New Size(43, 13)
        Label18.TabIndex = 109
        Label18.Text = "Cajero"
        ' 
        ' TxbPrefNomCta
        ' 
        TxbPrefNomCta.Location = New Point(213, 35)
        TxbPrefNomCta.MaxLength = 50
        TxbPrefNomCta.Name = "TxbPrefNomCta"
        TxbPrefNomCta.Size = New Size(178, 20)
        TxbPrefNomCta.TabIndex = 3
        ' 
        ' TxbAbr
        ' 
        TxbAbr.Location = New Point(19, 35)
        TxbAbr.MaxLength = 4
        TxbAbr.Name = "TxbAbr"
        TxbAbr.Size = New Size(30, 20)
        TxbAbr.TabIndex = 0
        TxbAbr.TextAlign = HorizontalAlignment.Center
        ' 
        ' Label4
        ' 
        Label4.AutoSize = True
        Label4.Location = New Point(210, 19)
        Label4.Name = "Label4"
        Label4.Size = New Size(169, 13)
        Label4.TabIndex = 120
        Label4.Text = "Prefijo en nombre de cuenta"
        ' 
        ' TxbCaj
        ' 
        TxbCaj.Location = New Point(74, 35)
        TxbCaj.MaxLength = 4
        TxbCaj.Name = "TxbCaj"
        TxbCaj.Size = New Size(30, 20)
        TxbCaj.TabIndex = 1
        TxbCaj.TextAlign = HorizontalAlignment.Center
        ' 
        ' Label2
        ' 
        Label2.AutoSize = True
        Label2.Location = New Point(126, 19)
        Label2.Name = "Label2"
        Label2.Size = New Size(55, 13)
        Label2.TabIndex = 114
        Label2.Text = "Terminal"
        ' 
        ' TxbPos
        ' 
        TxbPos.Location = New Point(129, 35)
        TxbPos.MaxLength = 4
        TxbPos.Name = "TxbPos"
        TxbPos.Size = New Size(30, 20)
        TxbPos.TabIndex = 2
        TxbPos.TextAlign = HorizontalAlignment.Center
        ' 
        ' Label16
        ' 
        Label16.AutoSize = True
        Label16.Location = New Point(441, 45)
        Label16.Name = "Label16"
        Label16.Size = New Size(61, 39)
        Label16.TabIndex = 124
        Label16.Text = "1 Comedor" & vbCrLf & "2 Tablet" & vbCrLf & "3 Web"
        ' 
        ' TabPage9
        ' 
        TabPage9.Controls.Add(GroupBox10)
        TabPage9.Location = New Point(4, 22)
        TabPage9.Name = "TabPage9"
        TabPage9.Size = New Size(577, 276)
        TabPage9.TabIndex = 8
        TabPage9.Text = "Facturacion RFC"
        TabPage9.UseVisualStyleBackColor = True
        ' 
        ' GroupBox10
        ' 
        GroupBox10.Controls.Add(ChkRfcErrorMsg)
        GroupBox10.Controls.Add(Button4)
        GroupBox10.Controls.Add(Label43)
        GroupBox10.Controls.Add(CboCfdiVer)
        GroupBox10.Controls.Add(Label42)
        GroupBox10.Controls.Add(TxbRfcImp)
        GroupBox10.Location = New Point(76, 25)
        GroupBox10.Name = "GroupBox10"
        GroupBox10.Size = New Size(436, 117)
        GroupBox10.TabIndex = 122
        GroupBox10.TabStop = False
        GroupBox10.Text = "Facturacion RFC"
        ' 
        ' Button4
        ' 
        Button4.Location = New Point(19, 77)
        Button4.Name = "Button4"
        Button4.Size = New Size(75, 23)
        Button4.TabIndex = 132
        Button4.Text = "Datos RFC"
        Button4.UseVisualStyleBackColor = True
        ' 
        ' Label43
        ' 
        Label43.AutoSize = True
        Label43.Location = New Point(326, 24)
        Label43.Name = "Label43"
        Label43.Size = New Size(79, 13)
        Label43.TabIndex = 131
        Label43.Text = "Version CFDI"
        ' 
        ' CboCfdiVer
        ' 
        CboCfdiVer.DropDownStyle = ComboBoxStyle.DropDownList
        CboCfdiVer.FormattingEnabled = True
        CboCfdiVer.Location = New Point(329, 39)
        CboCfdiVer.Name = "CboCfdiVer"
        CboCfdiVer.Size = New Size(54, 21)
        CboCfdiVer.TabIndex = 130
        ' 
        ' Label42
        ' 
        Label42.AutoSize = True
        Label42.Location = New Point(16, 24)
        Label42.Name = "Label42"
        Label42.Size = New Size(163, 13)
        Label42.TabIndex = 128
        Label42.Text = "Impresor p/gen de facturas"
        ' 
        ' TxbRfcImp
        ' 
        TxbRfcImp.Location = New Point(19, 40)
        TxbRfcImp.MaxLength = 50
        TxbRfcImp.Name = "TxbRfcImp"
        TxbRfcImp.Size = New Size(279, 20)
        TxbRfcImp.TabIndex = 129
        ' 
        ' TabPage3
        ' 
        TabPage3.Controls.Add(TxbUserId)
        TabPage3.Controls.Add(ChkUsuario_Rec)
        TabPage3.Controls.Add(BtnApp_Cer)
        TabPage3.Controls.Add(GroupBox4)
        TabPage3.Controls.Add(BtnTomcatCer)
        TabPage3.Controls.Add(BtnBDAppCer)
        TabPage3.Controls.Add(BtnPdv_Cer)
        TabPage3.Controls.Add(GroupBox3)
        TabPage3.Location = New Point(4, 22)
        TabPage3.Name = "TabPage3"
        TabPage3.Size = New Size(577, 276)
        TabPage3.TabIndex = 2
        TabPage3.Text = "Certificados/Recompensas"
        TabPage3.UseVisualStyleBackColor = True
        ' 
        ' TxbUserId
        ' 
        TxbUserId.BorderStyle = BorderStyle.FixedSingle
        TxbUserId.Font = New Font("Consolas", 6.75F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        TxbUserId.Location = New Point(305, 258)
        TxbUserId.MaxLength = 3
        TxbUserId.Name = "TxbUserId"
        TxbUserId.Size = New Size(22, 18)
        TxbUserId.TabIndex = 110
        TxbUserId.TextAlign = HorizontalAlignment.Right
        TxbUserId.WordWrap = False
        ' 
        ' ChkUsuario_Rec
        ' 
        ChkUsuario_Rec.AutoSize = True
        ChkUsuario_Rec.FlatStyle = FlatStyle.Flat
        ChkUsuario_Rec.Font = New Font("Consolas", 6.75F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        ChkUsuario_Rec.Location = New Point(233, 261)
        ChkUsuario_Rec.Name = "ChkUsuario_Rec"
        ChkUsuario_Rec.Size = New Size(56, 14)
        ChkUsuario_Rec.TabIndex = 220
        ChkUsuario_Rec.Text = "Usuario"
        ChkUsuario_Rec.UseVisualStyleBackColor = True
        ' 
        ' BtnApp_Cer
        ' 
        BtnApp_Cer.Location = New Point(93, 226)
        BtnApp_Cer.Name = "BtnApp_Cer"
        BtnApp_Cer.Size = New Size(59, 36)
        BtnApp_Cer.TabIndex = 219
        BtnApp_Cer.Text = "BDApp"
        BtnApp_Cer.UseVisualStyleBackColor = True
        ' 
        ' GroupBox4
        ' 
        GroupBox4.Controls.Add(GroupBox6)
        GroupBox4.Controls.Add(GroupBox5)
        GroupBox4.Location = New Point(16, 123)
        GroupBox4.Name = "GroupBox4"
        GroupBox4.Size = New Size(548, 94)
        GroupBox4.TabIndex = 218
        GroupBox4.TabStop = False
        GroupBox4.Text = "Recompensas Cfg"
        ' 
        ' GroupBox6
        ' 
        GroupBox6.Controls.Add(TxbRwFolio)
        GroupBox6.Controls.Add(Label14)
        GroupBox6.Controls.Add(TxbRwCashier)
        GroupBox6.Controls.Add(Label13)
        GroupBox6.Controls.Add(Label11)
        GroupBox6.Controls.Add(TxbRwNote)
        GroupBox6.Controls.Add(TxbRwStore)
        GroupBox6.Controls.Add(Label12)
        GroupBox6.Location = New Point(253, 13)
        GroupBox6.Name = "GroupBox6"
        GroupBox6.Size = New Size(272, 71)
        GroupBox6.TabIndex = 1
        GroupBox6.TabStop = False
        GroupBox6.Text = "Alta Movimientos"
        ' 
        ' TxbRwFolio
        ' 
        TxbRwFolio.Location = New Point(208, 38)
        TxbRwFolio.MaxLength = 8
        TxbRwFolio.Name = "TxbRwFolio"
        TxbRwFolio.Size = New Size(57, 20)
        TxbRwFolio.TabIndex = 3
        TxbRwFolio.TextAlign = HorizontalAlignment.Center
        ' 
        ' Label14
        ' 
        Label14.AutoSize = True
        Label14.Location = New Point(205, 22)
        Label14.Name = "Label14"
        Label14.Size = New Size(37, 13)
        Label14.TabIndex = 117
        Label14.Text = "Folio"
        ' 
        ' TxbRwCashier
        ' 
        TxbRwCashier.Location = New Point(80, 38)
        TxbRwCashier.MaxLength = 4
        TxbRwCashier.Name = "TxbRwCashier"
        TxbRwCashier.Size = New Size(30, 20)
        TxbRwCashier.TabIndex = 1
        TxbRwCashier.TextAlign = HorizontalAlignment.Center
        ' 
        ' Label13
        ' 
        Label13.AutoSize = True
        Label13.Location = New Point(77, 22)
        Label13.Name = "Label13"
        Label13.Size = New Size(43, 13)
        Label13.TabIndex = 115
        Label13.Text = "Cajero"
        ' 
        ' Label11
        ' 
        Label11.AutoSize = True
        Label11.Location = New Point(13, 22)
        Label11.Name = "Label11"
        Label11.Size = New Size(55, 13)
        Label11.TabIndex = 112
        Label11.Text = "Sucursal"
        ' 
        ' TxbRwNote
        ' 
        TxbRwNote.Location = New Point(136, 38)
        TxbRwNote.MaxLength = 6
        TxbRwNote.Name = "TxbRwNote"
        TxbRwNote.Size = New Size(52, 20)
        TxbRwNote.TabIndex = 2
        TxbRwNote.TextAlign = HorizontalAlignment.Center
        ' 
        ' TxbRwStore
        ' 
        TxbRwStore.Location = New Point(16, 38)
        TxbRwStore.MaxLength = 3
        TxbRwStore.Name = "TxbRwStore"
        TxbRwStore.Size = New Size(30, 20)
        TxbRwStore.TabIndex = 0
        TxbRwStore.TextAlign = HorizontalAlignment.Center
        ' 
        ' Label12
        ' 
        Label12.AutoSize = True
        Label12.Location = New Point(133, 22)
        Label12.Name = "Label12"
        Label12.Size = New Size(43, 13)
        Label12.TabIndex = 113
        Label12.Text = "Cuenta"
        ' 
        ' GroupBox5
        ' 
        GroupBox5.Controls.Add(Label9)
        GroupBox5.Controls.Add(TxbRwCat)
        GroupBox5.Controls.Add(Label10)
        GroupBox5.Controls.Add(TxbRwGroup)
        GroupBox5.Location = New Point(93, 13)
        GroupBox5.Name = "GroupBox5"
        GroupBox5.Size = New Size(102, 71)
        GroupBox5.TabIndex = 0
        GroupBox5.TabStop = False
        GroupBox5.Text = "Alta Clientes"
        ' 
        ' Label9
        ' 
        Label9.AutoSize = True
        Label9.Location = New Point(10, 22)
        Label9.Name = "Label9"
        Label9.Size = New Size(37, 13)
        Label9.TabIndex = 108
        Label9.Text = "Grupo"
        ' 
        ' TxbRwCat
        ' 
        TxbRwCat.Location = New Point(60, 38)
        TxbRwCat.MaxLength = 3
        TxbRwCat.Name = "TxbRwCat"
        TxbRwCat.Size = New Size(30, 20)
        TxbRwCat.TabIndex = 1
        TxbRwCat.TextAlign = HorizontalAlignment.Center
        ' 
        ' Label10
        ' 
        Label10.AutoSize = True
        Label10.Location = New Point(57, 22)
        Label10.Name = "Label10"
        Label10.Size = New Size(31, 13)
        Label10.TabIndex = 109
        Label10.Text = "Cat."
        ' 
        ' TxbRwGroup
        ' 
        TxbRwGroup.Location = New Point(13, 38)
        TxbRwGroup.MaxLength = 3
        TxbRwGroup.Name = "TxbRwGroup"
        TxbRwGroup.Size = New Size(30, 20)
        TxbRwGroup.TabIndex = 0
        TxbRwGroup.TextAlign = HorizontalAlignment.Center
        ' 
        ' BtnTomcatCer
        ' 
        BtnTomcatCer.Location = New Point(231, 226)
        BtnTomcatCer.Name = "BtnTomcatCer"
        BtnTomcatCer.Size = New Size(97, 36)
        BtnTomcatCer.TabIndex = 6
        BtnTomcatCer.Text = "Verificar Servicio FRC"
        BtnTomcatCer.UseVisualStyleBackColor = True
        ' 
        ' BtnBDAppCer
        ' 
        BtnBDAppCer.Location = New Point(159, 226)
        BtnBDAppCer.Name = "BtnBDAppCer"
        BtnBDAppCer.Size = New Size(65, 36)
        BtnBDAppCer.TabIndex = 5
        BtnBDAppCer.Text = "Verifica BDApp"
        BtnBDAppCer.UseVisualStyleBackColor = True
        ' 
        ' BtnPdv_Cer
        ' 
        BtnPdv_Cer.Location = New Point(16, 226)
        BtnPdv_Cer.Name = "BtnPdv_Cer"
        BtnPdv_Cer.Size = New Size(59, 36)
        BtnPdv_Cer.TabIndex = 4
        BtnPdv_Cer.Text = "BDPdv"
        BtnPdv_Cer.UseVisualStyleBackColor = True
        ' 
        ' GroupBox3
        ' 
        GroupBox3.Controls.Add(GroupBox9)
        GroupBox3.Controls.Add(Label6)
        GroupBox3.Controls.Add(Label7)
        GroupBox3.Controls.Add(TxbGCName)
        GroupBox3.Controls.Add(TxbGCGroup)
        GroupBox3.Controls.Add(Label8)
        GroupBox3.Controls.Add(TxbGCStore)
        GroupBox3.Location = New Point(16, 12)
        GroupBox3.Name = "GroupBox3"
        GroupBox3.Size = New Size(548, 105)
        GroupBox3.TabIndex = 3
        GroupBox3.TabStop = False
        GroupBox3.Text = "Certificados Cfg"
        ' 
        ' GroupBox9
        ' 
        GroupBox9.Controls.Add(TxbGCCertPlu)
        GroupBox9.Controls.Add(Label26)
        GroupBox9.Controls.Add(ChkGCFolPayPal)
        GroupBox9.Controls.Add(TxbGCPayPlu)
        GroupBox9.Controls.Add(Label25)
        GroupBox9.Controls.Add(TxbGCCashier)
        GroupBox9.Controls.Add(TxbGCPref)
        GroupBox9.Controls.Add(Label22)
        GroupBox9.Controls.Add(Label24)
        GroupBox9.Controls.Add(ChkGCPOST)
        GroupBox9.Controls.Add(Label23)
        GroupBox9.Controls.Add(TxbGCPos)
        GroupBox9.Location = New Point(283, 7)
        GroupBox9.Name = "GroupBox9"
        GroupBox9.Size = New Size(259, 93)
        GroupBox9.TabIndex = 3
        GroupBox9.TabStop = False
        GroupBox9.Text = "Cuenta Mov Certificados"
        ' 
        ' TxbGCCertPlu
        ' 
        TxbGCCertPlu.Location = New Point(15, 67)
        TxbGCCertPlu.MaxLength = 5
        TxbGCCertPlu.Name = "TxbGCCertPlu"
        TxbGCCertPlu.Size = New Size(40, 20)
        TxbGCCertPlu.TabIndex = 2
        TxbGCCertPlu.TextAlign = HorizontalAlignment.Center
        ' 
        ' Label26
        ' 
        Label26.AutoSize = True
        Label26.Location = New Point(12, 51)
        Label26.Name = "Label26"
        Label26.Size = New Size(55, 13)
        Label26.TabIndex = 132
        Label26.Text = "PLU Cert"
        ' 
        ' ChkGCFolPayPal
        ' 
        ChkGCFolPayPal.AutoSize = True
        ChkGCFolPayPal.Location = New Point(14, 33)
        ChkGCFolPayPal.Name = "ChkGCFolPayPal"
        ChkGCFolPayPal.Size = New Size(116, 17)
        ChkGCFolPayPal.TabIndex = 1
        ChkGCFolPayPal.Text = "Fol Paypal Memo"
        ChkGCFolPayPal.TextAlign = ContentAlignment.MiddleCenter
        ChkGCFolPayPal.UseVisualStyleBackColor = True
        ' 
        ' TxbGCPayPlu
        ' 
        TxbGCPayPlu.Location = New Point(87, 67)
        TxbGCPayPlu.MaxLength = 5
        TxbGCPayPlu.Name = "TxbGCPayPlu"
        TxbGCPayPlu.Size = New Size(40, 20)
        TxbGCPayPlu.TabIndex = 3
        TxbGCPayPlu.TextAlign = HorizontalAlignment.Center
        ' 
        ' Label25
        ' 
        Label25.AutoSize = True
        Label25.Location = New Point(154, 15)
        Label25.Name = "Label25"
        Label25.Size = New Size(73, 13)
        Label25.TabIndex = 129
        Label25.Text = "Prefijo Cta"
        ' 
        ' TxbGCCashier
        ' 
        TxbGCCashier.Location = New Point(212, 67)
        TxbGCCashier.MaxLength = 4
        TxbGCCashier.Name = "TxbGCCashier"
        TxbGCCashier.Size = New Size(30, 20)
        TxbGCCashier.TabIndex = 6
        TxbGCCashier.TextAlign = HorizontalAlignment.Center
        ' 
        ' TxbGCPref
        ' 
        TxbGCPref.Location = New Point(157, 31)
        TxbGCPref.MaxLength = 6
        TxbGCPref.Name = "TxbGCPref"
        TxbGCPref.Size = New Size(43, 20)
        TxbGCPref.TabIndex = 4
        TxbGCPref.TextAlign = HorizontalAlignment.Right
        ' 
        ' Label22
        ' 
        Label22.AutoSize = True
        Label22.Location = New Point(209, 51)
        Label22.Name = "Label22"
        Label22.Size = New Size(43, 13)
        Label22.TabIndex = 122
        Label22.Text = "Cajero"
        ' 
        ' Label24
        ' 
        Label24.AutoSize = True
        Label24.Location = New Point(154, 51)
        Label24.Name = "Label24"
        Label24.Size = New Size(55, 13)
        Label24.TabIndex = 126
        Label24.Text = "Terminal"
        ' 
        ' ChkGCPOST
        ' 
        ChkGCPOST.AutoSize = True
        ChkGCPOST.Location = New Point(14, 17)
        ChkGCPOST.Name = "ChkGCPOST"
        ChkGCPOST.Size = New Size(98, 17)
        ChkGCPOST.TabIndex = 0
        ChkGCPOST.Text = "Crear cuenta"
        ChkGCPOST.UseVisualStyleBackColor = True
        ' 
        ' Label23
        ' 
        Label23.AutoSize = True
        Label23.Location = New Point(84, 51)
        Label23.Name = "Label23"
        Label23.Size = New Size(61, 13)
        Label23.TabIndex = 127
        Label23.Text = "PLU Cobro"
        ' 
        ' TxbGCPos
        ' 
        TxbGCPos.Location = New Point(158, 67)
        TxbGCPos.MaxLength = 4
        TxbGCPos.Name = "TxbGCPos"
        TxbGCPos.Size = New Size(30, 20)
        TxbGCPos.TabIndex = 5
        TxbGCPos.TextAlign = HorizontalAlignment.Center
        ' 
        ' Label6
        ' 
        Label6.AutoSize = True
        Label6.Location = New Point(162, 19)
        Label6.Name = "Label6"
        Label6.Size = New Size(37, 13)
        Label6.TabIndex = 108
        Label6.Text = "Grupo"
        ' 
        ' Label7
        ' 
        Label7.AutoSize = True
        Label7.Location = New Point(209, 19)
        Label7.Name = "Label7"
        Label7.Size = New Size(55, 13)
        Label7.TabIndex = 109
        Label7.Text = "Sucursal"
        ' 
        ' TxbGCName
        ' 
        TxbGCName.Location = New Point(19, 35)
        TxbGCName.MaxLength = 50
        TxbGCName.Name = "TxbGCName"
        TxbGCName.Size = New Size(133, 20)
        TxbGCName.TabIndex = 0
        ' 
        ' TxbGCGroup
        ' 
        TxbGCGroup.Location = New Point(165, 35)
        TxbGCGroup.MaxLength = 3
        TxbGCGroup.Name = "TxbGCGroup"
        TxbGCGroup.Size = New Size(30, 20)
        TxbGCGroup.TabIndex = 1
        TxbGCGroup.TextAlign = HorizontalAlignment.Center
        ' 
        ' Label8
        ' 
        Label8.AutoSize = True
        Label8.Location = New Point(16, 19)
        Label8.Name = "Label8"
        Label8.Size = New Size(43, 13)
        Label8.TabIndex = 120
        Label8.Text = "Nombre"
        ' 
        ' TxbGCStore
        ' 
        TxbGCStore.Location = New Point(212, 35)
        TxbGCStore.MaxLength = 3
        TxbGCStore.Name = "TxbGCStore"
        TxbGCStore.Size = New Size(30, 20)
        TxbGCStore.TabIndex = 2
        TxbGCStore.TextAlign = HorizontalAlignment.Center
        ' 
        ' TabPage7
        ' 
        TabPage7.Controls.Add(BtnModSuc)
        TabPage7.Controls.Add(BtnDelSuc)
        TabPage7.Controls.Add(BtnAddSuc)
        TabPage7.Controls.Add(DGVSucursales)
        TabPage7.Location = New Point(4, 22)
        TabPage7.Name = "TabPage7"
        TabPage7.Size = New Size(577, 276)
        TabPage7.TabIndex = 6
        TabPage7.Text = "Sucursales"
        TabPage7.UseVisualStyleBackColor = True
        ' 
        ' BtnModSuc
        ' 
        BtnModSuc.Location = New Point(486, 209)
        BtnModSuc.Name = "BtnModSuc"
        BtnModSuc.Size = New Size(75, 23)
        BtnModSuc.TabIndex = 5
        BtnModSuc.Text = "Grabar"
        BtnModSuc.UseVisualStyleBackColor = True
        ' 
        ' BtnDelSuc
        ' 
        BtnDelSuc.Location = New Point(405, 209)
        BtnDelSuc.Name = "BtnDelSuc"
        BtnDelSuc.Size = New Size(75, 23)
        BtnDelSuc.TabIndex = 6
        BtnDelSuc.Text = "Borrar"
        BtnDelSuc.UseVisualStyleBackColor = True
        ' 
        ' BtnAddSuc
        ' 
        BtnAddSuc.Location = New Point(324, 209)
        BtnAddSuc.Name = "BtnAddSuc"
        BtnAddSuc.Size = New Size(75, 23)
        BtnAddSuc.TabIndex = 3
        BtnAddSuc.Text = "Añadir"
        BtnAddSuc.UseVisualStyleBackColor = True
        ' 
        ' DGVSucursales
        ' 
        DGVSucursales.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DGVSucursales.Location = New Point(16, 13)
        DGVSucursales.Name = "DGVSucursales"
        DGVSucursales.Size = New Size(545, 190)
        DGVSucursales.TabIndex = 4
        ' 
        ' TabPage8
        ' 
        TabPage8.Controls.Add(GroupBox11)
        TabPage8.Location = New Point(4, 22)
        TabPage8.Name = "TabPage8"
        TabPage8.Size = New Size(577, 276)
        TabPage8.TabIndex = 7
        TabPage8.Text = "Reportes a Mostrar"
        TabPage8.UseVisualStyleBackColor = True
        ' 
        ' GroupBox11
        ' 
        GroupBox11.Controls.Add(DgvReports)
        GroupBox11.Location = New Point(3, 3)
        GroupBox11.Name = "GroupBox11"
        GroupBox11.Size = New Size(545, 256)
        GroupBox11.TabIndex = 135
        GroupBox11.TabStop = False
        GroupBox11.Text = "Listado Reportes"
        ' 
        ' DgvReports
        ' 
        DgvReports.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
        DgvReports.Location = New Point(172, 19)
        DgvReports.Name = "DgvReports"
        DgvReports.Size = New Size(245, 221)
        DgvReports.TabIndex = 133
        ' 
        ' TabPage5
        ' 
        TabPage5.Controls.Add(gpbVtasSuc)
        TabPage5.Controls.Add(gpbCloud)
        TabPage5.Controls.Add(gpbReports)
        TabPage5.Location = New Point(4, 22)
        TabPage5.Name = "TabPage5"
        TabPage5.Size = New Size(577, 276)
        TabPage5.TabIndex = 4
        TabPage5.Text = "Reportes"
        TabPage5.UseVisualStyleBackColor = True
        ' 
        ' gpbVtasSuc
        ' 
        gpbVtasSuc.Controls.Add(Button3)
        gpbVtasSuc.Controls.Add(TxbTask)
        gpbVtasSuc.Controls.Add(Label30)
        gpbVtasSuc.Controls.Add(Label29)
        gpbVtasSuc.Controls.Add(BtnCrear)
        gpbVtasSuc.Controls.Add(NUpDw)
        gpbVtasSuc.Location = New Point(10, 179)
        gpbVtasSuc.Name = "gpbVtasSuc"
        gpbVtasSuc.Size = New Size(557, 88)
        gpbVtasSuc.TabIndex = 130
        gpbVtasSuc.TabStop = False
        gpbVtasSuc.Text = "Venta x Sucursal"
        ' 
        ' Button3
        ' 
        Button3.Location = New Point(90, 42)
        Button3.Name = "Button3"
        Button3.Size = New Size(67, 22)
        Button3.TabIndex = 26
        Button3.Text = "Task Mgr"
        Button3.UseVisualStyleBackColor = True
        ' 
        ' TxbTask
        ' 
        TxbTask.Location = New Point(198, 19)
        TxbTask.Multiline = True
        TxbTask.Name = "TxbTask"
        TxbTask.ReadOnly = True
        TxbTask.Size = New Size(341, 59)
        TxbTask.TabIndex = 22
        ' 
        ' Label30
        ' 
        Label30.AutoSize = True
        Label30.Location = New Point(6, 20)
        Label30.Name = "Label30"
        Label30.Size = New Size(85, 13)
        Label30.TabIndex = 25
        Label30.Text = "Calcular cada"
        ' 
        ' Label29
        ' 
        Label29.AutoSize = True
        Label29.Location = New Point(143, 20)
        Label29.Name = "Label29"
        Label29.Size = New Size(49, 13)
        Label29.TabIndex = 24
        Label29.Text = "Minutos"
        ' 
        ' BtnCrear
        ' 
        BtnCrear.Location = New Point(9, 36)
        BtnCrear.Name = "BtnCrear"
        BtnCrear.Size = New Size(75, 42)
        BtnCrear.TabIndex = 10
        BtnCrear.Text = "Crear Tarea"
        BtnCrear.UseVisualStyleBackColor = True
        ' 
        ' NUpDw
        ' 
        NUpDw.Location = New Point(97, 18)
        NUpDw.Maximum = New Decimal(New Integer() {180, 0, 0, 0})
        NUpDw.Name = "NUpDw"
        NUpDw.Size = New Size(40, 20)
        NUpDw.TabIndex = 23
        NUpDw.TextAlign = HorizontalAlignment.Right
        ' 
        ' gpbCloud
        ' 
        gpbCloud.Controls.Add(ChkDailyStats)
        gpbCloud.Controls.Add(ChkUploadRepsFiles)
        gpbCloud.Controls.Add(ChkPdfGen)
        gpbCloud.Controls.Add(Label33)
        gpbCloud.Controls.Add(TxbBDSvc)
        gpbCloud.Controls.Add(ChkCloudReportServer)
        gpbCloud.Location = New Point(10, 104)
        gpbCloud.Name = "gpbCloud"
        gpbCloud.Size = New Size(557, 69)
        gpbCloud.TabIndex = 135
        gpbCloud.TabStop = False
        gpbCloud.Text = "Servidor Reportes Nube"
        ' 
        ' ChkDailyStats
        ' 
        ChkDailyStats.AutoSize = True
        ChkDailyStats.Location = New Point(422, 46)
        ChkDailyStats.Name = "ChkDailyStats"
        ChkDailyStats.Size = New Size(134, 17)
        ChkDailyStats.TabIndex = 135
        ChkDailyStats.Text = "Graba Stat Diario."
        ChkDailyStats.UseVisualStyleBackColor = True
        ' 
        ' ChkUploadRepsFiles
        ' 
        ChkUploadRepsFiles.AutoSize = True
        ChkUploadRepsFiles.Location = New Point(231, 46)
        ChkUploadRepsFiles.Name = "ChkUploadRepsFiles"
        ChkUploadRepsFiles.Size = New Size(188, 17)
        ChkUploadRepsFiles.TabIndex = 134
        ChkUploadRepsFiles.Text = "Grabar Archivos JSON/Error."
        ChkUploadRepsFiles.UseVisualStyleBackColor = True
        ' 
        ' ChkPdfGen
        ' 
        ChkPdfGen.AutoSize = True
        ChkPdfGen.Location = New Point(6, 46)
        ChkPdfGen.Name = "ChkPdfGen"
        ChkPdfGen.Size = New Size(224, 17)
        ChkPdfGen.TabIndex = 133
        ChkPdfGen.Text = "Genera PDFs al recibir los datos."
        ChkPdfGen.UseVisualStyleBackColor = True
        ' 
        ' Label33
        ' 
        Label33.AutoSize = True
        Label33.Location = New Point(179, 23)
        Label33.Name = "Label33"
        Label33.Size = New Size(37, 13)
        Label33.TabIndex = 130
        Label33.Text = "BDSvc"
        ' 
        ' TxbBDSvc
        ' 
        TxbBDSvc.Location = New Point(219, 20)
        TxbBDSvc.MaxLength = 50
        TxbBDSvc.Name = "TxbBDSvc"
        TxbBDSvc.Size = New Size(326, 20)
        TxbBDSvc.TabIndex = 132
        ' 
        ' ChkCloudReportServer
        ' 
        ChkCloudReportServer.AutoSize = True
        ChkCloudReportServer.Location = New Point(6, 22)
        ChkCloudReportServer.Name = "ChkCloudReportServer"
        ChkCloudReportServer.Size = New Size(152, 17)
        ChkCloudReportServer.TabIndex = 131
        ChkCloudReportServer.Text = "Servidor de Reportes."
        ChkCloudReportServer.UseVisualStyleBackColor = True
        ' 
        ' gpbReports
        ' 
        gpbReports.Controls.Add(ChkReportsSucBDPdv)
        gpbReports.Controls.Add(ChkPDFReports)
        gpbReports.Controls.Add(Label28)
        gpbReports.Controls.Add(TxbRepImp)
        gpbReports.Controls.Add(Label27)
        gpbReports.Controls.Add(TxbRepNomFiscal)
        gpbReports.Controls.Add(LblId)
        gpbReports.Location = New Point(10, 3)
        gpbReports.Name = "gpbReports"
        gpbReports.Size = New Size(557, 95)
        gpbReports.TabIndex = 5
        gpbReports.TabStop = False
        gpbReports.Text = "Sucursales  Reportes"
        ' 
        ' ChkReportsSucBDPdv
        ' 
        ChkReportsSucBDPdv.AutoSize = True
        ChkReportsSucBDPdv.Location = New Point(231, 70)
        ChkReportsSucBDPdv.Name = "ChkReportsSucBDPdv"
        ChkReportsSucBDPdv.Size = New Size(296, 17)
        ChkReportsSucBDPdv.TabIndex = 129
        ChkReportsSucBDPdv.Text = "Usa sucursales en BDPdv (usa conexiones SQL)."
        ChkReportsSucBDPdv.UseVisualStyleBackColor = True
        ' 
        ' ChkPDFReports
        ' 
        ChkPDFReports.AutoSize = True
        ChkPDFReports.Location = New Point(6, 70)
        ChkPDFReports.Name = "ChkPDFReports"
        ChkPDFReports.Size = New Size(164, 17)
        ChkPDFReports.TabIndex = 128
        ChkPDFReports.Text = "Genera PDF en reportes."
        ChkPDFReports.UseVisualStyleBackColor = True
        ' 
        ' Label28
        ' 
        Label28.AutoSize = True
        Label28.Location = New Point(3, 47)
        Label28.Name = "Label28"
        Label28.Size = New Size(133, 13)
        Label28.TabIndex = 126
        Label28.Text = "Impresor p/gen de rep"
        ' 
        ' TxbRepImp
        ' 
        TxbRepImp.Location = New Point(160, 44)
        TxbRepImp.MaxLength = 50
        TxbRepImp.Name = "TxbRepImp"
        TxbRepImp.Size = New Size(385, 20)
        TxbRepImp.TabIndex = 127
        ' 
        ' Label27
        ' 
        Label27.AutoSize = True
        Label27.Location = New Point(3, 24)
        Label27.Name = "Label27"
        Label27.Size = New Size(151, 13)
        Label27.TabIndex = 125
        Label27.Text = "Razon Social en Reportes"
        ' 
        ' TxbRepNomFiscal
        ' 
        TxbRepNomFiscal.Location = New Point(160, 21)
        TxbRepNomFiscal.MaxLength = 50
        TxbRepNomFiscal.Name = "TxbRepNomFiscal"
        TxbRepNomFiscal.Size = New Size(385, 20)
        TxbRepNomFiscal.TabIndex = 125
        ' 
        ' LblId
        ' 
        LblId.Location = New Point(6, 200)
        LblId.Name = "LblId"
        LblId.Size = New Size(26, 13)
        LblId.TabIndex = 4
        LblId.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' TabPage1
        ' 
        TabPage1.Controls.Add(GroupBox8)
        TabPage1.Controls.Add(GroupBox1)
        TabPage1.Location = New Point(4, 22)
        TabPage1.Name = "TabPage1"
        TabPage1.Padding = New Padding(3)
        TabPage1.Size = New Size(577, 276)
        TabPage1.TabIndex = 0
        TabPage1.Text = "Servidor SQL"
        TabPage1.UseVisualStyleBackColor = True
        ' 
        ' GroupBox8
        ' 
        GroupBox8.Controls.Add(Label47)
        GroupBox8.Controls.Add(TxbBDAppCer)
        GroupBox8.Controls.Add(TxbOpeLic)
        GroupBox8.Controls.Add(Label45)
        GroupBox8.Controls.Add(TxbOpeSvr)
        GroupBox8.Controls.Add(TxbAnvLic)
        GroupBox8.Controls.Add(Label31)
        GroupBox8.Controls.Add(TxbAnvSvr)
        GroupBox8.Controls.Add(ChkInstancias)
        GroupBox8.Controls.Add(Label5)
        GroupBox8.Controls.Add(TxbRfcLic)
        GroupBox8.Controls.Add(Label21)
        GroupBox8.Controls.Add(TxbRfcSvr)
        GroupBox8.Controls.Add(Label19)
        GroupBox8.Controls.Add(TxbSuc)
        GroupBox8.Controls.Add(LblOpeYear)
        GroupBox8.Controls.Add(LblRfcYear)
        GroupBox8.Controls.Add(LblAnvYear)
        GroupBox8.Controls.Add(Label46)
        GroupBox8.Controls.Add(TxbWebSvr)
        GroupBox8.Controls.Add(Label44)
        GroupBox8.Controls.Add(TxbSegSvr)
        GroupBox8.Controls.Add(Label32)
        GroupBox8.Controls.Add(TxbDelSvr)
        GroupBox8.Controls.Add(Label20)
        GroupBox8.Controls.Add(TxbVipSvr)
        GroupBox8.Controls.Add(Label17)
        GroupBox8.Controls.Add(TxbCerSvr)
        GroupBox8.Controls.Add(label1)
        GroupBox8.Controls.Add(TxbPdvSvr)
        GroupBox8.Location = New Point(24, 18)
        GroupBox8.Name = "GroupBox8"
        GroupBox8.Size = New Size(529, 190)
        GroupBox8.TabIndex = 1
        GroupBox8.TabStop = False
        GroupBox8.Text = "Instancias SQL"
        ' 
        ' Label47
        ' 
        Label47.AutoSize = True
        Label47.Location = New Point(229, 158)
        Label47.Name = "Label47"
        Label47.Size = New Size(31, 13)
        Label47.TabIndex = 219
        Label47.Text = "App:"
        ' 
        ' TxbBDAppCer
        ' 
        TxbBDAppCer.Location = New Point(265, 155)
        TxbBDAppCer.Name = "TxbBDAppCer"
        TxbBDAppCer.Size = New Size(171, 20)
        TxbBDAppCer.TabIndex = 218
        ' 
        ' TxbOpeLic
        ' 
        TxbOpeLic.Location = New Point(442, 129)
        TxbOpeLic.Name = "TxbOpeLic"
        TxbOpeLic.Size = New Size(44, 20)
        TxbOpeLic.TabIndex = 212
        TxbOpeLic.TextAlign = HorizontalAlignment.Right
        ' 
        ' Label45
        ' 
        Label45.AutoSize = True
        Label45.Location = New Point(229, 132)
        Label45.Name = "Label45"
        Label45.Size = New Size(31, 13)
        Label45.TabIndex = 213
        Label45.Text = "Ope:"
        ' 
        ' TxbOpeSvr
        ' 
        TxbOpeSvr.Location = New Point(266, 129)
        TxbOpeSvr.Name = "TxbOpeSvr"
        TxbOpeSvr.Size = New Size(170, 20)
        TxbOpeSvr.TabIndex = 211
        ' 
        ' TxbAnvLic
        ' 
        TxbAnvLic.Location = New Point(442, 77)
        TxbAnvLic.Name = "TxbAnvLic"
        TxbAnvLic.Size = New Size(44, 20)
        TxbAnvLic.TabIndex = 209
        TxbAnvLic.TextAlign = HorizontalAlignment.Right
        ' 
        ' Label31
        ' 
        Label31.AutoSize = True
        Label31.Location = New Point(229, 80)
        Label31.Name = "Label31"
        Label31.Size = New Size(31, 13)
        Label31.TabIndex = 210
        Label31.Text = "Anv:"
        ' 
        ' TxbAnvSvr
        ' 
        TxbAnvSvr.Location = New Point(266, 77)
        TxbAnvSvr.Name = "TxbAnvSvr"
        TxbAnvSvr.Size = New Size(170, 20)
        TxbAnvSvr.TabIndex = 208
        ' 
        ' ChkInstancias
        ' 
        ChkInstancias.AutoSize = True
        ChkInstancias.Location = New Point(326, 27)
        ChkInstancias.Name = "ChkInstancias"
        ChkInstancias.Size = New Size(188, 17)
        ChkInstancias.TabIndex = 202
        ChkInstancias.Text = "Forza usar instancias BDPdv"
        ChkInstancias.UseVisualStyleBackColor = True
        ' 
        ' Label5
        ' 
        Label5.AutoSize = True
        Label5.Location = New Point(439, 62)
        Label5.Name = "Label5"
        Label5.Size = New Size(55, 13)
        Label5.TabIndex = 207
        Label5.Text = "Licencia"
        ' 
        ' TxbRfcLic
        ' 
        TxbRfcLic.Location = New Point(442, 103)
        TxbRfcLic.Name = "TxbRfcLic"
        TxbRfcLic.Size = New Size(44, 20)
        TxbRfcLic.TabIndex = 204
        TxbRfcLic.TextAlign = HorizontalAlignment.Right
        ' 
        ' Label21
        ' 
        Label21.AutoSize = True
        Label21.Location = New Point(229, 106)
        Label21.Name = "Label21"
        Label21.Size = New Size(31, 13)
        Label21.TabIndex = 206
        Label21.Text = "Rfc:"
        ' 
        ' TxbRfcSvr
        ' 
        TxbRfcSvr.Location = New Point(266, 103)
        TxbRfcSvr.Name = "TxbRfcSvr"
        TxbRfcSvr.Size = New Size(170, 20)
        TxbRfcSvr.TabIndex = 203
        ' 
        ' Label19
        ' 
        Label19.AutoSize = True
        Label19.Location = New Point(223, 28)
        Label19.Name = "Label19"
        Label19.Size = New Size(61, 13)
        Label19.TabIndex = 205
        Label19.Text = "Sucursal:"
        ' 
        ' TxbSuc
        ' 
        TxbSuc.Location = New Point(290, 25)
        TxbSuc.MaxLength = 4
        TxbSuc.Name = "TxbSuc"
        TxbSuc.Size = New Size(30, 20)
        TxbSuc.TabIndex = 201
        TxbSuc.TextAlign = HorizontalAlignment.Center
        ' 
        ' LblOpeYear
        ' 
        LblOpeYear.Location = New Point(485, 132)
        LblOpeYear.Name = "LblOpeYear"
        LblOpeYear.Size = New Size(32, 13)
        LblOpeYear.TabIndex = 216
        LblOpeYear.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' LblRfcYear
        ' 
        LblRfcYear.Location = New Point(485, 106)
        LblRfcYear.Name = "LblRfcYear"
        LblRfcYear.Size = New Size(32, 13)
        LblRfcYear.TabIndex = 215
        LblRfcYear.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' LblAnvYear
        ' 
        LblAnvYear.Location = New Point(485, 80)
        LblAnvYear.Name = "LblAnvYear"
        LblAnvYear.Size = New Size(32, 13)
        LblAnvYear.TabIndex = 214
        LblAnvYear.TextAlign = ContentAlignment.MiddleLeft
        ' 
        ' Label46
        ' 
        Label46.AutoSize = True
        Label46.Location = New Point(11, 132)
        Label46.Name = "Label46"
        Label46.Size = New Size(31, 13)
        Label46.TabIndex = 200
        Label46.Text = "Web:"
        ' 
        ' TxbWebSvr
        ' 
        TxbWebSvr.Location = New Point(48, 129)
        TxbWebSvr.Name = "TxbWebSvr"
        TxbWebSvr.Size = New Size(170, 20)
        TxbWebSvr.TabIndex = 199
        ' 
        ' Label44
        ' 
        Label44.AutoSize = True
        Label44.Location = New Point(11, 158)
        Label44.Name = "Label44"
        Label44.Size = New Size(31, 13)
        Label44.TabIndex = 198
        Label44.Text = "Seg:"
        ' 
        ' TxbSegSvr
        ' 
        TxbSegSvr.Location = New Point(48, 155)
        TxbSegSvr.Name = "TxbSegSvr"
        TxbSegSvr.Size = New Size(170, 20)
        TxbSegSvr.TabIndex = 197
        ' 
        ' Label32
        ' 
        Label32.AutoSize = True
        Label32.Location = New Point(11, 106)
        Label32.Name = "Label32"
        Label32.Size = New Size(31, 13)
        Label32.TabIndex = 196
        Label32.Text = "Del:"
        ' 
        ' TxbDelSvr
        ' 
        TxbDelSvr.Location = New Point(48, 103)
        TxbDelSvr.Name = "TxbDelSvr"
        TxbDelSvr.Size = New Size(170, 20)
        TxbDelSvr.TabIndex = 195
        ' 
        ' Label20
        ' 
        Label20.AutoSize = True
        Label20.Location = New Point(11, 80)
        Label20.Name = "Label20"
        Label20.Size = New Size(31, 13)
        Label20.TabIndex = 194
        Label20.Text = "Vip:"
        ' 
        ' TxbVipSvr
        ' 
        TxbVipSvr.Location = New Point(48, 77)
        TxbVipSvr.Name = "TxbVipSvr"
        TxbVipSvr.Size = New Size(170, 20)
        TxbVipSvr.TabIndex = 191
        ' 
        ' Label17
        ' 
        Label17.AutoSize = True
        Label17.Location = New Point(11, 54)
        Label17.Name = "Label17"
        Label17.Size = New Size(31, 13)
        Label17.TabIndex = 193
        Label17.Text = "Cer:"
        ' 
        ' TxbCerSvr
        ' 
        TxbCerSvr.Location = New Point(48, 51)
        TxbCerSvr.Name = "TxbCerSvr"
        TxbCerSvr.Size = New Size(170, 20)
        TxbCerSvr.TabIndex = 190
        ' 
        ' label1
        ' 
        label1.AutoSize = True
        label1.Location = New Point(11, 28)
        label1.Name = "label1"
        label1.Size = New Size(31, 13)
        label1.TabIndex = 192
        label1.Text = "Pdv:"
        ' 
        ' TxbPdvSvr
        ' 
        TxbPdvSvr.Location = New Point(48, 25)
        TxbPdvSvr.Name = "TxbPdvSvr"
        TxbPdvSvr.Size = New Size(170, 20)
        TxbPdvSvr.TabIndex = 189
        ' 
        ' GroupBox1
        ' 
        GroupBox1.Controls.Add(Label48)
        GroupBox1.Controls.Add(BtnApp)
        GroupBox1.Controls.Add(TxbSQLTimeout)
        GroupBox1.Controls.Add(Button2)
        GroupBox1.Controls.Add(Button1)
        GroupBox1.Controls.Add(BtnCardex)
        GroupBox1.Location = New Point(24, 214)
        GroupBox1.Name = "GroupBox1"
        GroupBox1.Size = New Size(529, 56)
        GroupBox1.TabIndex = 0
        GroupBox1.TabStop = False
        GroupBox1.Text = "SQL cfg"
        ' 
        ' Label48
        ' 
        Label48.AutoSize = True
        Label48.Location = New Point(15, 24)
        Label48.Name = "Label48"
        Label48.Size = New Size(79, 13)
        Label48.TabIndex = 221
        Label48.Text = "SQL Timeout:"
        ' 
        ' BtnApp
        ' 
        BtnApp.Location = New Point(247, 10)
        BtnApp.Name = "BtnApp"
        BtnApp.Size = New Size(59, 41)
        BtnApp.TabIndex = 220
        BtnApp.Text = "BDApp"
        BtnApp.UseVisualStyleBackColor = True
        ' 
        ' TxbSQLTimeout
        ' 
        TxbSQLTimeout.Location = New Point(100, 21)
        TxbSQLTimeout.MaxLength = 3
        TxbSQLTimeout.Name = "TxbSQLTimeout"
        TxbSQLTimeout.Size = New Size(25, 20)
        TxbSQLTimeout.TabIndex = 220
        TxbSQLTimeout.TextAlign = HorizontalAlignment.Center
        ' 
        ' Button2
        ' 
        Button2.Location = New Point(155, 10)
        Button2.Name = "Button2"
        Button2.Size = New Size(83, 41)
        Button2.TabIndex = 4
        Button2.Text = "Muestra Datos BDPdv"
        Button2.UseVisualStyleBackColor = True
        ' 
        ' Button1
        ' 
        Button1.Location = New Point(423, 10)
        Button1.Name = "Button1"
        Button1.Size = New Size(63, 41)
        Button1.TabIndex = 3
        Button1.Text = "Log"
        Button1.UseVisualStyleBackColor = True
        ' 
        ' BtnCardex
        ' 
        BtnCardex.Location = New Point(354, 10)
        BtnCardex.Name = "BtnCardex"
        BtnCardex.Size = New Size(63, 41)
        BtnCardex.TabIndex = 2
        BtnCardex.Text = "Cardex Ordenes"
        BtnCardex.UseVisualStyleBackColor = True
        ' 
        ' TabControl1
        ' 
        TabControl1.Controls.Add(TabPage1)
        TabControl1.Controls.Add(TabPage5)
        TabControl1.Controls.Add(TabPage8)
        TabControl1.Controls.Add(TabPage7)
        TabControl1.Controls.Add(TabPage3)
        TabControl1.Controls.Add(TabPage9)
        TabControl1.Controls.Add(TabPage2)
        TabControl1.Controls.Add(TabPage4)
        TabControl1.Controls.Add(TabPage6)
        TabControl1.Location = New Point(8, 12)
        TabControl1.Name = "TabControl1"
        TabControl1.SelectedIndex = 0
        TabControl1.Size = New Size(585, 302)
        TabControl1.TabIndex = 7
        ' 
        ' TabPage4
        ' 
        TabPage4.Controls.Add(BtnPdv_PdvApi)
        TabPage4.Controls.Add(GroupBox12)
        TabPage4.Location = New Point(4, 22)
        TabPage4.Name = "TabPage4"
        TabPage4.Size = New Size(577, 276)
        TabPage4.TabIndex = 9
        TabPage4.Text = "Pdv Api"
        TabPage4.UseVisualStyleBackColor = True
        ' 
        ' BtnPdv_PdvApi
        ' 
        BtnPdv_PdvApi.Location = New Point(23, 187)
        BtnPdv_PdvApi.Name = "BtnPdv_PdvApi"
        BtnPdv_PdvApi.Size = New Size(80, 35)
        BtnPdv_PdvApi.TabIndex = 7
        BtnPdv_PdvApi.Text = "Catalogos BDPdv"
        BtnPdv_PdvApi.UseVisualStyleBackColor = True
        ' 
        ' GroupBox12
        ' 
        GroupBox12.Controls.Add(ChkPdvApiServerSignOn)
        GroupBox12.Controls.Add(ChkWebOrdersDemoPdvApi)
        GroupBox12.Controls.Add(TxbPrefNomCtaPdvApi)
        GroupBox12.Controls.Add(Label51)
        GroupBox12.Location = New Point(23, 20)
        GroupBox12.Name = "GroupBox12"
        GroupBox12.Size = New Size(520, 161)
        GroupBox12.TabIndex = 3
        GroupBox12.TabStop = False
        GroupBox12.Text = "Punto de Venta Ordenes Web Cfg"
        ' 
        ' ChkPdvApiServerSignOn
        ' 
        ChkPdvApiServerSignOn.Location = New Point(19, 27)
        ChkPdvApiServerSignOn.Name = "ChkPdvApiServerSignOn"
        ChkPdvApiServerSignOn.Size = New Size(172, 30)
        ChkPdvApiServerSignOn.TabIndex = 126
        ChkPdvApiServerSignOn.Text = "Validar que empleado se haya dado entrada en Pdv"
        ChkPdvApiServerSignOn.UseVisualStyleBackColor = True
        ' 
        ' ChkWebOrdersDemoPdvApi
        ' 
        ChkWebOrdersDemoPdvApi.AutoSize = True
        ChkWebOrdersDemoPdvApi.Location = New Point(19, 73)
        ChkWebOrdersDemoPdvApi.Name = "ChkWebOrdersDemoPdvApi"
        ChkWebOrdersDemoPdvApi.Size = New Size(116, 17)
        ChkWebOrdersDemoPdvApi.TabIndex = 125
        ChkWebOrdersDemoPdvApi.Text = "Ordenes en Demo"
        ChkWebOrdersDemoPdvApi.UseVisualStyleBackColor = True
        ' 
        ' TxbPrefNomCtaPdvApi
        ' 
        TxbPrefNomCtaPdvApi.Location = New Point(299, 32)
        TxbPrefNomCtaPdvApi.MaxLength = 50
        TxbPrefNomCtaPdvApi.Name = "TxbPrefNomCtaPdvApi"
        TxbPrefNomCtaPdvApi.Size = New Size(178, 20)
        TxbPrefNomCtaPdvApi.TabIndex = 3
        ' 
        ' Label51
        ' 
        Label51.AutoSize = True
        Label51.Location = New Point(296, 16)
        Label51.Name = "Label51"
        Label51.Size = New Size(169, 13)
        Label51.TabIndex = 120
        Label51.Text = "Prefijo en nombre de cuenta"
        ' 
        ' ChkRfcErrorMsg
        ' 
        ChkRfcErrorMsg.AutoSize = True
        ChkRfcErrorMsg.Location = New Point(195, 81)
        ChkRfcErrorMsg.Name = "ChkRfcErrorMsg"
        ChkRfcErrorMsg.Size = New Size(188, 17)
        ChkRfcErrorMsg.TabIndex = 133
        ChkRfcErrorMsg.Text = "Enviar solo codigo de error"
        ChkRfcErrorMsg.UseVisualStyleBackColor = True
        ' 
        ' FrmCfg
        ' 
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(601, 372)
        Controls.Add(TabControl1)
        Controls.Add(BtnSaveData)
        Controls.Add(BtnReadData)
        Controls.Add(LblMsg)
        Font = New Font("Consolas", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        MaximizeBox = False
        MinimizeBox = False
        Name = "FrmCfg"
        StartPosition = FormStartPosition.CenterScreen
        Text = "Configuracion WebAPI Pdv"
        TabPage2.ResumeLayout(False)
        GroupBox7.ResumeLayout(False)
        GroupBox7.PerformLayout()
        GroupBox2.ResumeLayout(False)
        GroupBox2.PerformLayout()
        TabPage9.ResumeLayout(False)
        GroupBox10.ResumeLayout(False)
        GroupBox10.PerformLayout()
        TabPage3.ResumeLayout(False)
        TabPage3.PerformLayout()
        GroupBox4.ResumeLayout(False)
        GroupBox6.ResumeLayout(False)
        GroupBox6.PerformLayout()
        GroupBox5.ResumeLayout(False)
        GroupBox5.PerformLayout()
        GroupBox3.ResumeLayout(False)
        GroupBox3.PerformLayout()
        GroupBox9.ResumeLayout(False)
        GroupBox9.PerformLayout()
        TabPage7.ResumeLayout(False)
        CType(DGVSucursales, ComponentModel.ISupportInitialize).EndInit()
        TabPage8.ResumeLayout(False)
        GroupBox11.ResumeLayout(False)
        CType(DgvReports, ComponentModel.ISupportInitialize).EndInit()
        TabPage5.ResumeLayout(False)
        gpbVtasSuc.ResumeLayout(False)
        gpbVtasSuc.PerformLayout()
        CType(NUpDw, ComponentModel.ISupportInitialize).EndInit()
        gpbCloud.ResumeLayout(False)
        gpbCloud.PerformLayout()
        gpbReports.ResumeLayout(False)
        gpbReports.PerformLayout()
        TabPage1.ResumeLayout(False)
        GroupBox8.ResumeLayout(False)
        GroupBox8.PerformLayout()
        GroupBox1.ResumeLayout(False)
        GroupBox1.PerformLayout()
        TabControl1.ResumeLayout(False)
        TabPage4.ResumeLayout(False)
        GroupBox12.ResumeLayout(False)
        GroupBox12.PerformLayout()
        ResumeLayout(False)
    End Sub

End Class
