Imports System.Data.SQLite
Imports System.IdentityModel.Tokens.Jwt
Imports System.IO
Imports System.Security.Cryptography
Imports System.Data.SqlClient
Imports log4net
Imports Newtonsoft.Json

''' <summary>
''' Settings, users store and loggers of the web service, shared with the tools that set it up
''' (API users configuration, Init). Paths hang from mPathWEBAPI, which must end in a separator.
''' </summary>
Public Module WebApi_VarsSubsFunc

    Public CurrentDirApi As String
    ''' <summary>
    ''' The paths below are built from this value by plain concatenation when the module is first
    ''' used, so they are fixed at that moment; assigning mPathWEBAPI later does not rebuild
    ''' mStrJWTParametersFile, mStrSQLiteDBFile or mStrSQLiteConnString.
    ''' </summary>
    Public mPathWEBAPI As String = AppDomain.CurrentDomain.BaseDirectory
    Public mStrJWTParametersFile As String = mPathWEBAPI & "Cfg\JWT_Parameters.json"
    Public mStrSQLiteDBFileName As String = "ApiUsers.db"
    Public mStrSQLiteDBFile As String = mPathWEBAPI & "Data\" & mStrSQLiteDBFileName
    ''' <summary>
    ''' New=False keeps ordinary connections from creating a missing database file; only Create_db
    ''' swaps in New=True on its own copy of this string.
    ''' </summary>
    Public mStrSQLiteConnString As String = "Data Source=" & mStrSQLiteDBFile & ";Version=3;New=False;Compress=True;"

    '---JWT_Parameters.json
    Public JWT_Paratemers_Data As New JWT_Data
    ''' <summary>
    ''' These fields are filled only by ReadJWTParameters from the JSON file; until it runs they are
    ''' Nothing or 0.
    ''' </summary>
    Public mStrSecretKey As String
    Public mStrIssuerURL As String
    Public mStrAudience As String
    Public mIntMinutes As Integer
    Public mStrDBPassword As String
    Public mStrSQLServer As String
    ''' <summary>
    ''' Starts empty, and ReadJWTParameters maps a null API_KEY to empty as well, so callers can
    ''' test it with a length or IsNullOrEmpty check and never meet Nothing.
    ''' </summary>
    Public mStrApiKey As String = String.Empty

    '---params row of the users store
    Public mBolSwagAuth As Boolean
    ''' <summary>
    ''' -1 matches the params table default for swagModel, so the value is the same whether the row
    ''' was never read or read with its default.
    ''' </summary>
    Public mIntSwagModel As Integer = -1
    Public mBolDebugWebApi As Boolean
    Public mBolAuthUsers As Boolean
    Public mBolDebugLog As Boolean
    Public mStrSvcSQL As String
    Public mStrPdvSQL As String
    ''' <summary>
    ''' Used by mBDSvcConn and QueryServerData; 30 stays in force when the users store or its params
    ''' row is missing, and matches the SqlTimeOut column default.
    ''' </summary>
    Public wAPISQLTimeout As Integer = 30
    Public mStrSwaggerApiVersion As String
    Public mStrSwaggerContactEmail As String
    Public mStrSwaggerContactName As String
    Public mStrSwaggerContactURL As String
    Public mStrSwaggerDescription As String
    Public mStrSwaggerDocumentTitle As String
    Public mStrSwaggerTermsOfServiceUrl As String
    Public mStrSwaggerTitle As String
    Public mStrSwaggerTokenUrl As String

    Public wApiUid As String = "sa"
    Public wApiPwd As String = "YOUR_SA_PASSWORD"
    ''' <summary>
    ''' Rebuilt at the end of each successful ReadJWTParameters from mStrSvcSQL and wAPISQLTimeout,
    ''' and left as it was when that function returns False.
    ''' </summary>
    Public mBDSvcConn As String

    Public mBolOwinWebApi As Boolean
    Public mBolLoggersReg As Boolean
    Public mStrAuthorizationOverride As Boolean
    ''' <summary>
    ''' Overwritten by every AddCardexTokens call: the API key header text for key calls, the
    ''' token's user claim for JWT calls, or empty.
    ''' </summary>
    Public mStrTokenUserName As String
    Public mIpaddr As String
    Public mStrBasePath As String
    ''' <summary>
    ''' Holds the message of the latest failure in PrepWebLoggers, ReadJWTParameters or Create_db;
    ''' nothing clears it on success.
    ''' </summary>
    Public mStrErrMsg As String

    ''' <summary>
    ''' With FloatParseHandling.Decimal, JSON numbers with a fraction are read as Decimal instead of
    ''' Double when the target is Object or a JToken, so 0.1 stays exactly 0.1.
    ''' </summary>
    Public WebApi_JSONDecimalSettings As New JsonSerializerSettings() With {.FloatParseHandling = FloatParseHandling.Decimal}

    ''' <summary>
    ''' All five loggers are Nothing until PrepWebLoggers succeeds; BackendPdvLogger has no Write
    ''' helper in this module.
    ''' </summary>
    Public ActivityLogger As ILog
    Public RappiLogger As ILog
    Public ReportsResponsesLogger As ILog
    Public UploadActivityLogger As ILog
    Public BackendPdvLogger As ILog

    ''' <summary>
    ''' The appenders are in the program's configuration file (log4net section); their files go to
    ''' mPathWEBAPI\Logs.
    ''' </summary>
    Public Sub PrepWebLoggers()
        ' One Try covers every step, so any failure leaves mBolLoggersReg False and the next
        ' ReadJWTParameters call tries the whole setup again.
        Try
            Directory.CreateDirectory(mPathWEBAPI & "Logs")
            ' Set before Configure so appenders whose file names refer to this global property can
            ' resolve it when the configuration builds them.
            GlobalContext.Properties("WebApiLogPath") = mPathWEBAPI & "Logs\"
            ' With no arguments, XmlConfigurator reads the log4net section of the program's
            ' configuration file.
            log4net.Config.XmlConfigurator.Configure()
            ' GetLogger returns a logger for any name; a name with no matching entry in the
            ' configuration falls back to the root logger's settings.
            ActivityLogger = LogManager.GetLogger("WebApi_Activity")
            RappiLogger = LogManager.GetLogger("WebApi_Rappi")
            ReportsResponsesLogger = LogManager.GetLogger("WebApi_ReportsResponses")
            UploadActivityLogger = LogManager.GetLogger("WebApi_UploadActivity")
            BackendPdvLogger = LogManager.GetLogger("WebApi_BackendPdv")
            mBolLoggersReg = True
        Catch ex As Exception
            mStrErrMsg = ex.Message
        End Try
    End Sub

    ''' <summary>Levels: 0 and 3 Debug, 2 Error (with ex1), any other Info.</summary>
    Private Sub WriteToLog(log As ILog, strMsg As String, intLevel As Integer, ex1 As Exception)
        ' Exceptions are swallowed, so logging never throws back to callers; this includes a
        ' Nothing logger when PrepWebLoggers failed, in which case the message is silently
        ' dropped.
        Try
            ' Example: WriteActivityLog("x") uses the default level 1 and reaches Info; level 2
            ' reaches Error, and level 3 reaches Debug.
            Select Case intLevel
                Case 0, 3
                    log.Debug(strMsg, ex1)
                Case 2
                    log.Error(strMsg, ex1)
                Case Else
                    log.Info(strMsg, ex1)
            End Select
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Each public writer only picks its logger; the optional level defaults to 1, which WriteToLog
    ''' turns into Info.
    ''' </summary>
    Public Sub WriteActivityLog(strMsg As String, Optional intLevel As Integer = 1, Optional ex1 As Exception = Nothing)
        WriteToLog(ActivityLogger, strMsg, intLevel, ex1)
    End Sub

    Public Sub WriteRappiLog(strMsg As String, Optional intLevel As Integer = 1, Optional ex1 As Exception = Nothing)
        WriteToLog(RappiLogger, strMsg, intLevel, ex1)
    End Sub

    Public Sub WriteReportsResponsesLog(strMsg As String, Optional intLevel As Integer = 1, Optional ex1 As Exception = Nothing)
        WriteToLog(ReportsResponsesLogger, strMsg, intLevel, ex1)
    End Sub

    Public Sub WriteUploadActivityLog(strMsg As String, Optional intLevel As Integer = 1, Optional ex1 As Exception = Nothing)
        WriteToLog(UploadActivityLogger, strMsg, intLevel, ex1)
    End Sub

    ''' <summary>
    ''' Loads Cfg\JWT_Parameters.json, then the params row of the users store when it exists.
    ''' intCaller only names the caller in the log. False when the file is missing or unreadable.
    ''' </summary>
    Public Function ReadJWTParameters(Optional intCaller As Integer = 0) As Boolean
        ' Loggers are prepared first so the failures caught below can be written to the activity
        ' log even when this is the first call.
        If Not mBolLoggersReg Then PrepWebLoggers()
        Try
            ' A missing file makes ReadAllText throw, and a file holding only null makes the With
            ' block throw; both land in the Catch and return False. JSON keys absent from the file
            ' leave their properties at Nothing or 0.
            JWT_Paratemers_Data = JsonConvert.DeserializeObject(Of JWT_Data)(File.ReadAllText(mStrJWTParametersFile))
            With JWT_Paratemers_Data
                mStrSecretKey = .JWT_SECRET_KEY
                mStrIssuerURL = .JWT_ISSUER_TOKEN
                mStrAudience = .JWT_AUDIENCE_TOKEN
                mIntMinutes = .JWT_EXPIRE_MINUTES
                mStrDBPassword = .JWT_SQLITE_PASSWORD
                mStrSQLServer = .JWT_SQL_SERVER
                mStrApiKey = If(.API_KEY, String.Empty)
            End With
            ' An empty secret returns False with no log entry and no message; the fields above
            ' keep their new values, while the params row and mBDSvcConn are left untouched.
            If String.IsNullOrEmpty(mStrSecretKey) Then Return False
        Catch ex As Exception
            mStrErrMsg = ex.Message
            WriteActivityLog("ReadJWTParameters(" & intCaller & ") " & mStrJWTParametersFile & " -- " & ex.Message, 2, ex)
            Return False
        End Try
        ' Without the users store file the params globals keep their defaults or earlier values,
        ' and the function still returns True.
        If File.Exists(mStrSQLiteDBFile) Then
            Try
                Using conn As New SQLiteConnection(mStrSQLiteConnString)
                    ' Only row id 1 is read; Create_db inserts it, and any other rows are ignored.
                    Using cmd As New SQLiteCommand("SELECT * FROM params WHERE id = 1", conn)
                        conn.Open()
                        Using dr As SQLiteDataReader = cmd.ExecuteReader()
                            If dr.Read() Then
                                ' Flags are stored as integers, any non-zero value meaning True; a
                                ' NULL here makes CInt throw, leaving the fields already assigned
                                ' set and the rest unchanged.
                                mBolSwagAuth = CInt(dr("swagAuth")) <> 0
                                mIntSwagModel = CInt(dr("swagModel"))
                                mBolDebugWebApi = CInt(dr("debug")) <> 0
                                mBolAuthUsers = CInt(dr("userAuth")) <> 0
                                mBolDebugLog = CInt(dr("debugLog")) <> 0
                                mStrSvcSQL = ReadNullAsEmptyStringAPI_Users(dr, "BDSvcSQL")
                                mStrPdvSQL = ReadNullAsEmptyStringAPI_Users(dr, "BDPdvSQL")
                                wAPISQLTimeout = CInt(dr("SqlTimeOut"))
                                mStrSwaggerApiVersion = ReadNullAsEmptyStringAPI_Users(dr, "SwaggerApiVersion")
                                mStrSwaggerContactEmail = ReadNullAsEmptyStringAPI_Users(dr, "SwaggerContactEmail")
                                mStrSwaggerContactName = ReadNullAsEmptyStringAPI_Users(dr, "SwaggerContactName")
                                mStrSwaggerContactURL = ReadNullAsEmptyStringAPI_Users(dr, "SwaggerContactURL")
                                mStrSwaggerDescription = ReadNullAsEmptyStringAPI_Users(dr, "SwaggerDescription")
                                mStrSwaggerDocumentTitle = ReadNullAsEmptyStringAPI_Users(dr, "SwaggerDocumentTitle")
                                mStrSwaggerTermsOfServiceUrl = ReadNullAsEmptyStringAPI_Users(dr, "SwaggerTermsOfServiceUrl")
                                mStrSwaggerTitle = ReadNullAsEmptyStringAPI_Users(dr, "SwaggerTitle")
                                mStrSwaggerTokenUrl = ReadNullAsEmptyStringAPI_Users(dr, "SwaggerTokenUrl")
                            End If
                        End Using
                    End Using
                End Using
            Catch ex As Exception
                ' A failure reading params is only logged; the function still builds mBDSvcConn
                ' and returns True.
                WriteActivityLog("ReadJWTParameters(" & intCaller & ") params -- " & ex.Message, 2, ex)
            End Try
        End If
        ' Example: mStrSvcSQL "srv1" and timeout 30 give
        ' "Server=srv1;uid=…;pwd=…;database=BDSvc;Connection Timeout=30". An empty mStrSvcSQL
        ' still produces a string, and any failure shows only when the connection is opened.
        mBDSvcConn = "Server=" & mStrSvcSQL & ";uid=" & wApiUid & ";pwd=" & wApiPwd & ";database=BDSvc;Connection Timeout=" & wAPISQLTimeout
        Return True
    End Function

    ''' <summary>
    ''' Creates the users store (Data folder, tables and the params row 1) where missing. Existing
    ''' tables and rows are kept. Sp is accepted as the other store creators take it.
    ''' </summary>
    Public Function Create_db(Optional Sp As Boolean = False) As Task(Of Boolean)
        ' The script runs as one command, statement by statement. IF NOT EXISTS and INSERT OR
        ' IGNORE make a rerun harmless: existing tables and row 1 stay as they are. Columns added
        ' to this text are not added to tables that already exist.
        Dim strSQL As String = "
