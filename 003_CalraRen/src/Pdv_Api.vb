Option Compare Text

Imports System.ComponentModel.DataAnnotations
Imports CalraRen.Pdv_Api
Imports Newtonsoft.Json
Imports System.Data
Imports System.Data.SQLite
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Text
Imports System.Web
Imports System.Xml
Imports System.Xml.Serialization
Imports OtpNet
Imports log4net

''' <summary>
''' Serves the point-of-sale API calls for servers and terminals and keeps two stores in step: the
''' SQL Server database reached through Vars.mStrBDPdvConn (tables PdvEmp and PdvPos) and a local
''' SQLite database (tables pdvApiUsers and pdvApiTerminals). The public endpoint methods copy the
''' request context into shared Vars fields, which each call overwrites. They then reload the
''' backend configuration, run their queries and return indented JSON. Most of them also record the
''' call through SubsFunc.AddToCardex.
''' </summary>
Public Class Pdv_Api

    ''' <summary>
    ''' Obtiene la lista de cajeros/servidores
    ''' </summary>
    Public Function GetServers(ByVal id As String, ByVal stip As String, ByVal stGUID As String, ByVal uri As String, ByVal userid As String, ByVal username As String, ByVal method As String, ByVal terminal As String, ByVal nomL As String, ByVal nomC As String) As String
        ' code keeps its default of 0 when the query returns no rows and nothing throws, so the
        ' cardex entry then carries 0 with an empty message.
        Dim code As Integer
        ' The request context goes into shared Vars fields first, so the cardex call at the end
        ' logs this request's URI and user; only the IP is trimmed.
        Vars.mIp = stip.Trim
        Vars.mStrGUID = stGUID
        Vars.mStrUri = uri
        Vars.mStrUserid = userid
        Vars.mStrUsername = username
        Vars.mStrNomL = nomL
        Vars.mStrNomC = nomC
        Vars.mStrTerminal = terminal
        Dim msg As String = String.Empty
        ' list starts empty and is what gets serialized on every path, so a config failure, an
        ' error before any row, or no match all return an empty JSON array.
        Dim list As New List(Of Server)
        Dim server As New Server
        Try
            ' When the configuration cannot be read, the empty list is returned at once, skipping
            ' both the query and the cardex entry.
            Dim resultCfg As Boolean = SubsFunc_Generic.ReadBackEndCFGJSONFILE(True)
            If resultCfg = False Then
                Return JsonConvert.SerializeObject(list, Newtonsoft.Json.Formatting.Indented).ToString
            End If

            ' An id of "%" lists every employee; any other value must match PdvEmp_Cve exactly.
            ' The @Cve parameter is added in both cases and is simply not referenced by the
            ' unfiltered query.
            Dim strQuery As String = "SELECT * FROM PdvEmp WHERE (PdvEmp_Cve) = @Cve"
            If id = "%" Then
                strQuery = "SELECT * FROM PdvEmp"
            End If
            Using conn As New SqlConnection(Vars.mStrBDPdvConn)
                Using comm As New SqlCommand(strQuery, conn)
                    With comm
                        .CommandType = CommandType.Text
                        .Parameters.AddWithValue("@Cve", id)
                    End With
                    conn.Open()
                    Using odr As SqlDataReader = comm.ExecuteReader()
                        ' Each row becomes a new Server object, so with the "%" query the list
                        ' holds one entry per employee in reader order.
                        If odr.HasRows Then
                            While odr.Read
                                ' Text columns are trimmed at the end, the password on both sides,
                                ' and the two vector columns not at all, so each of their
                                ' characters keeps its position.
                                Dim server1 As New Server With {
                                       .id = odr.ReadNullAsEmptyString("PdvEmp_Cve").TrimEnd(),
                                       .nombre_largo = odr.ReadNullAsEmptyString("PdvEmp_NomL").TrimEnd(),
                                       .nombre_corto = odr.ReadNullAsEmptyString("PdvEmp_NomC").TrimEnd(),
                                       .autorizacion = odr.ReadNullAsEmptyString("PdvEmp_Aut").TrimEnd(),
                                       .email = odr.ReadNullAsEmptyString("PdvEmp_Email").TrimEnd(),
                                        .estado = odr.ReadNullAsEmptyString("PdvEmp_Sta").TrimEnd(),
                                       .password = odr.ReadNullAsEmptyString("PdvEmp_Psw").Trim(),
                                       .turno = odr.ReadNullAsEmptyString("PdvEmp_Turno").TrimEnd(),
                                       .vector = odr.ReadNullAsEmptyString("PdvEmp_Vec"),
                                       .vectorPos = odr.ReadNullAsEmptyString("PdvEmp_VecEmpPos"),
                                       .max_cuentas = odr.ReadNullAsZeroDecimal("PdvEmp_MaxCta", 0),
                                       .efectivo_caja = odr.ReadNullAsZeroDecimal("PdvEmp_EfeCaj", 0),
                                       .max_efectivo = odr.ReadNullAsZeroDecimal("PdvEmp_MaxEfe", 0),
                                       .ultima_cuenta = odr.ReadNullAsZeroInteger("PdvEmp_UltCta", 1)
                                   }
                                server = server1
                                Dim base64Password As String = String.Empty
                                ' The stored password is Base64-encoded from its UTF-8 bytes
                                ' before it leaves the method; for example "abc" becomes "YWJj". A
                                ' missing or empty password stays an empty string.
                                If String.IsNullOrEmpty(server.password) = False Then
                                    base64Password = Convert.ToBase64String(Encoding.UTF8.GetBytes(server.password))
                                End If
                                server.password = base64Password
                                list.Add(server)
                                ' code and msg are set again on every row, so after the loop msg
                                ' holds the final count, e.g. "3 found" for three rows.
                                code = 200
                                msg = list.Count & " found"
                            End While
                        End If

                    End Using
                    conn.Close()
                End Using
            End Using
        Catch ex As Exception
            ' Rows read before the error stay in list and are still returned, while the cardex
            ' entry records 500 and the exception message.
            SubsFunc_Generic.WriteErrorLog("GetServers //>> " & ex.Message, False, ex)
            code = 500
            msg = ex.Message
        End Try
        Dim jsonOut As String = JsonConvert.SerializeObject(list, Newtonsoft.Json.Formatting.Indented).ToString
        ' The cardex gets the outcome code, the message and an empty last argument; it is written
        ' only after the configuration was read.
        SubsFunc.AddToCardex(Vars.mStrUri, method, code, msg, Vars.mStrUserid, Vars.mStrUsername, "")
        Return jsonOut
    End Function

    Public Function PostOrderV2(ByVal strJSON As String, ByVal stGUID As String, ByVal stip As String, ByVal uri As String, ByVal userid As String, ByVal username As String, ByVal method As String, ByVal terminal As String, ByVal nomL As String, ByVal nomC As String) As String

        Dim jsonhist As String = String.Empty
        ' result starts at 500 and is returned only when an exception is caught; every other path
        ' returns earlier.
        Dim result As New ApiResponse(Of Integer)(500)
        Vars.mIp = stip.Trim
        Vars.mStrGUID = stGUID
        Vars.mStrUri = uri
        Vars.mStrUserid = userid
        Vars.mStrUsername = username
        Vars.mStrNomL = nomL
        Vars.mStrNomC = nomC
        Vars.mStrTerminal = terminal

        Try
            Dim resultCfg As Boolean = SubsFunc_Generic.ReadBackEndCFGJSONFILE(True)
            If resultCfg = False Then
                Return JsonConvert.SerializeObject(New ApiResponse(Of Integer)(500), Newtonsoft.Json.Formatting.Indented).ToString
            End If
            ' PdvApiServerStatusQuery gives 0 when the user has no pdvApiUsers row, when the row's
            ' status is 0, or when the lookup fails; each of these answers 405 without posting the
            ' order.
            Dim serverStatus As Integer = PdvApiServerStatusQuery(username)
            If serverStatus = 0 Then
                Return JsonConvert.SerializeObject(New ApiResponse(Of Integer)(405), Newtonsoft.Json.Formatting.Indented).ToString
            End If
            ' .Result blocks until the asynchronous PostOrder finishes, and its JSON is returned
            ' unchanged. An exception it raises is caught below and yields the 500 response. This
            ' method writes no cardex entry itself.
            Return New Pdv_Ordenar().PostOrder(strJSON, stGUID, stip, uri, userid, username, method, True).Result

        Catch ex As Exception
            SubsFunc_Generic.WriteErrorLog("PostOrderV2 //>> " & ex.Message, False, ex)
        End Try


        Return JsonConvert.SerializeObject(result, Newtonsoft.Json.Formatting.Indented)
    End Function

    ''' <summary>
    ''' Reads a terminal's status from the SQLite pdvApiTerminals table. It returns 0 when no row
    ''' matches or when the query throws. If several rows match, the last one read decides.
    ''' </summary>
    Public Function PdvApiTerminalStatusQuery(ByVal terminal As String) As Integer


        Dim status As Integer = 0 'Terminal never registered
        Try
            ' The SQL text goes through the shared Vars.strSQLQuery field, which the next query
            ' built in this class replaces.
            Vars.strSQLQuery = "SELECT * FROM pdvApiTerminals WHERE terminal = @terminal"
            Using sqLiteConnection As New SQLiteConnection(Vars.mStrSQLiteDataDBConnString)
                Using sqLiteCommand As New SQLiteCommand(Vars.strSQLQuery, sqLiteConnection)
                    With sqLiteCommand
                        .CommandType = CommandType.Text
                        .Parameters.Add("@terminal", DbType.String)
                        .Parameters("@terminal").Value = terminal
                    End With
                    sqLiteConnection.Open()
                    Using reader As SQLiteDataReader = sqLiteCommand.ExecuteReader()
                        If reader.HasRows Then
                            While reader.Read()
                                ' Each row read overwrites status, so only the final row's value
                                ' reaches the caller.
                                status = reader.ReadNullAsZeroInteger("status", 1)
                            End While
                        End If
                    End Using
                    sqLiteConnection.Close()
                End Using
            End Using

        Catch ex As Exception
            SubsFunc_Generic.WriteErrorLog("Error PdvApiTerminalStatusQuery. - " & ex.Message, False, Nothing)
            status = 0
        End Try
        Return status
    End Function

    ''' <summary>
    ''' Checks a terminal in the SQL Server PdvPos table and returns the code PATCHServerLogin acts
    ''' on. It gives 404 when no row matches, 406 when character 71 of PdvPos_Vec is "0", 999 on any
    ''' error, and otherwise the numeric PdvPos_Sta.
    ''' </summary>
    Public Function BDPdvTerminalStatusQuery(ByVal terminal As String) As Integer

        Dim status As Integer = 404 'Terminal never registered
        ' vec starts as 200 zeros but is only tested after a row was read, so the value from
        ' PdvPos_Vec always replaces it before use.
        Dim vec As String = StrDup(200, "0")
        Try
            Vars.strSQLQuery = "SELECT * FROM PdvPos WHERE PdvPos_Cve = @terminal"
            Using SqlServerConnection As New SqlConnection(Vars.mStrBDPdvConn)
                Using SqlServerCommand As New SqlCommand(Vars.strSQLQuery, SqlServerConnection)
                    With SqlServerCommand
                        .CommandType = CommandType.Text
                        .Parameters.AddWithValue("@terminal", terminal)
                    End With
                    SqlServerConnection.Open()
                    Using reader As SqlDataReader = SqlServerCommand.ExecuteReader()
                        If reader.HasRows Then
                            While reader.Read()
                                ' PdvPos_Sta is read as text and converted to Integer on
                                ' assignment. A value that is not a number, including an empty
                                ' one, throws and ends in 999.
                                status = reader.ReadNullAsEmptyString("PdvPos_Sta").Trim
                                vec = reader.ReadNullAsEmptyString("PdvPos_Vec")
                            End While

                            vec.Substring(71, 1)
                            ' Index 71 is the 72nd character, so a vector shorter than 72
                            ' characters throws and yields 999. The character is compared with the
                            ' number 0, so "0" gives 406 whatever the status was.
                            If vec.Substring(71, 1) = 0 Then
                                status = 406

                            End If
                        Else
                            status = 404
                        End If
                    End Using

                End Using
            End Using

        Catch ex As Exception
            SubsFunc_Generic.WriteErrorLog("Error BDPdvTerminalStatusQuery. - " & ex.Message, False, Nothing)
            status = 999
        End Try
        Return status
    End Function

    ''' <summary>
    ''' Same lookup as PdvApiTerminalStatusQuery, but against pdvApiUsers by user. It returns 0 when
    ''' no row exists or the query throws, and the last matching row's status otherwise.
    ''' </summary>
    Public Function PdvApiServerStatusQuery(ByVal user As String) As Integer


        Dim status As Integer = 0
        Try
            Vars.strSQLQuery = "SELECT * FROM pdvApiUsers WHERE user = @user"
            Using sqLiteConnection As New SQLiteConnection(Vars.mStrSQLiteDataDBConnString)
                Using sqLiteCommand As New SQLiteCommand(Vars.strSQLQuery, sqLiteConnection)
                    With sqLiteCommand
                        .CommandType = CommandType.Text
                        .Parameters.Add("@user", DbType.String)
                        .Parameters("@user").Value = user
                    End With
                    sqLiteConnection.Open()
                    Using reader As SQLiteDataReader = sqLiteCommand.ExecuteReader()
                        If reader.HasRows Then
                            While reader.Read()
                                status = reader.ReadNullAsZeroInteger("status", 1)
                            End While
                        End If
                    End Using
                    sqLiteConnection.Close()
                End Using
            End Using

        Catch ex As Exception
            SubsFunc_Generic.WriteErrorLog("Error PdvApiUserStatusQuery. - " & ex.Message, False, Nothing)
            status = 0
        End Try
        Return status
    End Function


    ''' <summary>
    ''' Upserts a terminal in SQLite. ON CONFLICT (terminal) needs a unique constraint on terminal,
    ''' and an existing row has its ipaddr and status overwritten. The method returns True on
    ''' success and False after logging any error, never throwing.
    ''' </summary>
    Public Async Function PdvApiTerminalRegistration(ByVal terminal As String, ByVal ipaddr As String, ByVal status As Integer) As Task(Of Boolean)

        Try
            Vars.strSQLQuery = "
            INSERT INTO pdvApiTerminals (terminal,ipaddr,status)
            VALUES (@terminal,@ipaddr,@status) ON CONFLICT (terminal) DO UPDATE
            SET ipaddr = @ipaddr, status = @status"

            Using sqLiteConnection As New SQLiteConnection(Vars.mStrSQLiteDataDBConnString)
                Using sqLiteCommand As New SQLiteCommand(Vars.strSQLQuery, sqLiteConnection)
                    With sqLiteCommand
                        .CommandType = CommandType.Text
                        .Parameters.Add("@terminal", DbType.String)
                        .Parameters("@terminal").Value = terminal
                        .Parameters.Add("@ipaddr", DbType.String)
                        .Parameters("@ipaddr").Value = ipaddr
                        .Parameters.Add("@status", DbType.Int32)
                        .Parameters("@status").Value = status
                    End With
                    sqLiteConnection.Open()
                    ' The Return True inside the Using still disposes the command and connection
                    ' on the way out.
                    Await sqLiteCommand.ExecuteNonQueryAsync
                    sqLiteConnection.Close()
                    Return True
                End Using


            End Using

        Catch ex As Exception
            SubsFunc_Generic.WriteErrorLog("Error saving PdvApiTerminalRegistration. - " & ex.Message, False, Nothing)
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Sets PdvEmp_Sta for one employee in SQL Server. An UPDATE that matches no row still returns
    ''' True, because only an exception makes it return False.
    ''' </summary>
    Public Async Function BdPdvServerRegistration(ByVal id As String, ByVal status As Integer) As Task(Of Boolean)

        Try
            Vars.strSQLQuery = "UPDATE PdvEmp SET PdvEmp_Sta = @status WHERE PdvEmp_Cve = @user"

            Using SqlServerConnection As New SqlConnection(Vars.mStrBDPdvConn)
                Using SqlServerCommand As New SqlCommand(Vars.strSQLQuery, SqlServerConnection)
                    With SqlServerCommand
                        .CommandType = CommandType.Text
                        ' AddWithValue first registers each parameter with a DbType value as a
                        ' placeholder, and the following line replaces it with the real value.
                        .Parameters.AddWithValue("@user", DbType.String)
                        .Parameters("@user").Value = id
                        .Parameters.AddWithValue("@status", DbType.Int32)
                        .Parameters("@status").Value = status
                    End With
                    SqlServerConnection.Open()
                    Await SqlServerCommand.ExecuteNonQueryAsync
                    SqlServerConnection.Close()

                    Return True
                End Using


            End Using

        Catch ex As Exception
            SubsFunc_Generic.WriteErrorLog("Error saving BdPdvServerRegistration. - " & ex.Message, False, Nothing)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Stores a terminal's status and IP in PdvPos. As with the server update, a terminal key that
    ''' matches nothing still counts as success.
    ''' </summary>
    Public Async Function BdPdvTerminalRegistration(ByVal terminal As String, ByVal ipaddr As String, ByVal status As Integer) As Task(Of Boolean)

        Try

            Vars.strSQLQuery = "UPDATE PdvPos SET PdvPos_Sta = @status, PdvPos_Ip = @ipaddr WHERE PdvPos_Cve = @terminal"

            Using SqlServerConnection As New SqlConnection(Vars.mStrBDPdvConn)
                Using SqlServerCommand As New SqlCommand(Vars.strSQLQuery, SqlServerConnection)
                    With SqlServerCommand
                        .CommandType = CommandType.Text
                        .Parameters.AddWithValue("@terminal", DbType.String)
                        .Parameters("@terminal").Value = terminal
                        .Parameters.AddWithValue("@status", DbType.Int32)
                        .Parameters("@status").Value = status
                        .Parameters.AddWithValue("@ipaddr", DbType.String)
                        .Parameters("@ipaddr").Value = ipaddr
                    End With
                    SqlServerConnection.Open()
                    Await SqlServerCommand.ExecuteNonQueryAsync
                    SqlServerConnection.Close()

                    Return True
                End Using


            End Using

        Catch ex As Exception
            SubsFunc_Generic.WriteErrorLog("Error saving BdPdvTerminalRegistration. - " & ex.Message, False, Nothing)
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Signs a server on at a terminal in a fixed order: config, the terminal check in SQL Server,
    ''' the terminal check in SQLite, then one batch that tests and updates PdvEmp. Only a
    ''' successful sign-on writes status 1 to all four registration tables. Early returns before the
    ''' batch write no cardex entry.
    ''' </summary>
    Public Async Function PATCHServerLogin(ByVal id As String, ByVal stip As String, ByVal stGUID As String, ByVal uri As String, ByVal userid As String, ByVal username As String, ByVal method As String, ByVal terminal As String, ByVal nomL As String, ByVal nomC As String) As Task(Of String)
        Dim jsonOut As String = String.Empty
        Dim result0 As Object = Nothing
        Dim result1 As Integer = 0
        Vars.mIp = stip.Trim
        Vars.mStrGUID = stGUID
        Vars.mStrUri = uri
        Vars.mStrUserid = userid
        Vars.mStrUsername = username
        Vars.mStrNomL = nomL
        Vars.mStrNomC = nomC
        Vars.mStrTerminal = terminal

        Try

            Dim resultCfg As Boolean = SubsFunc_Generic.ReadBackEndCFGJSONFILE(True)
            If resultCfg = False Then
                Return JsonConvert.SerializeObject(New ApiResponse(Of Integer)(500), Newtonsoft.Json.Formatting.Indented).ToString
            End If

            Dim bdPdvTerminalStatus As Integer = BDPdvTerminalStatusQuery(terminal)

            ' Any non-zero verdict ends the call. Status 1 becomes 405, while 404, 406, 999 or any
            ' other PdvPos_Sta value is returned as the response status itself. A terminal passes
            ' only with PdvPos_Sta 0 and a vector character at index 71 other than "0".
            If bdPdvTerminalStatus <> 0 Then
                Select Case bdPdvTerminalStatus
                    Case 1
                        Return JsonConvert.SerializeObject(New ApiResponse(Of Integer)(405), Newtonsoft.Json.Formatting.Indented).ToString
                    Case Else
                        Return JsonConvert.SerializeObject(New ApiResponse(Of Integer)(bdPdvTerminalStatus), Newtonsoft.Json.Formatting.Indented).ToString
                End Select

            End If

            ' A non-zero status in pdvApiTerminals also answers 405; a terminal with no SQLite row
            ' reads as 0 and passes.
            Dim pdvApiTerminalLogged As Integer = PdvApiTerminalStatusQuery(terminal)

            If pdvApiTerminalLogged <> 0 Then
                Return JsonConvert.SerializeObject(New ApiResponse(Of Integer)(405), Newtonsoft.Json.Formatting.Indented).ToString
            End If


            ' The batch returns one Msg value: 4 for an unknown employee id; 0 when PdvEmp_Sta is
            ' already "1"; 2 when the sign-on text is not "0" and PdvEmp_Turno is "0"; otherwise
            ' 1, after setting PdvEmp_Sta and PdvEmp_Turno to "1". @turno is VARCHAR(1), so only
            ' the first character of @signOn is compared.
            Dim strQuery As String = "
DECLARE @turno VARCHAR (1)
SET @turno = @signOn

IF EXISTS (SELECT PdvEmp_NomC FROM PdvEmp WHERE PdvEmp_Cve = @Cve)
  BEGIN
    IF @turno = '0'
      BEGIN
        IF EXISTS (SELECT PdvEmp_Sta FROM PdvEmp WHERE PdvEmp_Sta = '1' AND PdvEmp_Cve = @Cve)
          BEGIN
            SELECT 0 as Msg
          END
        ELSE
          BEGIN
            UPDATE PdvEmp Set PdvEmp_Sta = '1', PdvEmp_Turno = '1' WHERE PdvEmp_Cve = @Cve
            SELECT 1 as Msg
          END
        END
    ELSE
        BEGIN
          IF  (SELECT PdvEmp_Turno FROM PdvEmp WHERE PdvEmp_Cve = @Cve) = '0'
          BEGIN
             SELECT 2 as Msg
          END
        ELSE
          BEGIN
            IF EXISTS (SELECT PdvEmp_Sta FROM PdvEmp WHERE PdvEmp_Sta = '1' AND PdvEmp_Cve = @Cve)
              BEGIN
                SELECT 0 as Msg
              END
            ELSE
              BEGIN
                UPDATE PdvEmp Set PdvEmp_Sta = '1', PdvEmp_Turno = '1' WHERE PdvEmp_Cve = @Cve
                SELECT 1 as Msg
              END
          END
        END
  END
ELSE
  BEGIN
    SELECT 4 as Msg
  END"
            Using SqlServerConnection As New SqlConnection(Vars.mStrBDPdvConn)
                Using SqlServerCommand As New SqlCommand(strQuery, SqlServerConnection)
                    With SqlServerCommand
                        .CommandType = CommandType.Text
                        ' The sign-on setting is passed as text; the batch only checks whether its
                        ' first character is "0".
                        .Parameters.AddWithValue("@signOn", CStr(Vars.mBolPdvApiServerSignOn))
                        .Parameters.AddWithValue("@Cve", id)
                    End With
                    SqlServerConnection.Open()
                    ' ExecuteScalar returns the first column of the first result set, which is the
                    ' Msg value, since the UPDATE produces none. It is converted to Integer on
                    ' assignment.
                    result1 = SqlServerCommand.ExecuteScalar
                    SqlServerConnection.Close()
                End Using
            End Using
            ' Msg maps to a response status: 0 gives 403, 2 gives 401, 4 gives 404, and any other
            ' value gives 200.
            If result1 = 0 Then
                result0 = New ApiResponse(Of Integer)(403)
            ElseIf result1 = 2 Then
                result0 = New ApiResponse(Of Integer)(401)
            ElseIf result1 = 4 Then
                result0 = New ApiResponse(Of Integer)(404)
            Else
                result0 = New ApiResponse(Of Integer)(200)
                ' Status 1 is written for the server and then the terminal, each first in SQLite
                ' and then in SQL Server. Each helper logs and returns False instead of throwing,
                ' and the results are ignored, so a failed write still leaves the 200 response.
                Await PdvApiServerRegistration(id, username, Vars.mIp, 1)
                Await BdPdvServerRegistration(id, 1)
                Await PdvApiTerminalRegistration(terminal, Vars.mIp, 1)
                Await BdPdvTerminalRegistration(terminal, Vars.mIp, 1)
            End If
        Catch ex As Exception
            SubsFunc_Generic.WriteErrorLog("PATCHServerLogin //>> " & ex.Message, False, ex)
            result0 = New ApiResponse(Of Integer)(500)
        End Try


        jsonOut = JsonConvert.SerializeObject(result0, Newtonsoft.Json.Formatting.Indented)
        ' result0 is declared As Object, so .status is resolved at run time. Every path that
        ' reaches this line has set it to an ApiResponse.
        SubsFunc.AddToCardex(Vars.mStrUri, method, result0.status, jsonOut, Vars.mStrUserid, Vars.mStrUsername, terminal & " || " & nomC & " || " & nomL)

        Return jsonOut
    End Function

    ''' <summary>
    ''' Signs a server off by writing status 0 to the same four registration tables that
    ''' PATCHServerLogin sets to 1, in the same order, with no lookup against PdvEmp or PdvPos
    ''' first.
    ''' </summary>
    Public Async Function PATCHServerLogoff(ByVal id As String, ByVal stip As String, ByVal stGUID As String, ByVal uri As String, ByVal userid As String, ByVal username As String, ByVal method As String, ByVal terminal As String, ByVal nomL As String, ByVal nomC As String) As Task(Of String)
        Dim jsonOut As String = String.Empty

        ' The 500 response is kept only if the configuration check throws or a later step throws.
        Dim result As New ApiResponse(Of Integer)(500)
        Vars.mIp = stip
        Vars.mStrGUID = stGUID
        Vars.mStrUri = uri
        Vars.mStrUserid = userid
        Vars.mStrUsername = username
        Vars.mStrNomL = nomL
        Vars.mStrNomC = nomC
        Vars.mStrTerminal = terminal
        Dim status As Integer = 1
        Try

            Dim resultCfg As Boolean = SubsFunc_Generic.ReadBackEndCFGJSONFILE(True)
            If resultCfg = False Then
                Return JsonConvert.SerializeObject(New ApiResponse(Of Integer)(500), Newtonsoft.Json.Formatting.Indented).ToString
            End If
            If status = 0 Then
                result = New ApiResponse(Of Integer)(403)
            ElseIf status = 2 Then
                result = New ApiResponse(Of Integer)(401)
            ElseIf status = 4 Then
                result = New ApiResponse(Of Integer)(404)
            ElseIf status = 1 Then
                result = New ApiResponse(Of Integer)(200)
                ' As in login, the four helpers swallow their own errors, so the response stays
                ' 200 even if one of the status writes fails.
                Await PdvApiServerRegistration(id, username, Vars.mIp, 0)
                Await BdPdvServerRegistration(id, 0)
                Await PdvApiTerminalRegistration(terminal, Vars.mIp, 0)
                Await BdPdvTerminalRegistration(terminal, Vars.mIp, 0)

            End If


        Catch ex As Exception
            SubsFunc_Generic.WriteErrorLog("PATCHServerLogoff //>> " & ex.Message, False, ex)
            result = New ApiResponse(Of Integer)(500)
        End Try

        jsonOut = JsonConvert.SerializeObject(result, Newtonsoft.Json.Formatting.Indented)
        ' The cardex entry records the response status, the full JSON and the terminal with both
        ' names joined by " || ".
        SubsFunc.AddToCardex(Vars.mStrUri, method, result.status, jsonOut, Vars.mStrUserid, Vars.mStrUsername, terminal & " || " & nomC & " || " & nomL)
        Return jsonOut
    End Function


    ''' <summary>
    ''' Resets every server and terminal to signed off in both stores, with no filter by id,
    ''' terminal or user. The request parameters serve only the cardex entry.
    ''' </summary>
    Public Async Function PATCHServerConcurrency(ByVal stip As String, ByVal stGUID As String, ByVal uri As String, ByVal userid As String, ByVal username As String, ByVal method As String, ByVal terminal As String, ByVal nomL As String, ByVal nomC As String) As Task(Of String)
        Dim jsonOut As String = String.Empty

        Dim result As New ApiResponse(Of Integer)(500)
        Vars.mIp = stip
        Vars.mStrGUID = stGUID
        Vars.mStrUri = uri
        Vars.mStrUserid = userid
        Vars.mStrUsername = username
        Vars.mStrNomL = nomL
        Vars.mStrNomC = nomC
        Vars.mStrTerminal = terminal

        Try

            Dim resultCfg As Boolean = SubsFunc_Generic.ReadBackEndCFGJSONFILE(True)
            If resultCfg = False Then
                Return JsonConvert.SerializeObject(New ApiResponse(Of Integer)(500), Newtonsoft.Json.Formatting.Indented).ToString
            End If

            ' One command with two statements sets the status of every PdvEmp and PdvPos row to
            ' "0".
            Vars.strSQLQuery = "
