' Loads the Web API's configuration into this form. The chosen API folder gives the Cfg and Data
' paths and the SQLite connection string. The user and Swagger grids are then refreshed from that
' database, and the JWT parameters JSON is read into shared fields and text boxes. Choosing a
' folder saves and rereads the settings before this reload, while the read button only reloads.
' CfgData is a plain holder for path, database file, roles and last-run details.
Option Explicit On 
Option Strict On

Imports System.Data.Common
Imports System.Data.SQLite
Imports System.IO
Imports Newtonsoft.Json

Partial Public Class FrmMain
    Inherits Form

    ''' <summary>
    ''' Reads every row of the swagger table into a new DataTable and binds it to DgvUsersSw. If the
    ''' database file is missing or the query throws, nothing happens and no error is shown. Because
    ''' this is an Async Sub, callers cannot await it.
    ''' </summary>
    Public Async Sub GetusersSwagger()

        Dim dataTable = New DataTable()
        Dim strExc As String
        Try
            If File.Exists(mStrSQLiteDBFile) Then
                Try
                    strExc = "SELECT * from swagger;"
                    Using conn = New SQLiteConnection(strSQLiteConnString)
                        Dim sda = New SQLiteDataAdapter(strExc, conn)
                        ' The Fill runs on a worker thread, and the code after the Await runs back
                        ' on the form's thread, so touching the grid there is allowed.
                        Await Task.Run(Function() sda.Fill(dataTable))
                        ' Unbinding first drops the old columns, so the new table's columns
                        ' replace them instead of mixing with them.
                        DgvUsersSw.DataSource = Nothing
                        dgvFormat(DgvUsersSw)
                        DgvUsersSw.DataSource = dataTable
                        dgvFormat(DgvUsersSw)
                    End Using
                Catch ex As Exception

                End Try
            End If
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Saving and rereading the settings before the reload lets the reload use the newly chosen
    ''' folder.
    ''' </summary>
    Private Async Sub BtnGetPath_Click(sender As Object, e As EventArgs) Handles BtnGetPath.Click
        TxbPath.Text = GetAPIFolder(TxbPath.Text)
        SaveCFGData()
        Call ReadCFGData()
        Await ReadJWTSQLiteCfg()
    End Sub

    Private Async Sub TxbRead_Click(sender As Object, e As EventArgs) Handles TxbRead.Click
        Await ReadJWTSQLiteCfg()
    End Sub

    ''' <summary>
    ''' Returns True only if JWT_Parameters.json already existed when this ran. mPathWEBAPI is
    ''' joined to "Cfg" and "Data" with no separator added, so it needs to end with one.
    ''' </summary>
    Public Async Function ReadJWTSQLiteCfg() As Task(Of Boolean)

        ' CreateDirectory does nothing if the folder is already there, so repeated reads are
        ' harmless.
        Directory.CreateDirectory(mPathWEBAPI & "Cfg")
        Directory.CreateDirectory(mPathWEBAPI & "Data")
        mStrJWTParametersFile = mPathWEBAPI & "Cfg\JWT_Parameters.json"
        If File.Exists(mStrJWTParametersFile) Then
            bolJWTConfigFile = True
        Else
            bolJWTConfigFile = False
        End If
        CboRoles.DataSource = lstRoles
        mStrSQLiteDBFile = mPathWEBAPI & "Data\" & mStrSQLiteDBFileName
        strSQLiteConnString = "Data Source=" & mStrSQLiteDBFile & ";Version=3;New=False;Compress=True;"
        mStrSQLiteConnString = strSQLiteConnString
        Clrdata(GrpBoxUsers.Controls)
        Clrdata(GrpSwaggerUsers.Controls)
        Clrdata(GrpBoxSwagger.Controls)
        TxbSta(GrpSwaggerUsers.Controls, True)
        Await Create_db(False)
        Getusers()
        GetSwaggBol()
        GetSwaggModelBol()
        ' This call is not awaited, so the Swagger users grid may fill after the rest of this
        ' method has run.
        GetusersSwagger()

        ReadJWTParameters(0)
        JwtCfgData = JsonConvert.DeserializeObject(Of JWT_Data)(File.ReadAllText(mStrJWTParametersFile))

        JWT_SQLITE_PASSWORD = JwtCfgData.JWT_SQLITE_PASSWORD
        JWT_AUDIENCE_TOKEN = JwtCfgData.JWT_AUDIENCE_TOKEN
        JWT_EXPIRE_MINUTES = CType(JwtCfgData.JWT_EXPIRE_MINUTES, String)
        JWT_ISSUER_TOKEN = JwtCfgData.JWT_ISSUER_TOKEN
        JWT_SECRET_KEY = JwtCfgData.JWT_SECRET_KEY
        JWT_SQL_SERVER = JwtCfgData.JWT_SQL_SERVER
        API_KEY = JwtCfgData.API_KEY

        ' These values come from JWT_Paratemers_Data, which is a separate object from the
        ' JwtCfgData just deserialized.
        mStrSQLServer = JWT_Paratemers_Data.JWT_SQL_SERVER
        mStrDBPassword = JWT_Paratemers_Data.JWT_SQLITE_PASSWORD
        mStrSecretKey = JWT_Paratemers_Data.JWT_SECRET_KEY
        mStrIssuerURL = JWT_Paratemers_Data.JWT_ISSUER_TOKEN
        mStrAudience = JWT_Paratemers_Data.JWT_AUDIENCE_TOKEN
        mIntMinutes = JWT_Paratemers_Data.JWT_EXPIRE_MINUTES
        mStrApiKey = JWT_Paratemers_Data.API_KEY

        TxbSQLitePassword.Text = JWT_SQLITE_PASSWORD
        TxbAudienceToken.Text = JWT_AUDIENCE_TOKEN
        TxbExpireMinutes.Text = JWT_EXPIRE_MINUTES
        TxbIssuerToken.Text = JWT_ISSUER_TOKEN
        TxbSecretKey.Text = JWT_SECRET_KEY
        TxbSQLServer.Text = JWT_SQL_SERVER
        TxbApiKey.Text = API_KEY

        TxbBDSvcSQL.Text = mStrSvcSQL
        TxbBDPdvSQL.Text = mStrPdvSQL
        TxbSQLTimeout.Text = CStr(wAPISQLTimeout)

        TxbSwaggerApiVersion.Text = mStrSwaggerApiVersion
        TxbSwaggerContactEmail.Text = mStrSwaggerContactEmail
        TxbSwaggerContactName.Text = mStrSwaggerContactName
        TxbSwaggerContactURL.Text = mStrSwaggerContactURL
        TxbSwaggerDescription.Text = mStrSwaggerDescription
        TxbSwaggerDocumentTitle.Text = mStrSwaggerDocumentTitle
        TxbSwaggerTermsOfServiceUrl.Text = mStrSwaggerTermsOfServiceUrl
        TxbSwaggerTitle.Text = mStrSwaggerTitle
        TxbSwaggerTokenUrl.Text = mStrSwaggerTokenUrl

        ChkAccessControl.Checked = mBolSwagAuth
        ChkDebug.Checked = mBolDebugWebApi
        ChkUsers.Checked = mBolAuthUsers
        ChkDebugLog.Checked = mBolDebugLog
        bolGlobal = False

        ' Only the value 1 checks the Swagger models box, and any other value clears it.
        If mIntSwagModel = 1 Then
            ChkSwagModels.Checked = True
        Else
            ChkSwagModels.Checked = False
        End If
        ' The default JWT button is enabled only when no parameters file was found.
        BtnDefaultJWT.Enabled = Not bolJWTConfigFile
        ChkAccessControl.Enabled = True
        ChkSwagModels.Enabled = True
        bolGlobal = True

        Return bolJWTConfigFile

    End Function

End Class

#Region "  Configuration Data  "
Public Class CfgData

    Public Property Path As String
    Public Property DBFile As String
    Public Property Password As String
    Public Property Roles As List(Of String)
    Public Property LastRun As Date
    Public Property LastUser As String

    Public Sub New()
    End Sub

End Class
#End Region
