Imports System.Data.SqlClient
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports System.Threading
Imports System.Web.Http
Imports System.Web.Http.Description
Imports Swagger.Net.Annotations

Namespace Controllers
    ''' <summary>
    ''' Exposes three authorized DELETE endpoints that remove a row from the BDApp database: a user
    ''' by email, a gift card by card number, or a rewards card by card number. Each action follows
    ''' the same path: it takes a new session GUID and the caller's IP, may reject bad input, opens
    ''' a fresh SqlConnection to the server returned by ReadSvrBDApp, runs one parameterized DELETE,
    ''' and turns the outcome into a plain-text response. Every path then writes one activity-log
    ''' line with the session ID and the status code. The connection string takes its login and
    ''' timeout from the shared values wApiUid, wApiPwd and wAPISQLTimeout.
    ''' </summary>
    <SwaggerResponse(HttpStatusCode.Unauthorized, "Ha sido negada esta solicitud por falta de autorizacion.")>
    <SwaggerResponse(HttpStatusCode.Forbidden, "No tiene permisos para esta solicitud.")>
    <SwaggerResponse(HttpStatusCode.BadRequest, "Error en solicitud.")>
    <SwaggerResponse(HttpStatusCode.InternalServerError, "Error de aplicacion interno.")>
    <OverrideAuthorization>
    <Authorize>
    <ApiExplorerSettings(IgnoreApi:=True)>
    Public Class BDAppController
        Inherits ApiController

        ' DELETE appusr/:username
        <Route("appusr/{username}")>
        <SwaggerProduces("text/plain")>
        <HttpDelete>
        Public Function DeleteUsr(username As String) As IHttpActionResult

            ' A new GUID per request ties this call's log line to this request only; it is never
            ' sent back to the client.
            Dim sSessionId As String = Guid.NewGuid.ToString
            Dim sFrom As String = WebApi_GetIpAddress.GetIpAddress
            Dim sMethod As String = Me.ActionContext.Request.Method.ToString()
            Dim sPathAndQuery As String = Me.ActionContext.Request.RequestUri.PathAndQuery
            Dim response As HttpResponseMessage

            Try
                ' The connection string is rebuilt on each call, so a change to Cfg\BDApp.cfg
                ' applies from the next request without a restart.
                Using dbConn As SqlConnection = New SqlConnection(
                                    "Server=" & ReadSvrBDApp() &
                                    ";uid=" & wApiUid &
                                    ";pwd=" & wApiPwd &
                                    ";database=BDApp;Connection Timeout=" & CStr(wAPISQLTimeout))
                    Using dbCmd As SqlCommand = New SqlCommand("DELETE FROM users WHERE email = @username", dbConn)
                        dbCmd.CommandType = Data.CommandType.Text
                        ' A Nothing route value becomes an empty string, so the parameter always
                        ' has a value, and an empty email matches only rows whose email is empty.
                        dbCmd.Parameters.AddWithValue("@username", If(username, String.Empty))
                        dbConn.Open()
                        ' The affected-row count is discarded, so deleting an email that does not
                        ' exist still returns 200 OK.
                        dbCmd.ExecuteNonQuery()
                        dbConn.Close()
                    End Using
                End Using

                ' Success means only that the DELETE ran without throwing, not that a row was
                ' removed.
                response = Request.CreateResponse(HttpStatusCode.OK)
                response.Content = New StringContent("OK", Encoding.UTF8, "text/plain")
            Catch ex As Exception
                ' Any failure, whether in opening the connection, reading the server name or
                ' running the command, ends up here, and the exception text becomes the response
                ' body.
                response = Request.CreateResponse(HttpStatusCode.InternalServerError)
                response.Content = New StringContent(ex.Message, Encoding.UTF8, "text/plain")
            End Try

            ' Logging runs after the Try, so both success and failure are recorded; the status
            ' enum concatenates as its number, for example "code: 200." or "code: 500.".
            WriteActivityLog("SessionID: " & sSessionId & " -- " & sFrom & " -- User: BDApp -- REQUEST DELETE username: " &
                                            username &
                                            " code: " & response.StatusCode & ".", 1, Nothing)

            Return ResponseMessage(response)

        End Function

        ' --------------------------------------------------------------- ' 
        ' Cntrlr_BDApp_DELETE: Elimina un certificado de regalo.          '
        ' Gift certificate deletion "certificate", {Route Parameter Name} '
        ' --------------------------------------------------------------- ' 
        <Route("appcer/{cardnumber}")>
        <SwaggerProduces("text/plain")>
        <HttpDelete>
        Function DeleteCert(cardnumber As String) As IHttpActionResult

            Dim sSessionId As String = Guid.NewGuid.ToString
            Dim sfrom As String = WebApi_GetIpAddress.GetIpAddress
            Dim fmethod As String = Me.ActionContext.Request.Method.ToString()
            Dim fpathandquery As String = Me.ActionContext.Request.RequestUri.PathAndQuery
            Dim response As HttpResponseMessage

            ' Input that IsNumeric rejects gets a 400 with no body and never reaches the database,
            ' for example "12AB"; this path writes its own log line and returns before the shared
            ' logging at the end.
            If Not IsNumeric(cardnumber) Then
                WriteActivityLog("SessionID: " & sSessionId & " -- " & sfrom & " -- User: BDApp" &
                                                       " -- REQUEST DELETE reward: " & cardnumber &
                                                       " -- Bad number.", 1, Nothing)
                Return ResponseMessage(Request.CreateResponse(HttpStatusCode.BadRequest))
            End If

            Try
                Using dbConn As SqlConnection = New SqlConnection(
                                    "Server=" & ReadSvrBDApp() &
                                    ";uid=" & wApiUid &
                                    ";pwd=" & wApiPwd &
                                    ";database=BDApp;Connection Timeout=" & CStr(wAPISQLTimeout))
                    ' The comparison is LIKE rather than =, so the value is read as a LIKE
                    ' pattern; digits-only input has no wildcards and therefore matches one card
                    ' number exactly.
                    Using dbCmd As SqlCommand = New SqlCommand("DELETE FROM giftcard WHERE card_number LIKE @cardnumber", dbConn)
                        dbCmd.CommandType = Data.CommandType.Text
                        dbCmd.Parameters.AddWithValue("@cardnumber", cardnumber)
                        dbConn.Open()
                        dbCmd.ExecuteNonQuery()
                        dbConn.Close()
                    End Using
                End Using

                ' As in DeleteUsr, OK is returned even when no giftcard row matched.
                response = Request.CreateResponse(HttpStatusCode.OK)
                response.Content = New StringContent("OK", Encoding.UTF8, "text/plain")
            Catch ex As Exception
                response = Request.CreateResponse(HttpStatusCode.InternalServerError)
                response.Content = New StringContent(ex.Message, Encoding.UTF8, "text/plain")
            End Try

            ' This line logs the final status, either 200 or 500; bad-number requests never reach
            ' it because they return early.
            WriteActivityLog("SessionID: " & sSessionId & " -- " & sfrom & " -- User: BDApp" &
                                                   " -- REQUEST DELETE certificate: " & cardnumber &
                                                   " code: " & response.StatusCode & ".", 1, Nothing)
            Return ResponseMessage(response)

        End Function


        ' --------------------------------------------------------------- ' 
        ' Cntrlr_BDApp_DELETE: Elimina una tarjeta de premios.            '
        ' Rewards card deletion "reward", {Route Parameter Name}          '
        ' --------------------------------------------------------------- ' 
        <Route("apprec/{cardnumber}")>
        <SwaggerProduces("text/plain")>
        <HttpDelete>
        Function DeleteRec(cardnumber As String) As IHttpActionResult

            Dim sSessionId As String = Guid.NewGuid.ToString
            Dim sfrom As String = WebApi_GetIpAddress.GetIpAddress
            Dim fmethod As String = Me.ActionContext.Request.Method.ToString()
            Dim fpathandquery As String = Me.ActionContext.Request.RequestUri.PathAndQuery
            Dim response As HttpResponseMessage

            ' This is the same numeric guard as DeleteCert: non-numeric card numbers get a 400
            ' with no body, and only a log line is written.
            If Not IsNumeric(cardnumber) Then
                WriteActivityLog("SessionID: " & sSessionId & " -- " & sfrom & " -- User: BDApp" &
                                                       " -- REQUEST DELETE reward: " & cardnumber &
                                                       " -- Bad number.", 1, Nothing)
                Return ResponseMessage(Request.CreateResponse(HttpStatusCode.BadRequest))
            End If

            Try
                Using dbConn As SqlConnection = New SqlConnection(
                                    "Server=" & ReadSvrBDApp() &
                                    ";uid=" & wApiUid &
                                    ";pwd=" & wApiPwd &
                                    ";database=BDApp;Connection Timeout=" & CStr(wAPISQLTimeout))
                    ' The value is matched with LIKE against rewards_card.card_number; once the
                    ' numeric check has passed, it behaves as an exact match on the digits given.
                    Using dbCmd As SqlCommand = New SqlCommand("DELETE FROM rewards_card WHERE card_number LIKE @cardnumber", dbConn)
                        dbCmd.CommandType = Data.CommandType.Text
                        dbCmd.Parameters.AddWithValue("@cardnumber", cardnumber)
                        dbConn.Open()
                        dbCmd.ExecuteNonQuery()
                        dbConn.Close()
                    End Using
                End Using

                response = Request.CreateResponse(HttpStatusCode.OK)
                response.Content = New StringContent("OK", Encoding.UTF8, "text/plain")
            Catch ex As Exception
                response = Request.CreateResponse(HttpStatusCode.InternalServerError)
                response.Content = New StringContent(ex.Message, Encoding.UTF8, "text/plain")
            End Try

            ' This is the one log line for each request that reaches the database, whatever the
            ' outcome.
            WriteActivityLog("SessionID: " & sSessionId & " -- " & sfrom & " -- User: BDApp" &
                                                   " -- REQUEST DELETE reward: " & cardnumber &
                                                   " code: " & response.StatusCode & ".", 1, Nothing)
            Return ResponseMessage(response)

        End Function


        ''' <summary>
        ''' Returns the SQL Server data source for the connection string: the text of Cfg\BDApp.cfg
        ''' under mPathWEBAPI if that file exists, or otherwise a name built from the local host
        ''' name. Because the path is joined by plain concatenation, mPathWEBAPI must end with a
        ''' path separator.
        ''' </summary>
        Private Function ReadSvrBDApp() As String

            ' The default is set first, so it stays in force if the file is missing or reading it
            ' throws.
            ReadSvrBDApp = Dns.GetHostName() & "\\SQLSERVER,1433"

            Try
                ' The whole file is used as-is with no trimming, so any trailing newline or spaces
                ' become part of the "Server=" value; read errors are swallowed and leave the
                ' default in place.
                If File.Exists(mPathWEBAPI & "Cfg\BDApp.cfg") Then
                    ' Servidor BDApp en disco local.
                    ReadSvrBDApp = File.ReadAllText(mPathWEBAPI & "Cfg\BDApp.cfg")
                End If
            Catch ex As Exception
            End Try

        End Function

    End Class
End Namespace
