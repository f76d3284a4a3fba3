Imports System.Web.Http
Imports System.Web.Http.Description
Imports System.Threading.Tasks
Imports System.Data.SqlClient
Imports CalraRen
Imports CalraRen.Ventas
Imports CalraRen.CalraRen
Imports CalraRen.Models
Imports CalraRen.Models.Ventas
Imports CalraRen.CalraRen.Facturama
Imports Newtonsoft
Imports Newtonsoft.Json
Imports Swagger.Net.Annotations
Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports System.Collections.Generic
Imports WebApi_VarsSubsFunc

Namespace Controllers

    ''' <summary>
    ''' Exposes HTTP endpoints for looking up and updating RFC client records, querying tickets,
    ''' invoicing a ticket's nota, and reading CFDI catalog and server data. Every action follows
    ''' the same path: it makes a per-request GUID session id and reads the caller's IP, checks the
    ''' user through UserAuthorization.ValidateUser, writes an activity log line, and then calls a
    ''' backend object (RfcClients, RfcTickets or Rfc_Facturar). That object returns a JSON string,
    ''' which is parsed to choose the HTTP status and is then sent back unchanged as the response
    ''' body. If validation fails, the validator's own response is returned and no backend call is
    ''' made.
    ''' </summary>
    <SwaggerResponse(HttpStatusCode.Unauthorized, "Ha sido negada esta solicitud por falta de autorizacion.")>
    <SwaggerResponse(HttpStatusCode.Forbidden, "No tiene permisos para esta solicitud.")>
    <SwaggerResponse(HttpStatusCode.BadRequest, "Error en solicitud.")>
    <SwaggerResponse(HttpStatusCode.InternalServerError, "Error de aplicacion interno.")>
    <MyAuthorize>
    Public Class RfcController
        Inherits ApiController

        ' GET rfcclientes
        ' GET rfcclientes?rfc=XXXX (consulta)
        <HttpGet()>
        <Route("rfcclientes")>
        <ResponseType(GetType(RfcClientResponse))>
        Public Async Function GetAllOrByQuery(<FromUri> Optional ByVal rfc As String = Nothing) As Task(Of IHttpActionResult)

            Dim clientes As String
            Dim SessionID As String
            Dim IPAddr As String
            Dim log_result As Boolean
            Dim Mensaje_Log As String
            Dim RequestType As String
            Dim METHOD As String
            Dim resp1 As String
            Dim user As User_Data
            Dim Val As UserValidation
            Dim RFCString As String

            ' A new GUID per request links this request's activity log lines to the backend call
            ' that receives the same SessionID.
            Dim guid As Guid = Guid.NewGuid
            SessionID = guid.ToString
            IPAddr = GetIpAddress()
            METHOD = ActionContext.Request.Method.ToString
            RequestType = ActionContext.Request.RequestUri.PathAndQuery
            ' A missing or blank rfc becomes "%" and is passed to GetRfcClients as the filter. Any
            ' other value is sent trimmed, so " ABC " becomes "ABC".
            RFCString = If(String.IsNullOrWhiteSpace(rfc), "%", rfc.Trim())

            ' Validation must come first, because the returned user supplies the userid and user
            ' name that both the log line and the backend call need.
            Val = Await UserAuthorization.ValidateUser(Me.User, Me.Request, SessionID, IPAddr)
            If Not Val.status Then
                Return Me.ResponseMessage(Val.response)
            Else
                'Log
                user = Val.user
                WriteActivityLog("SessionID: " & SessionID & " -- " & IPAddr & " -- User: " & user.user & " -- REQUEST GET RFC Clients -- " & RFCString, 1)

                clientes = Await New RfcClients().GetRfcClients(RFCString, SessionID, IPAddr, RequestType, user.userid, user.user, METHOD)

                ' The backend's JSON string is parsed only to read status and code. The body later
                ' sent to the client is the original string, not this object re-serialized.
                Dim result_obj = JsonConvert.DeserializeObject(Of RfcClientResponse)(clientes, WebApi_JSONDecimalSettings)

                Dim Response As HttpResponseMessage

                ' A backend failure becomes a 500 with no body, because Content is only assigned
                ' in the Else branch. The Location header is still set below.
                If result_obj.status = False Then
                    Response = Request.CreateResponse(HttpStatusCode.InternalServerError)
                Else
                    ' The list form (no rfc) always answers 200 once status is true, whatever code
                    ' says. Only a specific rfc lookup maps code "404" to NotFound; any code other
                    ' than "200" or "404" becomes 500.
                    If String.IsNullOrWhiteSpace(rfc) Then
                        Response = Request.CreateResponse(HttpStatusCode.OK)
                    Else
                        If result_obj.code = "200" Then '200 = Ok
                            Response = Request.CreateResponse(HttpStatusCode.OK)
                        ElseIf result_obj.code = "404" Then '404 = Not Found
                            Response = Request.CreateResponse(HttpStatusCode.NotFound)
                        Else
                            Response = Request.CreateResponse(HttpStatusCode.InternalServerError)
                        End If
                    End If
                    ' The raw backend JSON is attached for 200, 404 and 500 alike, so callers can
                    ' read the backend's message on a miss.
                    Response.Content = New StringContent(clientes, Encoding.UTF8, "application/json")
                End If
                '#### SET URL !!!
                ' Set the Location header to the base list endpoint URL
                If String.IsNullOrWhiteSpace(rfc) Then
                    ' GetLeftPart(UriPartial.Path) drops the query string, so the list form points
                    ' Location at the bare endpoint.
                    Response.Headers.Location = New Uri(Request.RequestUri.GetLeftPart(UriPartial.Path))
                Else
                    ' The rfc is put back into the query trimmed and escaped. For example, a
                    ' request ending in "?rfc= AB&C " gives a Location ending in "?rfc=AB%26C".
                    Response.Headers.Location =
                        New Uri(Request.RequestUri.GetLeftPart(UriPartial.Path) & "?rfc=" & Uri.EscapeDataString(rfc.Trim()))
                End If
                Return Me.ResponseMessage(Response)
            End If
        End Function

        ' GET rfcclientes/{rfc}
        <HttpGet()>
        <Route("rfcclientes/{rfc}")>
        <ResponseType(GetType(RfcClientResponse))>
        <Obsolete("DEPRECADO: Use GET /rfcclientes?rfc=XXXX")>
        Public Async Function GetRfc(<FromUri> ByVal rfc As String) As Task(Of IHttpActionResult)

            ' Trim & Nothing fix:
            rfc = If(rfc, "").Trim()

            ' This pre-built message is what gets returned when code is none of "200", "404" or
            ' "500". It carries the default status and no body.
            Dim resp As New HttpResponseMessage

            Dim clientes As String
            Dim SessionID As String
            Dim IPAddr As String
            Dim log_result As Boolean
            Dim Mensaje_Log As String
            Dim RequestType As String
            Dim METHOD As String
            Dim resp1 As String
            Dim user As User_Data
            Dim Val As UserValidation
            Dim RFCString As String

            Dim guid As Guid = Guid.NewGuid
            SessionID = guid.ToString
            IPAddr = GetIpAddress()
            METHOD = ActionContext.Request.Method.ToString
            RequestType = ActionContext.Request.RequestUri.PathAndQuery

            ' ### DEPRECATION NOTICE ###

            Val = Await UserAuthorization.ValidateUser(Me.User, Me.Request, SessionID, IPAddr)
            If Not Val.status Then
                Return Me.ResponseMessage(Val.response)
            Else
                'Log
                user = Val.user
                WriteActivityLog("SessionID: " & SessionID & " -- " & IPAddr & " -- User: " & user.user & " -- REQUEST GET RFC Clients -- " & rfc, 1)

                ' Unlike the query endpoint, a blank rfc is not replaced with "%" here; the empty
                ' string produced by the trim above is passed as is.
                clientes = Await New RfcClients().GetRfcClients(rfc, SessionID, IPAddr, RequestType, user.userid, user.user, METHOD)

                Dim result_obj = JsonConvert.DeserializeObject(Of RfcClientResponse)(clientes, WebApi_JSONDecimalSettings)
                ' When status is false, the 500 response carries no body. The codes "200", "404"
                ' and "500" each attach the backend JSON with the matching status.
                If result_obj.status = False Then
                    resp = Request.CreateResponse(HttpStatusCode.InternalServerError)
                ElseIf result_obj.code = "200" Then '200 = Ok
                    resp = Request.CreateResponse(HttpStatusCode.OK)
                    resp.Content = New StringContent(clientes, Encoding.UTF8, "application/json")
                ElseIf result_obj.code = "404" Then '404 = Not Found
                    resp = Request.CreateResponse(HttpStatusCode.NotFound)
                    resp.Content = New StringContent(clientes, Encoding.UTF8, "application/json")
                ElseIf result_obj.code = "500" Then '500 = Api Facturama Internal Server Error
                    resp = Request.CreateResponse(HttpStatusCode.InternalServerError)
                    resp.Content = New StringContent(clientes, Encoding.UTF8, "application/json")
                End If
                '#### SET URL !!!
                ' Set the Location header to the base list endpoint URL
                WriteActivityLog("DEPRECATED ENDPOINT USED: /rfcclientes/{rfc} -- User: " & user.user, 4)
                resp.Headers.Location = New Uri(Request.RequestUri.GetLeftPart(UriPartial.Authority) & "/api/rfcclientes?rfc=" & Uri.EscapeDataString(rfc))
                ' Every response from this route, including errors, carries this header, so
                ' clients can detect the old route without parsing the body.
                resp.Headers.Add("X-Deprecated-Endpoint", "This endpoint is deprecated. Use GET /api/rfcclientes?rfc=XXXX")
                Return Me.ResponseMessage(resp)
            End If
        End Function


        'PUT rfcclientes/{rfc}
        <HttpPut()>
        <Route("rfcclientes")>
        <Route("rfcclientes/{rfc}")>
        <ResponseType(GetType(RfcClientResponse))>
        <SwaggerProduces("application/json")>
        Public Async Function PUTRfc(<FromBody()> ByVal value As RfcNewClientData, <FromUri> Optional ByVal rfc As String = "") As Task(Of IHttpActionResult)
            Dim clientes As String
            Dim SessionID As String
            Dim IPAddr As String
            Dim log_result As Boolean
            Dim Mensaje_Log As String
            Dim RequestType As String
            Dim METHOD As String
            Dim resp1 As String
            Dim user As User_Data
            Dim Val As UserValidation

            ' Trim & Nothing fix:
            rfc = If(rfc, "").Trim()

            Dim guid As Guid = Guid.NewGuid
            SessionID = guid.ToString
            IPAddr = GetIpAddress()
            METHOD = ActionContext.Request.Method.ToString
            RequestType = ActionContext.Request.RequestUri.PathAndQuery

            Val = Await UserAuthorization.ValidateUser(Me.User, Me.Request, SessionID, IPAddr)
            If Not Val.status Then
                Return Me.ResponseMessage(Val.response)
            Else
                'Log
                user = Val.user
                ' The bound body is re-serialized and handed to the backend as a JSON string. A
                ' Nothing body serializes as "null" and is still forwarded.
                Dim jsonstring = JsonConvert.SerializeObject(value).ToString()
                WriteActivityLog("SessionID: " & SessionID & " -- " & IPAddr & " -- User: " & user.user & " -- REQUEST PUT RFC Clients -- " & rfc, 1)

                ' The rfc can come from either the route segment or the query string, because both
                ' Route attributes map to this method. It arrives here already trimmed, or as ""
                ' when absent.
                clientes = Await New RfcClients().PutRfcClients(rfc, jsonstring, SessionID, IPAddr, RequestType, user.userid, user.user, METHOD)

                Dim result_obj = JsonConvert.DeserializeObject(Of RfcClientResponse)(clientes, WebApi_JSONDecimalSettings)
                Dim resp As HttpResponseMessage
                ' A false status gives a 500 with no body. Any true status gives 200 with the
                ' backend JSON, whatever code the backend reports.
                If result_obj.status = False Then
                    resp = Request.CreateResponse(HttpStatusCode.InternalServerError)
                Else
                    resp = Request.CreateResponse(HttpStatusCode.OK)
                    resp.Content = New StringContent(clientes, Encoding.UTF8, "application/json")
                End If
                ' Set the Location header to the base list endpoint URL
                resp.Headers.Location =
                    New Uri(Request.RequestUri.GetLeftPart(UriPartial.Path) & If(String.IsNullOrWhiteSpace(Request.RequestUri.Query), "?rfc=" & Uri.EscapeDataString(rfc), ""))

                ' The Location assigned just above appends "?rfc=" only when the request had no
                ' query string. A PUT to .../rfcclientes/AB1 gives .../rfcclientes/AB1?rfc=AB1,
                ' while a PUT to .../rfcclientes?rfc=AB1 gives .../rfcclientes with the query
                ' dropped.
                Return Me.ResponseMessage(resp)
            End If
        End Function

        'GET rfcticket/ticket
        <HttpGet()>
        <Route("rfcticket/{ticket}")>
        <ResponseType(GetType(RfcTicketResponse))>
        Public Async Function GetTicket(ByVal ticket As String) As Task(Of IHttpActionResult)
            Dim result As String
            Dim SessionID As String
            Dim IPAddr As String
            Dim log_result As Boolean
            Dim Mensaje_Log As String
            Dim RequestType As String
            Dim METHOD As String
            Dim resp1 As String
            Dim user As User_Data
            Dim Val As UserValidation

            Dim guid As Guid = Guid.NewGuid
            SessionID = guid.ToString
            IPAddr = GetIpAddress()
            METHOD = ActionContext.Request.Method.ToString
            RequestType = ActionContext.Request.RequestUri.PathAndQuery

            Val = Await UserAuthorization.ValidateUser(Me.User, Me.Request, SessionID, IPAddr)
            If Not Val.status Then
                Return Me.ResponseMessage(Val.response)
            Else
                'Log
                user = Val.user
                WriteActivityLog("SessionID: " & SessionID & " -- " & IPAddr & " -- User: " & user.user & " -- REQUEST GET RfcTicket -- " & ticket, 1)

                ' The ticket value from the route is passed to the backend untouched, without
                ' trimming or a null check.
                result = Await New RfcTickets().GetTicket(ticket, SessionID, IPAddr, RequestType, user.userid, user.user, METHOD)

                Dim result_obj = JsonConvert.DeserializeObject(Of RfcTicketResponse)(result, WebApi_JSONDecimalSettings)
                Dim resp As HttpResponseMessage
                ' This response type uses success rather than status. A false success gives a
                ' body-less 500, and codes "200", "400" and "500" attach the backend JSON with the
                ' matching status.
                If result_obj.success = False Then
                    resp = Request.CreateResponse(HttpStatusCode.InternalServerError)
                ElseIf result_obj.code = "200" Then
                    resp = Request.CreateResponse(HttpStatusCode.OK)
                    resp.Content = New StringContent(result, Encoding.UTF8, "application/json")
                ElseIf result_obj.code = "400" Then
                    resp = Request.CreateResponse(HttpStatusCode.BadRequest)
                    resp.Content = New StringContent(result, Encoding.UTF8, "application/json")
                ElseIf result_obj.code = "500" Then
                    resp = Request.CreateResponse(HttpStatusCode.InternalServerError)
                    resp.Content = New StringContent(result, Encoding.UTF8, "application/json")
                End If
                Return Me.ResponseMessage(resp)
            End If
        End Function

        ' GET rfcalltickets (GetAllTickets)
        <HttpGet()>
        <Route("rfcalltickets")>
        <ResponseType(GetType(AllTicketsResponse))>
        <Authorize(Roles:="admins")>
        <SwaggerProduces("application/json")>
        <ApiExplorerSettings(IgnoreApi:=True)>
        Public Async Function GetAllTickets(Optional count As Integer = 100) As Task(Of IHttpActionResult)
            Dim result As String
            Dim SessionID As String
            Dim IPAddr As String
            Dim log_result As Boolean
            Dim Mensaje_Log As String
            Dim RequestType As String
            Dim METHOD As String
            Dim resp1 As String
            Dim user As User_Data
            Dim Val As UserValidation

            Dim guid As Guid = Guid.NewGuid
            SessionID = guid.ToString
            IPAddr = GetIpAddress()
            METHOD = ActionContext.Request.Method.ToString
            RequestType = ActionContext.Request.RequestUri.PathAndQuery

            Val = Await UserAuthorization.ValidateUser(Me.User, Me.Request, SessionID, IPAddr)
            If Not Val.status Then
                Return Me.ResponseMessage(Val.response)
            Else
                'Log
                user = Val.user
                WriteActivityLog("SessionID: " & SessionID & " -- " & IPAddr & " -- User: " & user.user & " -- REQUEST GET AllTickets.", 1)

                ' On top of the class-level MyAuthorize and ValidateUser, this action needs the
                ' "admins" role and is hidden from API exploration. count defaults to 100 when the
                ' query omits it.
                result = Await New RfcTickets().GetAllTickets(count, SessionID, IPAddr, RequestType, user.userid, user.user, METHOD)

                Dim result_obj = JsonConvert.DeserializeObject(Of AllTicketsResponse)(result, WebApi_JSONDecimalSettings)
                Dim Response As HttpResponseMessage
                ' The status is always 200 once validation passes. The backend's own success
                ' fields are not consulted, so any error shows up only inside the JSON body.
                Response = Request.CreateResponse(HttpStatusCode.OK)
                Response.Content = New StringContent(result, Encoding.UTF8, "application/json")

                ' Location repeats the full request URI, query included, so the count used stays
                ' visible in it.
                Response.Headers.Location = New Uri(Request.RequestUri.ToString)

                Return Me.ResponseMessage(Response)
            End If
        End Function

        ' GET rfcallticketstxt (GetAllTicketsTxt)
        <HttpGet()>
        <Route("rfcallticketstxt")>
        <Authorize(Roles:="admins")>
        <SwaggerProduces("text/plain")>
        <ApiExplorerSettings(IgnoreApi:=True)>
        Public Async Function GetAllTicketsTxt(Optional count As String = "100") As Task(Of IHttpActionResult)
            Dim result As String
            Dim SessionID As String
            Dim IPAddr As String
            Dim log_result As Boolean
            Dim Mensaje_Log As String
            Dim RequestType As String
            Dim METHOD As String
            Dim resp1 As String
            Dim user As User_Data
            Dim Val As UserValidation


            Dim guid As Guid = Guid.NewGuid
            SessionID = guid.ToString
            IPAddr = GetIpAddress()
            METHOD = ActionContext.Request.Method.ToString
            RequestType = ActionContext.Request.RequestUri.PathAndQuery

            Val = Await UserAuthorization.ValidateUser(Me.User, Me.Request, SessionID, IPAddr)
            If Not Val.status Then
                Return Me.ResponseMessage(Val.response)
            Else
                'Log
                user = Val.user
                WriteActivityLog("SessionID: " & SessionID & " -- " & IPAddr & " -- User: " & user.user & " -- REQUEST GET AllTickets.", 1)

                ' count is kept as a string here, unlike in GetAllTickets, so whatever text the
                ' caller sends (default "100") goes to the backend unparsed.
                result = Await New RfcTickets().GetAllTicketsTxt(count, SessionID, IPAddr, RequestType, user.userid, user.user, METHOD)

                Dim Response As HttpResponseMessage
                Response = Request.CreateResponse(HttpStatusCode.OK)
                ' The backend result is served as UTF-8 plain text with status 200 whenever
                ' validation passes.
                Response.Content = New StringContent(result, Encoding.UTF8, "text/plain")

                Response.Headers.Location = New Uri(Request.RequestUri.ToString)

                Return Me.ResponseMessage(Response)
            End If
        End Function


        'POST rfcfacturar
        <HttpPost()>
        <Route("rfcfacturar")>
        <ResponseType(GetType(RespFactura))>
        Public Async Function PostFacturarNota(<FromBody()> ByVal value As RfcFacturarTicket) As Task(Of IHttpActionResult)
            Dim result As String

            Dim SessionID As String
            Dim IPAddr As String
            Dim log_result As Boolean
            Dim Mensaje_Log As String
            Dim RequestType As String
            Dim METHOD As String
            Dim resp1 As String
            Dim user As User_Data
            Dim Val As UserValidation

            Dim guid As Guid = Guid.NewGuid
            SessionID = guid.ToString
            IPAddr = GetIpAddress()
            ' Serialization happens before the Nothing check; a missing body produces "null" here,
            ' but the check below returns before that string is used.
            Dim jsonstring = JsonConvert.SerializeObject(value).ToString()

            ' Both body checks run before ValidateUser, so a missing body or a non-numeric nota
            ' gets a bare 400 with no activity log entry and no backend call.
            If IsNothing(value) Then
                Dim Response As HttpResponseMessage
                Response = Request.CreateResponse(HttpStatusCode.BadRequest)
                Return Me.ResponseMessage(Response)
            End If
            ' IsNumeric accepts text that converts to a number: "00123" passes, while "A12" or an
            ' empty value is rejected with 400.
            If Not IsNumeric(value.nota) Then
                Dim Response As HttpResponseMessage
                Response = Request.CreateResponse(HttpStatusCode.BadRequest)
                Return Me.ResponseMessage(Response)
            Else
                METHOD = ActionContext.Request.Method.ToString
                RequestType = ActionContext.Request.RequestUri.PathAndQuery

                Val = Await UserAuthorization.ValidateUser(Me.User, Me.Request, SessionID, IPAddr)
                If Not Val.status Then
                    Return Me.ResponseMessage(Val.response)
                Else
                    'Log
                    user = Val.user
                    WriteActivityLog("SessionID: " & SessionID & " -- " & IPAddr & " -- User: " & user.user & " -- REQUEST POST Facturar -- " & jsonstring, 1)

                    ' The log line above records the full request JSON, and the same string is the
                    ' only request data Rfc_Facturar receives.
                    result = Await New Rfc_Facturar().PostFacturarNota(jsonstring, SessionID, IPAddr, RequestType, user.userid, user.user, METHOD)

                    ' Extrae el valor de estado del resultado.Contenido
                    Dim result_obj = JsonConvert.DeserializeObject(Of RespFactura)(result, WebApi_JSONDecimalSettings)
                    ' The raw backend text is captured here so the response body stays complete
                    ' even though result_obj is altered below.
                    Dim resultString = result.ToString
                    Dim resp As New HttpResponseMessage

                    ' The backend reports status as a string. "201", "303", "200" and "400" map to
                    ' the same HTTP codes, and anything else, including an empty status, becomes
                    ' 500.
                    If result_obj.status = "201" Then
                        resp = Request.CreateResponse(HttpStatusCode.Created)
                    ElseIf result_obj.status = "303" Then
                        resp = Request.CreateResponse(HttpStatusCode.SeeOther)
                    ElseIf result_obj.status = "200" Then
                        resp = Request.CreateResponse(HttpStatusCode.OK)
                    ElseIf result_obj.status = "400" Then
                        resp = Request.CreateResponse(HttpStatusCode.BadRequest)
                    Else
                        resp = Request.CreateResponse(HttpStatusCode.InternalServerError)
                    End If

                    ' Construir el objeto RespFacturaLOG deseado con datos abreviados
                    result_obj.pdfFile64 = String.Empty
                    ' Only the logged copy is shortened. Blanking both base64 fields keeps the
                    ' large PDF and XML payloads out of the log while the client still receives
                    ' them.
                    result_obj.xmlFile64 = String.Empty

                    ' Serializar el resultado abreviado
                    Dim jsonResult = JsonConvert.SerializeObject(result_obj, Formatting.None)
                    ' Registrar el resultado abreviado
                    WriteLog(jsonResult.ToString)

                    ' The body is the untouched resultString, so the client receives the PDF and
                    ' XML that were blanked only for logging.
                    resp.Content = New StringContent(resultString, Encoding.UTF8, "application/json")
                    Return Me.ResponseMessage(resp)
                End If
            End If
        End Function

        'GET usocfdi 
        <HttpGet()>
        <Route("usocfdi")>
        <ResponseType(GetType(UsoCFDIResponse))>
        <SwaggerProduces("application/json")>
        Public Async Function GetUsoCFDI() As Task(Of IHttpActionResult)
            Dim result As String
            Dim SessionID As String
            Dim IPAddr As String
            Dim log_result As Boolean
            Dim Mensaje_Log As String
            Dim RequestType As String
            Dim METHOD As String
            Dim resp1 As String
            Dim user As User_Data
            Dim Val As UserValidation

            Dim guid As Guid = Guid.NewGuid
            SessionID = guid.ToString
            IPAddr = GetIpAddress()
            METHOD = ActionContext.Request.Method.ToString
            RequestType = ActionContext.Request.RequestUri.PathAndQuery

            Val = Await UserAuthorization.ValidateUser(Me.User, Me.Request, SessionID, IPAddr)
            If Not Val.status Then
                Return Me.ResponseMessage(Val.response)
            Else
                'Log
                user = Val.user
                WriteActivityLog("SessionID: " & SessionID & " -- " & IPAddr & " -- User: " & user.user & " -- REQUEST GET UsoCFDI.", 1)

                ' This action takes no input; the catalog comes entirely from the backend for the
                ' validated user's session.
                result = Await New Rfc_Facturar().GetUsoCFDIJson(SessionID, IPAddr, RequestType, user.userid, user.user, METHOD)

                Dim result_obj = JsonConvert.DeserializeObject(Of AllTicketsResponse)(result, WebApi_JSONDecimalSettings)
                Dim Response As HttpResponseMessage
                ' The parsed object does not affect the outcome: the status is always 200 and the
                ' backend JSON is returned verbatim.
                Response = Request.CreateResponse(HttpStatusCode.OK)
                Response.Content = New StringContent(result, Encoding.UTF8, "application/json")

                Response.Headers.Location = New Uri(Request.RequestUri.ToString)

                Return Me.ResponseMessage(Response)
            End If
        End Function

        'GET cfdidata 
        <HttpGet()>
        <Route("cfdidata")>
        <ResponseType(GetType(CFDIData))>
        <SwaggerProduces("application/json")>
        Public Async Function GetServerData() As Task(Of IHttpActionResult)
            Dim result As String
            Dim SessionID As String
            Dim IPAddr As String
            Dim log_result As Boolean
            Dim Mensaje_Log As String
            Dim RequestType As String
            Dim METHOD As String
            Dim resp1 As String
            Dim user As User_Data
            Dim Val As UserValidation

            Dim guid As Guid = Guid.NewGuid
            SessionID = guid.ToString
            IPAddr = GetIpAddress()
            METHOD = ActionContext.Request.Method.ToString
            RequestType = ActionContext.Request.RequestUri.PathAndQuery

            Val = Await UserAuthorization.ValidateUser(Me.User, Me.Request, SessionID, IPAddr)
            If Not Val.status Then
                Return Me.ResponseMessage(Val.response)
            Else
                'Log
                user = Val.user
                WriteActivityLog("SessionID: " & SessionID & " -- " & IPAddr & " -- User: " & user.user & " -- REQUEST GET GetServerData.", 1)

                ' The same pattern as usocfdi: the backend builds the JSON and this method only
                ' wraps it.
                result = Await New Rfc_Facturar().GetCFDIDataJson(SessionID, IPAddr, RequestType, user.userid, user.user, METHOD)

                Dim result_obj = JsonConvert.DeserializeObject(Of CFDIData)(result, WebApi_JSONDecimalSettings)
                Dim Response As HttpResponseMessage
                ' Status is 200 whenever validation passes, and Location echoes the request URI.
                Response = Request.CreateResponse(HttpStatusCode.OK)
                Response.Content = New StringContent(result, Encoding.UTF8, "application/json")

                Response.Headers.Location = New Uri(Request.RequestUri.ToString)

                Return Me.ResponseMessage(Response)
            End If
        End Function

    End Class
End Namespace
