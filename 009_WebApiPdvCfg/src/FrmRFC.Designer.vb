<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FrmRFC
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
        Me.BtnRegimenFiscal = New System.Windows.Forms.Button()
        Me.BtnUsoCFDI = New System.Windows.Forms.Button()
        CType(Me.DGVPdv, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'DGVPdv
        '
        Me.DGVPdv.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGVPdv.Location = New System.Drawing.Point(12, 12)
        Me.DGVPdv.Name = "DGVPdv"
        Me.DGVPdv.Size = New System.Drawing.Size(864, 446)
        Me.DGVPdv.TabIndex = 2
        '
        'BtnRegimenFiscal
        '
        Me.BtnRegimenFiscal.Location = New System.Drawing.Point(133, 464)
        Me.BtnRegimenFiscal.Name = "BtnRegimenFiscal"
        Me.BtnRegimenFiscal.Size = New System.Drawing.Size(70, 43)
        Me.BtnRegimenFiscal.TabIndex = 5
        Me.BtnRegimenFiscal.Text = "Regimen Fiscal"
        Me.BtnRegimenFiscal.UseVisualStyleBackColor = True
        '
        'BtnUsoCFDI
        '
        Me.BtnUsoCFDI.Location = New System.Drawing.Point(33, 464)
        Me.BtnUsoCFDI.Name = "BtnUsoCFDI"
        Me.BtnUsoCFDI.Size = New System.Drawing.Size(70, 43)
        Me.BtnUsoCFDI.TabIndex = 4
        Me.BtnUsoCFDI.Text = "Uso CFDI"
        Me.BtnUsoCFDI.UseVisualStyleBackColor = True
        '
        'FrmRFC
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(893, 517)
        Me.Controls.Add(Me.BtnRegimenFiscal)
        Me.Controls.Add(Me.BtnUsoCFDI)
        Me.Controls.Add(Me.DGVPdv)
        Me.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmRFC"
        Me.Text = "RFC Data"
        CType(Me.DGVPdv, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents DGVPdv As DataGridView
    Friend WithEvents BtnRegimenFiscal As Button
    Friend WithEvents BtnUsoCFDI As Button
End Class
