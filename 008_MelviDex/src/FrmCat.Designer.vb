<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmCat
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
        Me.DGVItemCat = New System.Windows.Forms.DataGridView()
        Me.TxbCatName = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.BtnAdd = New System.Windows.Forms.Button()
        Me.BtnDelete = New System.Windows.Forms.Button()
        Me.TxbCatId = New System.Windows.Forms.TextBox()
        Me.Label13 = New System.Windows.Forms.Label()
        Me.NCatSortingPosition = New System.Windows.Forms.NumericUpDown()
        Me.Label11 = New System.Windows.Forms.Label()
        Me.TxbRappiId = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        CType(Me.DGVItemCat, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NCatSortingPosition, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DGVItemCat
        '
        Me.DGVItemCat.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGVItemCat.Location = New System.Drawing.Point(12, 12)
        Me.DGVItemCat.Name = "DGVItemCat"
        Me.DGVItemCat.Size = New System.Drawing.Size(270, 136)
        Me.DGVItemCat.TabIndex = 4
        '
        'TxbCatName
        '
        Me.TxbCatName.Location = New System.Drawing.Point(355, 65)
        Me.TxbCatName.MaxLength = 30
        Me.TxbCatName.Name = "TxbCatName"
        Me.TxbCatName.Size = New System.Drawing.Size(191, 20)
        Me.TxbCatName.TabIndex = 0
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(304, 68)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(49, 13)
        Me.Label2.TabIndex = 8
        Me.Label2.Text = "Nombre:"
        '
        'BtnAdd
        '
        Me.BtnAdd.Location = New System.Drawing.Point(471, 97)
        Me.BtnAdd.Name = "BtnAdd"
        Me.BtnAdd.Size = New System.Drawing.Size(75, 23)
        Me.BtnAdd.TabIndex = 1
        Me.BtnAdd.Text = "Agregar"
        Me.BtnAdd.UseVisualStyleBackColor = True
        '
        'BtnDelete
        '
        Me.BtnDelete.Location = New System.Drawing.Point(380, 97)
        Me.BtnDelete.Name = "BtnDelete"
        Me.BtnDelete.Size = New System.Drawing.Size(75, 23)
        Me.BtnDelete.TabIndex = 2
        Me.BtnDelete.Text = "Borrar"
        Me.BtnDelete.UseVisualStyleBackColor = True
        '
        'TxbCatId
        '
        Me.TxbCatId.Location = New System.Drawing.Point(355, 7)
        Me.TxbCatId.MaxLength = 40
        Me.TxbCatId.Name = "TxbCatId"
        Me.TxbCatId.ReadOnly = True
        Me.TxbCatId.Size = New System.Drawing.Size(52, 20)
        Me.TxbCatId.TabIndex = 3
        Me.TxbCatId.Visible = False
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(328, 10)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(25, 13)
        Me.Label13.TabIndex = 29
        Me.Label13.Text = "Id:"
        Me.Label13.Visible = False
        '
        'NCatSortingPosition
        '
        Me.NCatSortingPosition.Font = New System.Drawing.Font("Consolas", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.NCatSortingPosition.Location = New System.Drawing.Point(355, 33)
        Me.NCatSortingPosition.Name = "NCatSortingPosition"
        Me.NCatSortingPosition.ReadOnly = True
        Me.NCatSortingPosition.Size = New System.Drawing.Size(40, 23)
        Me.NCatSortingPosition.TabIndex = 31
        Me.NCatSortingPosition.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(292, 37)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(61, 13)
        Me.Label11.TabIndex = 30
        Me.Label11.Text = "Posicion:"
        '
        'TxbRappiId
        '
        Me.TxbRappiId.Location = New System.Drawing.Point(493, 34)
        Me.TxbRappiId.MaxLength = 8
        Me.TxbRappiId.Name = "TxbRappiId"
        Me.TxbRappiId.Size = New System.Drawing.Size(52, 20)
        Me.TxbRappiId.TabIndex = 32
        Me.TxbRappiId.Text = "0"
        Me.TxbRappiId.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(432, 37)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(55, 13)
        Me.Label1.TabIndex = 33
        Me.Label1.Text = "RappiId:"
        '
        'FrmCat
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(557, 165)
        Me.Controls.Add(Me.TxbRappiId)
        Me.Controls.Add(Me.Label1)
        Me.Controls.Add(Me.NCatSortingPosition)
        Me.Controls.Add(Me.Label11)
        Me.Controls.Add(Me.TxbCatId)
        Me.Controls.Add(Me.Label13)
        Me.Controls.Add(Me.BtnDelete)
        Me.Controls.Add(Me.BtnAdd)
        Me.Controls.Add(Me.TxbCatName)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.DGVItemCat)
        Me.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmCat"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Categorias"
        CType(Me.DGVItemCat, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NCatSortingPosition, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents DGVItemCat As DataGridView
    Friend WithEvents TxbCatName As TextBox
    Friend WithEvents Label2 As Label
    Friend WithEvents BtnAdd As Button
    Friend WithEvents BtnDelete As Button
    Friend WithEvents TxbCatId As TextBox
    Friend WithEvents Label13 As Label
    Friend WithEvents NCatSortingPosition As NumericUpDown
    Friend WithEvents Label11 As Label
    Friend WithEvents TxbRappiId As TextBox
    Friend WithEvents Label1 As Label
End Class
