Imports CalraRen
Imports System
Imports System.Collections.Generic
Imports System.IdentityModel.Tokens.Jwt
Imports System.Linq
Imports System.Net
Imports System.Net.Http
Imports System.Security.Claims
Imports System.Threading.Tasks
Imports System.Web.Http

Namespace Controllers
    ''' <summary>
    ''' Every action follows the same pipeline. It starts a stopwatch, captures the path with its
    ''' query and the verb, creates a GUID session id and reads the client address. It then awaits
    ''' one CalraRen.BackendPdv call that returns a JSON string, picks a status by searching that
    ''' string for known messages, wraps the string as a UTF-8 application/json body and writes one
    ''' info log line. AllowAnonymous lets every action run without an authenticated principal.
    ''' IgnoreApi keeps these actions out of the ApiExplorer descriptions that Swagger generators
    ''' read.
    ''' </summary>
    <Swagger.Net.Annotations.SwaggerResponse(HttpStatusCode.BadRequest, "Error en solicitud.")>
    <Swagger.Net.Annotations.SwaggerResponse(HttpStatusCode.InternalServerError, "Error de aplicacion interno.")>
    <AllowAnonymous>
    <Description.ApiExplorerSettings(IgnoreApi:=True)>
    Public Class BackendPdvController
        Inherits ApiController

        ' GET: tableros/{tableroId}
        <Route("tableros/{tableroId}")>
        <SwaggerProduces("application/json")>
        <HttpGet()>
        Async Function Tableros_TableroId(ByVal tableroId As String) As Task(Of IHttpActionResult)
            ' Returns the backend string for one board with status 200 in every case. Unlike the
            ' android and secondBoard variants, this action does no message matching, so a
            ' not-found text from the backend still goes out as 200. The stopwatch starts first so
            ' that the logged time covers the backend await and the building of the response.
            Dim timer = Diagnostics.Stopwatch.StartNew()
            ' The value -1 stays in place when the byte count below throws. A log line showing
            ' size -1 therefore means the count could not be taken, not that the body was empty;
            ' an empty body logs 0.
            Dim size As Integer = -1

            ' PathAndQuery keeps the query string, so both the log and the backend see something
            ' like /tableros/7?x=1 rather than only the route template values.
            Dim strRequestPath = ActionContext.Request.RequestUri.PathAndQuery
            ' Method.ToString gives the verb name, such as GET or POST. It is both passed to the
            ' backend and written to the log.
            Dim strRequestMethod = ActionContext.Request.Method.ToString()

            ' A new GUID is created per request and never reused. The same value is handed to the
            ' backend call and written to the log line, which is what lets the two be correlated;
            ' two requests from one client get different ids.
            Dim nrdmSessionId As String = Guid.NewGuid.ToString
            ' GetIpAddress is resolved once per request, and that same text goes to both the
            ' backend call and the log line.
            Dim clientIp As String = GetIpAddress()

            ' A fresh BackendPdv is created for each call and nothing from it is kept on the
            ' controller. The four trailing values (client address, session id, path, verb) are
            ' passed in this same order by every action in the class.
            Dim stringResponse = Await (New CalraRen.BackendPdv).GetTableros_TableroId(tableroId, clientIp, nrdmSessionId, strRequestPath, strRequestMethod)
            ' The response message is created with its status before the content exists. Content
            ' and headers are attached afterwards, which is fine because nothing is sent until the
            ' action returns it.
            Dim response = Request.CreateResponse(HttpStatusCode.OK)
            response.Content = New StringContent(stringResponse, Text.Encoding.UTF8, "application/json")

            ' Connection keep-alive together with Keep-Alive timeout=20 is the header pair that
            ' success paths send. The error paths in the other actions send Connection close
            ' instead.
            response.Headers.Add("Connection", "keep-alive")
            response.Headers.Add("Keep-Alive", "timeout=20")

            Try
                ' ASCII.GetByteCount counts one byte per character, because each non-ASCII
                ' character is replaced by a single question mark. The result is therefore the
                ' character count, not the UTF-8 length put on the wire: a body of año logs 3
                ' while the content carries 4 bytes.
                size = Text.Encoding.ASCII.GetByteCount(stringResponse)
            Catch ex As Exception
            End Try

            ' Stopping the timer before the log call keeps the time spent writing the log out of
            ' the measured duration.
            timer.Stop()

            ' Elapsed milliseconds are zero-padded to eight digits, so 57 becomes 00000057. Size
            ' is formatted with N0 using the current culture's group separator and right-aligned
            ' in ten columns, so 12345 becomes six spaces followed by 12,345 under an en-US
            ' culture. A sentinel of -1 prints as -1.
            BackendPdvLogger.Info("SessionID: " & nrdmSessionId & " -- " & clientIp & " -- REQUEST " & strRequestMethod & " " & strRequestPath & " " & response.StatusCode & " Time Elapsed: " & timer.ElapsedMilliseconds.ToString.PadLeft(8, "0") & " ms size: " & size.ToString("N0").PadLeft(10, " ") & " bytes.")
            ' ResponseMessage wraps the HttpResponseMessage built above, so the status, headers
            ' and content set here are exactly what the client receives.
            Return ResponseMessage(response)
        End Function

        ' GET: tableros/android/{tableroId}
        <Route("tableros/android/{tableroId}")>
        <SwaggerProduces("application/json")>
        <HttpGet()>
        Async Function Tableros_Android_TableroId(ByVal tableroId As String) As Task(Of IHttpActionResult)
            ' Follows the same pipeline as Tableros_TableroId but adds status mapping. The backend
            ' call gets 1 as its second argument, which is the only difference from
            ' Tableros_SecondBoard_TableroId, which passes 2.
            Dim timer = Diagnostics.Stopwatch.StartNew()
            Dim size As Integer = -1

            Dim strRequestPath = ActionContext.Request.RequestUri.PathAndQuery
            Dim strRequestMethod = ActionContext.Request.Method.ToString()

            Dim nrdmSessionId As String = Guid.NewGuid.ToString
            Dim clientIp As String = GetIpAddress()

            Dim stringResponse = Await (New CalraRen.BackendPdv).GetTableros_Android_TableroId(tableroId, 1, clientIp, nrdmSessionId, strRequestPath, strRequestMethod)

            Dim response As HttpResponseMessage

            ' Status is chosen by a plain substring search of the backend text, checked in order,
            ' and the first match wins. The board-not-found sentence gives 404, the JPA
            ' EntityManager text gives 500, and anything else gives 200. String.Contains compares
            ' ordinally, so any change in wording, case or accents in those backend messages turns
            ' them into 200.
            If stringResponse.Contains("El tablero solicitado no fue encontrado") Then
                response = Request.CreateResponse(HttpStatusCode.NotFound)
                ' Error responses ask the client to close the connection; only the 200 path
                ' advertises keep-alive.
                response.Headers.Add("Connection", "close")
            Else
                If stringResponse.Contains("Could not open JPA EntityManager") Then
                    response = Request.CreateResponse(HttpStatusCode.InternalServerError)
                    response.Headers.Add("Connection", "close")
                Else
                    response = Request.CreateResponse(HttpStatusCode.OK)
                    response.Headers.Add("Connection", "keep-alive")
                    response.Headers.Add("Keep-Alive", "timeout=20")
                End If
            End If

            ' The backend text becomes the body whatever the status, so a 404 or 500 still carries
            ' the backend's own message to the client.
            response.Content = New StringContent(stringResponse, Text.Encoding.UTF8, "application/json")

            Try
                size = Text.Encoding.ASCII.GetByteCount(stringResponse)
            Catch ex As Exception
            End Try

            timer.Stop()

            BackendPdvLogger.Info("SessionID: " & nrdmSessionId & " -- " & clientIp & " -- REQUEST " & strRequestMethod & " " & strRequestPath & " " & response.StatusCode & " Time Elapsed: " & timer.ElapsedMilliseconds.ToString.PadLeft(8, "0") & " ms size: " & size.ToString("N0").PadLeft(10, " ") & " bytes.")
            Return ResponseMessage(response)
        End Function

        ' GET: tableros/secondBoard/{tableroId}
        <Route("tableros/secondBoard/{tableroId}")>
        <SwaggerProduces("application/json")>
        <HttpGet()>
        Async Function Tableros_SecondBoard_TableroId(ByVal tableroId As String) As Task(Of IHttpActionResult)
            ' Mirrors Tableros_Android_TableroId line for line except for the 2 passed to
            ' GetTableros_Android_TableroId. Any change to the status mapping has to be made in
            ' both actions to keep them consistent.
            Dim timer = Diagnostics.Stopwatch.StartNew()
            Dim size As Integer = -1

            Dim strRequestPath = ActionContext.Request.RequestUri.PathAndQuery
            Dim strRequestMethod = ActionContext.Request.Method.ToString()

            Dim nrdmSessionId As String = Guid.NewGuid.ToString
            Dim clientIp As String = GetIpAddress()

            Dim stringResponse = Await (New CalraRen.BackendPdv).GetTableros_Android_TableroId(tableroId, 2, clientIp, nrdmSessionId, strRequestPath, strRequestMethod)

            Dim response As HttpResponseMessage

            If stringResponse.Contains("El tablero solicitado no fue encontrado") Then
                response = Request.CreateResponse(HttpStatusCode.NotFound)
                response.Headers.Add("Connection", "close")
            Else
                If stringResponse.Contains("Could not open JPA EntityManager") Then
                    response = Request.CreateResponse(HttpStatusCode.InternalServerError)
                    response.Headers.Add("Connection", "close")
                Else

                    response = Request.CreateResponse(HttpStatusCode.OK)
                    response.Headers.Add("Connection", "keep-alive")
                    response.Headers.Add("Keep-Alive", "timeout=20")
                End If
            End If

            response.Content = New StringContent(stringResponse, Text.Encoding.UTF8, "application/json")

            Try
                size = Text.Encoding.ASCII.GetByteCount(stringResponse)
            Catch ex As Exception
            End Try

            timer.Stop()

            BackendPdvLogger.Info("SessionID: " & nrdmSessionId & " -- " & clientIp & " -- REQUEST " & strRequestMethod & " " & strRequestPath & " " & response.StatusCode & " Time Elapsed: " & timer.ElapsedMilliseconds.ToString.PadLeft(8, "0") & " ms size: " & size.ToString("N0").PadLeft(10, " ") & " bytes.")
            Return ResponseMessage(response)
        End Function

        ' GET: empleado
        <Route("empleado")>
        <SwaggerProduces("application/json")>
        <HttpGet()>
        Async Function Empleado() As Task(Of IHttpActionResult)
            ' Lists employees through GetEmpleados and always answers 200. No message matching is
            ' done, so whatever text the backend returns, including an error text or an empty
            ' string, goes out with a success status.
            Dim timer = Diagnostics.Stopwatch.StartNew()
            Dim size As Integer = -1

            Dim strRequestPath = ActionContext.Request.RequestUri.PathAndQuery
            Dim strRequestMethod = ActionContext.Request.Method.ToString()

            Dim nrdmSessionId As String = Guid.NewGuid.ToString
            Dim clientIp As String = GetIpAddress()

            Dim strCuenta = Await (New CalraRen.BackendPdv).GetEmpleados(clientIp, nrdmSessionId, strRequestPath, strRequestMethod)
            Dim response = Request.CreateResponse(HttpStatusCode.OK)
            response.Content = New StringContent(strCuenta, Text.Encoding.UTF8, "application/json")
            response.Headers.Add("Connection", "keep-alive")
            response.Headers.Add("Keep-Alive", "timeout=20")
            Try
                size = Text.Encoding.ASCII.GetByteCount(strCuenta)
            Catch ex As Exception
            End Try

            timer.Stop()

            BackendPdvLogger.Info("SessionID: " & nrdmSessionId & " -- " & clientIp & " -- REQUEST " & strRequestMethod & " " & strRequestPath & " " & response.StatusCode & " Time Elapsed: " & timer.ElapsedMilliseconds.ToString.PadLeft(8, "0") & " ms size: " & size.ToString("N0").PadLeft(10, " ") & " bytes.")
            Return ResponseMessage(response)
        End Function

        ' POST: empleado/login
        ''' <summary>
        ''' Envia un usuario y password del empleado incluidos en el parametro value, para que se verifique si tiene autorizacion para realizar sus labores en el sistema ZALVIRIO.
        ''' </summary>
        ''' <remarks>
        ''' **Ejemplo de contenido del parametro value: **
        ''' <pre>
        ''' {
        '''   "password": "123",
        '''   "username": "90"
        ''' }
        ''' </pre>
        ''' </remarks>
        '''  <response code="200">OK. La solicitud ha sido completada exitosamente.</response>
        ''' <response code="404">No encontrado. El sistema no reconoce la terminal, el empeado o el password es incorrecto.</response>
        ''' <response code="500">Error de aplicacion.</response>
        <Route("empleado/login")>
        <SwaggerProduces("application/json")>
        <SwaggerConsumes("application/x-www-form-urlencoded")>
        <Description.ResponseType(GetType(EmpleadoVista))>
        <HttpPost()>
        Async Function EmpleadoLogin(<FromBody()> value As EmpleadoLog) As Task(Of IHttpActionResult)
            ' Login re-serializes the bound EmpleadoLog body to JSON instead of forwarding the raw
            ' request text. If the body cannot be bound, value is Nothing and SerializeObject
            ' produces the text null, which is what the backend then receives and what the log
            ' records.
            Dim timer = Diagnostics.Stopwatch.StartNew()
            Dim size As Integer = -1

            Dim strRequestPath = ActionContext.Request.RequestUri.PathAndQuery
            Dim strRequestMethod = ActionContext.Request.Method.ToString()

            Dim nrdmSessionId As String = Guid.NewGuid.ToString
            Dim clientIp As String = GetIpAddress()
            ' SerializeObject already returns a String, so the trailing ToString returns the same
            ' text.
            Dim serialized As String = Newtonsoft.Json.JsonConvert.SerializeObject(value).ToString

            ' The 0 selects the login form of PostEmpleadosLog. EmpleadoLogout calls the same
            ' method with 1 and otherwise identical arguments.
            Dim strAsignaPedido = Await (New CalraRen.BackendPdv).PostEmpleadosLog(serialized, 0, clientIp, nrdmSessionId, strRequestPath, strRequestMethod)

            Dim response As HttpResponseMessage

            ' Five checks run in order and the first match wins. Not found gives 404, the
            ' unauthorized-terminal text gives 500, the JPA EntityManager text gives 500, the
            ' already-ordering text gives 500 and the not-on-shift text gives 404; anything else
            ' gives 200. Order matters where texts overlap: a reply containing both no fue
            ' encontrado and Terminal NO Autorizada returns 404.
            If (strAsignaPedido.Contains("no fue encontrado")) Then
                response = Request.CreateResponse(HttpStatusCode.NotFound)
                response.Headers.Add("Connection", "close")
            Else
                If strAsignaPedido.Contains("Terminal NO Autorizada") Then
                    response = Request.CreateResponse(HttpStatusCode.InternalServerError)
                    response.Headers.Add("Connection", "close")
                Else
                    If strAsignaPedido.Contains("Could not open JPA EntityManager") Then
                        response = Request.CreateResponse(HttpStatusCode.InternalServerError)
                        response.Headers.Add("Connection", "close")
                    Else
                        ' The already-ordering and not-on-shift texts contain accented characters.
                        ' Because the comparison is ordinal, the backend must send exactly the
                        ' same precomposed characters for these branches to trigger.
                        If strAsignaPedido.Contains("ya está ordenando") Then
                            response = Request.CreateResponse(HttpStatusCode.InternalServerError)
                            response.Headers.Add("Connection", "close")
                        Else
                            If strAsignaPedido.Contains("no está en turno") Then
                                response = Request.CreateResponse(HttpStatusCode.NotFound)
                                response.Headers.Add("Connection", "close")
                            Else
                                response = Request.CreateResponse(HttpStatusCode.OK)
                                response.Headers.Add("Connection", "keep-alive")
                                response.Headers.Add("Keep-Alive", "timeout=20")
                            End If
                        End If
                    End If
                End If
            End If


            response.Content = New StringContent(strAsignaPedido, Text.Encoding.UTF8, "application/json")

            Try
                size = Text.Encoding.ASCII.GetByteCount(strAsignaPedido)
            Catch ex As Exception
            End Try

            timer.Stop()

            ' OcultarPassword masks password-like top-level fields before the body goes into the
            ' log. The unmasked serialized text is still what was sent to the backend above.
            BackendPdvLogger.Info("SessionID: " & nrdmSessionId & " -- " & clientIp & " -- REQUEST " & strRequestMethod & " " & strRequestPath & " CONTENT " & OcultarPassword(serialized) & " " & response.StatusCode & " Time Elapsed: " & timer.ElapsedMilliseconds.ToString.PadLeft(8, "0") & " ms size: " & size.ToString("N0").PadLeft(10, " ") & " bytes.")
            Return ResponseMessage(response)
        End Function

        ' POST: empleado/logout
        ''' <summary>
        ''' Parametro value es usado para enviar el numero del empleado que quiere reportar salida del sistema (hacer logout). 
        ''' </summary>
        ''' <remarks>
        ''' **Ejemplo de contenido del parametro value: **
        ''' <pre>
        ''' {
        '''   "employe_id": "90"
        '''   
        ''' }
        ''' </pre>
        ''' </remarks>
        '''  <response code="200">OK. La solicitud ha sido completada exitosamente.</response>
        ''' <response code="404">No encontrado. El sistema no reconoce la terminal o el empeado.</response>
        ''' <response code="500">Error de aplicacion.</response>
        <Route("empleado/logout")>
        <SwaggerProduces("application/json")>
        <SwaggerConsumes("application/x-www-form-urlencoded")>
        <Description.ResponseType(GetType(EmpleadoVista))>
        <HttpPost()>
        Async Function EmpleadoLogout(<FromBody()> value As EmpleadoLog) As Task(Of IHttpActionResult)
            ' Logout maps only two messages: not found gives 404 and the JPA EntityManager text
            ' gives 500. Login-only texts such as Terminal NO Autorizada or no está en turno fall
            ' through to 200 here.
            Dim timer = Diagnostics.Stopwatch.StartNew()
            Dim size As Integer = -1

            Dim strRequestPath = ActionContext.Request.RequestUri.PathAndQuery
            Dim strRequestMethod = ActionContext.Request.Method.ToString()

            Dim nrdmSessionId As String = Guid.NewGuid.ToString
            Dim clientIp As String = GetIpAddress()
            Dim serialized As String = Newtonsoft.Json.JsonConvert.SerializeObject(value).ToString

            Dim strCuenta = Await (New CalraRen.BackendPdv).PostEmpleadosLog(serialized, 1, clientIp, nrdmSessionId, strRequestPath, strRequestMethod)
            Dim response As HttpResponseMessage

            If strCuenta.Contains("no fue encontrado") Then
                response = Request.CreateResponse(HttpStatusCode.NotFound)
                response.Headers.Add("Connection", "close")
            Else
                If strCuenta.Contains("Could not open JPA EntityManager") Then
                    response = Request.CreateResponse(HttpStatusCode.InternalServerError)
                    response.Headers.Add("Connection", "close")
                Else

                    response = Request.CreateResponse(HttpStatusCode.OK)
                    response.Headers.Add("Connection", "keep-alive")
                    response.Headers.Add("Keep-Alive", "timeout=20")
                End If
            End If

            response.Content = New StringContent(strCuenta, Text.Encoding.UTF8, "application/json")

            Try
                size = Text.Encoding.ASCII.GetByteCount(strCuenta)
            Catch ex As Exception
            End Try

            timer.Stop()

            ' The body is logged through OcultarPassword as in login, since both actions bind the
            ' same EmpleadoLog model.
            BackendPdvLogger.Info("SessionID: " & nrdmSessionId & " -- " & clientIp & " -- REQUEST " & strRequestMethod & " " & strRequestPath & " CONTENT " & OcultarPassword(serialized) & " " & response.StatusCode & "  Time Elapsed: " & timer.ElapsedMilliseconds.ToString.PadLeft(8, "0") & " ms size: " & size.ToString("N0").PadLeft(10, " ") & " bytes.")
            Return ResponseMessage(response)
        End Function

        ' GET: cardex/{cuentaId}
        <Route("cardex/{cuentaId}")>
        <SwaggerProduces("application/json")>
        <HttpGet()>
        Async Function CardexCuentaId(ByVal cuentaId As String) As Task(Of IHttpActionResult)
            ' The only action that checks its input locally. A cuentaId that IsNumeric rejects,
            ' for example abc or 12a, never reaches the backend and yields a 400 with no body. For
            ' 42 the backend is called and the usual not-found, JPA and 200 mapping applies.
            Dim timer = Diagnostics.Stopwatch.StartNew()
            Dim size As Integer = -1

            Dim strRequestPath = ActionContext.Request.RequestUri.PathAndQuery
            Dim strRequestMethod = ActionContext.Request.Method.ToString()

            Dim nrdmSessionId As String = Guid.NewGuid.ToString
            Dim clientIp As String = GetIpAddress()
            Dim response As HttpResponseMessage
            ' Because it is declared as Nothing with no type, strCardex is an Object. The
            ' Contains, StringContent and GetByteCount calls that use it are bound at run time.
            Dim strCardex = Nothing

            If IsNumeric(cuentaId) Then
                ' The id is forwarded as the original route string, not as a parsed number, so 007
                ' reaches the backend as 007.
                strCardex = Await (New CalraRen.BackendPdv).GetCardexCuentaId(cuentaId, clientIp, nrdmSessionId, strRequestPath, strRequestMethod)

                ' Cardex reuses the board-not-found sentence as its 404 trigger; a differently
                ' worded not-found reply from this backend call is returned as 200.
                If strCardex.Contains("El tablero solicitado no fue encontrado") Then
                    response = Request.CreateResponse(HttpStatusCode.NotFound)
                    response.Headers.Add("Connection", "close")
                Else
                    If strCardex.Contains("Could not open JPA EntityManager") Then
                        response = Request.CreateResponse(HttpStatusCode.InternalServerError)
                        response.Headers.Add("Connection", "close")
                    Else
                        response = Request.CreateResponse(HttpStatusCode.OK)
                        response.Headers.Add("Connection", "keep-alive")
                        response.Headers.Add("Keep-Alive", "timeout=20")
                    End If
                End If

                response.Content = New StringContent(strCardex, Text.Encoding.UTF8, "application/json")

            Else
                ' No content is set on this path, so the 400 carries no body. strCardex is still
                ' Nothing here, so the byte count below throws, the exception is swallowed and the
                ' log shows size -1.
                response = Request.CreateResponse(HttpStatusCode.BadRequest)
                response.Headers.Add("Connection", "close")
            End If

            Try
                size = Text.Encoding.ASCII.GetByteCount(strCardex)
            Catch ex As Exception
            End Try

            timer.Stop()

            BackendPdvLogger.Info("SessionID: " & nrdmSessionId & " -- " & clientIp & " -- REQUEST " & strRequestMethod & " " & strRequestPath & " " & response.StatusCode & "  Time Elapsed: " & timer.ElapsedMilliseconds.ToString.PadLeft(8, "0") & " ms size: " & size.ToString("N0").PadLeft(10, " ") & " bytes.")
            Return ResponseMessage(response)
        End Function

        ' GET: cuenta
        <Route("cuenta")>
        <SwaggerProduces("application/json")>
        <HttpGet()>
        <Description.ResponseType(GetType(List(Of CuentaVista)))>
        Async Function Cuenta() As Task(Of IHttpActionResult)
            ' GetCuenta serves four actions and is told apart by its second argument. It gets 0
            ' here and 1 for allOpenAccounts, both with an empty id; 2 for cuenta/{employeId} with
            ' the employee id; and 3 for checkPrintTimes with the account id.
            Dim timer = Diagnostics.Stopwatch.StartNew()
            Dim size As Integer = -1

            Dim strRequestPath = ActionContext.Request.RequestUri.PathAndQuery
            Dim strRequestMethod = ActionContext.Request.Method.ToString()

            Dim nrdmSessionId As String = Guid.NewGuid.ToString
            Dim clientIp As String = GetIpAddress()
            Dim response As HttpResponseMessage
            Dim strCuenta = Nothing

            ' Mode 0 is called with an empty id because this route carries no id to forward.
            strCuenta = Await (New CalraRen.BackendPdv).GetCuenta("", 0, clientIp, nrdmSessionId, strRequestPath, strRequestMethod)

            ' The not-found check uses the board sentence, the same text the board actions test
            ' for; other not-found wordings from this call come through as 200.
            If strCuenta.Contains("El tablero solicitado no fue encontrado") Then
                response = Request.CreateResponse(HttpStatusCode.NotFound)
                response.Headers.Add("Connection", "close")
            Else
                If strCuenta.Contains("Could not open JPA EntityManager") Then
                    response = Request.CreateResponse(HttpStatusCode.InternalServerError)
                    response.Headers.Add("Connection", "close")
                Else
                    response = Request.CreateResponse(HttpStatusCode.OK)
                    response.Headers.Add("Connection", "keep-alive")
                    response.Headers.Add("Keep-Alive", "timeout=20")
                End If
            End If

            response.Content = New StringContent(strCuenta, Text.Encoding.UTF8, "application/json")

            Try
                size = Text.Encoding.ASCII.GetByteCount(strCuenta)
            Catch ex As Exception
            End Try

            timer.Stop()

            BackendPdvLogger.Info("SessionID: " & nrdmSessionId & " -- " & clientIp & " -- REQUEST " & strRequestMethod & " " & strRequestPath & " " & response.StatusCode & "  Time Elapsed: " & timer.ElapsedMilliseconds.ToString.PadLeft(8, "0") & " ms size: " & size.ToString("N0").PadLeft(10, " ") & " bytes.")
            Return ResponseMessage(response)
        End Function
        ' GET: cuenta/{employeId}
        <Route("cuenta/{employeId}")>
        <SwaggerProduces("application/json")>
        <HttpGet()>
        <Description.ResponseType(GetType(List(Of CuentaVista)))>
        Async Function CuentaEmployeId(ByVal employeid As String) As Task(Of IHttpActionResult)
            ' The template cuenta/{employeId} also has the shape of cuenta/allOpenAccounts and
            ' cuenta/cuentaAutomatica. Web API attribute routing ranks literal segments ahead of
            ' parameters, so those two routes win and only other values land here. The parameter
            ' is spelled employeid, but route values are looked up without regard to case, so it
            ' still binds.
            Dim timer = Diagnostics.Stopwatch.StartNew()
            Dim size As Integer = -1

            Dim strRequestPath = ActionContext.Request.RequestUri.PathAndQuery
            Dim strRequestMethod = ActionContext.Request.Method.ToString()

            Dim nrdmSessionId As String = Guid.NewGuid.ToString
            Dim clientIp As String = GetIpAddress()
            Dim response As HttpResponseMessage
            Dim strCuenta = Nothing

            ' employeid goes through unchanged, without the IsNumeric guard that CardexCuentaId
            ' applies.
            strCuenta = Await (New CalraRen.BackendPdv).GetCuenta(employeid, 2, clientIp, nrdmSessionId, strRequestPath, strRequestMethod)

            If strCuenta.Contains("El tablero solicitado no fue encontrado") Then
                response = Request.CreateResponse(HttpStatusCode.NotFound)
                response.Headers.Add("Connection", "close")
            Else
                If strCuenta.Contains("Could not open JPA EntityManager") Then
                    response = Request.CreateResponse(HttpStatusCode.InternalServerError)
                    response.Headers.Add("Connection", "close")
                Else
                    response = Request.CreateResponse(HttpStatusCode.OK)
                    response.Headers.Add("Connection", "keep-alive")
                    response.Headers.Add("Keep-Alive", "timeout=20")
                End If
            End If

            response.Content = New StringContent(strCuenta, Text.Encoding.UTF8, "application/json")

            Try
                size = Text.Encoding.ASCII.GetByteCount(strCuenta)
            Catch ex As Exception
            End Try

            timer.Stop()

            BackendPdvLogger.Info("SessionID: " & nrdmSessionId & " -- " & clientIp & " -- REQUEST " & strRequestMethod & " " & strRequestPath & " " & response.StatusCode & "  Time Elapsed: " & timer.ElapsedMilliseconds.ToString.PadLeft(8, "0") & " ms size: " & size.ToString("N0").PadLeft(10, " ") & " bytes.")
            Return ResponseMessage(response)
        End Function

        ' GET: cuenta/getCountAllCuentasEmpleado/{meseroId}
        <Route("cuenta/getCountAllCuentasEmpleado/{meseroId}")>
        <HttpGet()>
        Async Function CuentaCountAllCuentasEmpleado(ByVal meseroId As String) As Task(Of IHttpActionResult)
            ' Counts the accounts for one waiter id through its own backend method, passing
            ' meseroId through unchecked. No SwaggerProduces attribute is declared, but the body
            ' is still sent with the application/json media type set in StringContent.
            Dim timer = Diagnostics.Stopwatch.StartNew()
            Dim size As Integer = -1

            Dim strRequestPath = ActionContext.Request.RequestUri.PathAndQuery
            Dim strRequestMethod = ActionContext.Request.Method.ToString()

            Dim nrdmSessionId As String = Guid.NewGuid.ToString
            Dim clientIp As String = GetIpAddress()
            Dim response As HttpResponseMessage
            Dim strCuenta = Nothing

            strCuenta = Await (New CalraRen.BackendPdv).GetCuentaCountAllCuentasEmpleado(meseroId, clientIp, nrdmSessionId, strRequestPath, strRequestMethod)

            If strCuenta.Contains("El tablero solicitado no fue encontrado") Then
                response = Request.CreateResponse(HttpStatusCode.NotFound)
                response.Headers.Add("Connection", "close")
            Else
                If strCuenta.Contains("Could not open JPA EntityManager") Then
                    response = Request.CreateResponse(HttpStatusCode.InternalServerError)
                    response.Headers.Add("Connection", "close")
                Else
                    response = Request.CreateResponse(HttpStatusCode.OK)
                    response.Headers.Add("Connection", "keep-alive")
                    response.Headers.Add("Keep-Alive", "timeout=20")
                End If
            End If

            response.Content = New StringContent(strCuenta, Text.Encoding.UTF8, "application/json")

            Try
                size = Text.Encoding.ASCII.GetByteCount(strCuenta)
            Catch ex As Exception
            End Try

            timer.Stop()

            BackendPdvLogger.Info("SessionID: " & nrdmSessionId & " -- " & clientIp & " -- REQUEST " & strRequestMethod & " " & strRequestPath & " " & response.StatusCode & "  Time Elapsed: " & timer.ElapsedMilliseconds.ToString.PadLeft(8, "0") & " ms size: " & size.ToString("N0").PadLeft(10, " ") & " bytes.")
            Return ResponseMessage(response)
        End Function

        ' GET: plu
        <Route("plu")>
        <SwaggerProduces("application/json")>
        <HttpGet()>
        Async Function Plu() As Task(Of IHttpActionResult)
            ' Returns the PLU list with 200 and no message matching, as do all four PLU routes
            ' that go through GetPlu. The first argument selects the variant: 0 here, 1 for
            ' plu/sub-categorias, 2 for plu/categorias and 3 for the category-and-amount route.
            Dim timer = Diagnostics.Stopwatch.StartNew()
            Dim size As Integer = -1

            Dim strRequestPath = ActionContext.Request.RequestUri.PathAndQuery
            Dim strRequestMethod = ActionContext.Request.Method.ToString()

            Dim nrdmSessionId As String = Guid.NewGuid.ToString
            Dim clientIp As String = GetIpAddress()
            Dim response As HttpResponseMessage


            ' The last two arguments, category and amount, are empty here. Only
            ' Plu_Categorias_Categoria_Importe fills them.
            Dim strCuenta = Await (New CalraRen.BackendPdv).GetPlu(0, clientIp, nrdmSessionId, strRequestPath, strRequestMethod, "", "")
            response = Request.CreateResponse(HttpStatusCode.OK)
            response.Content = New StringContent(strCuenta, Text.Encoding.UTF8, "application/json")
            response.Headers.Add("Connection", "keep-alive")
            response.Headers.Add("Keep-Alive", "timeout=20")

            Try
                size = Text.Encoding.ASCII.GetByteCount(strCuenta)
            Catch ex As Exception
            End Try

            timer.Stop()

            BackendPdvLogger.Info("SessionID: " & nrdmSessionId & " -- " & clientIp & " -- REQUEST " & strRequestMethod & " " & strRequestPath & " " & response.StatusCode & " Time Elapsed: " & timer.ElapsedMilliseconds.ToString.PadLeft(8, "0") & " ms size: " & size.ToString("N0").PadLeft(10, " ") & " bytes.")
            Return ResponseMessage(response)
        End Function

        ' GET: cuenta/cuentaAutomatica
        <Route("cuenta/cuentaAutomatica")>
        <SwaggerProduces("application/json")>
        <HttpGet()>
        Async Function CuentaCuentaAutomatica() As Task(Of IHttpActionResult)
            ' Differs from its neighbours only in the success headers. It adds keep-alive through
            ' the typed Headers.Connection collection and advertises timeout=30 instead of 20; the
            ' error paths are the same as elsewhere.
            Dim timer = Diagnostics.Stopwatch.StartNew()
            Dim size As Integer = -1

            Dim strRequestPath = ActionContext.Request.RequestUri.PathAndQuery
            Dim strRequestMethod = ActionContext.Request.Method.ToString()

            Dim nrdmSessionId As String = Guid.NewGuid.ToString
            Dim clientIp As String = GetIpAddress()
            Dim response As HttpResponseMessage
            Dim strCuenta = Nothing
            strCuenta = Await (New CalraRen.BackendPdv).GetCuentaCuentaAutomatica(clientIp, nrdmSessionId, strRequestPath, strRequestMethod)

            If strCuenta.Contains("El tablero solicitado no fue encontrado") Then
                response = Request.CreateResponse(HttpStatusCode.NotFound)
                response.Headers.Add("Connection", "close")
            Else
                If strCuenta.Contains("Could not open JPA EntityManager") Then
                    response = Request.CreateResponse(HttpStatusCode.InternalServerError)
                    response.Headers.Add("Connection", "close")
                Else
                    response = Request.CreateResponse(HttpStatusCode.OK)
                    ' Adding to the typed Connection collection puts the same Connection:
                    ' keep-alive header on the wire as the untyped Add used in the other actions.
                    response.Headers.Connection.Add("keep-alive")
                    response.Headers.Add("Keep-Alive", "timeout=30")
                End If
            End If

            response.Content = New StringContent(strCuenta, Text.Encoding.UTF8, "application/json")

            Try
                size = Text.Encoding.ASCII.GetByteCount(strCuenta)
            Catch ex As Exception
            End Try

            timer.Stop()

            BackendPdvLogger.Info("SessionID: " & nrdmSessionId & " -- " & clientIp & " -- REQUEST " & strRequestMethod & " " & strRequestPath & " " & response.StatusCode & "  Time Elapsed: " & timer.ElapsedMilliseconds.ToString.PadLeft(8, "0") & " ms size: " & size.ToString("N0").PadLeft(10, " ") & " bytes.")
            Return ResponseMessage(response)
        End Function

        ' GET: cuenta/allOpenAccounts
        <Route("cuenta/allOpenAccounts")>
        <SwaggerProduces("application/json")>
        <HttpGet()>
        <Description.ResponseType(GetType(List(Of CuentaVista)))>
        Async Function AllOpenAccounts() As Task(Of IHttpActionResult)
            ' Served by the literal route cuenta/allOpenAccounts. It calls mode 1 of GetCuenta
            ' with an empty id and uses the same three-way mapping as Cuenta.
            Dim timer = Diagnostics.Stopwatch.StartNew()
            Dim size As Integer = -1

            Dim strRequestPath = ActionContext.Request.RequestUri.PathAndQuery
            Dim strRequestMethod = ActionContext.Request.Method.ToString()

            Dim nrdmSessionId As String = Guid.NewGuid.ToString
            Dim clientIp As String = GetIpAddress()
            Dim response As HttpResponseMessage
            Dim strCuenta = Nothing


            strCuenta = Await (New CalraRen.BackendPdv).GetCuenta("", 1, clientIp, nrdmSessionId, strRequestPath, strRequestMethod)

            If strCuenta.Contains("El tablero solicitado no fue encontrado") Then
                response = Request.CreateResponse(HttpStatusCode.NotFound)
                response.Headers.Add("Connection", "close")
            Else
                If strCuenta.Contains("Could not open JPA EntityManager") Then
                    response = Request.CreateResponse(HttpStatusCode.InternalServerError)
                    response.Headers.Add("Connection", "close")
                Else
                    response = Request.CreateResponse(HttpStatusCode.OK)
                    response.Headers.Add("Connection", "keep-alive")
                    response.Headers.Add("Keep-Alive", "timeout=20")
                End If
            End If

            response.Content = New StringContent(strCuenta, Text.Encoding.UTF8, "application/json")

            Try
                size = Text.Encoding.ASCII.GetByteCount(strCuenta)
            Catch ex As Exception
            End Try

            timer.Stop()

            BackendPdvLogger.Info("SessionID: " & nrdmSessionId & " -- " & clientIp & " -- REQUEST " & strRequestMethod & " " & strRequestPath & " " & response.StatusCode & "  Time Elapsed: " & timer.ElapsedMilliseconds.ToString.PadLeft(8, "0") & " ms size: " & size.ToString("N0").PadLeft(10, " ") & " bytes.")
            Return ResponseMessage(response)
        End Function

        ' GET: cuenta/checkPrintTimes/{cuenta_id}
        <Route("cuenta/checkPrintTimes/{cuenta_id}")>
        <SwaggerProduces("application/json")>
        <HttpGet()>
        <Description.ResponseType(GetType(CuentaVista))>
        Async Function CheckPrintTimesCuentaId(ByVal cuenta_id As String) As Task(Of IHttpActionResult)
            ' Adds a second not-found text, for a missing account, between the board check and the
            ' JPA check, so both wordings give 404. A reply containing La cuenta en la que intenta
            ' operar no existe fails the first test, matches the second and returns 404 with
            ' Connection close.
            Dim timer = Diagnostics.Stopwatch.StartNew()
            Dim size As Integer = -1

            Dim strRequestPath = ActionContext.Request.RequestUri.PathAndQuery
            Dim strRequestMethod = ActionContext.Request.Method.ToString()

            Dim nrdmSessionId As String = Guid.NewGuid.ToString
            Dim clientIp As String = GetIpAddress()
            Dim response As HttpResponseMessage
            Dim strCuenta = Nothing

            ' Mode 3 forwards the route's cuenta_id as the id argument.
            strCuenta = Await (New CalraRen.BackendPdv).GetCuenta(cuenta_id, 3, clientIp, nrdmSessionId, strRequestPath, strRequestMethod)

            If strCuenta.Contains("El tablero solicitado no fue encontrado") Then
                response = Request.CreateResponse(HttpStatusCode.NotFound)
                response.Headers.Add("Connection", "close")
            Else
                If strCuenta.Contains("La cuenta en la que intenta operar no existe") Then
                    response = Request.CreateResponse(HttpStatusCode.NotFound)
                    response.Headers.Add("Connection", "close")
                Else
                    If strCuenta.Contains("Could not open JPA EntityManager") Then
                        response = Request.CreateResponse(HttpStatusCode.InternalServerError)
                        response.Headers.Add("Connection", "close")
                    Else
                        response = Request.CreateResponse(HttpStatusCode.OK)
                        response.Headers.Add("Connection", "keep-alive")
                        response.Headers.Add("Keep-Alive", "timeout=20")
                    End If
                End If
            End If

            response.Content = New StringContent(strCuenta, Text.Encoding.UTF8, "application/json")

            Try
                size = Text.Encoding.ASCII.GetByteCount(strCuenta)
            Catch ex As Exception
            End Try

            timer.Stop()

            BackendPdvLogger.Info("SessionID: " & nrdmSessionId & " -- " & clientIp & " -- REQUEST " & strRequestMethod & " " & strRequestPath & " " & response.StatusCode & "  Time Elapsed: " & timer.ElapsedMilliseconds.ToString.PadLeft(8, "0") & " ms size: " & size.ToString("N0").PadLeft(10, " ") & " bytes.")
            Return ResponseMessage(response)
        End Function

        ' POST: cuenta/{cuenta_id}/cambiarStatus
        <Route("cuenta/{cuenta_id}/cambiarStatus")>
        <SwaggerProduces("application/json")>
        <SwaggerConsumes("application/x-www-form-urlencoded")>
        <HttpPost()>
        Async Function CuentaCuentaIdCambiarStatus(ByVal cuenta_id As String, <FromBody()> value As CuentaIdCambiarStatus) As Task(Of IHttpActionResult)
            ' Changes an account's status. The route's cuenta_id and the re-serialized body reach
            ' PostCambiarStatus as two separate arguments. The mapping runs in order: not found
            ' gives 404, then a null JSON message gives 500, then the JPA text gives 500, then the
            ' already-open text gives 500, then empty text gives 400, and otherwise 200.
            Dim timer = Diagnostics.Stopwatch.StartNew()
            Dim size As Integer = -1

            Dim strRequestPath = ActionContext.Request.RequestUri.PathAndQuery
            Dim strRequestMethod = ActionContext.Request.Method.ToString()

            Dim nrdmSessionId As String = Guid.NewGuid.ToString
            Dim clientIp As String = GetIpAddress()
            Dim serialized As String = Newtonsoft.Json.JsonConvert.SerializeObject(value).ToString
            Dim strCuenta = Await (New CalraRen.BackendPdv).PostCambiarStatus(cuenta_id, serialized, clientIp, nrdmSessionId, strRequestPath, strRequestMethod)

            Dim response As HttpResponseMessage

            If strCuenta.Contains("no fue encontrado") Then
                response = Request.CreateResponse(HttpStatusCode.NotFound)
                response.Headers.Add("Connection", "close")
            Else
                ' The doubled quotes are the VB form of the literal "message":null, so this only
                ' matches compact JSON with no space after the colon and another member following.
                ' A reply with "message": null, or ending in "message":null} falls through to the
                ' later tests.
                If strCuenta.Contains("""message"":null,") Then
                    response = Request.CreateResponse(HttpStatusCode.InternalServerError)
                    response.Headers.Add("Connection", "close")
                Else
                    If strCuenta.Contains("Could not open JPA EntityManager") Then
                        response = Request.CreateResponse(HttpStatusCode.InternalServerError)
                        response.Headers.Add("Connection", "close")
                    Else
                        ' The already-open sentence is tested in the status-change, open, update
                        ' and order actions, and in each of them it maps to 500.
                        If strCuenta.Contains("La cuenta que desea abrir ya se encuentra abierta") Then
                            response = Request.CreateResponse(HttpStatusCode.InternalServerError)
                            response.Headers.Add("Connection", "close")
                        Else
                            ' Only an empty string reaches this branch. A Nothing result would
                            ' already have thrown at the first Contains, and that exception is not
                            ' caught inside this action.
                            If String.IsNullOrEmpty(strCuenta) Then
                                response = Request.CreateResponse(HttpStatusCode.BadRequest)
                                response.Headers.Add("Connection", "close")
                            Else
                                response = Request.CreateResponse(HttpStatusCode.OK)
                                response.Headers.Add("Connection", "keep-alive")
                                response.Headers.Add("Keep-Alive", "timeout=20")
                            End If
                        End If
                    End If
                End If
            End If

            response.Content = New StringContent(strCuenta, Text.Encoding.UTF8, "application/json")

            Try
                size = Text.Encoding.ASCII.GetByteCount(strCuenta)
            Catch ex As Exception
            End Try

            timer.Stop()

            ' The serialized body is written to the log verbatim, with no masking step.
            BackendPdvLogger.Info("SessionID: " & nrdmSessionId & " -- " & clientIp & " -- REQUEST " & strRequestMethod & " " & strRequestPath & " CONTENT " & serialized & " " & response.StatusCode & " Time Elapsed: " & timer.ElapsedMilliseconds.ToString.PadLeft(8, "0") & " ms size: " & size.ToString("N0").PadLeft(10, " ") & " bytes.")
            Return ResponseMessage(response)
        End Function

        ' POST: cuenta/abrir
        <Route("cuenta/abrir")>
        <SwaggerProduces("application/json")>
        <SwaggerConsumes("application/x-www-form-urlencoded")>
        <HttpPost()>
        Async Function CuentaAbrir(<FromBody()> value As CuentaAbrir) As Task(Of IHttpActionResult)
            ' Opens an account from the bound CuentaAbrir body. The first three checks match
            ' login's: not found gives 404, unauthorized terminal gives 500 and the JPA text gives
            ' 500. After them, the already-open text gives 500.
            Dim timer = Diagnostics.Stopwatch.StartNew()
            Dim size As Integer = -1

            Dim strRequestPath = ActionContext.Request.RequestUri.PathAndQuery
            Dim strRequestMethod = ActionContext.Request.Method.ToString()

            Dim nrdmSessionId As String = Guid.NewGuid.ToString
            Dim clientIp As String = GetIpAddress()
            Dim serialized As String = Newtonsoft.Json.JsonConvert.SerializeObject(value).ToString

            Dim strAsignaPedido = Await (New CalraRen.BackendPdv).PostCuentaAbrir(serialized, clientIp, nrdmSessionId, strRequestPath, strRequestMethod)

            Dim response As HttpResponseMessage

            If (strAsignaPedido.Contains("no fue encontrado")) Then
                response = Request.CreateResponse(HttpStatusCode.NotFound)
                response.Headers.Add("Connection", "close")
            Else
                If strAsignaPedido.Contains("Terminal NO Autorizada") Then
                    response = Request.CreateResponse(HttpStatusCode.InternalServerError)
                    response.Headers.Add("Connection", "close")
                Else
                    If strAsignaPedido.Contains("Could not open JPA EntityManager") Then
                        response = Request.CreateResponse(HttpStatusCode.InternalServerError)
                        response.Headers.Add("Connection", "close")
                    Else
                        If strAsignaPedido.Contains("La cuenta que desea abrir ya se encuentra abierta") Then
                            response = Request.CreateResponse(HttpStatusCode.InternalServerError)
                            response.Headers.Add("Connection", "close")
                        Else
                            response = Request.CreateResponse(HttpStatusCode.OK)
                            response.Headers.Add("Connection", "keep-alive")
                            response.Headers.Add("Keep-Alive", "timeout=20")
                        End If
                    End If
                End If
            End If


            ' There is no empty-text check above, so an empty backend reply is sent as 200 with an
            ' empty body.
            response.Content = New StringContent(strAsignaPedido, Text.Encoding.UTF8, "application/json")

            Try
                size = Text.Encoding.ASCII.GetByteCount(strAsignaPedido)
            Catch ex As Exception
            End Try

            timer.Stop()

            BackendPdvLogger.Info("SessionID: " & nrdmSessionId & " -- " & clientIp & " -- REQUEST " & strRequestMethod & " " & strRequestPath & " CONTENT " & serialized & " " & response.StatusCode & " Time Elapsed: " & timer.ElapsedMilliseconds.ToString.PadLeft(8, "0") & " ms size: " & size.ToString("N0").PadLeft(10, " ") & " bytes.")
            Return ResponseMessage(response)
        End Function

        ' POST: cuenta/imprimirCuenta/{num_cuenta}
        <Route("cuenta/imprimirCuenta/{num_cuenta}")>
        <SwaggerProduces("application/json")>
        <HttpPost()>
        Async Function CuentaImprimirCuentaNumCuenta(ByVal num_cuenta As String, ByVal pos As String, ByVal emp_imp As String) As Task(Of IHttpActionResult)
            ' Only num_cuenta comes from the route. pos and emp_imp are simple parameters that are
            ' not in the template, so Web API binds them from the query string, as in
            ' cuenta/imprimirCuenta/15?pos=3&emp_imp=90. The request has no body and nothing is
            ' serialized.
            Dim timer = Diagnostics.Stopwatch.StartNew()
            Dim size As Integer = -1

            Dim strRequestPath = ActionContext.Request.RequestUri.PathAndQuery
            Dim strRequestMethod = ActionContext.Request.Method.ToString()

            Dim nrdmSessionId As String = Guid.NewGuid.ToString
            Dim clientIp As String = GetIpAddress()
            Dim strCuenta = Await (New CalraRen.BackendPdv).PostCuentaImprimirCuentaNumCuenta(num_cuenta, pos, emp_imp, clientIp, nrdmSessionId, strRequestPath, strRequestMethod)

            Dim response As HttpResponseMessage

            ' The generic not-found test runs first, so a reply containing both no fue encontrado
            ' and null, returns 404, not 500.
            If strCuenta.Contains("no fue encontrado") Then
                response = Request.CreateResponse(HttpStatusCode.NotFound)
                response.Headers.Add("Connection", "close")
            Else
                ' This test matches null, anywhere in the text, not only in a message field. A
                ' reply such as {"a":null,"b":1} contains null, and therefore returns 500.
                If strCuenta.Contains("null,") Then
                    response = Request.CreateResponse(HttpStatusCode.InternalServerError)
                    response.Headers.Add("Connection", "close")
                Else
                    If strCuenta.Contains("Could not open JPA EntityManager") Then
                        response = Request.CreateResponse(HttpStatusCode.InternalServerError)
                        response.Headers.Add("Connection", "close")
                    Else
                        ' The print-failure sentence includes its final period, so a reply that
                        ' omits the period does not match this test.
                        If strCuenta.Contains("Ha ocurrido un error al imprimir esta cuenta.") Then
                            response = Request.CreateResponse(HttpStatusCode.InternalServerError)
                            response.Headers.Add("Connection", "close")
                        Else
                            If String.IsNullOrEmpty(strCuenta) Then
                                response = Request.CreateResponse(HttpStatusCode.BadRequest)
                                response.Headers.Add("Connection", "close")
                            Else
                                response = Request.CreateResponse(HttpStatusCode.OK)
                                response.Headers.Add("Connection", "keep-alive")
                                response.Headers.Add("Keep-Alive", "timeout=20")
                            End If
                        End If
                    End If
                End If
            End If


            response.Content = New StringContent(strCuenta, Text.Encoding.UTF8, "application/json")

            Try
                size = Text.Encoding.ASCII.GetByteCount(strCuenta)
            Catch ex As Exception
            End Try
            timer.Stop()

            ' pos and emp_imp already appear in PathAndQuery as query values. The CONTENT part
            ' repeats them in name=value form, for example pos=3, emp_imp=90.
            BackendPdvLogger.Info("SessionID: " & nrdmSessionId & " -- " & clientIp & " -- REQUEST " & strRequestMethod & " " & strRequestPath & " CONTENT  pos=" & pos & ", emp_imp=" & emp_imp & " " & response.StatusCode & " Time Elapsed: " & timer.ElapsedMilliseconds.ToString.PadLeft(8, "0") & " ms size: " & size.ToString("N0").PadLeft(10, " ") & " bytes.")
            Return ResponseMessage(response)
        End Function

        ' PUT: cuenta/{cuenta_id}
        <Route("cuenta/{cuenta_id}")>
        <SwaggerProduces("application/json")>
        <SwaggerConsumes("application/x-www-form-urlencoded")>
        <HttpPut()>
        Async Function CuentaCuentaId(ByVal cuenta_id As String, <FromBody()> value As PutCuenta) As Task(Of IHttpActionResult)
            ' Shares the cuenta/{...} template with the GET action CuentaEmployeId; HttpPut versus
            ' HttpGet keeps them apart. Its checks begin with the missing-account text, which
            ' gives 404, rather than the generic not-found text used by the POST actions. A reply
            ' containing only no fue encontrado therefore returns 200 here.
            Dim timer = Diagnostics.Stopwatch.StartNew()
            Dim size As Integer = -1

            Dim strRequestPath = ActionContext.Request.RequestUri.PathAndQuery
            Dim strRequestMethod = ActionContext.Request.Method.ToString()

            Dim nrdmSessionId As String = Guid.NewGuid.ToString
            Dim clientIp As String = GetIpAddress()
            Dim serialized As String = Newtonsoft.Json.JsonConvert.SerializeObject(value).ToString

            Dim strCuenta = Await (New CalraRen.BackendPdv).PutCuentaCuentaId(cuenta_id, serialized, clientIp, nrdmSessionId, strRequestPath, strRequestMethod)

            Dim response As HttpResponseMessage

            If strCuenta.Contains("La cuenta en la que intenta operar no existe") Then
                response = Request.CreateResponse(HttpStatusCode.NotFound)
                response.Headers.Add("Connection", "close")
            Else
                If strCuenta.Contains("Could not open JPA EntityManager") Then
                    response = Request.CreateResponse(HttpStatusCode.InternalServerError)
                    response.Headers.Add("Connection", "close")
                Else
                    If strCuenta.Contains("La cuenta que desea abrir ya se encuentra abierta") Then
                        response = Request.CreateResponse(HttpStatusCode.InternalServerError)
                        response.Headers.Add("Connection", "close")
                    Else
                        ' Here the 400 for an empty reply is reached only after the
                        ' missing-account, JPA and already-open tests have all failed.
                        If String.IsNullOrEmpty(strCuenta) Then
                            response = Request.CreateResponse(HttpStatusCode.BadRequest)
                            response.Headers.Add("Connection", "close")
                        Else
                            response = Request.CreateResponse(HttpStatusCode.OK)
                            response.Headers.Add("Connection", "keep-alive")
                            response.Headers.Add("Keep-Alive", "timeout=20")
                        End If
                    End If
                End If
            End If

            response.Content = New StringContent(strCuenta, Text.Encoding.UTF8, "application/json")

            Try
                size = Text.Encoding.ASCII.GetByteCount(strCuenta)
            Catch ex As Exception
            End Try

            timer.Stop()

            BackendPdvLogger.Info("SessionID: " & nrdmSessionId & " -- " & clientIp & " -- REQUEST " & strRequestMethod & " " & strRequestPath & " CONTENT " & serialized & " " & response.StatusCode & " Time Elapsed: " & timer.ElapsedMilliseconds.ToString.PadLeft(8, "0") & " ms size: " & size.ToString("N0").PadLeft(10, " ") & " bytes.")
            Return ResponseMessage(response)
        End Function

        ' POST: cuenta/{accountid}/ordenar
        <Route("cuenta/{accountid}/ordenar")>
        <SwaggerProduces("application/json")>
        <SwaggerConsumes("application/x-www-form-urlencoded")>
        <HttpPost()>
        Async Function CuentaAccountIdOrdenar(ByVal accountId As String, <FromBody()> value As OrdenarNota) As Task(Of IHttpActionResult)
            ' The template uses {accountid} while the parameter is accountId; because route values
            ' are looked up without regard to case, it binds. The status mapping is the same
            ' sequence as CuentaCuentaIdCambiarStatus, including the compact "message":null, test
            ' that gives 500.
            Dim timer = Diagnostics.Stopwatch.StartNew()
            Dim size As Integer = -1

            Dim strRequestPath = ActionContext.Request.RequestUri.PathAndQuery
            Dim strRequestMethod = ActionContext.Request.Method.ToString()

            Dim nrdmSessionId As String = Guid.NewGuid.ToString
            Dim clientIp As String = GetIpAddress()
            Dim serialized As String = Newtonsoft.Json.JsonConvert.SerializeObject(value).ToString
            Dim strCuenta = Await (New CalraRen.BackendPdv).PostCuentaAccountIdOrdenar(accountId, serialized, clientIp, nrdmSessionId, strRequestPath, strRequestMethod)

            Dim response As HttpResponseMessage

            If strCuenta.Contains("no fue encontrado") Then
                response = Request.CreateResponse(HttpStatusCode.NotFound)
                response.Headers.Add("Connection", "close")
            Else
                If strCuenta.Contains("""message"":null,") Then
                    response = Request.CreateResponse(HttpStatusCode.InternalServerError)
                    response.Headers.Add("Connection", "close")
                Else
                    If strCuenta.Contains("Could not open JPA EntityManager") Then
                        response = Request.CreateResponse(HttpStatusCode.InternalServerError)
                        response.Headers.Add("Connection", "close")
                    Else
                        If strCuenta.Contains("La cuenta que desea abrir ya se encuentra abierta") Then
                            response = Request.CreateResponse(HttpStatusCode.InternalServerError)
                            response.Headers.Add("Connection", "close")
                        Else
                            If String.IsNullOrEmpty(strCuenta) Then
                                response = Request.CreateResponse(HttpStatusCode.BadRequest)
                                response.Headers.Add("Connection", "close")
                            Else
                                response = Request.CreateResponse(HttpStatusCode.OK)
                                response.Headers.Add("Connection", "keep-alive")
                                response.Headers.Add("Keep-Alive", "timeout=20")
                            End If
                        End If
                    End If
                End If
            End If

            response.Content = New StringContent(strCuenta, Text.Encoding.UTF8, "application/json")

            Try
                size = Text.Encoding.ASCII.GetByteCount(strCuenta)
            Catch ex As Exception
            End Try

            timer.Stop()

            BackendPdvLogger.Info("SessionID: " & nrdmSessionId & " -- " & clientIp & " -- REQUEST " & strRequestMethod & " " & strRequestPath & " CONTENT " & serialized & " " & response.StatusCode & " Time Elapsed: " & timer.ElapsedMilliseconds.ToString.PadLeft(8, "0") & " ms size: " & size.ToString("N0").PadLeft(10, " ") & " bytes.")
            Return ResponseMessage(response)
        End Function

        ' GET: plu/categorias
        <Route("plu/categorias")>
        <SwaggerProduces("application/json")>
        <HttpGet()>
        Async Function Plu_Categorias() As Task(Of IHttpActionResult)
            ' Mode 2 of GetPlu. Because plu/categorias is a literal route, that exact path is
            ' chosen over plu/{pos}.
            Dim timer = Diagnostics.Stopwatch.StartNew()
            Dim size As Integer = -1

            Dim strRequestPath = ActionContext.Request.RequestUri.PathAndQuery
            Dim strRequestMethod = ActionContext.Request.Method.ToString()

            Dim nrdmSessionId As String = Guid.NewGuid.ToString
            Dim clientIp As String = GetIpAddress()
            Dim strCuenta = Await (New CalraRen.BackendPdv).GetPlu(2, clientIp, nrdmSessionId, strRequestPath, strRequestMethod, "", "")
            Dim response = Request.CreateResponse(HttpStatusCode.OK)
            response.Content = New StringContent(strCuenta, Text.Encoding.UTF8, "application/json")
            response.Headers.Add("Connection", "keep-alive")
            response.Headers.Add("Keep-Alive", "timeout=20")
            Try
                size = Text.Encoding.ASCII.GetByteCount(strCuenta)
            Catch ex As Exception
            End Try

            timer.Stop()

            BackendPdvLogger.Info("SessionID: " & nrdmSessionId & " -- " & clientIp & " -- REQUEST " & strRequestMethod & " " & strRequestPath & " " & response.StatusCode & " Time Elapsed: " & timer.ElapsedMilliseconds.ToString.PadLeft(8, "0") & " ms size: " & size.ToString("N0").PadLeft(10, " ") & " bytes.")
            Return ResponseMessage(response)
        End Function

        ' GET: plu/sub-categorias
        <Route("plu/sub-categorias")>
        <SwaggerProduces("application/json")>
        <HttpGet()>
        Async Function Plu_SubCategorias() As Task(Of IHttpActionResult)
            ' Mode 1 of GetPlu. The hyphen is part of the literal segment, so plu/sub-categorias
            ' is matched here and not by plu/{pos}.
            Dim timer = Diagnostics.Stopwatch.StartNew()
            Dim size As Integer = -1

            Dim strRequestPath = ActionContext.Request.RequestUri.PathAndQuery
            Dim strRequestMethod = ActionContext.Request.Method.ToString()

            Dim nrdmSessionId As String = Guid.NewGuid.ToString
            Dim clientIp As String = GetIpAddress()
            Dim strCuenta = Await (New CalraRen.BackendPdv).GetPlu(1, clientIp, nrdmSessionId, strRequestPath, strRequestMethod, "", "")
            Dim response = Request.CreateResponse(HttpStatusCode.OK)
            response.Content = New StringContent(strCuenta, Text.Encoding.UTF8, "application/json")
            response.Headers.Add("Connection", "keep-alive")
            response.Headers.Add("Keep-Alive", "timeout=20")
            Try
                size = Text.Encoding.ASCII.GetByteCount(strCuenta)
            Catch ex As Exception
            End Try

            timer.Stop()

            BackendPdvLogger.Info("SessionID: " & nrdmSessionId & " -- " & clientIp & " -- REQUEST " & strRequestMethod & " " & strRequestPath & " " & response.StatusCode & " Time Elapsed: " & timer.ElapsedMilliseconds.ToString.PadLeft(8, "0") & " ms size: " & size.ToString("N0").PadLeft(10, " ") & " bytes.")
            Return ResponseMessage(response)
        End Function

        ' GET: plu/{pos}
        <Route("plu/{pos}")>
        <SwaggerProduces("application/json")>
        <HttpGet()>
        Async Function Plu_Pos(ByVal pos As String) As Task(Of IHttpActionResult)
            ' Any single segment under plu that is not one of the literal routes arrives here as
            ' pos. It is passed unchanged to GetPlu_Pos, a separate backend method from GetPlu.
            Dim timer = Diagnostics.Stopwatch.StartNew()
            Dim size As Integer = -1

            Dim strRequestPath = ActionContext.Request.RequestUri.PathAndQuery
            Dim strRequestMethod = ActionContext.Request.Method.ToString()

            Dim nrdmSessionId As String = Guid.NewGuid.ToString
            Dim clientIp As String = GetIpAddress()
            Dim strCuenta = Await (New CalraRen.BackendPdv).GetPlu_Pos(pos, clientIp, nrdmSessionId, strRequestPath, strRequestMethod)
            Dim response = Request.CreateResponse(HttpStatusCode.OK)
            response.Content = New StringContent(strCuenta, Text.Encoding.UTF8, "application/json")
            response.Headers.Add("Connection", "keep-alive")
            response.Headers.Add("Keep-Alive", "timeout=20")
            Try
                size = Text.Encoding.ASCII.GetByteCount(strCuenta)
            Catch ex As Exception
            End Try

            timer.Stop()

            BackendPdvLogger.Info("SessionID: " & nrdmSessionId & " -- " & clientIp & " -- REQUEST " & strRequestMethod & " " & strRequestPath & " " & response.StatusCode & " Time Elapsed: " & timer.ElapsedMilliseconds.ToString.PadLeft(8, "0") & " ms size: " & size.ToString("N0").PadLeft(10, " ") & " bytes.")
            Return ResponseMessage(response)
        End Function

        ' GET: plu/categorias/{categoria}/{importe}
        <Route("plu/categorias/{categoria}/{importe}")>
        <SwaggerProduces("application/json")>
        <HttpGet()>
        Async Function Plu_Categorias_Categoria_Importe(ByVal categoria As String, ByVal importe As String) As Task(Of IHttpActionResult)
            ' Mode 3 is the only GetPlu call that forwards real filter values. categoria and
            ' importe are taken as route strings with no parsing, so an importe of 150 reaches the
            ' backend exactly as typed.
            Dim timer = Diagnostics.Stopwatch.StartNew()
            Dim size As Integer = -1

            Dim strRequestPath = ActionContext.Request.RequestUri.PathAndQuery
            Dim strRequestMethod = ActionContext.Request.Method.ToString()

            Dim nrdmSessionId As String = Guid.NewGuid.ToString
            Dim clientIp As String = GetIpAddress()
            Dim strCuenta = Await (New CalraRen.BackendPdv).GetPlu(3, clientIp, nrdmSessionId, strRequestPath, strRequestMethod, categoria, importe)
            Dim response = Request.CreateResponse(HttpStatusCode.OK)
            response.Content = New StringContent(strCuenta, Text.Encoding.UTF8, "application/json")
            response.Headers.Add("Connection", "keep-alive")
            response.Headers.Add("Keep-Alive", "timeout=20")

            Try
                size = Text.Encoding.ASCII.GetByteCount(strCuenta)
            Catch ex As Exception
            End Try

            timer.Stop()

            BackendPdvLogger.Info("SessionID: " & nrdmSessionId & " -- " & clientIp & " -- REQUEST " & strRequestMethod & " " & strRequestPath & " " & response.StatusCode & " Time Elapsed: " & timer.ElapsedMilliseconds.ToString.PadLeft(8, "0") & " ms size: " & size.ToString("N0").PadLeft(10, " ") & " bytes.")
            Return ResponseMessage(response)
        End Function

        ' GET: parametrosGenerales
        <Route("parametrosGenerales")>
        <SwaggerProduces("application/json")>
        <HttpGet()>
        Async Function ParametrosGenerales() As Task(Of IHttpActionResult)
            ' Fetches the general parameters with no input beyond the common values and always
            ' returns 200, with no message matching.
            Dim timer = Diagnostics.Stopwatch.StartNew()
            Dim size As Integer = -1

            Dim strRequestPath = ActionContext.Request.RequestUri.PathAndQuery
            Dim strRequestMethod = ActionContext.Request.Method.ToString()

            Dim nrdmSessionId As String = Guid.NewGuid.ToString
            Dim clientIp As String = GetIpAddress()
            Dim strCuenta = Await (New CalraRen.BackendPdv).GetParametrosGenerales(clientIp, nrdmSessionId, strRequestPath, strRequestMethod)
            Dim response = Request.CreateResponse(HttpStatusCode.OK)
            response.Content = New StringContent(strCuenta, Text.Encoding.UTF8, "application/json")
            response.Headers.Add("Connection", "keep-alive")
            response.Headers.Add("Keep-Alive", "timeout=20")
            Try
                size = Text.Encoding.ASCII.GetByteCount(strCuenta)
            Catch ex As Exception
            End Try

            timer.Stop()

            BackendPdvLogger.Info("SessionID: " & nrdmSessionId & " -- " & clientIp & " -- REQUEST " & strRequestMethod & " " & strRequestPath & " " & response.StatusCode & " Time Elapsed: " & timer.ElapsedMilliseconds.ToString.PadLeft(8, "0") & " ms size: " & size.ToString("N0").PadLeft(10, " ") & " bytes.")
            Return ResponseMessage(response)
        End Function

        ' GET: terminal
        <Route("terminal")>
        <SwaggerProduces("application/json")>
        <HttpGet()>
        Async Function Terminal() As Task(Of IHttpActionResult)
            ' Returns the backend's terminal reply with 200. No identifier comes from the route;
            ' the call gets only the common client address, session id, path and verb.
            Dim timer = Diagnostics.Stopwatch.StartNew()
            Dim size As Integer = -1

            Dim strRequestPath = ActionContext.Request.RequestUri.PathAndQuery
            Dim strRequestMethod = ActionContext.Request.Method.ToString()

            Dim nrdmSessionId As String = Guid.NewGuid.ToString
            Dim clientIp As String = GetIpAddress()
            Dim strTerminal = Await (New CalraRen.BackendPdv).GetTerminal(clientIp, nrdmSessionId, strRequestPath, strRequestMethod)
            Dim response = Request.CreateResponse(HttpStatusCode.OK)
            response.Content = New StringContent(strTerminal, Text.Encoding.UTF8, "application/json")
            response.Headers.Add("Connection", "keep-alive")
            response.Headers.Add("Keep-Alive", "timeout=20")
            Try
                size = Text.Encoding.ASCII.GetByteCount(strTerminal)
            Catch ex As Exception
            End Try

            timer.Stop()

            BackendPdvLogger.Info("SessionID: " & nrdmSessionId & " -- " & clientIp & " -- REQUEST " & strRequestMethod & " " & strRequestPath & " " & response.StatusCode & " Time Elapsed: " & timer.ElapsedMilliseconds.ToString.PadLeft(8, "0") & " ms size: " & size.ToString("N0").PadLeft(10, " ") & " bytes.")
            Return ResponseMessage(response)
        End Function

        ' GET: tipoVenta/getAll
        <Route("tipoVenta/getAll")>
        <SwaggerProduces("application/json")>
        <HttpGet()>
        Async Function TipoVenta_GetAll() As Task(Of IHttpActionResult)
            ' Lists every sale type. Like the other catalogue reads, it never inspects the reply
            ' and always answers 200.
            Dim timer = Diagnostics.Stopwatch.StartNew()
            Dim size As Integer = -1

            Dim strRequestPath = ActionContext.Request.RequestUri.PathAndQuery
            Dim strRequestMethod = ActionContext.Request.Method.ToString()

            Dim nrdmSessionId As String = Guid.NewGuid.ToString
            Dim clientIp As String = GetIpAddress()
            Dim TipoVenta = Await (New CalraRen.BackendPdv).GetTipoVenta_GetAll(clientIp, nrdmSessionId, strRequestPath, strRequestMethod)
            Dim response = Request.CreateResponse(HttpStatusCode.OK)
            response.Content = New StringContent(TipoVenta, Text.Encoding.UTF8, "application/json")
            response.Headers.Add("Connection", "keep-alive")
            response.Headers.Add("Keep-Alive", "timeout=20")
            Try
                size = Text.Encoding.ASCII.GetByteCount(TipoVenta)
            Catch ex As Exception
            End Try

            timer.Stop()

            BackendPdvLogger.Info("SessionID: " & nrdmSessionId & " -- " & clientIp & " -- REQUEST " & strRequestMethod & " " & strRequestPath & " " & response.StatusCode & " Time Elapsed: " & timer.ElapsedMilliseconds.ToString.PadLeft(8, "0") & " ms size: " & size.ToString("N0").PadLeft(10, " ") & " bytes.")
            Return ResponseMessage(response)
        End Function

        ' GET: tableros
        <Route("tableros")>
        <SwaggerProduces("application/json")>
        <HttpGet()>
        Async Function Tableros() As Task(Of IHttpActionResult)
            ' Lists all boards. A bare tableros path maps here, while tableros/{tableroId} and
            ' tableros/android/{tableroId} are longer templates and do not compete with it.
            Dim timer = Diagnostics.Stopwatch.StartNew()
            Dim size As Integer = -1

            Dim strRequestPath = ActionContext.Request.RequestUri.PathAndQuery
            Dim strRequestMethod = ActionContext.Request.Method.ToString()

            Dim nrdmSessionId As String = Guid.NewGuid.ToString
            Dim clientIp As String = GetIpAddress()
            Dim strTableros = Await (New CalraRen.BackendPdv).GetTableros(clientIp, nrdmSessionId, strRequestPath, strRequestMethod)
            Dim response = Request.CreateResponse(HttpStatusCode.OK)
            response.Content = New StringContent(strTableros, Text.Encoding.UTF8, "application/json")
            response.Headers.Add("Connection", "keep-alive")
            response.Headers.Add("Keep-Alive", "timeout=20")
            Try
                size = Text.Encoding.ASCII.GetByteCount(strTableros)
            Catch ex As Exception
            End Try

            timer.Stop()

            BackendPdvLogger.Info("SessionID: " & nrdmSessionId & " -- " & clientIp & " -- REQUEST " & strRequestMethod & " " & strRequestPath & " " & response.StatusCode & " Time Elapsed: " & timer.ElapsedMilliseconds.ToString.PadLeft(8, "0") & " ms size: " & size.ToString("N0").PadLeft(10, " ") & " bytes.")
            Return ResponseMessage(response)
        End Function

        ''' <summary>
        ''' Masks credential values in a JSON text before logging. It parses the text and, when the
        ''' root is an object, replaces the value of each top-level property whose name contains
        ''' password, in any case, with ***. For {"password":"123","username":"90"} it returns
        ''' {"password":"***","username":"90"} in compact form. Nested objects are not walked, a
        ''' root that is an array or scalar (including the text null from an unbound body) comes
        ''' back unchanged, and any parse failure returns the input as is.
        ''' </summary>
        Private Shared Function OcultarPassword(ByVal contenido As String) As String
            Try
                Dim objeto = TryCast(Newtonsoft.Json.Linq.JToken.Parse(contenido), Newtonsoft.Json.Linq.JObject)
                If objeto Is Nothing Then Return contenido
                For Each propiedad In objeto.Properties()
                    ' IndexOf with OrdinalIgnoreCase matches any name that contains the word, so
                    ' Password, newPassword and password2 are all masked. Assigning Value changes
                    ' only that property's value, not the object's list of properties, so the loop
                    ' keeps iterating.
                    If propiedad.Name.IndexOf("password", StringComparison.OrdinalIgnoreCase) >= 0 Then propiedad.Value = "***"
                Next
                ' Formatting.None re-emits compact JSON, so the logged text can differ in
                ' whitespace from the input even when nothing was masked.
                Return objeto.ToString(Newtonsoft.Json.Formatting.None)
            Catch ex As Exception
                ' Catching every exception here means a malformed body is logged as received
                ' instead of making the log call, and with it the action, fail.
                Return contenido
            End Try
        End Function

    End Class
End Namespace
