<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmPdvData
    Inherits System.Windows.Forms.Form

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
        Me.DGVPdv = New System.Windows.Forms.DataGridView()
        Me.BtnPlu = New System.Windows.Forms.Button()
        Me.BtnEmp = New System.Windows.Forms.Button()
        Me.BtnPOS = New System.Windows.Forms.Button()
        Me.BtnTpo = New System.Windows.Forms.Button()
        Me.BtnUsuarios = New System.Windows.Forms.Button()
        Me.BtnGiftcards = New System.Windows.Forms.Button()
        Me.BtnRewards = New System.Windows.Forms.Button()
        CType(Me.DGVPdv, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DGVPdv
        '
        Me.DGVPdv.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGVPdv.Location = New System.Drawing.Point(12, 12)
        Me.DGVPdv.Name = "DGVPdv"
        Me.DGVPdv.Size = New System.Drawing.Size(864, 446)
        Me.DGVPdv.TabIndex = 1
        '
        'BtnPlu
        '
        Me.BtnPlu.Location = New System.Drawing.Point(44, 479)
        Me.BtnPlu.Name = "BtnPlu"
        Me.BtnPlu.Size = New System.Drawing.Size(75, 23)
        Me.BtnPlu.TabIndex = 2
        Me.BtnPlu.Text = "PLUs"
        Me.BtnPlu.UseVisualStyleBackColor = True
        '
        'BtnEmp
        '
        Me.BtnEmp.Location = New System.Drawing.Point(160, 479)
        Me.BtnEmp.Name = "BtnEmp"
        Me.BtnEmp.Size = New System.Drawing.Size(75, 23)
        Me.BtnEmp.TabIndex = 3
        Me.BtnEmp.Text = "Empleados"
        Me.BtnEmp.UseVisualStyleBackColor = True
        '
        'BtnPOS
        '
        Me.BtnPOS.Location = New System.Drawing.Point(279, 479)
        Me.BtnPOS.Name = "BtnPOS"
        Me.BtnPOS.Size = New System.Drawing.Size(75, 23)
        Me.BtnPOS.TabIndex = 4
        Me.BtnPOS.Text = "Terminales"
        Me.BtnPOS.UseVisualStyleBackColor = True
        '
        'BtnTpo
        '
        Me.BtnTpo.Location = New System.Drawing.Point(398, 479)
        Me.BtnTpo.Name = "BtnTpo"
        Me.BtnTpo.Size = New System.Drawing.Size(75, 23)
        Me.BtnTpo.TabIndex = 5
        Me.BtnTpo.Text = "Tipo"
        Me.BtnTpo.UseVisualStyleBackColor = True
        '
        'BtnUsuarios
        '
        Me.BtnUsuarios.Location = New System.Drawing.Point(44, 479)
        Me.BtnUsuarios.Name = "BtnUsuarios"
        Me.BtnUsuarios.Size = New System.Drawing.Size(75, 23)
        Me.BtnUsuarios.TabIndex = 6
        Me.BtnUsuarios.Text = "Usuarios"
        Me.BtnUsuarios.UseVisualStyleBackColor = True
        '
        'BtnGiftcards
        '
        Me.BtnGiftcards.Location = New System.Drawing.Point(160, 479)
        Me.BtnGiftcards.Name = "BtnGiftcards"
        Me.BtnGiftcards.Size = New System.Drawing.Size(75, 23)
        Me.BtnGiftcards.TabIndex = 7
        Me.BtnGiftcards.Text = "Giftcards"
        Me.BtnGiftcards.UseVisualStyleBackColor = True
        '
        'BtnRewards
        '
        Me.BtnRewards.Location = New System.Drawing.Point(279, 479)
        Me.BtnRewards.Name = "BtnRewards"
        Me.BtnRewards.Size = New System.Drawing.Size(75, 23)
        Me.BtnRewards.TabIndex = 8
        Me.BtnRewards.Text = "Rewards"
        Me.BtnRewards.UseVisualStyleBackColor = True
        '
        'FrmPdvData
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(891, 514)
        Me.Controls.Add(Me.BtnRewards)
        Me.Controls.Add(Me.BtnGiftcards)
        Me.Controls.Add(Me.BtnUsuarios)
        Me.Controls.Add(Me.BtnTpo)
        Me.Controls.Add(Me.BtnPOS)
        Me.Controls.Add(Me.BtnEmp)
        Me.Controls.Add(Me.BtnPlu)
        Me.Controls.Add(Me.DGVPdv)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmPdvData"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "BDPdv Data"
        CType(Me.DGVPdv, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents DGVPdv As DataGridView
    Friend WithEvents BtnPlu As Button
    Friend WithEvents BtnEmp As Button
    Friend WithEvents BtnPOS As Button
    Friend WithEvents BtnTpo As Button
    Friend WithEvents BtnUsuarios As Button
    Friend WithEvents BtnGiftcards As Button
    Friend WithEvents BtnRewards As Button
End Class
