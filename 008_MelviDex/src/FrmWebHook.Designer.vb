<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmWebHook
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
        Me.TxbWebhookURL = New System.Windows.Forms.TextBox()
        Me.LblUpdated = New System.Windows.Forms.Label()
        Me.TxbLastUpdate = New System.Windows.Forms.TextBox()
        Me.TxbWebhookSecretKey = New System.Windows.Forms.TextBox()
        Me.TxbURL = New System.Windows.Forms.TextBox()
        Me.BtnPost = New System.Windows.Forms.Button()
        Me.BtnGet = New System.Windows.Forms.Button()
        Me.ClbEvents = New System.Windows.Forms.CheckedListBox()
        Me.BtnDelete = New System.Windows.Forms.Button()
        Me.BtnPutUrl = New System.Windows.Forms.Button()
        Me.DGVWebhookEvents = New System.Windows.Forms.DataGridView()
        Me.LblState = New System.Windows.Forms.Label()
        Me.TxbState = New System.Windows.Forms.TextBox()
        Me.BtnPutSecretKey = New System.Windows.Forms.Button()
        Me.BtnPutChangeStatus = New System.Windows.Forms.Button()
        Me.ChkDelRappi = New System.Windows.Forms.CheckBox()
        Me.LblWebHookURL = New MelviDex.LabelWithOptionalCopyTextOnDoubleClick()
        Me.LblSecretKey = New MelviDex.LabelWithOptionalCopyTextOnDoubleClick()
        Me.LblUrl = New MelviDex.LabelWithOptionalCopyTextOnDoubleClick()
        CType(Me.DGVWebhookEvents, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TxbWebhookURL
        '
        Me.TxbWebhookURL.Location = New System.Drawing.Point(242, 9)
        Me.TxbWebhookURL.Name = "TxbWebhookURL"
        Me.TxbWebhookURL.ReadOnly = True
        Me.TxbWebhookURL.Size = New System.Drawing.Size(462, 20)
        Me.TxbWebhookURL.TabIndex = 168
        '
        'LblUpdated
        '
        Me.LblUpdated.AutoSize = True
        Me.LblUpdated.Location = New System.Drawing.Point(157, 90)
        Me.LblUpdated.Name = "LblUpdated"
        Me.LblUpdated.Size = New System.Drawing.Size(79, 13)
        Me.LblUpdated.TabIndex = 174
        Me.LblUpdated.Text = "Last Update:"
        '
        'TxbLastUpdate
        '
        Me.TxbLastUpdate.Location = New System.Drawing.Point(242, 87)
        Me.TxbLastUpdate.Name = "TxbLastUpdate"
        Me.TxbLastUpdate.ReadOnly = True
        Me.TxbLastUpdate.Size = New System.Drawing.Size(268, 20)
        Me.TxbLastUpdate.TabIndex = 169
        '
        'TxbWebhookSecretKey
        '
        Me.TxbWebhookSecretKey.Location = New System.Drawing.Point(242, 35)
        Me.TxbWebhookSecretKey.Name = "TxbWebhookSecretKey"
        Me.TxbWebhookSecretKey.ReadOnly = True
        Me.TxbWebhookSecretKey.Size = New System.Drawing.Size(462, 20)
        Me.TxbWebhookSecretKey.TabIndex = 170
        Me.TxbWebhookSecretKey.UseSystemPasswordChar = True
        '
        'TxbURL
        '
        Me.TxbURL.Location = New System.Drawing.Point(242, 126)
        Me.TxbURL.MaxLength = 500
        Me.TxbURL.Name = "TxbURL"
        Me.TxbURL.Size = New System.Drawing.Size(462, 20)
        Me.TxbURL.TabIndex = 0
        '
        'BtnPost
        '
        Me.BtnPost.Location = New System.Drawing.Point(604, 160)
        Me.BtnPost.Name = "BtnPost"
        Me.BtnPost.Size = New System.Drawing.Size(100, 40)
        Me.BtnPost.TabIndex = 1
        Me.BtnPost.Text = "Grabar/Enviar a Rappi"
        Me.BtnPost.UseVisualStyleBackColor = True
        '
        'BtnGet
        '
        Me.BtnGet.Location = New System.Drawing.Point(498, 160)
        Me.BtnGet.Name = "BtnGet"
        Me.BtnGet.Size = New System.Drawing.Size(100, 40)
        Me.BtnGet.TabIndex = 4
        Me.BtnGet.Text = "Leer Datos de Rappi"
        Me.BtnGet.UseVisualStyleBackColor = True
        '
        'ClbEvents
        '
        Me.ClbEvents.CheckOnClick = True
        Me.ClbEvents.FormattingEnabled = True
        Me.ClbEvents.Location = New System.Drawing.Point(639, 24)
        Me.ClbEvents.Name = "ClbEvents"
        Me.ClbEvents.SelectionMode = System.Windows.Forms.SelectionMode.None
        Me.ClbEvents.Size = New System.Drawing.Size(146, 109)
        Me.ClbEvents.TabIndex = 180
        Me.ClbEvents.Visible = False
        '
        'BtnDelete
        '
        Me.BtnDelete.Location = New System.Drawing.Point(286, 160)
        Me.BtnDelete.Name = "BtnDelete"
        Me.BtnDelete.Size = New System.Drawing.Size(100, 23)
        Me.BtnDelete.TabIndex = 2
        Me.BtnDelete.Text = "Borrar Webhook"
        Me.BtnDelete.UseVisualStyleBackColor = True
        '
        'BtnPutUrl
        '
        Me.BtnPutUrl.Location = New System.Drawing.Point(392, 160)
        Me.BtnPutUrl.Name = "BtnPutUrl"
        Me.BtnPutUrl.Size = New System.Drawing.Size(100, 40)
        Me.BtnPutUrl.TabIndex = 3
        Me.BtnPutUrl.Text = "Actualizar URL en Rappi"
        Me.BtnPutUrl.UseVisualStyleBackColor = True
        '
        'DGVWebhookEvents
        '
        Me.DGVWebhookEvents.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DGVWebhookEvents.Location = New System.Drawing.Point(10, 12)
        Me.DGVWebhookEvents.Name = "DGVWebhookEvents"
        Me.DGVWebhookEvents.Size = New System.Drawing.Size(142, 142)
        Me.DGVWebhookEvents.TabIndex = 5
        '
        'LblState
        '
        Me.LblState.AutoSize = True
        Me.LblState.Location = New System.Drawing.Point(187, 64)
        Me.LblState.Name = "LblState"
        Me.LblState.Size = New System.Drawing.Size(49, 13)
        Me.LblState.TabIndex = 185
        Me.LblState.Text = "Estado:"
        '
        'TxbState
        '
        Me.TxbState.Location = New System.Drawing.Point(242, 61)
        Me.TxbState.Name = "TxbState"
        Me.TxbState.ReadOnly = True
        Me.TxbState.Size = New System.Drawing.Size(136, 20)
        Me.TxbState.TabIndex = 184
        '
        'BtnPutSecretKey
        '
        Me.BtnPutSecretKey.Location = New System.Drawing.Point(180, 160)
        Me.BtnPutSecretKey.Name = "BtnPutSecretKey"
        Me.BtnPutSecretKey.Size = New System.Drawing.Size(100, 40)
        Me.BtnPutSecretKey.TabIndex = 186
        Me.BtnPutSecretKey.Text = "Actualizar SecretKey"
        Me.BtnPutSecretKey.UseVisualStyleBackColor = True
        '
        'BtnPutChangeStatus
        '
        Me.BtnPutChangeStatus.Location = New System.Drawing.Point(74, 160)
        Me.BtnPutChangeStatus.Name = "BtnPutChangeStatus"
        Me.BtnPutChangeStatus.Size = New System.Drawing.Size(100, 40)
        Me.BtnPutChangeStatus.TabIndex = 187
        Me.BtnPutChangeStatus.Text = "Cambiar Estado en Rappi"
        Me.BtnPutChangeStatus.UseVisualStyleBackColor = True
        '
        'ChkDelRappi
        '
        Me.ChkDelRappi.Location = New System.Drawing.Point(298, 183)
        Me.ChkDelRappi.Name = "ChkDelRappi"
        Me.ChkDelRappi.Size = New System.Drawing.Size(78, 33)
        Me.ChkDelRappi.TabIndex = 188
        Me.ChkDelRappi.Text = "Borrar en Rappi"
        Me.ChkDelRappi.UseVisualStyleBackColor = True
        '
        'LblWebHookURL
        '
        Me.LblWebHookURL.AutoSize = True
        Me.LblWebHookURL.Location = New System.Drawing.Point(157, 12)
        Me.LblWebHookURL.Name = "LblWebHookURL"
        Me.LblWebHookURL.Size = New System.Drawing.Size(79, 13)
        Me.LblWebHookURL.TabIndex = 189
        Me.LblWebHookURL.Text = "WebHook URL:"
        '
        'LblSecretKey
        '
        Me.LblSecretKey.AutoSize = True
        Me.LblSecretKey.Location = New System.Drawing.Point(169, 38)
        Me.LblSecretKey.Name = "LblSecretKey"
        Me.LblSecretKey.Size = New System.Drawing.Size(67, 13)
        Me.LblSecretKey.TabIndex = 190
        Me.LblSecretKey.Text = "SecretKey:"
        '
        'LblUrl
        '
        Me.LblUrl.AutoSize = True
        Me.LblUrl.Location = New System.Drawing.Point(169, 129)
        Me.LblUrl.Name = "LblUrl"
        Me.LblUrl.Size = New System.Drawing.Size(67, 13)
        Me.LblUrl.TabIndex = 191
        Me.LblUrl.Text = "Nuevo URL:"
        '
        'FrmWebHook
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(714, 218)
        Me.Controls.Add(Me.LblUrl)
        Me.Controls.Add(Me.LblSecretKey)
        Me.Controls.Add(Me.LblWebHookURL)
        Me.Controls.Add(Me.BtnPutUrl)
        Me.Controls.Add(Me.ChkDelRappi)
        Me.Controls.Add(Me.BtnPutChangeStatus)
        Me.Controls.Add(Me.BtnPutSecretKey)
        Me.Controls.Add(Me.LblState)
        Me.Controls.Add(Me.TxbState)
        Me.Controls.Add(Me.DGVWebhookEvents)
        Me.Controls.Add(Me.BtnDelete)
        Me.Controls.Add(Me.BtnGet)
        Me.Controls.Add(Me.BtnPost)
        Me.Controls.Add(Me.TxbURL)
        Me.Controls.Add(Me.TxbWebhookURL)
        Me.Controls.Add(Me.LblUpdated)
        Me.Controls.Add(Me.TxbLastUpdate)
        Me.Controls.Add(Me.TxbWebhookSecretKey)
        Me.Controls.Add(Me.ClbEvents)
        Me.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmWebHook"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Rappi WebHook"
        CType(Me.DGVWebhookEvents, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents TxbWebhookURL As TextBox
    Private WithEvents LblUpdated As Label
    Private WithEvents TxbLastUpdate As TextBox
    Private WithEvents TxbWebhookSecretKey As TextBox
    Private WithEvents TxbURL As TextBox
    Friend WithEvents BtnPost As Button
    Friend WithEvents BtnGet As Button
    Friend WithEvents ClbEvents As CheckedListBox
    Friend WithEvents BtnDelete As Button
    Friend WithEvents BtnPutUrl As Button
    Friend WithEvents DGVWebhookEvents As DataGridView
    Private WithEvents LblState As Label
    Private WithEvents TxbState As TextBox
    Friend WithEvents BtnPutSecretKey As Button
    Friend WithEvents BtnPutChangeStatus As Button
    Friend WithEvents ChkDelRappi As CheckBox
    Friend WithEvents LblWebHookURL As LabelWithOptionalCopyTextOnDoubleClick
    Friend WithEvents LblSecretKey As LabelWithOptionalCopyTextOnDoubleClick
    Friend WithEvents LblUrl As LabelWithOptionalCopyTextOnDoubleClick
End Class
