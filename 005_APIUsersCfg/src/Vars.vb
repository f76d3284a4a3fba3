' Holds the configuration tool's shared state in module fields, together with the routines that
' use it: a login check against the users table, saving the settings to a JSON file, and storing a
' user's client list. Callers set the module fields first and then call SaveCFGData or
' SQLiteUpdateClients, which read those fields. CheckUserPass reports its outcome both through its
' return value and through mFlgUser.
Imports log4net
Imports System.IO
Imports Newtonsoft.Json
Imports WebApi_VarsSubsFunc
Imports System.Reflection
Imports System.Net.NetworkInformation
Imports System.Net.Sockets
Imports System.Security.Cryptography
Imports log4net.Appender
Imports log4net.Layout

Imports Microsoft.IdentityModel.Tokens
Imports System.IdentityModel.Tokens.Jwt
Imports System.Security.Claims
Imports System.Data.SQLite

Module Vars
    ''' <summary>
    ''' Filled from the str* fields and lstRoles only when SaveCFGData runs.
    ''' </summary>
    Public AppCfgData As CfgData = New CfgData
    Public mStrUsername As String
    Public mStrPassword As String
    ''' <summary>
    ''' Result code set by CheckUserPass: 0 after a match, 1 when the user exists but the password
    ''' does not match, 2 when the user or the database file is missing, and 3 when the query
    ''' throws.
    ''' </summary>
    Public mFlgUser As Integer = 0
    Public mLastUser As String
    Public mBoolLoginData As Boolean
    Public mIntUserId As Integer
    ''' <summary>
    ''' SQLiteUpdateClients writes this text unchanged into users.clientsList.
    ''' </summary>
    Public mClientsList As String
    ''' <summary>
    ''' Built once when the module loads from the mPathWEBAPI prefix, a Cfg folder, and the running
    ''' assembly's name plus .json; for example, an assembly named Tool gives ...Cfg\Tool.json.
    ''' </summary>
    Public ReadOnly strCfgFile As String = mPathWEBAPI & "Cfg\" & Assembly.GetExecutingAssembly().GetName().Name & ".json"
    Public JwtCfgData As JWT_Data = New JWT_Data
    Public strPath As String
    Public strDBFile As String
    Public strPassword As String
    Public strLastUser As String
    Public datetimeLastRun As DateTime
    Public lstRoles As New List(Of String)
    Public strSQLiteConnString As String
    Public CurrentDir As String

    ''' <summary>
    ''' Returns True only when the user is found and the password matches; mFlgUser records which
    ''' step failed.
    ''' </summary>
    Function CheckUserPass(ByVal strUser As String, ByVal strPass As String) As Boolean
        Dim ret As Boolean = False
        Dim sqlstr As String
        'Sql Cmd
        Dim mPass As String = String.Empty
        Dim Cmd As New SQLiteConnection(mStrSQLiteConnString)
        mFlgUser = False
        If File.Exists(mStrSQLiteDBFile) Then
            Try

                If Cmd.State <> ConnectionState.Open Then
                    Cmd.Open()
                End If

                sqlstr = "SELECT id, lower(username), password, name FROM users WHERE username = @username"
                Dim myCmd As SQLiteCommand = Cmd.CreateCommand()
                myCmd.CommandText = sqlstr
                ' The name is lowercased before the lookup, so a stored name matches only if it
                ' compares equal to that lowercase form.
                myCmd.Parameters.AddWithValue("@username", strUser.ToLower)

                Using reader As SQLiteDataReader = myCmd.ExecuteReader()
                If reader.HasRows Then
                    ' If several rows match, the password from the last row read is the one
                    ' checked.
                    While reader.Read()
                        mPass = ReadNullAsEmptyStringAPI_Users(reader, "password")
                    End While
                    mFlgUser = 1

                    ' An empty stored password is compared directly with the input instead of
                    ' being checked as a hash.
                    If mPass = "" Then
                        If strPass = mPass Then
                            ret = True
                            mFlgUser = False
                        End If
                    Else
                        ' Otherwise the stored value is checked as a SHA256 hash of the supplied
                        ' password.
                        If SimpleHash.VerifyHash(strPass, "SHA256", mPass) Then
                            ret = True
                            mFlgUser = False
                        End If
                    End If

                Else
                    mFlgUser = 2
                    ret = False
                End If
                End Using
            Catch ex As Exception
                ret = False
                mFlgUser = 3
            Finally
                ' The connection is disposed on every path, including after an exception.
                Cmd.Dispose()
            End Try
        Else
            mFlgUser = 2
        End If
        Return ret
    End Function

    ''' <summary>
    ''' Returns False when the file cannot be written; the exception itself is dropped.
    ''' </summary>
    Function SaveCFGData() As Boolean

        AppCfgData.Path = strPath
        AppCfgData.DBFile = strDBFile
        AppCfgData.Password = strPassword
        AppCfgData.Roles = lstRoles
        ' Each save stamps the current local time.
        AppCfgData.LastRun = Date.Now
        AppCfgData.LastUser = strLastUser

        Dim mReturn As Boolean
        Dim cfgFileJson As String = JsonConvert.SerializeObject(AppCfgData, Formatting.Indented).ToString

        Try
            ' Crea un nuevo objeto StreamWriter e inicializarlo con un objeto FileStream
            Using sw As New IO.StreamWriter(strCfgFile, False)

                sw.WriteLine(cfgFileJson)

            End Using
            mReturn = True
        Catch ex As Exception
        Finally
        End Try

        Return mReturn

    End Function
    ''' <summary>
    ''' Returns True once the update runs, even if no row has that id; on an error it shows the
    ''' message and returns False.
    ''' </summary>
    Function SQLiteUpdateClients(mId As Integer) As Boolean
        Dim ret As Boolean

        Dim cmd As New SQLiteCommand
        Try
            Using sqlcon As New SQLiteConnection With {
                .ConnectionString = strSQLiteConnString
            }
            sqlcon.Open()
            cmd.Connection = sqlcon
            Dim psguser As String = "UPDATE users SET clientsList=@clienstList WHERE id=@id;"
            cmd.CommandText = psguser
            ' This parameter name must match the placeholder in the SQL exactly as spelled, or the
            ' value will not bind.
            cmd.Parameters.Add("@clienstList", DbType.String)
            cmd.Parameters("@clienstList").Value = mClientsList
            cmd.Parameters.Add("@id", DbType.Int32)
            cmd.Parameters("@id").Value = mId
            cmd.ExecuteNonQuery()
            sqlcon.Close()
            End Using
            ret = True
        Catch ex As Exception
            ret = False
            MsgBox(ex.Message)
        Finally
            cmd.Dispose()
        End Try
        Return ret
    End Function
End Module
