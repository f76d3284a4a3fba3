<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmRappi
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
        Me.BtnCatPlus = New System.Windows.Forms.Button()
        Me.DgvMenuRappi = New System.Windows.Forms.DataGridView()
        Me.BtnCfg = New System.Windows.Forms.Button()
        Me.TxbDescr = New System.Windows.Forms.TextBox()
        Me.cboCategory = New System.Windows.Forms.ComboBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxbName = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cboStock = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.cboType = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TxbPrice = New System.Windows.Forms.TextBox()
        Me.TxbImgURL = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.DtpAvailableFrom = New System.Windows.Forms.DateTimePicker()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.GPOAvailability = New System.Windows.Forms.GroupBox()
        Me.ChkDateTo = New System.Windows.Forms.CheckBox()
        Me.ChkDateFrom = New System.Windows.Forms.CheckBox()
        Me.DtpAvailableTo = New System.Windows.Forms.DateTimePicker()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.BtnToppings = New System.Windows.Forms.Button()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.NudSortingPosition = New System.Windows.Forms.NumericUpDown()
        Me.BtnAddMenuItem = New System.Windows.Forms.Button()
        Me.CboStore = New System.Windows.Forms.ComboBox()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.TxbStoreId = New System.Windows.Forms.TextBox()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.TxbSku = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.CboTablaPrecio = New System.Windows.Forms.ComboBox()
        Me.BtnImage = New System.Windows.Forms.Button()
        Me.BtnSaveMenu = New System.Windows.Forms.Button()
        Me.Label16 = New System.Windows.Forms.Label()
        Me.LblCatId = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.NCatPosition = New System.Windows.Forms.NumericUpDown()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.NMaxQty = New System.Windows.Forms.NumericUpDown()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.NMinQty = New System.Windows.Forms.NumericUpDown()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TxbMenuId = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.TxbMenuName = New System.Windows.Forms.TextBox()
        Me.Label19 = New System.Windows.Forms.Label()
        Me.BtnMenus = New System.Windows.Forms.Button()
        Me.LblPluId = New System.Windows.Forms.Label()
        Me.BtnGetMenuRappi = New System.Windows.Forms.Button()
        Me.TxbPlu = New System.Windows.Forms.TextBox()
        Me.Label20 = New System.Windows.Forms.Label()
        CType(Me.DgvMenuRappi, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GPOAvailability.SuspendLayout()
        CType(Me.NudSortingPosition, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        CType(Me.NCatPosition, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NMaxQty, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NMinQty, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'BtnCatPlus
        '
        Me.BtnCatPlus.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnCatPlus.Location = New System.Drawing.Point(774, 53)
        Me.BtnCatPlus.Name = "BtnCatPlus"
        Me.BtnCatPlus.Size = New System.Drawing.Size(100, 40)
        Me.BtnCatPlus.TabIndex = 0
        Me.BtnCatPlus.Text = "Catalogo PLUs GallaDex"
        Me.BtnCatPlus.UseVisualStyleBackColor = True
        '
        'DgvMenuRappi
        '
        Me.DgvMenuRappi.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DgvMenuRappi.Location = New System.Drawing.Point(12, 12)
        Me.DgvMenuRappi.Name = "DgvMenuRappi"
        Me.DgvMenuRappi.Size = New System.Drawing.Size(462, 591)
        Me.DgvMenuRappi.TabIndex = 1
        '
        'BtnCfg
        '
        Me.BtnCfg.Location = New System.Drawing.Point(774, 7)
        Me.BtnCfg.Name = "BtnCfg"
        Me.BtnCfg.Size = New System.Drawing.Size(100, 40)
        Me.BtnCfg.TabIndex = 2
        Me.BtnCfg.Text = "Configuracion Tiendas"
        Me.BtnCfg.UseVisualStyleBackColor = True
        '
        'TxbDescr
        '
        Me.TxbDescr.Location = New System.Drawing.Point(564, 330)
        Me.TxbDescr.MaxLength = 150
        Me.TxbDescr.Multiline = True
        Me.TxbDescr.Name = "TxbDescr"
        Me.TxbDescr.Size = New System.Drawing.Size(310, 61)
        Me.TxbDescr.TabIndex = 3
        '
        'cboCategory
        '
        Me.cboCategory.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCategory.FormattingEnabled = True
        Me.cboCategory.Location = New System.Drawing.Point(18, 17)
        Me.cboCategory.Name = "cboCategory"
        Me.cboCategory.Size = New System.Drawing.Size(277, 21)
        Me.cboCategory.TabIndex = 5
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(516, 307)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(49, 13)
        Me.Label2.TabIndex = 6
        Me.Label2.Text = "Nombre:"
        '
        'TxbName
        '
        Me.TxbName.Location = New System.Drawing.Point(564, 304)
        Me.TxbName.MaxLength = 40
        Me.TxbName.Name = "TxbName"
        Me.TxbName.Size = New System.Drawing.Size(310, 20)
        Me.TxbName.TabIndex = 7
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(486, 333)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(79, 13)
        Me.Label3.TabIndex = 8
        Me.Label3.Text = "Descripcion:"
        '
        'cboStock
        '
        Me.cboStock.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboStock.FormattingEnabled = True
        Me.cboStock.Items.AddRange(New Object() {"Disponible", "No Disponible"})
        Me.cboStock.Location = New System.Drawing.Point(564, 397)
        Me.cboStock.Name = "cboStock"
        Me.cboStock.Size = New System.Drawing.Size(106, 21)
        Me.cboStock.TabIndex = 10
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(522, 400)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(43, 13)
        Me.Label4.TabIndex = 9
        Me.Label4.Text = "Stock:"
        '
        'cboType
        '
        Me.cboType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboType.FormattingEnabled = True
        Me.cboType.Items.AddRange(New Object() {"Producto"})
        Me.cboType.Location = New System.Drawing.Point(768, 397)
        Me.cboType.Name = "cboType"
        Me.cboType.Size = New System.Drawing.Size(106, 21)
        Me.cboType.TabIndex = 12
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(732, 400)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(37, 13)
        Me.Label5.TabIndex = 11
        Me.Label5.Text = "Tipo:"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(516, 429)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(49, 13)
        Me.Label6.TabIndex = 13
        Me.Label6.Text = "Precio:"
        '
        'TxbPrice
        '
        Me.TxbPrice.Location = New System.Drawing.Point(564, 426)
        Me.TxbPrice.MaxLength = 12
        Me.TxbPrice.Name = "TxbPrice"
        Me.TxbPrice.Size = New System.Drawing.Size(92, 20)
        Me.TxbPrice.TabIndex = 14
        Me.TxbPrice.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'TxbImgURL
        '
        Me.TxbImgURL.Location = New System.Drawing.Point(564, 452)
        Me.TxbImgURL.MaxLength = 512
        Me.TxbImgURL.Name = "TxbImgURL"
        Me.TxbImgURL.Size = New System.Drawing.Size(310, 20)
        Me.TxbImgURL.TabIndex = 16
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(492, 455)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(73, 13)
        Me.Label7.TabIndex = 15
        Me.Label7.Text = "URL Imagen:"
        '
        'DtpAvailableFrom
        '
        Me.DtpAvailableFrom.CustomFormat = "yyyy/MM/dd HH:mm:ss"
        Me.DtpAvailableFrom.DropDownAlign = System.Windows.Forms.LeftRightAlignment.Right
        Me.DtpAvailableFrom.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DtpAvailableFrom.Location = New System.Drawing.Point(118, 15)
        Me.DtpAvailableFrom.Name = "DtpAvailableFrom"
        Me.DtpAvailableFrom.Size = New System.Drawing.Size(155, 20)
        Me.DtpAvailableFrom.TabIndex = 17
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(39, 19)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(79, 13)
        Me.Label8.TabIndex = 18
        Me.Label8.Text = "A Partir De:"
        '
        'GPOAvailability
        '
        Me.GPOAvailability.Controls.Add(Me.ChkDateTo)
        Me.GPOAvailability.Controls.Add(Me.ChkDateFrom)
        Me.GPOAvailability.Controls.Add(Me.DtpAvailableTo)
        Me.GPOAvailability.Controls.Add(Me.Label9)
        Me.GPOAvailability.Controls.Add(Me.DtpAvailableFrom)
        Me.GPOAvailability.Controls.Add(Me.Label8)
        Me.GPOAvailability.Location = New System.Drawing.Point(582, 478)
        Me.GPOAvailability.Name = "GPOAvailability"
        Me.GPOAvailability.Size = New System.Drawing.Size(292, 75)
        Me.GPOAvailability.TabIndex = 19
        Me.GPOAvailability.TabStop = False
        '
        'ChkDateTo
        '
        Me.ChkDateTo.AutoSize = True
        Me.ChkDateTo.Location = New System.Drawing.Point(18, 50)
        Me.ChkDateTo.Name = "ChkDateTo"
        Me.ChkDateTo.Size = New System.Drawing.Size(15, 14)
        Me.ChkDateTo.TabIndex = 22
        Me.ChkDateTo.UseVisualStyleBackColor = True
        '
        'ChkDateFrom
        '
        Me.ChkDateFrom.AutoSize = True
        Me.ChkDateFrom.Location = New System.Drawing.Point(18, 19)
        Me.ChkDateFrom.Name = "ChkDateFrom"
        Me.ChkDateFrom.Size = New System.Drawing.Size(15, 14)
        Me.ChkDateFrom.TabIndex = 21
        Me.ChkDateFrom.UseVisualStyleBackColor = True
        '
        'DtpAvailableTo
        '
        Me.DtpAvailableTo.CustomFormat = "yyyy/MM/dd HH:mm:ss"
        Me.DtpAvailableTo.DropDownAlign = System.Windows.Forms.LeftRightAlignment.Right
        Me.DtpAvailableTo.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DtpAvailableTo.Location = New System.Drawing.Point(118, 44)
        Me.DtpAvailableTo.Name = "DtpAvailableTo"
        Me.DtpAvailableTo.Size = New System.Drawing.Size(155, 20)
        Me.DtpAvailableTo.TabIndex = 19
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(75, 48)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(43, 13)
        Me.Label9.TabIndex = 20
        Me.Label9.Text = "Hasta:"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(485, 490)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(97, 13)
        Me.Label10.TabIndex = 20
        Me.Label10.Text = "Disponibilidad:"
        '
        'BtnToppings
        '
        Me.BtnToppings.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnToppings.Location = New System.Drawing.Point(562, 559)
        Me.BtnToppings.Name = "BtnToppings"
        Me.BtnToppings.Size = New System.Drawing.Size(65, 25)
        Me.BtnToppings.TabIndex = 21
        Me.BtnToppings.Text = "Extras"
        Me.BtnToppings.UseVisualStyleBackColor = True
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(504, 205)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(61, 13)
        Me.Label11.TabIndex = 22
        Me.Label11.Text = "Posicion:"
        '
        'NudSortingPosition
        '
        Me.NudSortingPosition.Font = New System.Drawing.Font("Consolas", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NudSortingPosition.Location = New System.Drawing.Point(564, 201)
        Me.NudSortingPosition.Name = "NudSortingPosition"
        Me.NudSortingPosition.ReadOnly = True
        Me.NudSortingPosition.Size = New System.Drawing.Size(40, 23)
        Me.NudSortingPosition.TabIndex = 23
        Me.NudSortingPosition.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.NudSortingPosition.Value = New Decimal(New Integer() {1, 0, 0, 0})
        '
        'BtnAddMenuItem
        '
        Me.BtnAddMenuItem.Location = New System.Drawing.Point(668, 559)
        Me.BtnAddMenuItem.Name = "BtnAddMenuItem"
        Me.BtnAddMenuItem.Size = New System.Drawing.Size(64, 40)
        Me.BtnAddMenuItem.TabIndex = 24
        Me.BtnAddMenuItem.Text = "Agregar a Menu"
        Me.BtnAddMenuItem.UseVisualStyleBackColor = True
        '
        'CboStore
        '
        Me.CboStore.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboStore.FormattingEnabled = True
        Me.CboStore.Location = New System.Drawing.Point(564, 8)
        Me.CboStore.Name = "CboStore"
        Me.CboStore.Size = New System.Drawing.Size(188, 21)
        Me.CboStore.TabIndex = 25
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(516, 12)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(49, 13)
        Me.Label12.TabIndex = 26
        Me.Label12.Text = "Tienda:"
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(510, 38)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(55, 13)
        Me.Label13.TabIndex = 27
        Me.Label13.Text = "StoreId:"
        '
        'TxbStoreId
        '
        Me.TxbStoreId.Location = New System.Drawing.Point(564, 35)
        Me.TxbStoreId.MaxLength = 40
        Me.TxbStoreId.Name = "TxbStoreId"
        Me.TxbStoreId.ReadOnly = True
        Me.TxbStoreId.Size = New System.Drawing.Size(92, 20)
        Me.TxbStoreId.TabIndex = 28
        '
        'Button1
        '
        Me.Button1.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Button1.Location = New System.Drawing.Point(774, 205)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(100, 20)
        Me.Button1.TabIndex = 29
        Me.Button1.Text = "Categorias"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'TxbSku
        '
        Me.TxbSku.Font = New System.Drawing.Font("Consolas", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxbSku.Location = New System.Drawing.Point(564, 141)
        Me.TxbSku.MaxLength = 20
        Me.TxbSku.Name = "TxbSku"
        Me.TxbSku.ReadOnly = True
        Me.TxbSku.Size = New System.Drawing.Size(78, 23)
        Me.TxbSku.TabIndex = 31
        Me.TxbSku.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Location = New System.Drawing.Point(534, 144)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(31, 13)
        Me.Label14.TabIndex = 30
        Me.Label14.Text = "SKU:"
        '
        'CboTablaPrecio
        '
        Me.CboTablaPrecio.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboTablaPrecio.Font = New System.Drawing.Font("Consolas", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CboTablaPrecio.FormattingEnabled = True
        Me.CboTablaPrecio.Items.AddRange(New Object() {"Tabla 1", "Tabla 2", "Tabla 3", "Tabla 4", "Tabla 5", "Tabla 6", "Tabla 7", "Tabla 8", "Tabla 9"})
        Me.CboTablaPrecio.Location = New System.Drawing.Point(662, 426)
        Me.CboTablaPrecio.Name = "CboTablaPrecio"
        Me.CboTablaPrecio.Size = New System.Drawing.Size(88, 23)
        Me.CboTablaPrecio.TabIndex = 32
        '
        'BtnImage
        '
        Me.BtnImage.Location = New System.Drawing.Point(799, 426)
        Me.BtnImage.Name = "BtnImage"
        Me.BtnImage.Size = New System.Drawing.Size(75, 23)
        Me.BtnImage.TabIndex = 33
        Me.BtnImage.Text = "Imagen"
        Me.BtnImage.UseVisualStyleBackColor = True
        '
        'BtnSaveMenu
        '
        Me.BtnSaveMenu.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnSaveMenu.Location = New System.Drawing.Point(774, 559)
        Me.BtnSaveMenu.Name = "BtnSaveMenu"
        Me.BtnSaveMenu.Size = New System.Drawing.Size(100, 40)
        Me.BtnSaveMenu.TabIndex = 34
        Me.BtnSaveMenu.Text = "Salvar Menu"
        Me.BtnSaveMenu.UseVisualStyleBackColor = True
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(498, 245)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(67, 13)
        Me.Label16.TabIndex = 36
        Me.Label16.Text = "Categoria:"
        '
        'LblCatId
        '
        Me.LblCatId.Location = New System.Drawing.Point(250, 15)
        Me.LblCatId.Name = "LblCatId"
        Me.LblCatId.Size = New System.Drawing.Size(54, 22)
        Me.LblCatId.TabIndex = 40
        Me.LblCatId.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.cboCategory)
        Me.GroupBox1.Controls.Add(Me.NCatPosition)
        Me.GroupBox1.Controls.Add(Me.Label17)
        Me.GroupBox1.Controls.Add(Me.LblCatId)
        Me.GroupBox1.Controls.Add(Me.NMaxQty)
        Me.GroupBox1.Controls.Add(Me.Label15)
        Me.GroupBox1.Controls.Add(Me.NMinQty)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Location = New System.Drawing.Point(564, 225)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(310, 70)
        Me.GroupBox1.TabIndex = 35
        Me.GroupBox1.TabStop = False
        '
        'NCatPosition
        '
        Me.NCatPosition.Font = New System.Drawing.Font("Consolas", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NCatPosition.Location = New System.Drawing.Point(77, 42)
        Me.NCatPosition.Name = "NCatPosition"
        Me.NCatPosition.ReadOnly = True
        Me.NCatPosition.Size = New System.Drawing.Size(40, 23)
        Me.NCatPosition.TabIndex = 42
        Me.NCatPosition.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label17
        '
        Me.Label17.AutoSize = True
        Me.Label17.Location = New System.Drawing.Point(17, 46)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(61, 13)
        Me.Label17.TabIndex = 41
        Me.Label17.Text = "Posicion:"
        '
        'NMaxQty
        '
        Me.NMaxQty.Font = New System.Drawing.Font("Consolas", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NMaxQty.Location = New System.Drawing.Point(255, 42)
        Me.NMaxQty.Name = "NMaxQty"
        Me.NMaxQty.ReadOnly = True
        Me.NMaxQty.Size = New System.Drawing.Size(40, 23)
        Me.NMaxQty.TabIndex = 39
        Me.NMaxQty.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.NMaxQty.Visible = False
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(225, 46)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(31, 13)
        Me.Label15.TabIndex = 38
        Me.Label15.Text = "Max:"
        Me.Label15.Visible = False
        '
        'NMinQty
        '
        Me.NMinQty.Font = New System.Drawing.Font("Consolas", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NMinQty.Location = New System.Drawing.Point(166, 42)
        Me.NMinQty.Name = "NMinQty"
        Me.NMinQty.ReadOnly = True
        Me.NMinQty.Size = New System.Drawing.Size(40, 23)
        Me.NMinQty.TabIndex = 37
        Me.NMinQty.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.NMinQty.Visible = False
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(136, 47)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(31, 13)
        Me.Label1.TabIndex = 36
        Me.Label1.Text = "Min:"
        Me.Label1.Visible = False
        '
        'TxbMenuId
        '
        Me.TxbMenuId.Location = New System.Drawing.Point(720, 35)
        Me.TxbMenuId.MaxLength = 40
        Me.TxbMenuId.Name = "TxbMenuId"
        Me.TxbMenuId.ReadOnly = True
        Me.TxbMenuId.Size = New System.Drawing.Size(32, 20)
        Me.TxbMenuId.TabIndex = 37
        Me.TxbMenuId.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Location = New System.Drawing.Point(672, 38)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(49, 13)
        Me.Label18.TabIndex = 38
        Me.Label18.Text = "MenuId:"
        '
        'TxbMenuName
        '
        Me.TxbMenuName.Location = New System.Drawing.Point(564, 61)
        Me.TxbMenuName.MaxLength = 40
        Me.TxbMenuName.Name = "TxbMenuName"
        Me.TxbMenuName.ReadOnly = True
        Me.TxbMenuName.Size = New System.Drawing.Size(188, 20)
        Me.TxbMenuName.TabIndex = 40
        '
        'Label19
        '
        Me.Label19.AutoSize = True
        Me.Label19.Location = New System.Drawing.Point(504, 64)
        Me.Label19.Name = "Label19"
        Me.Label19.Size = New System.Drawing.Size(61, 13)
        Me.Label19.TabIndex = 39
        Me.Label19.Text = "MenuName:"
        '
        'BtnMenus
        '
        Me.BtnMenus.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnMenus.Location = New System.Drawing.Point(774, 99)
        Me.BtnMenus.Name = "BtnMenus"
        Me.BtnMenus.Size = New System.Drawing.Size(100, 40)
        Me.BtnMenus.TabIndex = 41
        Me.BtnMenus.Text = "Menus"
        Me.BtnMenus.UseVisualStyleBackColor = True
        '
        'LblPluId
        '
        Me.LblPluId.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.LblPluId.Location = New System.Drawing.Point(564, 99)
        Me.LblPluId.Name = "LblPluId"
        Me.LblPluId.Size = New System.Drawing.Size(42, 20)
        Me.LblPluId.TabIndex = 42
        Me.LblPluId.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'BtnGetMenuRappi
        '
        Me.BtnGetMenuRappi.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnGetMenuRappi.Location = New System.Drawing.Point(774, 145)
        Me.BtnGetMenuRappi.Name = "BtnGetMenuRappi"
        Me.BtnGetMenuRappi.Size = New System.Drawing.Size(100, 40)
        Me.BtnGetMenuRappi.TabIndex = 43
        Me.BtnGetMenuRappi.Text = "Traer Menu de Rappi"
        Me.BtnGetMenuRappi.UseVisualStyleBackColor = True
        '
        'TxbPlu
        '
        Me.TxbPlu.Font = New System.Drawing.Font("Consolas", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxbPlu.Location = New System.Drawing.Point(564, 170)
        Me.TxbPlu.MaxLength = 5
        Me.TxbPlu.Name = "TxbPlu"
        Me.TxbPlu.Size = New System.Drawing.Size(40, 23)
        Me.TxbPlu.TabIndex = 44
        Me.TxbPlu.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label20
        '
        Me.Label20.AutoSize = True
        Me.Label20.Location = New System.Drawing.Point(534, 175)
        Me.Label20.Name = "Label20"
        Me.Label20.Size = New System.Drawing.Size(31, 13)
        Me.Label20.TabIndex = 45
        Me.Label20.Text = "PLU:"
        '
        'FrmRappi
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(893, 621)
        Me.Controls.Add(Me.TxbPlu)
        Me.Controls.Add(Me.Label20)
        Me.Controls.Add(Me.BtnGetMenuRappi)
        Me.Controls.Add(Me.LblPluId)
        Me.Controls.Add(Me.BtnMenus)
        Me.Controls.Add(Me.TxbMenuName)
        Me.Controls.Add(Me.Label19)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.TxbDescr)
        Me.Controls.Add(Me.CboStore)
        Me.Controls.Add(Me.TxbMenuId)
        Me.Controls.Add(Me.Label18)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.BtnSaveMenu)
        Me.Controls.Add(Me.BtnImage)
        Me.Controls.Add(Me.CboTablaPrecio)
        Me.Controls.Add(Me.TxbSku)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.Button1)
        Me.Controls.Add(Me.TxbStoreId)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.BtnAddMenuItem)
        Me.Controls.Add(Me.NudSortingPosition)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.BtnToppings)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.GPOAvailability)
        Me.Controls.Add(Me.TxbImgURL)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.TxbPrice)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.cboType)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.cboStock)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TxbName)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.BtnCfg)
        Me.Controls.Add(Me.DgvMenuRappi)
        Me.Controls.Add(Me.BtnCatPlus)
        Me.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.Name = "FrmRappi"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Menu Rappi"
        CType(Me.DgvMenuRappi, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GPOAvailability.ResumeLayout(False)
        Me.GPOAvailability.PerformLayout()
        CType(Me.NudSortingPosition, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.NCatPosition, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NMaxQty, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NMinQty, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents BtnCatPlus As System.Windows.Forms.Button
    Friend WithEvents DgvMenuRappi As System.Windows.Forms.DataGridView
    Friend WithEvents BtnCfg As System.Windows.Forms.Button
    Friend WithEvents TxbDescr As System.Windows.Forms.TextBox
    Friend WithEvents cboCategory As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TxbName As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cboStock As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents cboType As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TxbPrice As System.Windows.Forms.TextBox
    Friend WithEvents TxbImgURL As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents DtpAvailableFrom As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents GPOAvailability As System.Windows.Forms.GroupBox
    Friend WithEvents DtpAvailableTo As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents BtnToppings As System.Windows.Forms.Button
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents NudSortingPosition As System.Windows.Forms.NumericUpDown
    Friend WithEvents BtnAddMenuItem As System.Windows.Forms.Button
    Friend WithEvents CboStore As System.Windows.Forms.ComboBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents TxbStoreId As System.Windows.Forms.TextBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents TxbSku As System.Windows.Forms.TextBox
    Friend WithEvents Label14 As System.Windows.Forms.Label
    Friend WithEvents CboTablaPrecio As System.Windows.Forms.ComboBox
    Friend WithEvents BtnImage As System.Windows.Forms.Button
    Friend WithEvents BtnSaveMenu As System.Windows.Forms.Button
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents LblCatId As System.Windows.Forms.Label
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents NCatPosition As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents NMaxQty As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents NMinQty As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TxbMenuId As System.Windows.Forms.TextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents TxbMenuName As System.Windows.Forms.TextBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents BtnMenus As System.Windows.Forms.Button
    Friend WithEvents LblPluId As System.Windows.Forms.Label
    Friend WithEvents BtnGetMenuRappi As System.Windows.Forms.Button
    Friend WithEvents ChkDateTo As System.Windows.Forms.CheckBox
    Friend WithEvents ChkDateFrom As System.Windows.Forms.CheckBox
    Friend WithEvents TxbPlu As System.Windows.Forms.TextBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
End Class