CREATE TABLE IF NOT EXISTS users (id INTEGER PRIMARY KEY AUTOINCREMENT, username TEXT NOT NULL CHECK (username <> ''), name TEXT, password TEXT, email TEXT,
 role TEXT, status INTEGER DEFAULT 1, lastaccess DATETIME DEFAULT CURRENT_TIMESTAMP, laststatus TEXT DEFAULT '', lastipaddr TEXT DEFAULT '',
 roleId INTEGER DEFAULT 1, emailConfirmed INTEGER DEFAULT 0, clientsList TEXT DEFAULT '');
CREATE TABLE IF NOT EXISTS swagger (id INTEGER PRIMARY KEY AUTOINCREMENT, username TEXT NOT NULL CHECK (username <> ''), password TEXT, status INTEGER DEFAULT 1,
 lastaccess DATETIME DEFAULT CURRENT_TIMESTAMP, laststatus TEXT DEFAULT '', lastipaddr TEXT DEFAULT '');
CREATE TABLE IF NOT EXISTS params (id INTEGER PRIMARY KEY, swagAuth INTEGER DEFAULT 0, swagModel INTEGER DEFAULT -1, debug INTEGER DEFAULT 0,
 userAuth INTEGER DEFAULT 1, debugLog INTEGER DEFAULT 0, BDSvcSQL TEXT DEFAULT '', BDPdvSQL TEXT DEFAULT '', SqlTimeOut INTEGER DEFAULT 30,
 SwaggerApiVersion TEXT DEFAULT 'v1', SwaggerContactEmail TEXT DEFAULT '', SwaggerContactName TEXT DEFAULT '', SwaggerContactURL TEXT DEFAULT '',
 SwaggerDescription TEXT DEFAULT '', SwaggerDocumentTitle TEXT DEFAULT 'IxmeLin', SwaggerTermsOfServiceUrl TEXT DEFAULT '',
 SwaggerTitle TEXT DEFAULT 'IxmeLin', SwaggerTokenUrl TEXT DEFAULT '/authenticate');
