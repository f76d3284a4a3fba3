Partial Class FrmMain
    Inherits System.Windows.Forms.Form

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Me.BtnChangePass = New System.Windows.Forms.Button()
        Me.LblLast = New System.Windows.Forms.Label()
        Me.BtnResetPass = New System.Windows.Forms.Button()
        Me.LblCountR = New System.Windows.Forms.Label()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TxbEmail = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TxbName = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TxbUserName = New System.Windows.Forms.TextBox()
        Me.BtnDel = New System.Windows.Forms.Button()
        Me.BtnSaveUsr = New System.Windows.Forms.Button()
        Me.BtnClear = New System.Windows.Forms.Button()
        Me.BtnUpdate = New System.Windows.Forms.Button()
        Me.BtnAddNew = New System.Windows.Forms.Button()
        Me.DgvUsers = New System.Windows.Forms.DataGridView()
        Me.TxbPath = New System.Windows.Forms.TextBox()
        Me.BtnGetPath = New System.Windows.Forms.Button()
        Me.GrpBoxUsers = New System.Windows.Forms.GroupBox()
        Me.ChkClientsList = New System.Windows.Forms.CheckBox()
        Me.BtnClientsList = New System.Windows.Forms.Button()
        Me.ChkEmailConfirmed = New System.Windows.Forms.CheckBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.TxbRolId = New System.Windows.Forms.TextBox()
        Me.ChkStatus = New System.Windows.Forms.CheckBox()
        Me.LblIpAddr = New System.Windows.Forms.Label()
        Me.LblStatus = New System.Windows.Forms.Label()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.TxbUserID = New System.Windows.Forms.TextBox()
        Me.BtnTokens = New System.Windows.Forms.Button()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.CboRoles = New System.Windows.Forms.ComboBox()
        Me.GrpBoxWebConfig = New System.Windows.Forms.GroupBox()
        Me.Label48 = New System.Windows.Forms.Label()
        Me.TxbSQLTimeout = New System.Windows.Forms.TextBox()
        Me.TxbBDPdvSQL = New System.Windows.Forms.TextBox()
        Me.Label27 = New System.Windows.Forms.Label()
        Me.BtnGenRandomBytes40 = New System.Windows.Forms.Button()
        Me.TxbApiKey = New System.Windows.Forms.TextBox()
        Me.Label26 = New System.Windows.Forms.Label()
        Me.TxbBDSvcSQL = New System.Windows.Forms.TextBox()
        Me.Label25 = New System.Windows.Forms.Label()
        Me.ChkDebugLog = New System.Windows.Forms.CheckBox()
        Me.ChkUsers = New System.Windows.Forms.CheckBox()
        Me.ChkDebug = New System.Windows.Forms.CheckBox()
        Me.BtnGenRandomBytes64 = New System.Windows.Forms.Button()
        Me.BtnDefaultJWT = New System.Windows.Forms.Button()
        Me.ChkWebCfg = New System.Windows.Forms.CheckBox()
        Me.BtnSaveJwt = New System.Windows.Forms.Button()
        Me.TxbSQLitePassword = New System.Windows.Forms.TextBox()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.TxbExpireMinutes = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TxbSQLServer = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TxbIssuerToken = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxbAudienceToken = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TxbSecretKey = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.BtnResetIIS = New System.Windows.Forms.Button()
        Me.ErrorProvider1 = New System.Windows.Forms.ErrorProvider(Me.components)
        Me.BtnMainPassword = New System.Windows.Forms.Button()
        Me.BtnTokensAll = New System.Windows.Forms.Button()
        Me.BtnValidations = New System.Windows.Forms.Button()
        Me.BtnSwagger = New System.Windows.Forms.Button()
        Me.GrpBoxSwagger = New System.Windows.Forms.GroupBox()
        Me.GrpSwaggerUsers = New System.Windows.Forms.GroupBox()
        Me.DgvUsersSw = New System.Windows.Forms.DataGridView()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.TxbUserNameSwagger = New System.Windows.Forms.TextBox()
        Me.LblCountRSwagger = New System.Windows.Forms.Label()
        Me.BtnDelSwagger = New System.Windows.Forms.Button()
        Me.BtnResetPassSwagger = New System.Windows.Forms.Button()
        Me.BtnSaveSwagger = New System.Windows.Forms.Button()
        Me.LblLastSwagger = New System.Windows.Forms.Label()
        Me.BtnClearSwagger = New System.Windows.Forms.Button()
        Me.BtnChangePassSwagger = New System.Windows.Forms.Button()
        Me.BtnAddNewSwagger = New System.Windows.Forms.Button()
        Me.ChkStatusSwagger = New System.Windows.Forms.CheckBox()
        Me.TxbUserIDSwagger = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.LblStatusSwagger = New System.Windows.Forms.Label()
        Me.LblIpAddrSwagger = New System.Windows.Forms.Label()
        Me.TxbSwaggerTokenUrl = New System.Windows.Forms.TextBox()
        Me.Label24 = New System.Windows.Forms.Label()
        Me.TxbSwaggerDocumentTitle = New System.Windows.Forms.TextBox()
        Me.Label23 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.TxbSwaggerContactName = New System.Windows.Forms.TextBox()
        Me.TxbSwaggerContactEmail = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        Me.Label22 = New System.Windows.Forms.Label()
        Me.Label21 = New System.Windows.Forms.Label()
        Me.TxbSwaggerContactURL = New System.Windows.Forms.TextBox()
        Me.TxbSwaggerTermsOfServiceUrl = New System.Windows.Forms.TextBox()
        Me.ChkSwagModels = New System.Windows.Forms.CheckBox()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.TxbSwaggerDescription = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.TxbSwaggerTitle = New System.Windows.Forms.TextBox()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.TxbSwaggerApiVersion = New System.Windows.Forms.TextBox()
        Me.ChkAccessControl = New System.Windows.Forms.CheckBox()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.TxbRead = New System.Windows.Forms.Button()
        Me.BtnSaveCfg = New System.Windows.Forms.Button()
        Me.TabControl2 = New System.Windows.Forms.TabControl()
        Me.TabPage1 = New System.Windows.Forms.TabPage()
        Me.TabPage3 = New System.Windows.Forms.TabPage()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        CType(Me.DgvUsers, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GrpBoxUsers.SuspendLayout()
        Me.GrpBoxWebConfig.SuspendLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GrpBoxSwagger.SuspendLayout()
        Me.GrpSwaggerUsers.SuspendLayout()
        CType(Me.DgvUsersSw, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.TabControl2.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.SuspendLayout()
        '
        'BtnChangePass
        '
        Me.BtnChangePass.Location = New System.Drawing.Point(298, 239)
        Me.BtnChangePass.Name = "BtnChangePass"
        Me.BtnChangePass.Size = New System.Drawing.Size(88, 34)
        Me.BtnChangePass.TabIndex = 8
        Me.BtnChangePass.Text = "Cambiar Contraseña Usuario"
        Me.BtnChangePass.UseVisualStyleBackColor = True
        '
        'LblLast
        '
        Me.LblLast.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblLast.Location = New System.Drawing.Point(298, 178)
        Me.LblLast.Name = "LblLast"
        Me.LblLast.Size = New System.Drawing.Size(214, 15)
        Me.LblLast.TabIndex = 32
        Me.LblLast.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'BtnResetPass
        '
        Me.BtnResetPass.Location = New System.Drawing.Point(395, 239)
        Me.BtnResetPass.Name = "BtnResetPass"
        Me.BtnResetPass.Size = New System.Drawing.Size(88, 34)
        Me.BtnResetPass.TabIndex = 9
        Me.BtnResetPass.Text = "Borrar Contraseña"
        Me.BtnResetPass.UseVisualStyleBackColor = True
        '
        'LblCountR
        '
        Me.LblCountR.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblCountR.Font = New System.Drawing.Font("Consolas", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblCountR.Location = New System.Drawing.Point(281, 319)
        Me.LblCountR.Name = "LblCountR"
        Me.LblCountR.Size = New System.Drawing.Size(32, 20)
        Me.LblCountR.TabIndex = 33
        Me.LblCountR.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(302, 109)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(43, 13)
        Me.Label7.TabIndex = 31
        Me.Label7.Text = "Correo"
        '
        'TxbEmail
        '
        Me.TxbEmail.Location = New System.Drawing.Point(347, 106)
        Me.TxbEmail.MaxLength = 100
        Me.TxbEmail.Name = "TxbEmail"
        Me.TxbEmail.Size = New System.Drawing.Size(233, 20)
        Me.TxbEmail.TabIndex = 3
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(302, 83)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(43, 13)
        Me.Label6.TabIndex = 30
        Me.Label6.Text = "Nombre"
        '
        'TxbName
        '
        Me.TxbName.Location = New System.Drawing.Point(347, 80)
        Me.TxbName.MaxLength = 100
        Me.TxbName.Name = "TxbName"
        Me.TxbName.Size = New System.Drawing.Size(233, 20)
        Me.TxbName.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(296, 57)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(49, 13)
        Me.Label1.TabIndex = 29
        Me.Label1.Text = "Usuario"
        '
        'TxbUserName
        '
        Me.TxbUserName.Location = New System.Drawing.Point(348, 54)
        Me.TxbUserName.MaxLength = 12
        Me.TxbUserName.Name = "TxbUserName"
        Me.TxbUserName.Size = New System.Drawing.Size(164, 20)
        Me.TxbUserName.TabIndex = 1
        '
        'BtnDel
        '
        Me.BtnDel.Location = New System.Drawing.Point(395, 278)
        Me.BtnDel.Name = "BtnDel"
        Me.BtnDel.Size = New System.Drawing.Size(88, 34)
        Me.BtnDel.TabIndex = 10
        Me.BtnDel.Text = "Borrar Usuario"
        Me.BtnDel.UseVisualStyleBackColor = True
        '
        'BtnSaveUsr
        '
        Me.BtnSaveUsr.Location = New System.Drawing.Point(492, 239)
        Me.BtnSaveUsr.Name = "BtnSaveUsr"
        Me.BtnSaveUsr.Size = New System.Drawing.Size(88, 34)
        Me.BtnSaveUsr.TabIndex = 6
        Me.BtnSaveUsr.Text = "Grabar Nuevo Usuario"
        Me.BtnSaveUsr.UseVisualStyleBackColor = True
        '
        'BtnClear
        '
        Me.BtnClear.Location = New System.Drawing.Point(406, 19)
        Me.BtnClear.Name = "BtnClear"
        Me.BtnClear.Size = New System.Drawing.Size(73, 23)
        Me.BtnClear.TabIndex = 11
        Me.BtnClear.Text = "Limpiar"
        Me.BtnClear.UseVisualStyleBackColor = True
        '
        'BtnUpdate
        '
        Me.BtnUpdate.Location = New System.Drawing.Point(492, 278)
        Me.BtnUpdate.Name = "BtnUpdate"
        Me.BtnUpdate.Size = New System.Drawing.Size(88, 34)
        Me.BtnUpdate.TabIndex = 7
        Me.BtnUpdate.Text = "Actualizar Usuario"
        Me.BtnUpdate.UseVisualStyleBackColor = True
        '
        'BtnAddNew
        '
        Me.BtnAddNew.Location = New System.Drawing.Point(298, 19)
        Me.BtnAddNew.Name = "BtnAddNew"
        Me.BtnAddNew.Size = New System.Drawing.Size(75, 23)
        Me.BtnAddNew.TabIndex = 0
        Me.BtnAddNew.Text = "Nuevo..."
        Me.BtnAddNew.UseVisualStyleBackColor = True
        '
        'DgvUsers
        '
        Me.DgvUsers.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DgvUsers.Location = New System.Drawing.Point(18, 19)
        Me.DgvUsers.Name = "DgvUsers"
        Me.DgvUsers.Size = New System.Drawing.Size(257, 320)
        Me.DgvUsers.TabIndex = 34
        '
        'TxbPath
        '
        Me.TxbPath.Location = New System.Drawing.Point(53, 12)
        Me.TxbPath.MaxLength = 255
        Me.TxbPath.Name = "TxbPath"
        Me.TxbPath.ReadOnly = True
        Me.TxbPath.Size = New System.Drawing.Size(272, 20)
        Me.TxbPath.TabIndex = 1
        '
        'BtnGetPath
        '
        Me.BtnGetPath.Location = New System.Drawing.Point(331, 11)
        Me.BtnGetPath.Name = "BtnGetPath"
        Me.BtnGetPath.Size = New System.Drawing.Size(75, 22)
        Me.BtnGetPath.TabIndex = 0
        Me.BtnGetPath.Text = "Ruta API"
        Me.BtnGetPath.UseVisualStyleBackColor = True
        '
        'GrpBoxUsers
        '
        Me.GrpBoxUsers.Controls.Add(Me.ChkClientsList)
        Me.GrpBoxUsers.Controls.Add(Me.BtnClientsList)
        Me.GrpBoxUsers.Controls.Add(Me.ChkEmailConfirmed)
        Me.GrpBoxUsers.Controls.Add(Me.Label13)
        Me.GrpBoxUsers.Controls.Add(Me.TxbRolId)
        Me.GrpBoxUsers.Controls.Add(Me.ChkStatus)
        Me.GrpBoxUsers.Controls.Add(Me.LblIpAddr)
        Me.GrpBoxUsers.Controls.Add(Me.LblStatus)
        Me.GrpBoxUsers.Controls.Add(Me.Label11)
        Me.GrpBoxUsers.Controls.Add(Me.TxbUserID)
        Me.GrpBoxUsers.Controls.Add(Me.BtnTokens)
        Me.GrpBoxUsers.Controls.Add(Me.Label10)
        Me.GrpBoxUsers.Controls.Add(Me.CboRoles)
        Me.GrpBoxUsers.Controls.Add(Me.DgvUsers)
        Me.GrpBoxUsers.Controls.Add(Me.BtnAddNew)
        Me.GrpBoxUsers.Controls.Add(Me.BtnUpdate)
        Me.GrpBoxUsers.Controls.Add(Me.BtnChangePass)
        Me.GrpBoxUsers.Controls.Add(Me.BtnClear)
        Me.GrpBoxUsers.Controls.Add(Me.LblLast)
        Me.GrpBoxUsers.Controls.Add(Me.BtnSaveUsr)
        Me.GrpBoxUsers.Controls.Add(Me.BtnResetPass)
        Me.GrpBoxUsers.Controls.Add(Me.BtnDel)
        Me.GrpBoxUsers.Controls.Add(Me.LblCountR)
        Me.GrpBoxUsers.Controls.Add(Me.TxbUserName)
        Me.GrpBoxUsers.Controls.Add(Me.Label7)
        Me.GrpBoxUsers.Controls.Add(Me.Label1)
        Me.GrpBoxUsers.Controls.Add(Me.TxbEmail)
        Me.GrpBoxUsers.Controls.Add(Me.TxbName)
        Me.GrpBoxUsers.Controls.Add(Me.Label6)
        Me.GrpBoxUsers.Location = New System.Drawing.Point(113, 13)
        Me.GrpBoxUsers.Name = "GrpBoxUsers"
        Me.GrpBoxUsers.Size = New System.Drawing.Size(593, 345)
        Me.GrpBoxUsers.TabIndex = 3
        Me.GrpBoxUsers.TabStop = False
        Me.GrpBoxUsers.Text = "Users"
        '
        'ChkClientsList
        '
        Me.ChkClientsList.AutoSize = True
        Me.ChkClientsList.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ChkClientsList.Location = New System.Drawing.Point(501, 219)
        Me.ChkClientsList.Name = "ChkClientsList"
        Me.ChkClientsList.Size = New System.Drawing.Size(15, 14)
        Me.ChkClientsList.TabIndex = 46
        Me.ChkClientsList.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ChkClientsList.UseVisualStyleBackColor = True
        '
        'BtnClientsList
        '
        Me.BtnClientsList.Location = New System.Drawing.Point(517, 199)
        Me.BtnClientsList.Name = "BtnClientsList"
        Me.BtnClientsList.Size = New System.Drawing.Size(63, 34)
        Me.BtnClientsList.TabIndex = 45
        Me.BtnClientsList.Text = "Clientes"
        Me.BtnClientsList.UseVisualStyleBackColor = True
        '
        'ChkEmailConfirmed
        '
        Me.ChkEmailConfirmed.AutoSize = True
        Me.ChkEmailConfirmed.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ChkEmailConfirmed.Location = New System.Drawing.Point(434, 132)
        Me.ChkEmailConfirmed.Name = "ChkEmailConfirmed"
        Me.ChkEmailConfirmed.Size = New System.Drawing.Size(128, 17)
        Me.ChkEmailConfirmed.TabIndex = 44
        Me.ChkEmailConfirmed.Text = "Correo confirmado"
        Me.ChkEmailConfirmed.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ChkEmailConfirmed.UseVisualStyleBackColor = True
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(485, 156)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(37, 13)
        Me.Label13.TabIndex = 43
        Me.Label13.Text = "RolID"
        '
        'TxbRolId
        '
        Me.TxbRolId.Location = New System.Drawing.Point(525, 153)
        Me.TxbRolId.MaxLength = 12
        Me.TxbRolId.Name = "TxbRolId"
        Me.TxbRolId.ReadOnly = True
        Me.TxbRolId.Size = New System.Drawing.Size(37, 20)
        Me.TxbRolId.TabIndex = 42
        Me.TxbRolId.Text = "1"
        Me.TxbRolId.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'ChkStatus
        '
        Me.ChkStatus.AutoSize = True
        Me.ChkStatus.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ChkStatus.Location = New System.Drawing.Point(299, 132)
        Me.ChkStatus.Name = "ChkStatus"
        Me.ChkStatus.Size = New System.Drawing.Size(62, 17)
        Me.ChkStatus.TabIndex = 5
        Me.ChkStatus.Text = "Activo"
        Me.ChkStatus.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ChkStatus.UseVisualStyleBackColor = True
        '
        'LblIpAddr
        '
        Me.LblIpAddr.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblIpAddr.Location = New System.Drawing.Point(298, 216)
        Me.LblIpAddr.Name = "LblIpAddr"
        Me.LblIpAddr.Size = New System.Drawing.Size(191, 15)
        Me.LblIpAddr.TabIndex = 41
        Me.LblIpAddr.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblStatus
        '
        Me.LblStatus.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblStatus.Location = New System.Drawing.Point(298, 197)
        Me.LblStatus.Name = "LblStatus"
        Me.LblStatus.Size = New System.Drawing.Size(153, 15)
        Me.LblStatus.TabIndex = 40
        Me.LblStatus.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(521, 57)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(19, 13)
        Me.Label11.TabIndex = 39
        Me.Label11.Text = "ID"
        '
        'TxbUserID
        '
        Me.TxbUserID.Location = New System.Drawing.Point(543, 54)
        Me.TxbUserID.MaxLength = 12
        Me.TxbUserID.Name = "TxbUserID"
        Me.TxbUserID.ReadOnly = True
        Me.TxbUserID.Size = New System.Drawing.Size(37, 20)
        Me.TxbUserID.TabIndex = 38
        Me.TxbUserID.Text = "1"
        Me.TxbUserID.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'BtnTokens
        '
        Me.BtnTokens.Location = New System.Drawing.Point(298, 278)
        Me.BtnTokens.Name = "BtnTokens"
        Me.BtnTokens.Size = New System.Drawing.Size(88, 34)
        Me.BtnTokens.TabIndex = 37
        Me.BtnTokens.Text = "Tokens Usuario"
        Me.BtnTokens.UseVisualStyleBackColor = True
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(320, 156)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(25, 13)
        Me.Label10.TabIndex = 36
        Me.Label10.Text = "Rol"
        '
        'CboRoles
        '
        Me.CboRoles.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboRoles.FormattingEnabled = True
        Me.CboRoles.Location = New System.Drawing.Point(348, 153)
        Me.CboRoles.Name = "CboRoles"
        Me.CboRoles.Size = New System.Drawing.Size(103, 21)
        Me.CboRoles.TabIndex = 4
        '
        'GrpBoxWebConfig
        '
        Me.GrpBoxWebConfig.Controls.Add(Me.Label48)
        Me.GrpBoxWebConfig.Controls.Add(Me.TxbSQLTimeout)
        Me.GrpBoxWebConfig.Controls.Add(Me.TxbBDPdvSQL)
        Me.GrpBoxWebConfig.Controls.Add(Me.Label27)
        Me.GrpBoxWebConfig.Controls.Add(Me.BtnGenRandomBytes40)
        Me.GrpBoxWebConfig.Controls.Add(Me.TxbApiKey)
        Me.GrpBoxWebConfig.Controls.Add(Me.Label26)
        Me.GrpBoxWebConfig.Controls.Add(Me.TxbBDSvcSQL)
        Me.GrpBoxWebConfig.Controls.Add(Me.Label25)
        Me.GrpBoxWebConfig.Controls.Add(Me.ChkDebugLog)
        Me.GrpBoxWebConfig.Controls.Add(Me.ChkUsers)
        Me.GrpBoxWebConfig.Controls.Add(Me.ChkDebug)
        Me.GrpBoxWebConfig.Controls.Add(Me.BtnGenRandomBytes64)
        Me.GrpBoxWebConfig.Controls.Add(Me.BtnDefaultJWT)
        Me.GrpBoxWebConfig.Controls.Add(Me.ChkWebCfg)
        Me.GrpBoxWebConfig.Controls.Add(Me.BtnSaveJwt)
        Me.GrpBoxWebConfig.Controls.Add(Me.TxbSQLitePassword)
        Me.GrpBoxWebConfig.Controls.Add(Me.Label9)
        Me.GrpBoxWebConfig.Controls.Add(Me.TxbExpireMinutes)
        Me.GrpBoxWebConfig.Controls.Add(Me.Label8)
        Me.GrpBoxWebConfig.Controls.Add(Me.TxbSQLServer)
        Me.GrpBoxWebConfig.Controls.Add(Me.Label5)
        Me.GrpBoxWebConfig.Controls.Add(Me.TxbIssuerToken)
        Me.GrpBoxWebConfig.Controls.Add(Me.Label4)
        Me.GrpBoxWebConfig.Controls.Add(Me.TxbAudienceToken)
        Me.GrpBoxWebConfig.Controls.Add(Me.Label3)
        Me.GrpBoxWebConfig.Controls.Add(Me.TxbSecretKey)
        Me.GrpBoxWebConfig.Controls.Add(Me.Label2)
        Me.GrpBoxWebConfig.Location = New System.Drawing.Point(96, 55)
        Me.GrpBoxWebConfig.Name = "GrpBoxWebConfig"
        Me.GrpBoxWebConfig.Size = New System.Drawing.Size(626, 238)
        Me.GrpBoxWebConfig.TabIndex = 2
        Me.GrpBoxWebConfig.TabStop = False
        Me.GrpBoxWebConfig.Text = "JWT_parameters.json"
        '
        'Label48
        '
        Me.Label48.AutoSize = True
        Me.Label48.Location = New System.Drawing.Point(386, 166)
        Me.Label48.Name = "Label48"
        Me.Label48.Size = New System.Drawing.Size(79, 13)
        Me.Label48.TabIndex = 223
        Me.Label48.Text = "SQL Timeout:"
        '
        'TxbSQLTimeout
        '
        Me.TxbSQLTimeout.Location = New System.Drawing.Point(471, 163)
        Me.TxbSQLTimeout.MaxLength = 3
        Me.TxbSQLTimeout.Name = "TxbSQLTimeout"
        Me.TxbSQLTimeout.Size = New System.Drawing.Size(25, 20)
        Me.TxbSQLTimeout.TabIndex = 222
        Me.TxbSQLTimeout.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'TxbBDPdvSQL
        '
        Me.TxbBDPdvSQL.Location = New System.Drawing.Point(108, 163)
        Me.TxbBDPdvSQL.MaxLength = 512
        Me.TxbBDPdvSQL.Name = "TxbBDPdvSQL"
        Me.TxbBDPdvSQL.Size = New System.Drawing.Size(200, 20)
        Me.TxbBDPdvSQL.TabIndex = 73
        '
        'Label27
        '
        Me.Label27.AutoSize = True
        Me.Label27.Location = New System.Drawing.Point(11, 166)
        Me.Label27.Name = "Label27"
        Me.Label27.Size = New System.Drawing.Size(91, 13)
        Me.Label27.TabIndex = 74
        Me.Label27.Text = "Pdv SQL Server"
        '
        'BtnGenRandomBytes40
        '
        Me.BtnGenRandomBytes40.Location = New System.Drawing.Point(592, 31)
        Me.BtnGenRandomBytes40.Name = "BtnGenRandomBytes40"
        Me.BtnGenRandomBytes40.Size = New System.Drawing.Size(20, 20)
        Me.BtnGenRandomBytes40.TabIndex = 72
        Me.BtnGenRandomBytes40.Text = "G"
        Me.BtnGenRandomBytes40.UseVisualStyleBackColor = True
        '
        'TxbApiKey
        '
        Me.TxbApiKey.Location = New System.Drawing.Point(66, 32)
        Me.TxbApiKey.MaxLength = 512
        Me.TxbApiKey.Name = "TxbApiKey"
        Me.TxbApiKey.Size = New System.Drawing.Size(520, 20)
        Me.TxbApiKey.TabIndex = 71
        Me.TxbApiKey.UseSystemPasswordChar = True
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(11, 35)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(49, 13)
        Me.Label26.TabIndex = 70
        Me.Label26.Text = "API_KEY"
        '
        'TxbBDSvcSQL
        '
        Me.TxbBDSvcSQL.Location = New System.Drawing.Point(108, 137)
        Me.TxbBDSvcSQL.MaxLength = 512
        Me.TxbBDSvcSQL.Name = "TxbBDSvcSQL"
        Me.TxbBDSvcSQL.Size = New System.Drawing.Size(200, 20)
        Me.TxbBDSvcSQL.TabIndex = 68
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(11, 139)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(91, 13)
        Me.Label25.TabIndex = 69
        Me.Label25.Text = "Svc SQL Server"
        '
        'ChkDebugLog
        '
        Me.ChkDebugLog.Location = New System.Drawing.Point(428, 201)
        Me.ChkDebugLog.Name = "ChkDebugLog"
        Me.ChkDebugLog.Size = New System.Drawing.Size(88, 19)
        Me.ChkDebugLog.TabIndex = 67
        Me.ChkDebugLog.Text = "Debug Log"
        Me.ChkDebugLog.UseVisualStyleBackColor = True
        '
        'ChkUsers
        '
        Me.ChkUsers.Location = New System.Drawing.Point(319, 193)
        Me.ChkUsers.Name = "ChkUsers"
        Me.ChkUsers.Size = New System.Drawing.Size(104, 35)
        Me.ChkUsers.TabIndex = 66
        Me.ChkUsers.Text = "Valida estado usuarios"
        Me.ChkUsers.UseVisualStyleBackColor = True
        '
        'ChkDebug
        '
        Me.ChkDebug.Location = New System.Drawing.Point(202, 187)
        Me.ChkDebug.Name = "ChkDebug"
        Me.ChkDebug.Size = New System.Drawing.Size(111, 47)
        Me.ChkDebug.TabIndex = 65
        Me.ChkDebug.Text = "Modo Debug (no autenticacion)"
        Me.ChkDebug.UseVisualStyleBackColor = True
        '
        'BtnGenRandomBytes64
        '
        Me.BtnGenRandomBytes64.Location = New System.Drawing.Point(592, 58)
        Me.BtnGenRandomBytes64.Name = "BtnGenRandomBytes64"
        Me.BtnGenRandomBytes64.Size = New System.Drawing.Size(20, 20)
        Me.BtnGenRandomBytes64.TabIndex = 46
        Me.BtnGenRandomBytes64.Text = "G"
        Me.BtnGenRandomBytes64.UseVisualStyleBackColor = True
        '
        'BtnDefaultJWT
        '
        Me.BtnDefaultJWT.Location = New System.Drawing.Point(108, 196)
        Me.BtnDefaultJWT.Name = "BtnDefaultJWT"
        Me.BtnDefaultJWT.Size = New System.Drawing.Size(72, 27)
        Me.BtnDefaultJWT.TabIndex = 8
        Me.BtnDefaultJWT.Text = "Nuevo..."
        Me.BtnDefaultJWT.UseVisualStyleBackColor = True
        '
        'ChkWebCfg
        '
        Me.ChkWebCfg.Location = New System.Drawing.Point(9, 193)
        Me.ChkWebCfg.Name = "ChkWebCfg"
        Me.ChkWebCfg.Size = New System.Drawing.Size(93, 35)
        Me.ChkWebCfg.TabIndex = 0
        Me.ChkWebCfg.Text = "Editar Web.config"
        Me.ChkWebCfg.UseVisualStyleBackColor = True
        '
        'BtnSaveJwt
        '
        Me.BtnSaveJwt.Location = New System.Drawing.Point(542, 191)
        Me.BtnSaveJwt.Name = "BtnSaveJwt"
        Me.BtnSaveJwt.Size = New System.Drawing.Size(70, 37)
        Me.BtnSaveJwt.TabIndex = 7
        Me.BtnSaveJwt.Text = "Grabar"
        Me.BtnSaveJwt.UseVisualStyleBackColor = True
        '
        'TxbSQLitePassword
        '
        Me.TxbSQLitePassword.Location = New System.Drawing.Point(138, 84)
        Me.TxbSQLitePassword.MaxLength = 512
        Me.TxbSQLitePassword.Name = "TxbSQLitePassword"
        Me.TxbSQLitePassword.Size = New System.Drawing.Size(170, 20)
        Me.TxbSQLitePassword.TabIndex = 2
        Me.TxbSQLitePassword.UseSystemPasswordChar = True
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(11, 87)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(121, 13)
        Me.Label9.TabIndex = 44
        Me.Label9.Text = "JWT_SQLITE_PASSWORD"
        '
        'TxbExpireMinutes
        '
        Me.TxbExpireMinutes.Location = New System.Drawing.Point(471, 137)
        Me.TxbExpireMinutes.MaxLength = 6
        Me.TxbExpireMinutes.Name = "TxbExpireMinutes"
        Me.TxbExpireMinutes.Size = New System.Drawing.Size(52, 20)
        Me.TxbExpireMinutes.TabIndex = 6
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(350, 139)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(115, 13)
        Me.Label8.TabIndex = 42
        Me.Label8.Text = "JWT_EXPIRE_MINUTES"
        '
        'TxbSQLServer
        '
        Me.TxbSQLServer.Location = New System.Drawing.Point(108, 111)
        Me.TxbSQLServer.MaxLength = 512
        Me.TxbSQLServer.Name = "TxbSQLServer"
        Me.TxbSQLServer.Size = New System.Drawing.Size(200, 20)
        Me.TxbSQLServer.TabIndex = 3
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(11, 113)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(91, 13)
        Me.Label5.TabIndex = 40
        Me.Label5.Text = "JWT_SQL_SERVER"
        '
        'TxbIssuerToken
        '
        Me.TxbIssuerToken.Location = New System.Drawing.Point(471, 110)
        Me.TxbIssuerToken.MaxLength = 512
        Me.TxbIssuerToken.Name = "TxbIssuerToken"
        Me.TxbIssuerToken.Size = New System.Drawing.Size(141, 20)
        Me.TxbIssuerToken.TabIndex = 5
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(362, 113)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(103, 13)
        Me.Label4.TabIndex = 38
        Me.Label4.Text = "JWT_ISSUER_TOKEN"
        '
        'TxbAudienceToken
        '
        Me.TxbAudienceToken.Location = New System.Drawing.Point(471, 84)
        Me.TxbAudienceToken.MaxLength = 512
        Me.TxbAudienceToken.Name = "TxbAudienceToken"
        Me.TxbAudienceToken.Size = New System.Drawing.Size(141, 20)
        Me.TxbAudienceToken.TabIndex = 4
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(350, 87)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(115, 13)
        Me.Label3.TabIndex = 36
        Me.Label3.Text = "JWT_AUDIENCE_TOKEN"
        '
        'TxbSecretKey
        '
        Me.TxbSecretKey.Location = New System.Drawing.Point(108, 58)
        Me.TxbSecretKey.MaxLength = 512
        Me.TxbSecretKey.Name = "TxbSecretKey"
        Me.TxbSecretKey.Size = New System.Drawing.Size(478, 20)
        Me.TxbSecretKey.TabIndex = 1
        Me.TxbSecretKey.UseSystemPasswordChar = True
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(11, 61)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(91, 13)
        Me.Label2.TabIndex = 0
        Me.Label2.Text = "JWT_SECRET_KEY"
        '
        'BtnResetIIS
        '
        Me.BtnResetIIS.Location = New System.Drawing.Point(493, 11)
        Me.BtnResetIIS.Name = "BtnResetIIS"
        Me.BtnResetIIS.Size = New System.Drawing.Size(111, 22)
        Me.BtnResetIIS.TabIndex = 66
        Me.BtnResetIIS.Text = "Reiniciar IIS"
        Me.BtnResetIIS.UseVisualStyleBackColor = True
        '
        'ErrorProvider1
        '
        Me.ErrorProvider1.ContainerControl = Me
        '
        'BtnMainPassword
        '
        Me.BtnMainPassword.Location = New System.Drawing.Point(638, 439)
        Me.BtnMainPassword.Name = "BtnMainPassword"
        Me.BtnMainPassword.Size = New System.Drawing.Size(88, 34)
        Me.BtnMainPassword.TabIndex = 4
        Me.BtnMainPassword.Text = "Cambiar Contraseña"
        Me.BtnMainPassword.UseVisualStyleBackColor = True
        '
        'BtnTokensAll
        '
        Me.BtnTokensAll.Location = New System.Drawing.Point(438, 438)
        Me.BtnTokensAll.Name = "BtnTokensAll"
        Me.BtnTokensAll.Size = New System.Drawing.Size(88, 34)
        Me.BtnTokensAll.TabIndex = 38
        Me.BtnTokensAll.Text = "Tokens"
        Me.BtnTokensAll.UseVisualStyleBackColor = True
        '
        'BtnValidations
        '
        Me.BtnValidations.Location = New System.Drawing.Point(541, 438)
        Me.BtnValidations.Name = "BtnValidations"
        Me.BtnValidations.Size = New System.Drawing.Size(88, 34)
        Me.BtnValidations.TabIndex = 39
        Me.BtnValidations.Text = "Cardex"
        Me.BtnValidations.UseVisualStyleBackColor = True
        '
        'BtnSwagger
        '
        Me.BtnSwagger.Location = New System.Drawing.Point(282, 218)
        Me.BtnSwagger.Name = "BtnSwagger"
        Me.BtnSwagger.Size = New System.Drawing.Size(88, 34)
        Me.BtnSwagger.TabIndex = 40
        Me.BtnSwagger.Text = "Cardex"
        Me.BtnSwagger.UseVisualStyleBackColor = True
        '
        'GrpBoxSwagger
        '
        Me.GrpBoxSwagger.Controls.Add(Me.GrpSwaggerUsers)
        Me.GrpBoxSwagger.Controls.Add(Me.TxbSwaggerTokenUrl)
        Me.GrpBoxSwagger.Controls.Add(Me.Label24)
        Me.GrpBoxSwagger.Controls.Add(Me.TxbSwaggerDocumentTitle)
        Me.GrpBoxSwagger.Controls.Add(Me.Label23)
        Me.GrpBoxSwagger.Controls.Add(Me.GroupBox1)
        Me.GrpBoxSwagger.Controls.Add(Me.TxbSwaggerTermsOfServiceUrl)
        Me.GrpBoxSwagger.Controls.Add(Me.ChkSwagModels)
        Me.GrpBoxSwagger.Controls.Add(Me.Label17)
        Me.GrpBoxSwagger.Controls.Add(Me.TxbSwaggerDescription)
        Me.GrpBoxSwagger.Controls.Add(Me.Label18)
        Me.GrpBoxSwagger.Controls.Add(Me.TxbSwaggerTitle)
        Me.GrpBoxSwagger.Controls.Add(Me.Label15)
        Me.GrpBoxSwagger.Controls.Add(Me.TxbSwaggerApiVersion)
        Me.GrpBoxSwagger.Controls.Add(Me.ChkAccessControl)
        Me.GrpBoxSwagger.Controls.Add(Me.Label16)
        Me.GrpBoxSwagger.Location = New System.Drawing.Point(6, 38)
        Me.GrpBoxSwagger.Name = "GrpBoxSwagger"
        Me.GrpBoxSwagger.Size = New System.Drawing.Size(806, 294)
        Me.GrpBoxSwagger.TabIndex = 42
        Me.GrpBoxSwagger.TabStop = False
        Me.GrpBoxSwagger.Text = "Swagger"
        '
        'GrpSwaggerUsers
        '
        Me.GrpSwaggerUsers.Controls.Add(Me.DgvUsersSw)
        Me.GrpSwaggerUsers.Controls.Add(Me.Label19)
        Me.GrpSwaggerUsers.Controls.Add(Me.TxbUserNameSwagger)
        Me.GrpSwaggerUsers.Controls.Add(Me.LblCountRSwagger)
        Me.GrpSwaggerUsers.Controls.Add(Me.BtnDelSwagger)
        Me.GrpSwaggerUsers.Controls.Add(Me.BtnResetPassSwagger)
        Me.GrpSwaggerUsers.Controls.Add(Me.BtnSaveSwagger)
        Me.GrpSwaggerUsers.Controls.Add(Me.LblLastSwagger)
        Me.GrpSwaggerUsers.Controls.Add(Me.BtnClearSwagger)
        Me.GrpSwaggerUsers.Controls.Add(Me.BtnChangePassSwagger)
        Me.GrpSwaggerUsers.Controls.Add(Me.BtnAddNewSwagger)
        Me.GrpSwaggerUsers.Controls.Add(Me.ChkStatusSwagger)
        Me.GrpSwaggerUsers.Controls.Add(Me.TxbUserIDSwagger)
        Me.GrpSwaggerUsers.Controls.Add(Me.Label14)
        Me.GrpSwaggerUsers.Controls.Add(Me.LblStatusSwagger)
        Me.GrpSwaggerUsers.Controls.Add(Me.BtnSwagger)
        Me.GrpSwaggerUsers.Controls.Add(Me.LblIpAddrSwagger)
        Me.GrpSwaggerUsers.Location = New System.Drawing.Point(408, 19)
        Me.GrpSwaggerUsers.Name = "GrpSwaggerUsers"
        Me.GrpSwaggerUsers.Size = New System.Drawing.Size(391, 257)
        Me.GrpSwaggerUsers.TabIndex = 65
        Me.GrpSwaggerUsers.TabStop = False
        Me.GrpSwaggerUsers.Text = "Swagger Users"
        '
        'DgvUsersSw
        '
        Me.DgvUsersSw.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DgvUsersSw.Location = New System.Drawing.Point(6, 15)
        Me.DgvUsersSw.Name = "DgvUsersSw"
        Me.DgvUsersSw.Size = New System.Drawing.Size(160, 237)
        Me.DgvUsersSw.TabIndex = 34
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(172, 45)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(49, 13)
        Me.Label19.TabIndex = 29
        Me.Label19.Text = "Usuario"
        '
        'TxbUserNameSwagger
        '
        Me.TxbUserNameSwagger.Location = New System.Drawing.Point(224, 42)
        Me.TxbUserNameSwagger.MaxLength = 12
        Me.TxbUserNameSwagger.Name = "TxbUserNameSwagger"
        Me.TxbUserNameSwagger.Size = New System.Drawing.Size(89, 20)
        Me.TxbUserNameSwagger.TabIndex = 1
        '
        'LblCountRSwagger
        '
        Me.LblCountRSwagger.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblCountRSwagger.Font = New System.Drawing.Font("Consolas", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LblCountRSwagger.Location = New System.Drawing.Point(175, 232)
        Me.LblCountRSwagger.Name = "LblCountRSwagger"
        Me.LblCountRSwagger.Size = New System.Drawing.Size(32, 20)
        Me.LblCountRSwagger.TabIndex = 33
        Me.LblCountRSwagger.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'BtnDelSwagger
        '
        Me.BtnDelSwagger.Location = New System.Drawing.Point(175, 181)
        Me.BtnDelSwagger.Name = "BtnDelSwagger"
        Me.BtnDelSwagger.Size = New System.Drawing.Size(88, 34)
        Me.BtnDelSwagger.TabIndex = 10
        Me.BtnDelSwagger.Text = "Borrar Usuario"
        Me.BtnDelSwagger.UseVisualStyleBackColor = True
        '
        'BtnResetPassSwagger
        '
        Me.BtnResetPassSwagger.Location = New System.Drawing.Point(281, 143)
        Me.BtnResetPassSwagger.Name = "BtnResetPassSwagger"
        Me.BtnResetPassSwagger.Size = New System.Drawing.Size(88, 34)
        Me.BtnResetPassSwagger.TabIndex = 9
        Me.BtnResetPassSwagger.Text = "Borrar Contraseña"
        Me.BtnResetPassSwagger.UseVisualStyleBackColor = True
        '
        'BtnSaveSwagger
        '
        Me.BtnSaveSwagger.Location = New System.Drawing.Point(282, 181)
        Me.BtnSaveSwagger.Name = "BtnSaveSwagger"
        Me.BtnSaveSwagger.Size = New System.Drawing.Size(88, 34)
        Me.BtnSaveSwagger.TabIndex = 6
        Me.BtnSaveSwagger.Text = "Grabar Nuevo Usuario"
        Me.BtnSaveSwagger.UseVisualStyleBackColor = True
        '
        'LblLastSwagger
        '
        Me.LblLastSwagger.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblLastSwagger.Location = New System.Drawing.Point(174, 85)
        Me.LblLastSwagger.Name = "LblLastSwagger"
        Me.LblLastSwagger.Size = New System.Drawing.Size(214, 15)
        Me.LblLastSwagger.TabIndex = 32
        Me.LblLastSwagger.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'BtnClearSwagger
        '
        Me.BtnClearSwagger.Location = New System.Drawing.Point(282, 12)
        Me.BtnClearSwagger.Name = "BtnClearSwagger"
        Me.BtnClearSwagger.Size = New System.Drawing.Size(73, 23)
        Me.BtnClearSwagger.TabIndex = 11
        Me.BtnClearSwagger.Text = "Limpiar"
        Me.BtnClearSwagger.UseVisualStyleBackColor = True
        '
        'BtnChangePassSwagger
        '
        Me.BtnChangePassSwagger.Location = New System.Drawing.Point(174, 143)
        Me.BtnChangePassSwagger.Name = "BtnChangePassSwagger"
        Me.BtnChangePassSwagger.Size = New System.Drawing.Size(88, 34)
        Me.BtnChangePassSwagger.TabIndex = 8
        Me.BtnChangePassSwagger.Text = "Cambiar Contraseña Usuario"
        Me.BtnChangePassSwagger.UseVisualStyleBackColor = True
        '
        'BtnAddNewSwagger
        '
        Me.BtnAddNewSwagger.Location = New System.Drawing.Point(176, 12)
        Me.BtnAddNewSwagger.Name = "BtnAddNewSwagger"
        Me.BtnAddNewSwagger.Size = New System.Drawing.Size(75, 23)
        Me.BtnAddNewSwagger.TabIndex = 0
        Me.BtnAddNewSwagger.Text = "Nuevo..."
        Me.BtnAddNewSwagger.UseVisualStyleBackColor = True
        '
        'ChkStatusSwagger
        '
        Me.ChkStatusSwagger.AutoSize = True
        Me.ChkStatusSwagger.CheckAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ChkStatusSwagger.Location = New System.Drawing.Point(176, 66)
        Me.ChkStatusSwagger.Name = "ChkStatusSwagger"
        Me.ChkStatusSwagger.Size = New System.Drawing.Size(62, 17)
        Me.ChkStatusSwagger.TabIndex = 5
        Me.ChkStatusSwagger.Text = "Activo"
        Me.ChkStatusSwagger.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        Me.ChkStatusSwagger.UseVisualStyleBackColor = True
        '
        'TxbUserIDSwagger
        '
        Me.TxbUserIDSwagger.Location = New System.Drawing.Point(341, 42)
        Me.TxbUserIDSwagger.MaxLength = 12
        Me.TxbUserIDSwagger.Name = "TxbUserIDSwagger"
        Me.TxbUserIDSwagger.ReadOnly = True
        Me.TxbUserIDSwagger.Size = New System.Drawing.Size(37, 20)
        Me.TxbUserIDSwagger.TabIndex = 38
        Me.TxbUserIDSwagger.Text = "1"
        Me.TxbUserIDSwagger.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(319, 45)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(19, 13)
        Me.Label14.TabIndex = 39
        Me.Label14.Text = "ID"
        '
        'LblStatusSwagger
        '
        Me.LblStatusSwagger.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblStatusSwagger.Location = New System.Drawing.Point(174, 123)
        Me.LblStatusSwagger.Name = "LblStatusSwagger"
        Me.LblStatusSwagger.Size = New System.Drawing.Size(153, 15)
        Me.LblStatusSwagger.TabIndex = 40
        Me.LblStatusSwagger.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LblIpAddrSwagger
        '
        Me.LblIpAddrSwagger.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblIpAddrSwagger.Location = New System.Drawing.Point(174, 104)
        Me.LblIpAddrSwagger.Name = "LblIpAddrSwagger"
        Me.LblIpAddrSwagger.Size = New System.Drawing.Size(204, 15)
        Me.LblIpAddrSwagger.TabIndex = 41
        Me.LblIpAddrSwagger.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TxbSwaggerTokenUrl
        '
        Me.TxbSwaggerTokenUrl.Location = New System.Drawing.Point(82, 218)
        Me.TxbSwaggerTokenUrl.MaxLength = 512
        Me.TxbSwaggerTokenUrl.Name = "TxbSwaggerTokenUrl"
        Me.TxbSwaggerTokenUrl.Size = New System.Drawing.Size(180, 20)
        Me.TxbSwaggerTokenUrl.TabIndex = 63
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.Location = New System.Drawing.Point(15, 221)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(61, 13)
        Me.Label24.TabIndex = 64
        Me.Label24.Text = "Token URL"
        '
        'TxbSwaggerDocumentTitle
        '
        Me.TxbSwaggerDocumentTitle.Location = New System.Drawing.Point(82, 192)
        Me.TxbSwaggerDocumentTitle.MaxLength = 512
        Me.TxbSwaggerDocumentTitle.Name = "TxbSwaggerDocumentTitle"
        Me.TxbSwaggerDocumentTitle.Size = New System.Drawing.Size(300, 20)
        Me.TxbSwaggerDocumentTitle.TabIndex = 61
        '
        'Label23
        '
        Me.Label23.AutoSize = True
        Me.Label23.Location = New System.Drawing.Point(9, 195)
        Me.Label23.Name = "Label23"
        Me.Label23.Size = New System.Drawing.Size(67, 13)
        Me.Label23.TabIndex = 62
        Me.Label23.Text = "Titulo URL"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.TxbSwaggerContactName)
        Me.GroupBox1.Controls.Add(Me.TxbSwaggerContactEmail)
        Me.GroupBox1.Controls.Add(Me.Label20)
        Me.GroupBox1.Controls.Add(Me.Label22)
        Me.GroupBox1.Controls.Add(Me.Label21)
        Me.GroupBox1.Controls.Add(Me.TxbSwaggerContactURL)
        Me.GroupBox1.Location = New System.Drawing.Point(9, 104)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(382, 74)
        Me.GroupBox1.TabIndex = 61
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Contacto"
        '
        'TxbSwaggerContactName
        '
        Me.TxbSwaggerContactName.Location = New System.Drawing.Point(58, 18)
        Me.TxbSwaggerContactName.MaxLength = 512
        Me.TxbSwaggerContactName.Name = "TxbSwaggerContactName"
        Me.TxbSwaggerContactName.Size = New System.Drawing.Size(126, 20)
        Me.TxbSwaggerContactName.TabIndex = 55
        '
        'TxbSwaggerContactEmail
        '
        Me.TxbSwaggerContactEmail.Location = New System.Drawing.Point(58, 44)
        Me.TxbSwaggerContactEmail.MaxLength = 512
        Me.TxbSwaggerContactEmail.Name = "TxbSwaggerContactEmail"
        Me.TxbSwaggerContactEmail.Size = New System.Drawing.Size(249, 20)
        Me.TxbSwaggerContactEmail.TabIndex = 59
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(9, 21)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(43, 13)
        Me.Label20.TabIndex = 56
        Me.Label20.Text = "Nombre"
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(15, 47)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(37, 13)
        Me.Label22.TabIndex = 60
        Me.Label22.Text = "Email"
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(190, 21)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(25, 13)
        Me.Label21.TabIndex = 58
        Me.Label21.Text = "URL"
        '
        'TxbSwaggerContactURL
        '
        Me.TxbSwaggerContactURL.Location = New System.Drawing.Point(218, 18)
        Me.TxbSwaggerContactURL.MaxLength = 512
        Me.TxbSwaggerContactURL.Name = "TxbSwaggerContactURL"
        Me.TxbSwaggerContactURL.Size = New System.Drawing.Size(158, 20)
        Me.TxbSwaggerContactURL.TabIndex = 57
        '
        'TxbSwaggerTermsOfServiceUrl
        '
        Me.TxbSwaggerTermsOfServiceUrl.Location = New System.Drawing.Point(85, 71)
        Me.TxbSwaggerTermsOfServiceUrl.MaxLength = 512
        Me.TxbSwaggerTermsOfServiceUrl.Name = "TxbSwaggerTermsOfServiceUrl"
        Me.TxbSwaggerTermsOfServiceUrl.Size = New System.Drawing.Size(303, 20)
        Me.TxbSwaggerTermsOfServiceUrl.TabIndex = 53
        '
        'ChkSwagModels
        '
        Me.ChkSwagModels.AutoSize = True
        Me.ChkSwagModels.Location = New System.Drawing.Point(254, 245)
        Me.ChkSwagModels.Name = "ChkSwagModels"
        Me.ChkSwagModels.Size = New System.Drawing.Size(116, 17)
        Me.ChkSwagModels.TabIndex = 46
        Me.ChkSwagModels.Text = "Mostrar Modelos"
        Me.ChkSwagModels.UseVisualStyleBackColor = True
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(6, 74)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(79, 13)
        Me.Label17.TabIndex = 54
        Me.Label17.Text = "Terminos Svc"
        '
        'TxbSwaggerDescription
        '
        Me.TxbSwaggerDescription.Location = New System.Drawing.Point(85, 45)
        Me.TxbSwaggerDescription.MaxLength = 512
        Me.TxbSwaggerDescription.Name = "TxbSwaggerDescription"
        Me.TxbSwaggerDescription.Size = New System.Drawing.Size(303, 20)
        Me.TxbSwaggerDescription.TabIndex = 52
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(6, 48)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(73, 13)
        Me.Label18.TabIndex = 51
        Me.Label18.Text = "Descripcion"
        '
        'TxbSwaggerTitle
        '
        Me.TxbSwaggerTitle.Location = New System.Drawing.Point(191, 19)
        Me.TxbSwaggerTitle.MaxLength = 512
        Me.TxbSwaggerTitle.Name = "TxbSwaggerTitle"
        Me.TxbSwaggerTitle.Size = New System.Drawing.Size(197, 20)
        Me.TxbSwaggerTitle.TabIndex = 49
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(118, 22)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(67, 13)
        Me.Label15.TabIndex = 50
        Me.Label15.Text = "Titulo Api"
        '
        'TxbSwaggerApiVersion
        '
        Me.TxbSwaggerApiVersion.Location = New System.Drawing.Point(85, 19)
        Me.TxbSwaggerApiVersion.MaxLength = 512
        Me.TxbSwaggerApiVersion.Name = "TxbSwaggerApiVersion"
        Me.TxbSwaggerApiVersion.Size = New System.Drawing.Size(27, 20)
        Me.TxbSwaggerApiVersion.TabIndex = 48
        Me.TxbSwaggerApiVersion.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'ChkAccessControl
        '
        Me.ChkAccessControl.AutoSize = True
        Me.ChkAccessControl.Location = New System.Drawing.Point(6, 245)
        Me.ChkAccessControl.Name = "ChkAccessControl"
        Me.ChkAccessControl.Size = New System.Drawing.Size(194, 17)
        Me.ChkAccessControl.TabIndex = 45
        Me.ChkAccessControl.Text = "Habilitar Usuario/Contraseña"
        Me.ChkAccessControl.UseVisualStyleBackColor = True
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(6, 22)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(73, 13)
        Me.Label16.TabIndex = 47
        Me.Label16.Text = "Version Api"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(16, 15)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(31, 13)
        Me.Label12.TabIndex = 44
        Me.Label12.Text = "Ruta"
        '
        'TxbRead
        '
        Me.TxbRead.Location = New System.Drawing.Point(412, 11)
        Me.TxbRead.Name = "TxbRead"
        Me.TxbRead.Size = New System.Drawing.Size(75, 22)
        Me.TxbRead.TabIndex = 45
        Me.TxbRead.Text = "Abrir"
        Me.TxbRead.UseVisualStyleBackColor = True
        '
        'BtnSaveCfg
        '
        Me.BtnSaveCfg.Location = New System.Drawing.Point(746, 439)
        Me.BtnSaveCfg.Name = "BtnSaveCfg"
        Me.BtnSaveCfg.Size = New System.Drawing.Size(88, 34)
        Me.BtnSaveCfg.TabIndex = 46
        Me.BtnSaveCfg.Text = "Grabar Cfg"
        Me.BtnSaveCfg.UseVisualStyleBackColor = True
        '
        'TabControl2
        '
        Me.TabControl2.Controls.Add(Me.TabPage1)
        Me.TabControl2.Controls.Add(Me.TabPage3)
        Me.TabControl2.Controls.Add(Me.TabPage2)
        Me.TabControl2.Location = New System.Drawing.Point(12, 39)
        Me.TabControl2.Name = "TabControl2"
        Me.TabControl2.SelectedIndex = 0
        Me.TabControl2.Size = New System.Drawing.Size(826, 396)
        Me.TabControl2.TabIndex = 68
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.GrpBoxUsers)
        Me.TabPage1.Location = New System.Drawing.Point(4, 22)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage1.Size = New System.Drawing.Size(818, 370)
        Me.TabPage1.TabIndex = 0
        Me.TabPage1.Text = "Usuarios"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'TabPage3
        '
        Me.TabPage3.Controls.Add(Me.GrpBoxSwagger)
        Me.TabPage3.Location = New System.Drawing.Point(4, 22)
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.Size = New System.Drawing.Size(818, 370)
        Me.TabPage3.TabIndex = 2
        Me.TabPage3.Text = "Swagger"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.GrpBoxWebConfig)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(818, 370)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Cfg"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'FrmMain
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(851, 479)
        Me.Controls.Add(Me.TabControl2)
        Me.Controls.Add(Me.BtnResetIIS)
        Me.Controls.Add(Me.BtnSaveCfg)
        Me.Controls.Add(Me.TxbRead)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.BtnValidations)
        Me.Controls.Add(Me.BtnTokensAll)
        Me.Controls.Add(Me.BtnMainPassword)
        Me.Controls.Add(Me.BtnGetPath)
        Me.Controls.Add(Me.TxbPath)
        Me.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmMain"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Usuarios API"
        CType(Me.DgvUsers, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GrpBoxUsers.ResumeLayout(False)
        Me.GrpBoxUsers.PerformLayout()
        Me.GrpBoxWebConfig.ResumeLayout(False)
        Me.GrpBoxWebConfig.PerformLayout()
        CType(Me.ErrorProvider1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GrpBoxSwagger.ResumeLayout(False)
        Me.GrpBoxSwagger.PerformLayout()
        Me.GrpSwaggerUsers.ResumeLayout(False)
        Me.GrpSwaggerUsers.PerformLayout()
        CType(Me.DgvUsersSw, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.TabControl2.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

End Class
