' Provides the main configuration form for a web API and its users, reading and writing
' appSettings entries of the Web.config file found under strPath. On load it resolves the
' executable's folder, makes sure a Cfg folder exists, prepares loggers, reads the stored
' configuration and runs the user login before setting the starting state of buttons and text
' boxes. ReadWeb_config and SetWebConfigValue each reload Web.config from disk on every call, so
' both always work on the current file contents. GetAPIFolder lets the user pick the API root
' folder, temporarily forcing Explorer's Hidden setting to 1 while the dialog is open.
Imports System.ComponentModel
Imports System.Data
Imports System.IO
Imports System.Reflection.Assembly
Imports System.XML
Imports Microsoft.Win32
Imports log4net

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    Dim JWT_SECRET_KEY As String
    Dim JWT_AUDIENCE_TOKEN As String
    Dim JWT_ISSUER_TOKEN As String
    Dim JWT_EXPIRE_MINUTES As String
    Dim JWT_SQLITE_PASSWORD As String
    Dim JWT_SQL_SERVER As String
    Dim API_KEY As String
    Dim bolJWTConfigFile As Boolean
    Dim bolGlobal As Boolean

    Private components As System.ComponentModel.IContainer

    Friend WithEvents BtnResetPassSwagger As Button
    Friend WithEvents BtnDelSwagger As Button
    Friend WithEvents LblCountRSwagger As Label
    Friend WithEvents TxbUserNameSwagger As TextBox
    Friend WithEvents Label19 As Label
    Friend WithEvents ChkAccessControl As CheckBox
    Friend WithEvents Label12 As Label
    Friend WithEvents TxbRead As Button
    Friend WithEvents Label13 As Label
    Friend WithEvents TxbRolId As TextBox
    Friend WithEvents ChkSwagModels As CheckBox
    Friend WithEvents BtnGenRandomBytes64 As Button
    Friend WithEvents TxbSwaggerTitle As TextBox
    Friend WithEvents Label15 As Label
    Friend WithEvents TxbSwaggerApiVersion As TextBox
    Friend WithEvents Label16 As Label
    Friend WithEvents TxbSwaggerTermsOfServiceUrl As TextBox
    Friend WithEvents Label17 As Label
    Friend WithEvents TxbSwaggerDescription As TextBox
    Friend WithEvents Label18 As Label
    Friend WithEvents TxbSwaggerContactEmail As TextBox
    Friend WithEvents Label22 As Label
    Friend WithEvents TxbSwaggerContactURL As TextBox
    Friend WithEvents Label21 As Label
    Friend WithEvents TxbSwaggerContactName As TextBox
    Friend WithEvents Label20 As Label
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents TxbSwaggerDocumentTitle As TextBox
    Friend WithEvents Label23 As Label
    Friend WithEvents TxbSwaggerTokenUrl As TextBox
    Friend WithEvents Label24 As Label
    Friend WithEvents BtnSaveCfg As Button
    Friend WithEvents ChkDebug As CheckBox
    Friend WithEvents BtnResetIIS As Button
    Friend WithEvents GrpSwaggerUsers As GroupBox
    Friend WithEvents TabControl2 As TabControl
    Friend WithEvents TabPage1 As TabPage
    Friend WithEvents TabPage3 As TabPage
    Friend WithEvents TabPage2 As TabPage
    Friend WithEvents ChkUsers As CheckBox
    Friend WithEvents ChkDebugLog As CheckBox
    Friend WithEvents TxbBDSvcSQL As TextBox
    Friend WithEvents Label25 As Label
    Friend WithEvents BtnGenRandomBytes40 As Button
    Friend WithEvents TxbApiKey As TextBox
    Friend WithEvents Label26 As Label
    Friend WithEvents TxbBDPdvSQL As TextBox
    Friend WithEvents Label27 As Label
    Friend WithEvents ChkEmailConfirmed As CheckBox
    Friend WithEvents BtnClientsList As Button
    Friend WithEvents ChkClientsList As CheckBox

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' The steps run in a fixed order: paths first, then loggers, then the configuration read and
    ''' the login, and only after that are the initial control states applied.
    ''' </summary>
    Private Sub FrmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' CodeBase is a file URI, so it is turned back into a local path through Uri.LocalPath
        ' before its directory is taken.
        CurrentDir = New Uri(GetExecutingAssembly().CodeBase).LocalPath
        CurrentDir = Path.GetDirectoryName(CurrentDir)
        CurrentDirApi = CurrentDir
        ' CreateDirectory also creates any missing parent folders, and it does nothing when the
        ' Cfg folder already exists.
        Directory.CreateDirectory(mPathWEBAPI & "Cfg")

        PrepWebLoggers()

        ' The web configuration group is disabled before ReadCFGData runs.
        GrpWebCfgEnabled(False)

        ReadCFGData()

        UserLogin()

        TxbPath.Text = strPath
        ' Only the add buttons start enabled, and TxbSta is called with False for the text boxes
        ' of both user groups.
        BtnAddNew.Enabled = True
        BtnUpdate.Enabled = False
        BtnSaveUsr.Enabled = False
        BtnDel.Enabled = False
        BtnResetPass.Enabled = False
        BtnTokens.Enabled = False
        BtnChangePass.Enabled = False
        TxbSta(GrpBoxUsers.Controls, False)
        BtnClientsList.Enabled = False


        BtnAddNewSwagger.Enabled = True
        BtnSaveSwagger.Enabled = False
        BtnDelSwagger.Enabled = False
        BtnResetPassSwagger.Enabled = False
        BtnChangePassSwagger.Enabled = False
        TxbSta(GrpSwaggerUsers.Controls, False)

        ChkAccessControl.Enabled = False
        ChkSwagModels.Enabled = False

    End Sub

    ''' <summary>
    ''' Returns the value attribute of the add element whose key matches, read from strPath plus
    ''' "\Web.config".
    ''' </summary>
    Public Function ReadWeb_config(key As String) As String

        Try
            Dim lclxmlDoc As New System.Xml.XmlDocument
            lclxmlDoc.Load(strPath & "\Web.config")
            Dim xmlNode As XmlElement = lclxmlDoc.DocumentElement

            ' The inner query starts with //, so it matches the first add element with that key
            ' anywhere in the document, not only inside appSettings.
            Dim el As System.Xml.XmlElement = lclxmlDoc.SelectSingleNode("//appSettings").SelectSingleNode(String.Format("//add[@key='{0}']", key))

            Return el.GetAttribute("value")

        Catch ex As Exception
            ex.Message.ToString()
            ' A missing file, a missing key or a key containing an apostrophe all end here, so the
            ' caller gets text instead of an exception; for key "X" the result is "Error reading
            ' key: X".
            Return "Error reading key: " & key

        End Try

    End Function

    ''' <summary>
    ''' Changes only an existing key and never adds a new one. Because the Load call sits outside
    ''' the Try block, a missing or malformed Web.config throws to the caller rather than showing a
    ''' message.
    ''' </summary>
    Public Sub SetWebConfigValue(KeyToSet As String, Value As String)

        Dim oXmlDoc As New System.Xml.XmlDocument
        oXmlDoc.Load(strPath & "\Web.config")

        If oXmlDoc IsNot Nothing Then
            Try
                Dim keyNode As System.Xml.XmlElement = TryCast(oXmlDoc.SelectSingleNode(String.Format("//appSettings/add[@key='{0}']", KeyToSet)), System.Xml.XmlElement)

                Dim xmlNode As System.Xml.XmlNode = oXmlDoc.SelectSingleNode("//appSettings")
                If xmlNode IsNot Nothing Then
                    ' The value is set only when the matched node is a direct child of
                    ' appSettings. When the key is absent nothing changes, but the file is still
                    ' saved.
                    For Each MyNode2 As System.Xml.XmlNode In xmlNode
                        If MyNode2 Is keyNode Then
                            keyNode.SetAttribute("value", Value)
                        End If
                    Next
                    oXmlDoc.Save(strPath & "\Web.config")
                End If

            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Returns the chosen folder with a trailing backslash. If the dialog is cancelled, it returns
    ''' strP unchanged, and if any exception occurs it returns Nothing.
    ''' </summary>
    Public Function GetAPIFolder(strP As String) As String

        Dim regKey As Microsoft.Win32.RegistryKey
        Dim nValue As Integer
        Dim nValue2 As Integer
        Dim bolReset As Boolean

        Try
            bolReset = False
            regKey = Registry.CurrentUser.CreateSubKey("Software\Microsoft\Windows\CurrentVersion\Explorer\Advanced")
            ' A missing Hidden value reads as 0. In that case it is set to 1 so hidden folders
            ' show in the dialog, and the old value is kept in nValue2 for restoring later.
            nValue = regKey.GetValue("Hidden", 0)
            If nValue <> 1 Then
                nValue2 = nValue
                nValue = 1
                regKey.SetValue("Hidden", nValue)
                bolReset = True
            End If
            regKey.Close()

            Dim strDefaultRoot As String = strP
            ' In Visual Basic, comparing a string with Nothing is also true for an empty string.
            ' In that case the dialog starts at the system drive root, for example "C:\".
            If strP = Nothing OrElse strP = String.Empty OrElse strP = "" Then
                strDefaultRoot = System.IO.Path.GetPathRoot(Environment.SystemDirectory)
            End If

            Dim foldBrowserD = New FolderBrowserDialog With {.RootFolder = Environment.SpecialFolder.MyComputer, .ShowNewFolderButton = False, .SelectedPath = strDefaultRoot, .Description = "API Root Location"}
            Dim DRes As DialogResult

            DRes = foldBrowserD.ShowDialog()

            If DRes = DialogResult.OK Or DRes = DialogResult.Yes Then
                GetAPIFolder = foldBrowserD.SelectedPath & "\"
            Else
                GetAPIFolder = strP
            End If

            ' The user's original Hidden value is written back only when it was changed above.
            If bolReset = True Then
                bolReset = False
                regKey = Registry.CurrentUser.OpenSubKey("Software\Microsoft\Windows\CurrentVersion\Explorer\Advanced", True)
                regKey.SetValue("Hidden", nValue2)
                regKey.Close()
            End If

        Catch ex As Exception
            Return Nothing
        End Try

    End Function

End Class
