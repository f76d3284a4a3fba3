<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FrmCfg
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
        Me.TxbPdvServer = New System.Windows.Forms.TextBox()
        Me.label1 = New System.Windows.Forms.Label()
        Me.GroupBox8 = New System.Windows.Forms.GroupBox()
        Me.Label31 = New System.Windows.Forms.Label()
        Me.TxbAppServer = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TxbStoreId = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.TxbClientId = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TxbClientSecret = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.TxbAudience = New System.Windows.Forms.TextBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.TxbIntegrationId = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.TxbName = New System.Windows.Forms.TextBox()
        Me.BtnSaveRec = New System.Windows.Forms.Button()
        Me.DgvSucRappi = New System.Windows.Forms.DataGridView()
        Me.BtnNewStore = New System.Windows.Forms.Button()
        Me.GroupBox1 = New System.Windows.Forms.GroupBox()
        Me.BtnDeleteStore = New System.Windows.Forms.Button()
        Me.BtnWebhook = New System.Windows.Forms.Button()
        Me.cboRappiDomains = New System.Windows.Forms.ComboBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.cboRappiAuthDomains = New System.Windows.Forms.ComboBox()
        Me.BtnStoreOnOff = New System.Windows.Forms.Button()
        Me.GroupBox8.SuspendLayout()
        CType(Me.DgvSucRappi, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.GroupBox1.SuspendLayout()
        Me.SuspendLayout()
        '
        'TxbPdvServer
        '
        Me.TxbPdvServer.Location = New System.Drawing.Point(68, 15)
        Me.TxbPdvServer.Name = "TxbPdvServer"
        Me.TxbPdvServer.Size = New System.Drawing.Size(268, 20)
        Me.TxbPdvServer.TabIndex = 1
        '
        'label1
        '
        Me.label1.AutoSize = True
        Me.label1.Location = New System.Drawing.Point(13, 18)
        Me.label1.Name = "label1"
        Me.label1.Size = New System.Drawing.Size(49, 13)
        Me.label1.TabIndex = 139
        Me.label1.Text = "GallaDex:"
        '
        'GroupBox8
        '
        Me.GroupBox8.Controls.Add(Me.label1)
        Me.GroupBox8.Controls.Add(Me.TxbPdvServer)
        Me.GroupBox8.Controls.Add(Me.Label31)
        Me.GroupBox8.Controls.Add(Me.TxbAppServer)
        Me.GroupBox8.Location = New System.Drawing.Point(259, 225)
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.Size = New System.Drawing.Size(346, 44)
        Me.GroupBox8.TabIndex = 6
        Me.GroupBox8.TabStop = False
        Me.GroupBox8.Text = "Instancias SQL"
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Location = New System.Drawing.Point(19, 35)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(43, 13)
        Me.Label31.TabIndex = 155
        Me.Label31.Text = "Datos:"
        Me.Label31.Visible = False
        '
        'TxbAppServer
        '
        Me.TxbAppServer.Location = New System.Drawing.Point(68, 32)
        Me.TxbAppServer.Name = "TxbAppServer"
        Me.TxbAppServer.Size = New System.Drawing.Size(268, 20)
        Me.TxbAppServer.TabIndex = 0
        Me.TxbAppServer.Visible = False
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(299, 46)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(55, 13)
        Me.Label2.TabIndex = 159
        Me.Label2.Text = "StoreId:"
        '
        'TxbStoreId
        '
        Me.TxbStoreId.Location = New System.Drawing.Point(360, 42)
        Me.TxbStoreId.Name = "TxbStoreId"
        Me.TxbStoreId.Size = New System.Drawing.Size(70, 20)
        Me.TxbStoreId.TabIndex = 0
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(257, 125)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(61, 13)
        Me.Label3.TabIndex = 157
        Me.Label3.Text = "ClientId:"
        '
        'TxbClientId
        '
        Me.TxbClientId.Location = New System.Drawing.Point(324, 122)
        Me.TxbClientId.Name = "TxbClientId"
        Me.TxbClientId.Size = New System.Drawing.Size(268, 20)
        Me.TxbClientId.TabIndex = 4
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(233, 150)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(85, 13)
        Me.Label4.TabIndex = 161
        Me.Label4.Text = "ClientSecret:"
        '
        'TxbClientSecret
        '
        Me.TxbClientSecret.Location = New System.Drawing.Point(324, 146)
        Me.TxbClientSecret.Multiline = True
        Me.TxbClientSecret.Name = "TxbClientSecret"
        Me.TxbClientSecret.Size = New System.Drawing.Size(268, 48)
        Me.TxbClientSecret.TabIndex = 5
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(257, 204)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(61, 13)
        Me.Label5.TabIndex = 163
        Me.Label5.Text = "Audience:"
        '
        'TxbAudience
        '
        Me.TxbAudience.Location = New System.Drawing.Point(324, 198)
        Me.TxbAudience.Name = "TxbAudience"
        Me.TxbAudience.Size = New System.Drawing.Size(268, 20)
        Me.TxbAudience.TabIndex = 3
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(263, 70)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(91, 13)
        Me.Label6.TabIndex = 165
        Me.Label6.Text = "IntegrationId:"
        '
        'TxbIntegrationId
        '
        Me.TxbIntegrationId.Location = New System.Drawing.Point(360, 67)
        Me.TxbIntegrationId.Name = "TxbIntegrationId"
        Me.TxbIntegrationId.Size = New System.Drawing.Size(70, 20)
        Me.TxbIntegrationId.TabIndex = 1
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(281, 101)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(37, 13)
        Me.Label7.TabIndex = 167
        Me.Label7.Text = "Name:"
        '
        'TxbName
        '
        Me.TxbName.Location = New System.Drawing.Point(324, 98)
        Me.TxbName.Name = "TxbName"
        Me.TxbName.Size = New System.Drawing.Size(268, 20)
        Me.TxbName.TabIndex = 2
        '
        'BtnSaveRec
        '
        Me.BtnSaveRec.Location = New System.Drawing.Point(611, 98)
        Me.BtnSaveRec.Name = "BtnSaveRec"
        Me.BtnSaveRec.Size = New System.Drawing.Size(75, 60)
        Me.BtnSaveRec.TabIndex = 7
        Me.BtnSaveRec.Text = "Grabar"
        Me.BtnSaveRec.UseVisualStyleBackColor = True
        '
        'DgvSucRappi
        '
        Me.DgvSucRappi.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.DgvSucRappi.Location = New System.Drawing.Point(12, 10)
        Me.DgvSucRappi.Name = "DgvSucRappi"
        Me.DgvSucRappi.Size = New System.Drawing.Size(215, 334)
        Me.DgvSucRappi.TabIndex = 9
        '
        'BtnNewStore
        '
        Me.BtnNewStore.Location = New System.Drawing.Point(21, 15)
        Me.BtnNewStore.Name = "BtnNewStore"
        Me.BtnNewStore.Size = New System.Drawing.Size(65, 60)
        Me.BtnNewStore.TabIndex = 0
        Me.BtnNewStore.Text = "Nuevo registro"
        Me.BtnNewStore.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.BtnDeleteStore)
        Me.GroupBox1.Controls.Add(Me.BtnNewStore)
        Me.GroupBox1.Location = New System.Drawing.Point(508, 10)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(178, 82)
        Me.GroupBox1.TabIndex = 8
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Funciones"
        '
        'BtnDeleteStore
        '
        Me.BtnDeleteStore.Location = New System.Drawing.Point(97, 15)
        Me.BtnDeleteStore.Name = "BtnDeleteStore"
        Me.BtnDeleteStore.Size = New System.Drawing.Size(65, 60)
        Me.BtnDeleteStore.TabIndex = 1
        Me.BtnDeleteStore.Text = "Borrar registro"
        Me.BtnDeleteStore.UseVisualStyleBackColor = True
        '
        'BtnWebhook
        '
        Me.BtnWebhook.Location = New System.Drawing.Point(254, 321)
        Me.BtnWebhook.Name = "BtnWebhook"
        Me.BtnWebhook.Size = New System.Drawing.Size(75, 34)
        Me.BtnWebhook.TabIndex = 168
        Me.BtnWebhook.Text = "WebHooks"
        Me.BtnWebhook.UseVisualStyleBackColor = True
        '
        'cboRappiDomains
        '
        Me.cboRappiDomains.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRappiDomains.FormattingEnabled = True
        Me.cboRappiDomains.Location = New System.Drawing.Point(324, 283)
        Me.cboRappiDomains.Name = "cboRappiDomains"
        Me.cboRappiDomains.Size = New System.Drawing.Size(156, 21)
        Me.cboRappiDomains.TabIndex = 169
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(281, 286)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(37, 13)
        Me.Label8.TabIndex = 170
        Me.Label8.Text = "Pais:"
        '
        'cboRappiAuthDomains
        '
        Me.cboRappiAuthDomains.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboRappiAuthDomains.FormattingEnabled = True
        Me.cboRappiAuthDomains.Location = New System.Drawing.Point(486, 283)
        Me.cboRappiAuthDomains.Name = "cboRappiAuthDomains"
        Me.cboRappiAuthDomains.Size = New System.Drawing.Size(106, 21)
        Me.cboRappiAuthDomains.TabIndex = 171
        '
        'BtnStoreOnOff
        '
        Me.BtnStoreOnOff.Location = New System.Drawing.Point(347, 321)
        Me.BtnStoreOnOff.Name = "BtnStoreOnOff"
        Me.BtnStoreOnOff.Size = New System.Drawing.Size(115, 34)
        Me.BtnStoreOnOff.TabIndex = 2
        Me.BtnStoreOnOff.Text = "Apagar/Encender Tienda"
        Me.BtnStoreOnOff.UseVisualStyleBackColor = True
        '
        'FrmCfg
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(698, 373)
        Me.Controls.Add(Me.BtnStoreOnOff)
        Me.Controls.Add(Me.cboRappiAuthDomains)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.cboRappiDomains)
        Me.Controls.Add(Me.BtnWebhook)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.DgvSucRappi)
        Me.Controls.Add(Me.BtnSaveRec)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.TxbName)
        Me.Controls.Add(Me.Label6)
        Me.Controls.Add(Me.TxbIntegrationId)
        Me.Controls.Add(Me.Label5)
        Me.Controls.Add(Me.TxbAudience)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.TxbClientSecret)
        Me.Controls.Add(Me.Label2)
        Me.Controls.Add(Me.TxbStoreId)
        Me.Controls.Add(Me.Label3)
        Me.Controls.Add(Me.TxbClientId)
        Me.Controls.Add(Me.GroupBox8)
        Me.Font = New System.Drawing.Font("Consolas", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FrmCfg"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "Configuracion"
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox8.PerformLayout()
        CType(Me.DgvSucRappi, System.ComponentModel.ISupportInitialize).EndInit()
        Me.GroupBox1.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Private WithEvents TxbPdvServer As TextBox
    Private WithEvents label1 As Label
    Friend WithEvents GroupBox8 As GroupBox
    Private WithEvents Label31 As Label
    Private WithEvents TxbAppServer As TextBox
    Private WithEvents Label2 As Label
    Private WithEvents TxbStoreId As TextBox
    Private WithEvents Label3 As Label
    Private WithEvents TxbClientId As TextBox
    Private WithEvents Label4 As Label
    Private WithEvents TxbClientSecret As TextBox
    Private WithEvents Label5 As Label
    Private WithEvents TxbAudience As TextBox
    Private WithEvents Label6 As Label
    Private WithEvents TxbIntegrationId As TextBox
    Private WithEvents Label7 As Label
    Private WithEvents TxbName As TextBox
    Friend WithEvents BtnSaveRec As Button
    Friend WithEvents DgvSucRappi As DataGridView
    Friend WithEvents BtnNewStore As Button
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents BtnDeleteStore As Button
    Friend WithEvents BtnWebhook As Button
    Friend WithEvents cboRappiDomains As ComboBox
    Private WithEvents Label8 As Label
    Friend WithEvents cboRappiAuthDomains As ComboBox
    Friend WithEvents BtnStoreOnOff As Button
End Class