UPDATE PdvEmp SET PdvEmp_Sta = '0';
UPDATE PdvPos SET PdvPos_Sta = '0';"
            ' SQL Server is reset before SQLite, with no shared transaction. If the SQLite step
            ' throws, the SQL Server reset has already taken effect and the response is 501.
            Using SqlServerConnection As New SqlConnection(Vars.mStrBDPdvConn)
                Using SqlServerCommand As New SqlCommand(Vars.strSQLQuery, SqlServerConnection)
                    With SqlServerCommand
                        .CommandType = CommandType.Text
                    End With
                    SqlServerConnection.Open()
                    Await SqlServerCommand.ExecuteNonQueryAsync
                    SqlServerConnection.Close()

                End Using
            End Using

            ' The SQLite tables get the same reset; SQLite runs both statements of the command
            ' text.
            Vars.strSQLQuery = "
UPDATE pdvApiUsers SET status = '0';
UPDATE pdvApiTerminals SET status = '0'"
            Using sqLiteConnection As New SQLiteConnection(Vars.mStrSQLiteDataDBConnString)
                Using sqLiteCommand As New SQLiteCommand(Vars.strSQLQuery, sqLiteConnection)
                    With sqLiteCommand
                        .CommandType = CommandType.Text
                    End With
                    sqLiteConnection.Open()
                    Await sqLiteCommand.ExecuteNonQueryAsync
                    sqLiteConnection.Close()

                End Using

            End Using


            result = New ApiResponse(Of Integer)(200)
            jsonOut = JsonConvert.SerializeObject(result, Newtonsoft.Json.Formatting.Indented).ToString
        Catch ex As Exception
            SubsFunc_Generic.WriteErrorLog("PATCHServerConcurrency //>> " & ex.Message, False, ex)
            ' Errors here answer 501, while a configuration failure above still answers 500.
            result = New ApiResponse(Of Integer)(501)
            jsonOut = JsonConvert.SerializeObject(result, Newtonsoft.Json.Formatting.Indented).ToString

        End Try


        ' The cardex is written for both the success and the failure result, but not after an
        ' early configuration return.
        SubsFunc.AddToCardex(Vars.mStrUri, method, result.status, jsonOut, Vars.mStrUserid, Vars.mStrUsername, terminal & " || " & nomC & " || " & nomL)
        Return jsonOut
    End Function
    ''' <summary>
    ''' Upserts the server in SQLite pdvApiUsers, keyed by user. On conflict it overwrites name, IP
    ''' and status, and it stores the IP trimmed. It returns False after logging any error instead
    ''' of throwing.
    ''' </summary>
    Public Async Function PdvApiServerRegistration(ByVal id As String, ByVal name As String, ByVal ipaddr As String, ByVal status As Integer) As Task(Of Boolean)

        Try
            Vars.strSQLQuery = "
            INSERT INTO pdvApiUsers (user,name,ipaddr,status)
            VALUES (@user,@name,@ipaddr,@status) ON CONFLICT (user) DO UPDATE
            SET ipaddr = @ipaddr, name = @name, status = @status"

            Using sqLiteConnection As New SQLiteConnection(Vars.mStrSQLiteDataDBConnString)
                Using sqLiteCommand As New SQLiteCommand(Vars.strSQLQuery, sqLiteConnection)
                    With sqLiteCommand
                        .CommandType = CommandType.Text
                        .Parameters.Add("@user", DbType.String)
                        .Parameters("@user").Value = id
                        .Parameters.Add("@ipaddr", DbType.String)
                        .Parameters("@ipaddr").Value = ipaddr.Trim()
                        .Parameters.Add("@name", DbType.String)
                        .Parameters("@name").Value = name
                        .Parameters.Add("@status", DbType.Int32)
                        .Parameters("@status").Value = status
                    End With
                    sqLiteConnection.Open()
                    Await sqLiteCommand.ExecuteNonQueryAsync
                    sqLiteConnection.Close()
                    Return True
                End Using


            End Using

        Catch ex As Exception
            SubsFunc_Generic.WriteErrorLog("Error saving PdvApiServersRegistration. - " & ex.Message, False, Nothing)
            Return False
        End Try


    End Function
End Class