INSERT OR IGNORE INTO params (id) VALUES (1);
CREATE TABLE IF NOT EXISTS tokens (id INTEGER PRIMARY KEY AUTOINCREMENT, userid INTEGER, ipaddr TEXT, refresh_token TEXT, status INTEGER DEFAULT 1,
 date DATETIME, terminal TEXT DEFAULT '', pdvapi INTEGER DEFAULT 0);
CREATE TABLE IF NOT EXISTS validations (id INTEGER PRIMARY KEY AUTOINCREMENT, userid INTEGER, username TEXT, role TEXT, email TEXT, ipaddr TEXT,
 status INTEGER, statusMsg TEXT, requestUri TEXT, method TEXT, date DATETIME, nbf INTEGER, iat INTEGER, exp INTEGER, nbf_date DATETIME,
 iat_date DATETIME, exp_date DATETIME, iss TEXT, aud TEXT, jti TEXT, token TEXT, type INTEGER, apiKey INTEGER, apiHeader TEXT);
CREATE TABLE IF NOT EXISTS cardex_swagger (id INTEGER PRIMARY KEY AUTOINCREMENT, username TEXT, ipaddr TEXT, status INTEGER, statusMsg TEXT,
 requestUri TEXT, date DATETIME);"
        Try
            ' The Data folder is created first because SQLite does not create missing folders when
            ' it creates the database file.
            Directory.CreateDirectory(Path.GetDirectoryName(mStrSQLiteDBFile))
            ' New=True applies only to this connection; the shared mStrSQLiteConnString stays
            ' New=False.
            Using conn As New SQLiteConnection(mStrSQLiteConnString.Replace("New=False", "New=True"))
                Using cmd As New SQLiteCommand(strSQL, conn)
                    conn.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using
            ' The work is synchronous, and the Task only lets callers Await it like the other
            ' store creators.
            Return Task.FromResult(True)
        Catch ex As Exception
            mStrErrMsg = ex.Message
            WriteActivityLog("Create_db -- " & ex.Message, 2, ex)
            Return Task.FromResult(False)
        End Try
    End Function

    ''' <summary>Debug mode (params.debug) lets every call pass MyAuthorize.</summary>
    Public Function GetDebugVar() As Task(Of Boolean)
        ' Any failure, such as a missing file or table, is swallowed and the previously held
        ' mBolDebugWebApi is returned.
        Try
            Using conn As New SQLiteConnection(mStrSQLiteConnString)
                Using cmd As New SQLiteCommand("SELECT debug FROM params WHERE id = 1", conn)
                    conn.Open()
                    ' When no row exists ExecuteScalar gives Nothing and CInt(Nothing) is 0, so
                    ' debug reads as False; the shared flag is also refreshed for later checks.
                    mBolDebugWebApi = CInt(cmd.ExecuteScalar()) <> 0
                End Using
            End Using
        Catch ex As Exception
        End Try
        Return Task.FromResult(mBolDebugWebApi)
    End Function

    ''' <summary>
    ''' A user of the users store by username (intType 0) or by id (intType 1). status False with
    ''' msg on a store error; a missing user gives status True and valid "0".
    ''' </summary>
    Public Function QueryUserData(strUser As String, Optional intType As Integer = 0) As Task(Of User_Data)
        ' Defaults describe a missing user: the requested name echoed back, valid "0" and status
        ' True.
        Dim UserData As New User_Data With {.user = strUser, .valid = "0", .status = True}
        ' lower() on both sides makes the username match case-insensitive. For intType 1, SQLite
        ' applies the id column's integer affinity to the bound text, so "5" matches id 5. Any
        ' intType other than 1 searches by username.
        Dim strSQL As String = "SELECT id, username, name, password, email, role, status, roleId, clientsList FROM users WHERE " &
            If(intType = 1, "id = @user", "lower(username) = lower(@user)")
        Try
            Using conn As New SQLiteConnection(mStrSQLiteConnString)
                Using cmd As New SQLiteCommand(strSQL, conn)
                    ' A Nothing user is searched as empty text, which no users row can match by
                    ' username because of the CHECK against ''.
                    cmd.Parameters.AddWithValue("@user", If(strUser, String.Empty))
                    conn.Open()
                    Using dr As SQLiteDataReader = cmd.ExecuteReader()
                        ' Only the first matching row is used; names differing only in letter case
                        ' would all match, and which one comes first is not defined by the query.
                        If dr.Read() Then
                            UserData.userid = dr("id").ToString()
                            UserData.user = dr("username").ToString()
                            UserData.name = ReadNullAsEmptyStringAPI_Users(dr, "name")
                            UserData.password = ReadNullAsEmptyStringAPI_Users(dr, "password")
                            UserData.email = ReadNullAsEmptyStringAPI_Users(dr, "email")
                            UserData.role = ReadNullAsEmptyStringAPI_Users(dr, "role")
                            ' valid carries the users.status column as text, for example status 1
                            ' gives "1".
                            UserData.valid = ReadNullAsEmptyStringAPI_Users(dr, "status")
                            ' A NULL roleId becomes 0 rather than throwing in CInt.
                            UserData.roleId = If(IsDBNull(dr("roleId")), 0, CInt(dr("roleId")))
                            UserData.clientsList = ReadNullAsEmptyStringAPI_Users(dr, "clientsList")
                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' status False separates a store failure from a missing user, which keeps status True.
            UserData.status = False
            UserData.msg = ex.Message
        End Try
        Return Task.FromResult(UserData)
    End Function

    ''' <summary>
    ''' A server (employee) of the till, PdvEmp in BDPdv on mStrPdvSQL. status is the HTTP code:
    ''' 200 found, 404 missing, 500 on error (msg).
    ''' </summary>
    Public Async Function QueryServerData(strId As String) As Task(Of ServerV1)
        ' Starts as not found; only a row that is actually read changes status to 200.
        Dim server As New ServerV1 With {.status = 404, .msg = "Server not found."}
        Try
            ' The connection string is built on each call from mStrPdvSQL and wAPISQLTimeout, so
            ' it follows whatever ReadJWTParameters last loaded.
            Using conn As New SqlConnection("Server=" & mStrPdvSQL & ";uid=" & wApiUid & ";pwd=" & wApiPwd & ";database=BDPdv;Connection Timeout=" & wAPISQLTimeout)
                Using cmd As New SqlCommand("SELECT PdvEmp_Cve, PdvEmp_NomC, PdvEmp_NomL, PdvEmp_Psw, PdvEmp_Aut, PdvEmp_Sta, PdvEmp_Turno, PdvEmp_Email, PdvEmp_Vec, PdvEmp_VecEmpPos FROM PdvEmp WHERE PdvEmp_Cve = @Cve", conn)
                    cmd.Parameters.AddWithValue("@Cve", If(strId, String.Empty))
                    Await conn.OpenAsync()
                    Using dr As SqlDataReader = Await cmd.ExecuteReaderAsync()
                        If Await dr.ReadAsync() Then
                            ' Columns are read by position, so their order must match the SELECT
                            ' list; text is trimmed except the two vector columns, which are kept
                            ' as read.
                            server.id = dr(0).ToString().Trim()
                            server.nombre_corto = dr(1).ToString().Trim()
                            server.nombre_largo = dr(2).ToString().Trim()
                            server.password = dr(3).ToString().Trim()
                            server.autorizacion = dr(4).ToString().Trim()
                            server.estado = dr(5).ToString().Trim()
                            server.turno = dr(6).ToString().Trim()
                            server.email = dr(7).ToString().Trim()
                            server.vector = dr(8).ToString()
                            server.vectorPos = dr(9).ToString()
                            server.status = 200
                            ' On success msg carries the long name instead of an error text.
                            server.msg = server.nombre_largo
                        End If
                    End Using
                End Using
            End Using
        Catch ex As Exception
            server.status = 500
            server.msg = ex.Message
        End Try
        Return server
    End Function

    ''' <summary>Reads the claims of a token without validating it.</summary>
    Public Function ExtractTokenData(strToken As String) As Token_Extracted_Data_PdvApi
        ' ReadJwtToken only parses; it checks neither signature, issuer nor lifetime, and throws
        ' when the text is not a compact JWT.
        Dim jwt As JwtSecurityToken = New JwtSecurityTokenHandler().ReadJwtToken(strToken)
        ' Returns the value of the first claim of that type, or Nothing through ?. when the token
        ' has no such claim.
        Dim claim = Function(name As String) jwt.Claims.FirstOrDefault(Function(c) c.Type = name)?.Value
        Dim data As New Token_Extracted_Data_PdvApi With {
            .jti = jwt.Id, .username = claim("user"), .role = claim("role"), .email = claim("email"),
            .terminal = claim("terminal"), .nombre_largo = claim("nombre_largo"), .nombre_corto = claim("nombre_corto"),
            .iss = jwt.Issuer, .aud = jwt.Audiences.FirstOrDefault(),
            .nbf = jwt.Payload.Nbf.GetValueOrDefault(), .iat = jwt.Payload.Iat.GetValueOrDefault(), .exp = jwt.Payload.Exp.GetValueOrDefault(),
            .nbf_date = jwt.ValidFrom.ToString("s"), .iat_date = jwt.IssuedAt.ToString("s"), .exp_date = jwt.ValidTo.ToString("s")}
        ' TryParse leaves 0 when the claim is missing or not numeric: "42" gives 42, "abc" gives
        ' 0.
        Integer.TryParse(claim("sub"), data.userid)
        Integer.TryParse(claim("roleId"), data.roleId)
        Return data
    End Function

    ''' <summary>
    ''' Token cardex: one validations row per authorized or refused call, with the token's claims
    ''' when it is a JWT (an API key is stored as sent). The user's last access is updated.
    ''' intType: 1 refused, 2 forbidden, 3 accepted. strInfo: the API key header or the user.
    ''' </summary>
    Public Function AddCardexTokens(strUri As String, strMethod As String, intStatus As Integer, strStatusMsg As String, strIp As String, strToken As String,
                                    Optional intType As Integer = 0, Optional bolApiKey As Boolean = False, Optional strInfo As String = "") As Task
        Dim data As Token_Extracted_Data_PdvApi = Nothing
        ' Reset on every call: API key calls record the header text given in strInfo, and JWT
        ' calls replace it with the token's user below.
        mStrTokenUserName = If(bolApiKey, strInfo, String.Empty)
        Try
            ' Exactly two dots means three segments (header, payload, signature), the compact JWT
            ' form; other text is stored without claims. Parse errors and a Nothing token are
            ' swallowed, so the validations row is still written.
            If Not bolApiKey AndAlso strToken.Count(Function(c) c = "."c) = 2 Then
                data = ExtractTokenData(strToken)
                ' The user claim can be absent, in which case the username is Nothing.
                mStrTokenUserName = data.username
            End If
        Catch ex As Exception
        End Try
        Try
            Using conn As New SQLiteConnection(mStrSQLiteConnString)
                ' The INSERT and the UPDATE share @username, so the user's lastaccess, laststatus
                ' and lastipaddr change only when that name matches a users row
                ' case-insensitively; for API key calls that name is strInfo.
                Using cmd As New SQLiteCommand("
INSERT INTO validations (userid, username, role, email, ipaddr, status, statusMsg, requestUri, method, date, nbf, iat, exp, nbf_date, iat_date, exp_date, iss, aud, jti, token, type, apiKey, apiHeader)
VALUES (@userid, @username, @role, @email, @ipaddr, @status, @statusMsg, @requestUri, @method, @date, @nbf, @iat, @exp, @nbf_date, @iat_date, @exp_date, @iss, @aud, @jti, @token, @type, @apiKey, @apiHeader);
UPDATE users SET lastaccess = @date, laststatus = @status, lastipaddr = @ipaddr WHERE lower(username) = lower(@username);", conn)
                    With cmd.Parameters
                        ' Without claims the numeric columns get 0, and the text columns get
                        ' Nothing through ?.
                        .AddWithValue("@userid", If(data Is Nothing, 0, data.userid))
                        .AddWithValue("@username", If(data Is Nothing, mStrTokenUserName, data.username))
                        .AddWithValue("@role", data?.role)
                        .AddWithValue("@email", data?.email)
                        .AddWithValue("@ipaddr", strIp)
                        .AddWithValue("@status", intStatus)
                        .AddWithValue("@statusMsg", strStatusMsg)
                        .AddWithValue("@requestUri", strUri)
                        .AddWithValue("@method", strMethod)
                        ' UTC time, written both to validations.date and to users.lastaccess.
                        .AddWithValue("@date", DateTime.UtcNow)
                        .AddWithValue("@nbf", If(data Is Nothing, 0, data.nbf))
                        .AddWithValue("@iat", If(data Is Nothing, 0, data.iat))
                        .AddWithValue("@exp", If(data Is Nothing, 0, data.exp))
                        .AddWithValue("@nbf_date", data?.nbf_date)
                        .AddWithValue("@iat_date", data?.iat_date)
                        .AddWithValue("@exp_date", data?.exp_date)
                        .AddWithValue("@iss", data?.iss)
                        .AddWithValue("@aud", data?.aud)
                        .AddWithValue("@jti", data?.jti)
                        .AddWithValue("@token", strToken)
                        .AddWithValue("@type", intType)
                        .AddWithValue("@apiKey", If(bolApiKey, 1, 0))
                        .AddWithValue("@apiHeader", strInfo)
                    End With
                    conn.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            WriteActivityLog("AddCardexTokens -- " & ex.Message, 2, ex)
        End Try
        ' All work above is synchronous, so an already completed Task is returned.
        Return Task.CompletedTask
    End Function

    ''' <summary>Swagger cardex: one cardex_swagger row per /swagger call, allowed or refused.</summary>
    Public Function AddSwaggerCardex(strUri As String, intStatus As Integer, strStatusMsg As String, strIp As String, strUser As String) As Task
        Try
            Using conn As New SQLiteConnection(mStrSQLiteConnString)
                Using cmd As New SQLiteCommand("
INSERT INTO cardex_swagger (username, ipaddr, status, statusMsg, requestUri, date) VALUES (@username, @ipaddr, @status, @statusMsg, @requestUri, @date);
UPDATE swagger SET laststatus = @status WHERE lower(username) = lower(@username);", conn)
                    ' The same @username feeds both statements; the swagger user's laststatus is
                    ' updated case-insensitively, while its lastaccess is left as it is.
                    cmd.Parameters.AddWithValue("@username", strUser)
                    cmd.Parameters.AddWithValue("@ipaddr", strIp)
                    cmd.Parameters.AddWithValue("@status", intStatus)
                    cmd.Parameters.AddWithValue("@statusMsg", strStatusMsg)
                    cmd.Parameters.AddWithValue("@requestUri", strUri)
                    cmd.Parameters.AddWithValue("@date", DateTime.UtcNow)
                    conn.Open()
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            WriteActivityLog("AddSwaggerCardex -- " & ex.Message, 2, ex)
        End Try
        Return Task.CompletedTask
    End Function

    ''' <summary>intBytes random bytes as hex text: 64 gives 128 characters.</summary>
    Public Function GenerateRandomBytesToHex(intBytes As Integer) As String
        ' VB array bounds are inclusive, so an upper bound of intBytes - 1 gives exactly intBytes
        ' bytes; 0 gives an empty array and an empty result.
        Dim bytes(intBytes - 1) As Byte
        Using rng As New RNGCryptoServiceProvider()
            rng.GetBytes(bytes)
        End Using
        ' BitConverter writes uppercase pairs joined by dashes, such as "AB-01"; removing the
        ' dashes leaves two characters per byte, "AB01".
        Return BitConverter.ToString(bytes).Replace("-", "")
    End Function

    ''' <summary>
    ''' Turns DBNull into an empty string and anything else into its text, so integer 1 becomes "1".
    ''' </summary>
    Public Function ReadNullAsEmptyStringAPI_Users(reader As IDataReader, fieldName As String) As String
        Dim value As Object = reader(fieldName)
        Return If(IsDBNull(value), String.Empty, value.ToString())
    End Function

End Module

''' <summary>
''' The result of QueryUserData: status and msg describe the lookup itself, and the remaining
''' properties describe the user found.
''' </summary>
Public Class User_Data
    Public Property status As Boolean
    Public Property msg As String
    Public Property userid As String
    Public Property user As String
    Public Property name As String
    Public Property password As String
    Public Property email As String
    Public Property role As String
    Public Property roleId As Integer
    ''' <summary>
    ''' The users.status column as text, or "0" when no user was found.
    ''' </summary>
    Public Property valid As String
    Public Property clientsList As String
End Class

''' <summary>Cfg\JWT_Parameters.json.</summary>
Public Class JWT_Data
    ''' <summary>
    ''' Newtonsoft matches JSON keys to these property names case-insensitively by default, and keys
    ''' absent from the file leave Nothing or 0.
    ''' </summary>
    Public Property JWT_SECRET_KEY As String
    Public Property JWT_ISSUER_TOKEN As String
    Public Property JWT_AUDIENCE_TOKEN As String
    Public Property JWT_EXPIRE_MINUTES As Integer
    Public Property JWT_SQLITE_PASSWORD As String
    Public Property JWT_SQL_SERVER As String
    Public Property API_KEY As String
End Class

Public Class JSON_Token_ResponseError
    ''' <summary>
    ''' The brackets escape the VB keyword Error, so the serialized JSON name stays "error".
    ''' </summary>
    Public Property [error] As String
    Public Property msg As String
End Class
