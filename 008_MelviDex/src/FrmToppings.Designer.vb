<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmToppings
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
        Me.Label16 = New System.Windows.Forms.Label()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.NCatPosition = New System.Windows.Forms.NumericUpDown()
        Me.Label17 = New System.Windows.Forms.Label()
        Me.LblCatId = New System.Windows.Forms.Label()
        Me.NMaxQty = New System.Windows.Forms.NumericUpDown()
        Me.Label15 = New System.Windows.Forms.Label()
        Me.NMinQty = New System.Windows.Forms.NumericUpDown()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cboCategory = New System.Windows.Forms.ComboBox()
        Me.BtnImage = New System.Windows.Forms.Button()
        Me.CboTablaPrecio = New System.Windows.Forms.ComboBox()
        Me.TxbSku = New System.Windows.Forms.TextBox()
        Me.Label14 = New System.Windows.Forms.Label()
        Me.BtnToppingCats = New System.Windows.Forms.Button()
        Me.BtnAddMenuItem = New System.Windows.Forms.Button()
        Me.NudSortingPosition = New System.Windows.Forms.NumericUpDown()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.Label10 = New System.Windows.Forms.Label()
        Me.GPOAvailability = New System.Windows.Forms.GroupBox()
        Me.DtpAvailableTo = New System.Windows.Forms.DateTimePicker()
        Me.Label9 = New System.Windows.Forms.Label()
        Me.DtpAvailableFrom = New System.Windows.Forms.DateTimePicker()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.TxbImgURL = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TxbPrice = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cboType = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cboStock = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TxbName = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxbDescr = New System.Windows.Forms.TextBox()
        Me.DgvMenuRappi = New System.Windows.Forms.DataGridView()
        Me.TxbItemName = New System.Windows.Forms.TextBox()
        Me.Label18 = New System.Windows.Forms.Label()
        Me.GroupBox1.SuspendLayout()
        CType(Me.NCatPosition, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NMaxQty, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NMinQty, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NudSortingPosition, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GPOAvailability.SuspendLayout()
        CType(Me.DgvMenuRappi, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.Location = New System.Drawing.Point(385, 157)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(67, 13)
        Me.Label16.TabIndex = 69
        Me.Label16.Text = "Categoria:"
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.NCatPosition)
        Me.GroupBox1.Controls.Add(Me.Label17)
        Me.GroupBox1.Controls.Add(Me.LblCatId)
        Me.GroupBox1.Controls.Add(Me.NMaxQty)
        Me.GroupBox1.Controls.Add(Me.Label15)
        Me.GroupBox1.Controls.Add(Me.NMinQty)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Controls.Add(Me.cboCategory)
        Me.GroupBox1.Location = New System.Drawing.Point(458, 154)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(310, 70)
        Me.GroupBox1.TabIndex = 68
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
        Me.Label17.Location = New System.Drawing.Point(14, 46)
        Me.Label17.Name = "Label17"
        Me.Label17.Size = New System.Drawing.Size(61, 13)
        Me.Label17.TabIndex = 41
        Me.Label17.Text = "Posicion:"
        '
        'LblCatId
        '
        Me.LblCatId.Location = New System.Drawing.Point(250, 15)
        Me.LblCatId.Name = "LblCatId"
        Me.LblCatId.Size = New System.Drawing.Size(54, 22)
        Me.LblCatId.TabIndex = 40
        Me.LblCatId.TextAlign = System.Drawing.ContentAlignment.MiddleCenter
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
        '
        'Label15
        '
        Me.Label15.AutoSize = True
        Me.Label15.Location = New System.Drawing.Point(222, 46)
        Me.Label15.Name = "Label15"
        Me.Label15.Size = New System.Drawing.Size(31, 13)
        Me.Label15.TabIndex = 38
        Me.Label15.Text = "Max:"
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
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(133, 47)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(31, 13)
        Me.Label1.TabIndex = 36
        Me.Label1.Text = "Min:"
        '
        'cboCategory
        '
        Me.cboCategory.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboCategory.FormattingEnabled = True
        Me.cboCategory.Location = New System.Drawing.Point(18, 17)
        Me.cboCategory.Name = "cboCategory"
        Me.cboCategory.Size = New System.Drawing.Size(195, 21)
        Me.cboCategory.TabIndex = 5
        '
        'BtnImage
        '
        Me.BtnImage.Location = New System.Drawing.Point(325, 274)
        Me.BtnImage.Name = "BtnImage"
        Me.BtnImage.Size = New System.Drawing.Size(75, 23)
        Me.BtnImage.TabIndex = 66
        Me.BtnImage.Text = "Imagen"
        Me.BtnImage.UseVisualStyleBackColor = True
        Me.BtnImage.Visible = False
        '
        'CboTablaPrecio
        '
        Me.CboTablaPrecio.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboTablaPrecio.FormattingEnabled = True
        Me.CboTablaPrecio.Items.AddRange(New Object() {"Tabla 1", "Tabla 2", "Tabla 3", "Tabla 4", "Tabla 5", "Tabla 6", "Tabla 7", "Tabla 8", "Tabla 9"})
        Me.CboTablaPrecio.Location = New System.Drawing.Point(556, 297)
        Me.CboTablaPrecio.Name = "CboTablaPrecio"
        Me.CboTablaPrecio.Size = New System.Drawing.Size(88, 21)
        Me.CboTablaPrecio.TabIndex = 65
        '
        'TxbSku
        '
        Me.TxbSku.Font = New System.Drawing.Font("Consolas", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxbSku.Location = New System.Drawing.Point(458, 41)
        Me.TxbSku.MaxLength = 40
        Me.TxbSku.Name = "TxbSku"
        Me.TxbSku.ReadOnly = True
        Me.TxbSku.Size = New System.Drawing.Size(40, 23)
        Me.TxbSku.TabIndex = 64
        '
        'Label14
        '
        Me.Label14.AutoSize = True
        Me.Label14.Font = New System.Drawing.Font("Consolas", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label14.Location = New System.Drawing.Point(421, 44)
        Me.Label14.Name = "Label14"
        Me.Label14.Size = New System.Drawing.Size(35, 15)
        Me.Label14.TabIndex = 63
        Me.Label14.Text = "SKU:"
        '
        'BtnToppingCats
        '
        Me.BtnToppingCats.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.BtnToppingCats.Location = New System.Drawing.Point(668, 132)
        Me.BtnToppingCats.Name = "BtnToppingCats"
        Me.BtnToppingCats.Size = New System.Drawing.Size(100, 20)
        Me.BtnToppingCats.TabIndex = 62
        Me.BtnToppingCats.Text = "Categorias"
        Me.BtnToppingCats.UseVisualStyleBackColor = True
        '
        'BtnAddMenuItem
        '
        Me.BtnAddMenuItem.Location = New System.Drawing.Point(683, 332)
        Me.BtnAddMenuItem.Name = "BtnAddMenuItem"
        Me.BtnAddMenuItem.Size = New System.Drawing.Size(85, 40)
        Me.BtnAddMenuItem.TabIndex = 57
        Me.BtnAddMenuItem.Text = "Agregar a Producto"
        Me.BtnAddMenuItem.UseVisualStyleBackColor = True
        '
        'NudSortingPosition
        '
        Me.NudSortingPosition.Font = New System.Drawing.Font("Consolas", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NudSortingPosition.Location = New System.Drawing.Point(458, 129)
        Me.NudSortingPosition.Name = "NudSortingPosition"
        Me.NudSortingPosition.ReadOnly = True
        Me.NudSortingPosition.Size = New System.Drawing.Size(40, 23)
        Me.NudSortingPosition.TabIndex = 56
        Me.NudSortingPosition.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(395, 133)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(61, 13)
        Me.Label11.TabIndex = 55
        Me.Label11.Text = "Posicion:"
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(-13, 207)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(97, 13)
        Me.Label10.TabIndex = 53
        Me.Label10.Text = "Disponibilidad:"
        Me.Label10.Visible = False
        '
        'GPOAvailability
        '
        Me.GPOAvailability.Controls.Add(Me.DtpAvailableTo)
        Me.GPOAvailability.Controls.Add(Me.Label9)
        Me.GPOAvailability.Controls.Add(Me.DtpAvailableFrom)
        Me.GPOAvailability.Controls.Add(Me.Label8)
        Me.GPOAvailability.Location = New System.Drawing.Point(90, 195)
        Me.GPOAvailability.Name = "GPOAvailability"
        Me.GPOAvailability.Size = New System.Drawing.Size(292, 75)
        Me.GPOAvailability.TabIndex = 52
        Me.GPOAvailability.TabStop = False
        Me.GPOAvailability.Visible = False
        '
        'DtpAvailableTo
        '
        Me.DtpAvailableTo.CustomFormat = "yyyy/MM/dd HH:mm:ss"
        Me.DtpAvailableTo.DropDownAlign = System.Windows.Forms.LeftRightAlignment.Right
        Me.DtpAvailableTo.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DtpAvailableTo.Location = New System.Drawing.Point(88, 44)
        Me.DtpAvailableTo.Name = "DtpAvailableTo"
        Me.DtpAvailableTo.Size = New System.Drawing.Size(155, 20)
        Me.DtpAvailableTo.TabIndex = 19
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(45, 48)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(43, 13)
        Me.Label9.TabIndex = 20
        Me.Label9.Text = "Hasta:"
        '
        'DtpAvailableFrom
        '
        Me.DtpAvailableFrom.CustomFormat = "yyyy/MM/dd HH:mm:ss"
        Me.DtpAvailableFrom.DropDownAlign = System.Windows.Forms.LeftRightAlignment.Right
        Me.DtpAvailableFrom.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DtpAvailableFrom.Location = New System.Drawing.Point(88, 12)
        Me.DtpAvailableFrom.Name = "DtpAvailableFrom"
        Me.DtpAvailableFrom.Size = New System.Drawing.Size(155, 20)
        Me.DtpAvailableFrom.TabIndex = 17
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(9, 16)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(79, 13)
        Me.Label8.TabIndex = 18
        Me.Label8.Text = "A Partir De:"
        '
        'TxbImgURL
        '
        Me.TxbImgURL.Location = New System.Drawing.Point(90, 300)
        Me.TxbImgURL.MaxLength = 512
        Me.TxbImgURL.Name = "TxbImgURL"
        Me.TxbImgURL.Size = New System.Drawing.Size(310, 20)
        Me.TxbImgURL.TabIndex = 51
        Me.TxbImgURL.Visible = False
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(15, 303)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(73, 13)
        Me.Label7.TabIndex = 50
        Me.Label7.Text = "URL Imagen:"
        Me.Label7.Visible = False
        '
        'TxbPrice
        '
        Me.TxbPrice.Location = New System.Drawing.Point(458, 297)
        Me.TxbPrice.MaxLength = 12
        Me.TxbPrice.Name = "TxbPrice"
        Me.TxbPrice.Size = New System.Drawing.Size(92, 20)
        Me.TxbPrice.TabIndex = 49
        Me.TxbPrice.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(407, 300)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(49, 13)
        Me.Label6.TabIndex = 48
        Me.Label6.Text = "Precio:"
        '
        'cboType
        '
        Me.cboType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboType.FormattingEnabled = True
        Me.cboType.Items.AddRange(New Object() {"Producto"})
        Me.cboType.Location = New System.Drawing.Point(662, 268)
        Me.cboType.Name = "cboType"
        Me.cboType.Size = New System.Drawing.Size(106, 21)
        Me.cboType.TabIndex = 47
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(623, 271)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(37, 13)
        Me.Label5.TabIndex = 46
        Me.Label5.Text = "Tipo:"
        '
        'cboStock
        '
        Me.cboStock.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboStock.FormattingEnabled = True
        Me.cboStock.Items.AddRange(New Object() {"Disponible", "No Disponible"})
        Me.cboStock.Location = New System.Drawing.Point(458, 268)
        Me.cboStock.Name = "cboStock"
        Me.cboStock.Size = New System.Drawing.Size(106, 21)
        Me.cboStock.TabIndex = 45
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(413, 271)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(43, 13)
        Me.Label4.TabIndex = 44
        Me.Label4.Text = "Stock:"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(9, 88)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(79, 13)
        Me.Label3.TabIndex = 43
        Me.Label3.Text = "Descripcion:"
        Me.Label3.Visible = False
        '
        'TxbName
        '
        Me.TxbName.Location = New System.Drawing.Point(458, 233)
        Me.TxbName.MaxLength = 40
        Me.TxbName.Name = "TxbName"
        Me.TxbName.Size = New System.Drawing.Size(310, 20)
        Me.TxbName.TabIndex = 42
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(407, 236)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(49, 13)
        Me.Label2.TabIndex = 41
        Me.Label2.Text = "Nombre:"
        '
        'TxbDescr
        '
        Me.TxbDescr.Location = New System.Drawing.Point(90, 85)
        Me.TxbDescr.MaxLength = 150
        Me.TxbDescr.Multiline = True
        Me.TxbDescr.Name = "TxbDescr"
        Me.TxbDescr.Size = New System.Drawing.Size(310, 61)
        Me.TxbDescr.TabIndex = 40
        Me.TxbDescr.Visible = False
        '
        'DgvMenuRappi
        '
        Me.DgvMenuRappi.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DgvMenuRappi.Location = New System.Drawing.Point(12, 12)
        Me.DgvMenuRappi.Name = "DgvMenuRappi"
        Me.DgvMenuRappi.Size = New System.Drawing.Size(360, 360)
        Me.DgvMenuRappi.TabIndex = 38
        '
        'TxbItemName
        '
        Me.TxbItemName.Font = New System.Drawing.Font("Consolas", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TxbItemName.Location = New System.Drawing.Point(458, 12)
        Me.TxbItemName.MaxLength = 40
        Me.TxbItemName.Name = "TxbItemName"
        Me.TxbItemName.ReadOnly = True
        Me.TxbItemName.Size = New System.Drawing.Size(304, 23)
        Me.TxbItemName.TabIndex = 71
        '
        'Label18
        '
        Me.Label18.AutoSize = True
        Me.Label18.Font = New System.Drawing.Font("Consolas", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label18.Location = New System.Drawing.Point(400, 15)
        Me.Label18.Name = "Label18"
        Me.Label18.Size = New System.Drawing.Size(56, 15)
        Me.Label18.TabIndex = 70
        Me.Label18.Text = "Nombre:"
        '
        'FrmToppings
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(778, 387)
        Me.Controls.Add(Me.Label10)
        Me.Controls.Add(Me.GPOAvailability)
        Me.Controls.Add(Me.BtnAddMenuItem)
        Me.Controls.Add(Me.TxbItemName)
        Me.Controls.Add(Me.Label18)
        Me.Controls.Add(Me.Label16)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.BtnImage)
        Me.Controls.Add(Me.CboTablaPrecio)
        Me.Controls.Add(Me.TxbSku)
        Me.Controls.Add(Me.Label14)
        Me.Controls.Add(Me.BtnToppingCats)
        Me.Controls.Add(Me.NudSortingPosition)
        Me.Controls.Add(Me.Label11)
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
        Me.Controls.Add(Me.TxbDescr)
        Me.Controls.Add(Me.DgvMenuRappi)
        Me.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Name = "FrmToppings"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Extras"
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        CType(Me.NCatPosition, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NMaxQty, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NMinQty, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NudSortingPosition, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GPOAvailability.ResumeLayout(False)
        Me.GPOAvailability.PerformLayout()
        CType(Me.DgvMenuRappi, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Label16 As Label
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents NCatPosition As NumericUpDown
    Friend WithEvents Label17 As Label
    Friend WithEvents LblCatId As Label
    Friend WithEvents NMaxQty As NumericUpDown
    Friend WithEvents Label15 As Label
    Friend WithEvents NMinQty As NumericUpDown
    Friend WithEvents Label1 As Label
    Friend WithEvents cboCategory As ComboBox
    Friend WithEvents BtnImage As Button
    Friend WithEvents CboTablaPrecio As ComboBox
    Friend WithEvents TxbSku As TextBox
    Friend WithEvents Label14 As Label
    Friend WithEvents BtnToppingCats As Button
    Friend WithEvents BtnAddMenuItem As Button
    Friend WithEvents NudSortingPosition As NumericUpDown
    Friend WithEvents Label11 As Label
    Friend WithEvents Label10 As Label
    Friend WithEvents GPOAvailability As GroupBox
    Friend WithEvents DtpAvailableTo As DateTimePicker
    Friend WithEvents Label9 As Label
    Friend WithEvents DtpAvailableFrom As DateTimePicker
    Friend WithEvents Label8 As Label
    Friend WithEvents TxbImgURL As TextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents TxbPrice As TextBox
    Friend WithEvents Label6 As Label
    Friend WithEvents cboType As ComboBox
    Friend WithEvents Label5 As Label
    Friend WithEvents cboStock As ComboBox
    Friend WithEvents Label4 As Label
    Friend WithEvents Label3 As Label
    Friend WithEvents TxbName As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents TxbDescr As TextBox
    Friend WithEvents DgvMenuRappi As DataGridView
    Friend WithEvents TxbItemName As TextBox
    Friend WithEvents Label18 As Label
End Class
