<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmMenus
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
        Me.TxbMenuId = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.BtnDelete = New System.Windows.Forms.Button()
        Me.BtnAdd = New System.Windows.Forms.Button()
        Me.TxbMenuName = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.DGVRappiMenus = New System.Windows.Forms.DataGridView()
        Me.TxbMenuDate = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.Label12 = New System.Windows.Forms.Label()
        Me.CboStore = New System.Windows.Forms.ComboBox()
        Me.TxbStoreId = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.btnOpen = New System.Windows.Forms.Button()
        Me.BtnCfg = New System.Windows.Forms.Button()
        CType(Me.DGVRappiMenus, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TxbMenuId
        '
        Me.TxbMenuId.Location = New System.Drawing.Point(677, 42)
        Me.TxbMenuId.MaxLength = 40
        Me.TxbMenuId.Name = "TxbMenuId"
        Me.TxbMenuId.ReadOnly = True
        Me.TxbMenuId.Size = New System.Drawing.Size(43, 20)
        Me.TxbMenuId.TabIndex = 35
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(650, 45)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(25, 13)
        Me.Label13.TabIndex = 38
        Me.Label13.Text = "Id:"
        '
        'BtnDelete
        '
        Me.BtnDelete.Location = New System.Drawing.Point(544, 125)
        Me.BtnDelete.Name = "BtnDelete"
        Me.BtnDelete.Size = New System.Drawing.Size(55, 23)
        Me.BtnDelete.TabIndex = 34
        Me.BtnDelete.Text = "Borrar"
        Me.BtnDelete.UseVisualStyleBackColor = True
        '
        'BtnAdd
        '
        Me.BtnAdd.Location = New System.Drawing.Point(605, 125)
        Me.BtnAdd.Name = "BtnAdd"
        Me.BtnAdd.Size = New System.Drawing.Size(55, 23)
        Me.BtnAdd.TabIndex = 33
        Me.BtnAdd.Text = "Nuevo"
        Me.BtnAdd.UseVisualStyleBackColor = True
        '
        'TxbMenuName
        '
        Me.TxbMenuName.Location = New System.Drawing.Point(529, 71)
        Me.TxbMenuName.MaxLength = 30
        Me.TxbMenuName.Name = "TxbMenuName"
        Me.TxbMenuName.Size = New System.Drawing.Size(191, 20)
        Me.TxbMenuName.TabIndex = 32
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(478, 74)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(49, 13)
        Me.Label2.TabIndex = 37
        Me.Label2.Text = "Nombre:"
        '
        'DGVRappiMenus
        '
        Me.DGVRappiMenus.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGVRappiMenus.Location = New System.Drawing.Point(12, 12)
        Me.DGVRappiMenus.Name = "DGVRappiMenus"
        Me.DGVRappiMenus.Size = New System.Drawing.Size(435, 130)
        Me.DGVRappiMenus.TabIndex = 36
        '
        'TxbMenuDate
        '
        Me.TxbMenuDate.Location = New System.Drawing.Point(529, 99)
        Me.TxbMenuDate.MaxLength = 30
        Me.TxbMenuDate.Name = "TxbMenuDate"
        Me.TxbMenuDate.ReadOnly = True
        Me.TxbMenuDate.Size = New System.Drawing.Size(191, 20)
        Me.TxbMenuDate.TabIndex = 39
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(460, 102)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(67, 13)
        Me.Label1.TabIndex = 40
        Me.Label1.Text = "Fecha Mod:"
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(478, 16)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(49, 13)
        Me.Label12.TabIndex = 42
        Me.Label12.Text = "Tienda:"
        '
        'CboStore
        '
        Me.CboStore.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.CboStore.FormattingEnabled = True
        Me.CboStore.Location = New System.Drawing.Point(529, 12)
        Me.CboStore.Name = "CboStore"
        Me.CboStore.Size = New System.Drawing.Size(191, 21)
        Me.CboStore.TabIndex = 41
        '
        'TxbStoreId
        '
        Me.TxbStoreId.Location = New System.Drawing.Point(529, 42)
        Me.TxbStoreId.MaxLength = 40
        Me.TxbStoreId.Name = "TxbStoreId"
        Me.TxbStoreId.ReadOnly = True
        Me.TxbStoreId.Size = New System.Drawing.Size(88, 20)
        Me.TxbStoreId.TabIndex = 43
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(472, 45)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(55, 13)
        Me.Label3.TabIndex = 44
        Me.Label3.Text = "storeId:"
        '
        'btnOpen
        '
        Me.btnOpen.Location = New System.Drawing.Point(666, 125)
        Me.btnOpen.Name = "btnOpen"
        Me.btnOpen.Size = New System.Drawing.Size(55, 23)
        Me.btnOpen.TabIndex = 45
        Me.btnOpen.Text = "Abrir"
        Me.btnOpen.UseVisualStyleBackColor = True
        '
        'BtnCfg
        '
        Me.BtnCfg.Location = New System.Drawing.Point(463, 125)
        Me.BtnCfg.Name = "BtnCfg"
        Me.BtnCfg.Size = New System.Drawing.Size(75, 23)
        Me.BtnCfg.TabIndex = 46
        Me.BtnCfg.Text = "Tiendas"
        Me.BtnCfg.UseVisualStyleBackColor = True
        '
        'FrmMenus
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(733, 158)
        Me.Controls.Add(Me.BtnCfg)
        Me.Controls.Add(Me.btnOpen)
        Me.Controls.Add(Me.TxbStoreId)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.Label12)
        Me.Controls.Add(Me.CboStore)
        Me.Controls.Add(Me.TxbMenuDate)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.TxbMenuId)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.BtnDelete)
        Me.Controls.Add(Me.BtnAdd)
        Me.Controls.Add(Me.TxbMenuName)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.DGVRappiMenus)
        Me.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmMenus"
        Me.ShowIcon = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Menus en el sistema"
        CType(Me.DGVRappiMenus, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents TxbMenuId As TextBox
    Friend WithEvents Label13 As Label
    Friend WithEvents BtnDelete As Button
    Friend WithEvents BtnAdd As Button
    Friend WithEvents TxbMenuName As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents DGVRappiMenus As DataGridView
    Friend WithEvents TxbMenuDate As TextBox
    Friend WithEvents Label1 As Label
    Friend WithEvents Label12 As Label
    Friend WithEvents CboStore As ComboBox
    Friend WithEvents TxbStoreId As TextBox
    Friend WithEvents Label3 As Label
    Friend WithEvents btnOpen As Button
    Friend WithEvents BtnCfg As Button
End Class
