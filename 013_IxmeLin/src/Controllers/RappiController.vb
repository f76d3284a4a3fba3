Imports System.Web.Http
Imports System.Web.Http.Description
Imports System.Net
Imports Swagger.Net.Annotations
Imports CalraRen
Imports Newtonsoft.Json
Imports System.Web
Imports System.IO
Imports System.Text
Imports System.Net.Http
Imports System.Threading.Tasks
Imports System.Collections.Generic
Imports System.Net.Http.Headers
Imports IxmeLin.MyAuthorizeAttribute

Namespace Controllers
    ''' <summary>
    ''' Every action in this controller passes through MyAuthorize, except the webhook actions
    ''' marked OverrideAuthorization. OverrideAuthorization clears the authorization filters set on
    ''' the controller, so those actions are not checked by it. Each action starts a stopwatch,
    ''' generates a session GUID, and captures the client IP, HTTP method and path. The back-office
    ''' actions then re-validate the user through UserAuthorization.ValidateUser. Each action builds
    ''' its own Pdv_Deliveries_Rappi instance, so no state is shared between requests. The backend
    ''' returns a JSON string, which is sent back as the response body. Only the HTTP status code is
    ''' derived here.
    ''' </summary>
    <SwaggerResponse(HttpStatusCode.Unauthorized, "Ha sido negada esta solicitud por falta de autorizacion.")>
    <SwaggerResponse(HttpStatusCode.Forbidden, "No tiene permisos para esta solicitud.")>
    <SwaggerResponse(HttpStatusCode.BadRequest, "Error en solicitud.")>
    <SwaggerResponse(HttpStatusCode.InternalServerError, "Error interno de aplicacion.")>
    <MyAuthorize>
    Public Class RappiController
        Inherits System.Web.Http.ApiController

        ' GET rappi/orders
        ''' <summary>
        ''' Obtiene pedidos facturados a Rappi segun estatus.
        ''' </summary>
        ''' <param name="status" example="0">estatus (0 = En Espera, 1 = Aceptados, 2 = En Proceso, 3 = Listos, 4 = En Curso, 5 = Entregados)</param>
        ''' <returns></returns>
        <HttpGet>
        <Route("rappi/orders")>
        <ResponseType(GetType(List(Of order)))>
        Async Function GETRappiOrders(Optional status As String = "0") As Task(Of IHttpActionResult)
            ' The stopwatch runs from here until just before the final log line. The logged time
            ' therefore covers authorization, validation and the backend call. Early returns (auth
            ' failure, 400) stop before the stopwatch is read, so they log no elapsed time.
            Dim _stopWatch As Stopwatch = New Stopwatch()
            _stopWatch.Start()
            If HttpContext.Current IsNot Nothing Then Web.Hosting.HostingEnvironment.MapPath("~/")

            ' A fresh GUID per request ties together the request log line, the elapsed-time log
            ' line and whatever the backend logs under the same session id.
            Dim _sessionid As String = Guid.NewGuid.ToString()
            Dim _ipaddr As String = WebApi_GetIpAddress.GetIpAddress()
            Dim _method = Me.ActionContext.Request.Method.ToString()
            Dim _rawurl = Me.ActionContext.Request.RequestUri.PathAndQuery()
            'AUTHORIZE REQUEST
            Dim _uservalidation As UserValidation = Await UserAuthorization.ValidateUser(Me.User, Me.Request, _sessionid, _ipaddr)
            ' The validation object carries a ready-made HttpResponseMessage for the failure case.
            ' That message is returned as is, before _user is read, so _user is never touched for
            ' a rejected caller.
            If Not _uservalidation.status Then
                Return Me.ResponseMessage(_uservalidation.response)
            End If

            Dim _user As User_Data = _uservalidation.user
            ' The request is logged before status is validated, so rejected values such as "abc"
            ' or "7" still appear in the activity log with the user name.
            WebApi_VarsSubsFunc.WriteActivityLog("SessionID: " & _sessionid & " -- " & _ipaddr & " -- User: " & _user.user & " -- REQUEST GET orders/" & status)

            ' REDIRECCIONA SI LA SOLICITUD ES INVALIDA
            If Not IsNumeric(status) Then
                ' IsNumeric accepts more than plain digits. For example, " 3 " and "2.6" both
                ' pass; CInt then rounds "2.6" to 3 for the range check, while the original string
                ' is what reaches the backend.
                Dim _unresponse As System.Net.Http.HttpResponseMessage = Request.CreateResponse(HttpStatusCode.BadRequest)
                Return Me.ResponseMessage(_unresponse)
            ElseIf CInt(status) < 0 OrElse (CInt(status) > 5 AndAlso CInt(status) <> 86) Then
                ' The only accepted values are 0 through 5 and the single value 86. For example,
                ' "5" passes, "6" gives 400, "86" passes and "-1" gives 400. A numeric string
                ' outside the Int32 range makes CInt throw an OverflowException instead of
                ' producing this 400.
                Dim _unresponse As System.Net.Http.HttpResponseMessage = Request.CreateResponse(HttpStatusCode.BadRequest)
                Return Me.ResponseMessage(_unresponse)
            End If

            Dim _pdvrappi As Pdv_Deliveries_Rappi = New Pdv_Deliveries_Rappi()
            ' The status is forwarded as the original string, not the converted integer. The
            ' backend receives the session id, IP, path, user id, user name and method so it can
            ' log and audit the call itself.
            Dim _objjson As String = Await _pdvrappi.GETRappiOrders(status, _sessionid, _ipaddr, _rawurl, _user.userid, _user.user, _method)

            Dim _port As HttpResponseMessage
            ' The backend signals "nothing found" with an empty string. That becomes 404, but the
            ' empty string is still attached as a JSON body below.
            If _objjson = String.Empty Then
                _port = Request.CreateResponse(HttpStatusCode.NotFound)
            Else
                _port = Request.CreateResponse(HttpStatusCode.OK)
            End If
            ' The backend JSON is passed through verbatim as UTF-8 with an application/json
            ' content type. This controller never re-serializes it.
            _port.Content = New StringContent(_objjson, Encoding.UTF8, "application/json")

            _stopWatch.Stop()
            ' The elapsed milliseconds are left-padded with zeros to eight characters, so 153 ms
            ' is logged as 00000153 ms. Longer values are not truncated.
            WebApi_VarsSubsFunc.WriteActivityLog("IP ADDR: " & _ipaddr & " -- Controller GET orders/" & status & "  Time Elapsed: " & _
                        _stopWatch.ElapsedMilliseconds.ToString().PadLeft(8, "0"c) & " ms", 3)

            Return Me.ResponseMessage(_port)
        End Function


        ' GET rappi/orders/5
        ''' <summary>
        ''' Obtiene pedido en Rappi segun estatus.
        ''' </summary>
        ''' <param name="orderid">Número de pedido en Rappi.</param>
        ''' <param name="status">Estatus.</param>
        ''' <returns></returns>
        <HttpGet>
        <Route("rappi/orders/{orderid}")>
        <ResponseType(GetType(order))>
        Async Function GETRappiOrder(ByVal orderid As String, Optional status As String = "1") As Task(Of IHttpActionResult)
            ' Same request preamble as the list action. The stopwatch, session id and user
            ' validation are repeated per action rather than shared.
            Dim _stopWatch As Stopwatch = New Stopwatch()
            _stopWatch.Start()
            If HttpContext.Current IsNot Nothing Then Web.Hosting.HostingEnvironment.MapPath("~/")

            Dim _sessionid As String = Guid.NewGuid.ToString()
            Dim _ipaddr As String = WebApi_GetIpAddress.GetIpAddress()
            Dim _method = Me.ActionContext.Request.Method.ToString()
            Dim _rawurl = Me.ActionContext.Request.RequestUri.PathAndQuery()
            'AUTHORIZE REQUEST
            Dim _uservalidation As UserValidation = Await UserAuthorization.ValidateUser(Me.User, Me.Request, _sessionid, _ipaddr)
            If Not _uservalidation.status Then
                Return Me.ResponseMessage(_uservalidation.response)
            End If

            Dim _user As User_Data = _uservalidation.user
            ' Only orderid is written to the request log line. The status query value appears only
            ' in the elapsed-time line at the end.
            WebApi_VarsSubsFunc.WriteActivityLog("SessionID: " & _sessionid & " -- " & _ipaddr & " -- User: " & _user.user & " -- REQUEST GET orders/" & orderid)

            ' REDIRECCIONA SI LA SOLICITUD ES INVALIDA
            If Not IsNumeric(orderid) Then
                ' orderid is checked only for being numeric, with no range. For example, "12.5" or
                ' "-3" pass here and are forwarded to the backend unchanged as strings.
                Dim _unresponse As System.Net.Http.HttpResponseMessage = Request.CreateResponse(HttpStatusCode.BadRequest)
                Return Me.ResponseMessage(_unresponse)
            End If
            If Not IsNumeric(status) Then
                Dim _unresponse As System.Net.Http.HttpResponseMessage = Request.CreateResponse(HttpStatusCode.BadRequest)
                Return Me.ResponseMessage(_unresponse)
            ElseIf CInt(status) < 0 OrElse (CInt(status) > 5 AndAlso CInt(status) <> 86) Then
                ' Same 0–5 or 86 rule as the list action. When status is omitted it defaults to
                ' "1", which passes this check.
                Dim _unresponse As System.Net.Http.HttpResponseMessage = Request.CreateResponse(HttpStatusCode.BadRequest)
                Return Me.ResponseMessage(_unresponse)
            End If

            Dim _pdvrappi As Pdv_Deliveries_Rappi = New Pdv_Deliveries_Rappi()
            ' The backend is asked for one order by id and status. An empty return means no match,
            ' and anything else is expected to be an order JSON object.
            Dim _objjson As String = Await _pdvrappi.GETRappiOrder(orderid, status, _sessionid, _ipaddr, _rawurl, _user.userid, _user.user, _method)

            Dim _port As HttpResponseMessage
            If _objjson = String.Empty Then
                ' For an empty backend result no Content is attached, so this 404 carries no body.
                ' The list action differs here: its 404 carries an empty JSON body.
                _port = Request.CreateResponse(HttpStatusCode.NotFound)
            Else
                ' The backend JSON is parsed into order only to decide the status code. The
                ' response body is still the original string, not a re-serialized object.
                Dim _rappiorder = JsonConvert.DeserializeObject(Of order)(_objjson)
                ' A JSON object without orderId, such as {}, yields Nothing here and becomes 404.
                ' That 404 still carries the backend's JSON as its body.
                If IsNothing(_rappiorder.orderId) Then
                    _port = Request.CreateResponse(HttpStatusCode.NotFound)
                Else
                    _port = Request.CreateResponse(HttpStatusCode.OK)
                End If
                _port.Content = New StringContent(_objjson, Encoding.UTF8, "application/json")
            End If

            _stopWatch.Stop()
            WebApi_VarsSubsFunc.WriteActivityLog("IP ADDR: " & _ipaddr & " -- Controller GET orders/" & orderid & "/" & status & "  Time Elapsed: " & _
                        _stopWatch.ElapsedMilliseconds.ToString().PadLeft(8, "0"c) & " ms", 3)

            Return Me.ResponseMessage(_port)

        End Function


        ' PUT rappi/orders/5
        ''' <summary>
        ''' Cambia estatus de pedidos facturados a Rappi.
        ''' </summary>
        ''' <param name="orderid">Número de pedido en Rappi a cambiar estatus.</param>
        ''' <param name="status">Estatus a cambiar, a "4" = "En Curso" e "5" = "Entregados".</param>
        ''' <param name="cookingTime">Tiempo estimado de respuesta del pedido en minutos.</param>
        ''' <param name="reason">Razon del cambio estatus.</param>
        <HttpPut>
        <Route("rappi/orders/{orderid}")>
        <ResponseType(GetType(Rappi_Terminal_Response))>
        <SwaggerResponse(HttpStatusCode.Accepted, "Cambio aceptado.")>
        <SwaggerResponse(HttpStatusCode.NotAcceptable, "No se acepta cambio.")>
        Async Function PUTRappiOrder(orderid As String, status As String, cookingTime As Integer, Optional reason As String = "") As Task(Of IHttpActionResult)
            Dim _stopWatch As Stopwatch = New Stopwatch()
            _stopWatch.Start()
            ' The response object starts as 500/"Error" and is overwritten below according to the
            ' backend result.
            Dim respmsg As New Rappi_Terminal_Response With {.status = "500", .message = "Error"}
            If HttpContext.Current IsNot Nothing Then Web.Hosting.HostingEnvironment.MapPath("~/")

            Dim _sessionid As String = Guid.NewGuid.ToString()
            Dim _ipaddr As String = WebApi_GetIpAddress.GetIpAddress()
            Dim _method = Me.ActionContext.Request.Method.ToString()
            Dim _rawurl = Me.ActionContext.Request.RequestUri.PathAndQuery()
            'AUTHORIZE REQUEST
            Dim _uservalidation As UserValidation = Await UserAuthorization.ValidateUser(Me.User, Me.Request, _sessionid, _ipaddr)
            If Not _uservalidation.status Then
                Return Me.ResponseMessage(_uservalidation.response)
            End If

            Dim _user As User_Data = _uservalidation.user
            ' Both orderid and status are logged before validation, so malformed PUT requests are
            ' still traceable by session id.
            WebApi_VarsSubsFunc.WriteActivityLog("SessionID: " & _sessionid & " -- " & _ipaddr & " -- User: " & _user.user & " -- REQUEST PUT orders/" & orderid & "/" & status)

            ' REDIRECCIONA SI LA SOLICITUD ES INVALIDA
            If Not IsNumeric(orderid) Then
                ' orderid must be numeric but has no range limit. It is forwarded as the raw route
                ' string.
                Dim _unresponse As System.Net.Http.HttpResponseMessage = Request.CreateResponse(HttpStatusCode.BadRequest)
                Return Me.ResponseMessage(_unresponse)
            End If
            If Not IsNumeric(status) Then
                Dim _unresponse As System.Net.Http.HttpResponseMessage = Request.CreateResponse(HttpStatusCode.BadRequest)
                Return Me.ResponseMessage(_unresponse)
            End If
            If Not IsNumeric(cookingTime) Then
                Dim _unresponse As System.Net.Http.HttpResponseMessage = Request.CreateResponse(HttpStatusCode.BadRequest)
                Return Me.ResponseMessage(_unresponse)
            End If
            If CInt(status) < 0 OrElse (CInt(status) > 5 AndAlso CInt(status) <> 86) Then
                ' The requested status must be 0 through 5 or 86. For example, "4" passes and "9"
                ' gives 400. The range check runs only after the IsNumeric checks, so CInt is only
                ' applied to strings IsNumeric accepted.
                Dim _unresponse As System.Net.Http.HttpResponseMessage = Request.CreateResponse(HttpStatusCode.BadRequest)
                Return Me.ResponseMessage(_unresponse)
            End If

            Dim _pdvrappi As Pdv_Deliveries_Rappi = New Pdv_Deliveries_Rappi()

            ' cookingTime is forwarded as an Integer and reason as a string. reason is "" when
            ' omitted. The backend decides whether the change is accepted.
            Dim _objjson As String = Await _pdvrappi.PUTRappiOrder(orderid, status, cookingTime, reason, _sessionid, _ipaddr, _rawurl, _user.userid, _user.user, _method)

            Dim _port As HttpResponseMessage
            If _objjson = String.Empty Then
                ' An empty backend result is treated as a refused change: the request gets 406,
                ' not 404.
                _port = Request.CreateResponse(HttpStatusCode.NotAcceptable)
                respmsg.status = "406"
                respmsg.message = "NotAcceptable"
            Else
                ' The backend reply is expected to be a Rappi_Terminal_Response JSON object. Its
                ' status is compared as the string "202", not as a number.
                Dim _rappistatus As Rappi_Terminal_Response = JsonConvert.DeserializeObject(Of Rappi_Terminal_Response)(_objjson)

                If _rappistatus.status = "202" Then
                    respmsg.status = "202"
                    respmsg.message = _rappistatus.message
                    ' Only a backend status of exactly "202" yields HTTP 202. For example, a
                    ' backend "200" falls into the 406 branch.
                    _port = Request.CreateResponse(HttpStatusCode.Accepted)
                    ' On acceptance the Location header points back at the same order URI,
                    ' including the query string, so the caller can GET the order to see the new
                    ' state.
                    _port.Headers.Location = New Uri(Me.Request.RequestUri.ToString())
                Else
                    _port = Request.CreateResponse(HttpStatusCode.NotAcceptable)
                    respmsg.status = "406"
                    respmsg.message = _rappistatus.message
                End If

            End If
            ' In every branch the body is the raw backend JSON. For the empty-result 406 this
            ' means an empty body with a JSON content type.
            _port.Content = New StringContent(_objjson, Encoding.UTF8, "application/json")

            _stopWatch.Stop()
            WebApi_VarsSubsFunc.WriteActivityLog("IP ADDR: " & _ipaddr & " -- Controller PUT orders/" & orderid & "/" & status & "  Time Elapsed: " & _
                        _stopWatch.ElapsedMilliseconds.ToString().PadLeft(8, "0"c) & " ms", 3)

            Return Me.ResponseMessage(_port)

        End Function

        ' GET rappi/stores
        ''' <summary>
        ''' Obtiene lista de tiendas factureando para Rappi.
        ''' </summary>
        ''' <returns></returns>
        <HttpGet>
        <Route("rappi/stores")>
        Async Function GETRappiStores() As Task(Of IHttpActionResult)
            Dim _stopWatch As Stopwatch = New Stopwatch()
            _stopWatch.Start()
            If HttpContext.Current IsNot Nothing Then Web.Hosting.HostingEnvironment.MapPath("~/")

            Dim _sessionid As String = Guid.NewGuid.ToString()
            Dim _ipaddr As String = WebApi_GetIpAddress.GetIpAddress()
            Dim _method = Me.ActionContext.Request.Method.ToString()
            Dim _rawurl = Me.ActionContext.Request.RequestUri.PathAndQuery()
            'AUTHORIZE REQUEST
            Dim _uservalidation As UserValidation = Await UserAuthorization.ValidateUser(Me.User, Me.Request, _sessionid, _ipaddr)
            If Not _uservalidation.status Then
                Return Me.ResponseMessage(_uservalidation.response)
            End If

            Dim _user As User_Data = _uservalidation.user
            WebApi_VarsSubsFunc.WriteActivityLog("SessionID: " & _sessionid & " -- " & _ipaddr & " -- User: " & _user.user & " -- REQUEST GET stores/")

            Dim _pdvrappi As Pdv_Deliveries_Rappi = New Pdv_Deliveries_Rappi()
            ' The store list takes no filter. Only the request context and user identity are
            ' passed so the backend can log the call.
            Dim _objjson As String = Await _pdvrappi.GETRappiStores(_sessionid, _ipaddr, _rawurl, _user.userid, _user.user, _method)

            Dim _port As HttpResponseMessage
            ' As with the order list, an empty backend string becomes 404 but still gets an empty
            ' JSON body attached below.
            If _objjson = String.Empty Then
                _port = Request.CreateResponse(HttpStatusCode.NotFound)
            Else
                _port = Request.CreateResponse(HttpStatusCode.OK)
            End If
            _port.Content = New StringContent(_objjson, Encoding.UTF8, "application/json")

            _stopWatch.Stop()
            WebApi_VarsSubsFunc.WriteActivityLog("IP ADDR: " & _ipaddr & " -- Controller GET stores/  Time Elapsed: " & _
                        _stopWatch.ElapsedMilliseconds.ToString().PadLeft(8, "0"c) & " ms", 3)

            Return Me.ResponseMessage(_port)
        End Function

        ' POST: rappi/webhook/new-order
        ''' <summary>
        ''' Valida y recibe nuevo pedido de Rappi.
        ''' </summary>
        ''' <param name="value"></param>
        ''' <returns></returns>
        <HttpPost>
        <Route("rappi/webhook/new-order")>
        <ResponseType(GetType(Rappi_NEW_ORDER_Webhook_Response))>
        <OverrideAuthorization>
        Async Function PostRappiOrder(<FromBody()> value As RappiOrder) As Task(Of IHttpActionResult)
            ' This is a webhook action. OverrideAuthorization removes the controller's MyAuthorize
            ' filter, and the action never calls ValidateUser. The only gate in this method is the
            ' presence of the Rappi-Signature header.
            Dim _stopWatch As Stopwatch = New Stopwatch()
            _stopWatch.Start()
            If HttpContext.Current IsNot Nothing Then Web.Hosting.HostingEnvironment.MapPath("~/")

            Dim _sessionid As String = Guid.NewGuid.ToString()
            Dim _ipaddr As String = WebApi_GetIpAddress.GetIpAddress()
            Dim _method = Me.ActionContext.Request.Method.ToString()
            Dim _rawurl = Me.ActionContext.Request.RequestUri.PathAndQuery()

            ' The header collection is kept so the Rappi-Signature lookup below reads the same
            ' request headers that are dumped to the log.
            Dim _rpheaders = Me.Request.Headers
            Dim _rpsignature As String = String.Empty
            Dim _rpheaderslog As String = String.Empty
            Dim _signaturecheck As Boolean = False

            ' ReadAsStringAsync gives an initial body string, which is replaced just below by the
            ' bytes read straight from the OWIN request stream.
            Dim _bodystring As String = Await Me.Request.Content.ReadAsStringAsync()
            Using _reqstream As System.IO.MemoryStream = New System.IO.MemoryStream()
                Dim _controlctx As Microsoft.Owin.IOwinContext = Me.Request.GetOwinContext()
                ' The OWIN body stream is rewound to the start before copying. Model binding of
                ' value may already have read it to the end, and without the seek the copy could
                ' produce an empty string.
                _controlctx.Request.Body.Seek(0, System.IO.SeekOrigin.Begin)
                _controlctx.Request.Body.CopyTo(_reqstream)
                ' The raw bytes are decoded as UTF-8, and this text is what goes to the backend
                ' with the signature. The body is passed as received rather than rebuilt from the
                ' bound RappiOrder.
                _bodystring = Encoding.UTF8.GetString(_reqstream.ToArray)
            End Using

            'CAPTURA HEADERS
            Dim _arrheader
            Try
                ' HttpRequestHeaders.ToString() renders one "Name: value" line per header.
                ' Splitting on CRLF with empty entries removed and re-appending CRLF yields a
                ' clean block for the log. A failure here is only logged and does not stop the
                ' request.
                _arrheader = Me.Request.Headers.ToString().Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
                For Each _titemr As Object In _arrheader
                    _rpheaderslog &= _titemr & vbCrLf
                Next
            Catch _ex As Exception
                WebApi_VarsSubsFunc.WriteActivityLog("Error rpheaders." & _ex.Message, 2)
            End Try

            Try
                ' Contains only tests presence. When the header is repeated, only the first value
                ' is kept. Any exception while reading it returns 500 immediately, before the
                ' request is logged to the Rappi log.
                If _rpheaders.Contains("Rappi-Signature") Then
                    _rpsignature = _rpheaders.GetValues("Rappi-Signature").FirstOrDefault().ToString()
                    _signaturecheck = True
                End If
            Catch _ex As Exception
                WebApi_VarsSubsFunc.WriteActivityLog("Error en lectura de SignatureHeader " & _ex.Message, 2)
                Dim _unresponse As System.Net.Http.HttpResponseMessage = Request.CreateResponse(HttpStatusCode.InternalServerError)
                Return Me.ResponseMessage(_unresponse)
            End Try


            ' Body and headers go to the Rappi log before the signature presence check. Requests
            ' rejected for a missing header are therefore still recorded in full there.
            WebApi_VarsSubsFunc.WriteRappiLog("SessionID: " & _sessionid & " -- " & _ipaddr & " - Request POST webhook/new-order " & vbCrLf & "Request Body Content:" & vbCrLf & _bodystring & vbCrLf & "Request Headers:" & vbCrLf & _rpheaderslog)
            ' The null-conditional chain tolerates a missing body or order_detail.
            ' Convert.ToString of Nothing gives an empty string, so the log line then simply ends
            ' without an id.
            WebApi_VarsSubsFunc.WriteActivityLog("SessionID: " & _sessionid & " -- " & _ipaddr & " -- User: rappi_webhook -- REQUEST POST webhook/new-order/" & Convert.ToString(value?.order_detail?.order_id) & " .")

            'VALIDA QUE HAY SIGNATURE EN HEADER
            If Not _signaturecheck Then
                WebApi_VarsSubsFunc.WriteActivityLog("Error SignatureHeader ", 2)
                ' A missing Rappi-Signature header is answered with 500, not 401 or 400. The same
                ' response is used for a header read error above.
                Dim _unresponse As System.Net.Http.HttpResponseMessage = Request.CreateResponse(HttpStatusCode.InternalServerError)
                Return Me.ResponseMessage(_unresponse)
            End If

            Dim _pdvrappi As Pdv_Deliveries_Rappi = New Pdv_Deliveries_Rappi()
            ' The webhook has no authenticated user, so the fixed user id "0" and user name
            ' "rappi" are passed in their place. The backend receives the raw body and the
            ' signature value together.
            Dim _objjson As String = Await _pdvrappi.POSTWebhookNewOrder(_bodystring, _rpsignature, _sessionid, _ipaddr, _rawurl, "0", "rappi", _method)
            ' The backend reply must be a JSON object with a status field. Its status decides the
            ' HTTP code, and the original string is still what is returned.
            Dim _rappiorder = JsonConvert.DeserializeObject(Of Rappi_NEW_ORDER_Webhook_Response)(_objjson)

            Dim _port As HttpResponseMessage
            ' Only the exact string "OK" maps to 200. For example, "ok" or "ERROR" both give 404
            ' with the backend JSON as the body.
            If _rappiorder.status = "OK" Then
                _port = Request.CreateResponse(HttpStatusCode.OK)
            Else
                _port = Request.CreateResponse(HttpStatusCode.NotFound)
            End If

            _port.Content = New StringContent(_objjson, Encoding.UTF8, "application/json")

            _stopWatch.Stop()
            ' The order id is read again from the bound model for the timing line, with the same
            ' empty-string fallback when the body or detail is missing.
            WebApi_VarsSubsFunc.WriteActivityLog("IP ADDR: " & _ipaddr & " -- Controller POST webhook/new-order/" & Convert.ToString(value?.order_detail?.order_id) & "  Time Elapsed: " & _
                        _stopWatch.ElapsedMilliseconds.ToString().PadLeft(8, "0"c) & " ms", 3)
            Return Me.ResponseMessage(_port)
        End Function

        ' POST: rappi/webhook/order-event-cancel
        ''' <summary>
        ''' Valida y recibe webhooks de cancelacion.
        ''' </summary>
        ''' <returns></returns>
        <HttpPost>
        <Route("rappi/webhook/order-event-cancel")>
        <ResponseType(GetType(Rappi_NEW_ORDER_Webhook_Response))>
        <OverrideAuthorization>
        Async Function PostRappiOrderEventCancel() As Task(Of IHttpActionResult)
            ' This cancel webhook follows the same header capture and signature-presence gate as
            ' new-order. Nothing is forwarded to Pdv_Deliveries_Rappi; the reply is built locally.
            Dim _stopWatch As Stopwatch = New Stopwatch()
            _stopWatch.Start()
            If HttpContext.Current IsNot Nothing Then Web.Hosting.HostingEnvironment.MapPath("~/")

            Dim _sessionid As String = Guid.NewGuid.ToString()
            Dim _ipaddr As String = WebApi_GetIpAddress.GetIpAddress()
            Dim _method = Me.ActionContext.Request.Method.ToString()
            Dim _rawurl = Me.ActionContext.Request.RequestUri.PathAndQuery()

            Dim _rpheaders = Me.Request.Headers
            Dim _rpsignature As String = String.Empty
            Dim _rpheaderslog As String = String.Empty
            Dim _signaturecheck As Boolean = False

            Dim _bodystring As String = Await Me.Request.Content.ReadAsStringAsync()
            Dim _objjson As String = String.Empty

            'CAPTURA HEADERS
            Dim _arrheader
            Try
                ' Header dump built the same way as in the new-order action. Unlike there, it is
                ' not written anywhere afterwards in this method.
                _arrheader = Me.Request.Headers.ToString().Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
                For Each _titemr As Object In _arrheader
                    _rpheaderslog &= _titemr & vbCrLf
                Next
            Catch _ex As Exception
                WebApi_VarsSubsFunc.WriteActivityLog("Error rpheaders." & _ex.Message, 2)
            End Try

            Try
                ' Only presence of Rappi-Signature is required to reach the success reply. A read
                ' failure returns 500 before the request log line is written.
                If _rpheaders.Contains("Rappi-Signature") Then
                    _rpsignature = _rpheaders.GetValues("Rappi-Signature").FirstOrDefault().ToString()
                    _signaturecheck = True
                End If
            Catch _ex As Exception
                WebApi_VarsSubsFunc.WriteActivityLog("Error en lectura de SignatureHeader " & _ex.Message, 2)
                Dim _unresponse As System.Net.Http.HttpResponseMessage = Request.CreateResponse(HttpStatusCode.InternalServerError)
                Return Me.ResponseMessage(_unresponse)
            End Try

            ' The activity log line has no order id here because the body is not parsed in this
            ' action.
            WebApi_VarsSubsFunc.WriteActivityLog("SessionID: " & _sessionid & " -- " & _ipaddr & " -- User: rappi_webhook -- REQUEST POST webhook/order-event-cancel/ .")

            'VALIDA QUE HAY SIGNATURE EN HEADER
            If Not _signaturecheck Then
                WebApi_VarsSubsFunc.WriteActivityLog("Error SignatureHeader ", 2)
                ' A request without the signature header gets 500 and never reaches the fixed OK
                ' reply below.
                Dim _unresponse As System.Net.Http.HttpResponseMessage = Request.CreateResponse(HttpStatusCode.InternalServerError)
                Return Me.ResponseMessage(_unresponse)
            End If

            ' The acknowledgement is always status "OK" with description "Ok", regardless of the
            ' body content. Indented formatting makes the JSON body span several lines.
            Dim _rappiorder As New Rappi_NEW_ORDER_Webhook_Response With {.status = "OK", .description = "Ok"}
            _objjson = JsonConvert.SerializeObject(_rappiorder, Formatting.Indented).ToString()

            ' Once the header check passes this action always answers 200. No backend status can
            ' change the outcome.
            Dim _port As HttpResponseMessage = Request.CreateResponse(HttpStatusCode.OK)
            _port.Content = New StringContent(_objjson, Encoding.UTF8, "application/json")

            _stopWatch.Stop()
            WebApi_VarsSubsFunc.WriteActivityLog("IP ADDR: " & _ipaddr & " -- Controller POST webhook/order-event-cancel/  Time Elapsed: " & _
                        _stopWatch.ElapsedMilliseconds.ToString().PadLeft(8, "0"c) & " ms", 3)
            Return Me.ResponseMessage(_port)
        End Function

        ' POST: rappi/webhook/order-other-event
        ''' <summary>
        ''' Valida y recibe webhooks de eventos approve-refund, failed-cancel, failed-refund.
        ''' </summary>
        ''' <returns></returns>
        <HttpPost>
        <Route("rappi/webhook/order-other-event")>
        <ResponseType(GetType(Rappi_NEW_ORDER_Webhook_Response))>
        <OverrideAuthorization>
        Async Function PostRappiOrderOtherEvent() As Task(Of IHttpActionResult)
            ' This action handles approve-refund, failed-cancel and failed-refund events through
            ' one route. Its flow is identical to the cancel webhook: header capture,
            ' signature-presence gate, then a fixed local acknowledgement.
            Dim _stopWatch As Stopwatch = New Stopwatch()
            _stopWatch.Start()
            If HttpContext.Current IsNot Nothing Then Web.Hosting.HostingEnvironment.MapPath("~/")

            Dim _sessionid As String = Guid.NewGuid.ToString()
            Dim _ipaddr As String = WebApi_GetIpAddress.GetIpAddress()
            Dim _method = Me.ActionContext.Request.Method.ToString()
            Dim _rawurl = Me.ActionContext.Request.RequestUri.PathAndQuery()

            Dim _rpheaders = Me.Request.Headers
            Dim _rpsignature As String = String.Empty
            Dim _rpheaderslog As String = String.Empty
            Dim _signaturecheck As Boolean = False

            Dim _bodystring As String = Await Me.Request.Content.ReadAsStringAsync()
            Dim _objjson As String = String.Empty

            'CAPTURA HEADERS
            Dim _arrheader
            Try
                _arrheader = Me.Request.Headers.ToString().Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
                For Each _titemr As Object In _arrheader
                    _rpheaderslog &= _titemr & vbCrLf
                Next
            Catch _ex As Exception
                WebApi_VarsSubsFunc.WriteActivityLog("Error rpheaders." & _ex.Message, 2)
            End Try

            Try
                ' As in the other webhooks, only the first Rappi-Signature value is kept. An
                ' exception while reading it produces 500.
                If _rpheaders.Contains("Rappi-Signature") Then
                    _rpsignature = _rpheaders.GetValues("Rappi-Signature").FirstOrDefault().ToString()
                    _signaturecheck = True
                End If
            Catch _ex As Exception
                WebApi_VarsSubsFunc.WriteActivityLog("Error en lectura de SignatureHeader " & _ex.Message, 2)
                Dim _unresponse As System.Net.Http.HttpResponseMessage = Request.CreateResponse(HttpStatusCode.InternalServerError)
                Return Me.ResponseMessage(_unresponse)
            End Try

            ' The event type is not read from the body, so the log line records only the route,
            ' not which of the events arrived.
            WebApi_VarsSubsFunc.WriteActivityLog("SessionID: " & _sessionid & " -- " & _ipaddr & " -- User: rappi_webhook -- REQUEST POST webhook/order-other-event/ .")

            'VALIDA QUE HAY SIGNATURE EN HEADER
            If Not _signaturecheck Then
                WebApi_VarsSubsFunc.WriteActivityLog("Error SignatureHeader ", 2)
                Dim _unresponse As System.Net.Http.HttpResponseMessage = Request.CreateResponse(HttpStatusCode.InternalServerError)
                Return Me.ResponseMessage(_unresponse)
            End If

            ' The same fixed "OK"/"Ok" acknowledgement as the cancel webhook. Once past the header
            ' check, any payload is acknowledged with 200.
            Dim _rappiorder As New Rappi_NEW_ORDER_Webhook_Response With {.status = "OK", .description = "Ok"}
            _objjson = JsonConvert.SerializeObject(_rappiorder, Formatting.Indented).ToString()

            Dim _port As HttpResponseMessage = Request.CreateResponse(HttpStatusCode.OK)
            _port.Content = New StringContent(_objjson, Encoding.UTF8, "application/json")

            _stopWatch.Stop()
            WebApi_VarsSubsFunc.WriteActivityLog("IP ADDR: " & _ipaddr & " -- Controller POST webhook/order-other-event/  Time Elapsed: " & _
                        _stopWatch.ElapsedMilliseconds.ToString().PadLeft(8, "0"c) & " ms", 3)
            Return Me.ResponseMessage(_port)
        End Function

        ' POST: rappi/webhook/menu-approved
        ''' <summary>
        ''' Valida y recibe webhooks de eventos menu-approved.
        ''' </summary>
        ''' <returns></returns>
        <HttpPost>
        <Route("rappi/webhook/menu-approved")>
        <ResponseType(GetType(Rappi_NEW_ORDER_Webhook_Response))>
        <OverrideAuthorization>
        Async Function PostRappiMenuApprovedEvent() As Task(Of IHttpActionResult)
            ' The menu-approved webhook follows the same pattern: no user validation and no
            ' backend call, only a presence check on Rappi-Signature followed by a fixed OK reply.
            Dim _stopWatch As Stopwatch = New Stopwatch()
            _stopWatch.Start()
            If HttpContext.Current IsNot Nothing Then Web.Hosting.HostingEnvironment.MapPath("~/")

            Dim _sessionid As String = Guid.NewGuid.ToString()
            Dim _ipaddr As String = WebApi_GetIpAddress.GetIpAddress()
            Dim _method = Me.ActionContext.Request.Method.ToString()
            Dim _rawurl = Me.ActionContext.Request.RequestUri.PathAndQuery()

            Dim _rpheaders = Me.Request.Headers
            Dim _rpsignature As String = String.Empty
            Dim _rpheaderslog As String = String.Empty
            Dim _signaturecheck As Boolean = False

            Dim _bodystring As String = Await Me.Request.Content.ReadAsStringAsync()
            Dim _objjson As String = String.Empty

            'CAPTURA HEADERS
            Dim _arrheader
            Try
                _arrheader = Me.Request.Headers.ToString().Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
                For Each _titemr As Object In _arrheader
                    _rpheaderslog &= _titemr & vbCrLf
                Next
            Catch _ex As Exception
                WebApi_VarsSubsFunc.WriteActivityLog("Error rpheaders." & _ex.Message, 2)
            End Try

            Try
                ' A missing header leaves _signaturecheck False and leads to the 500 below. A
                ' header that is present but empty still counts as present.
                If _rpheaders.Contains("Rappi-Signature") Then
                    _rpsignature = _rpheaders.GetValues("Rappi-Signature").FirstOrDefault().ToString()
                    _signaturecheck = True
                End If
            Catch _ex As Exception
                WebApi_VarsSubsFunc.WriteActivityLog("Error en lectura de SignatureHeader " & _ex.Message, 2)
                Dim _unresponse As System.Net.Http.HttpResponseMessage = Request.CreateResponse(HttpStatusCode.InternalServerError)
                Return Me.ResponseMessage(_unresponse)
            End Try

            WebApi_VarsSubsFunc.WriteActivityLog("SessionID: " & _sessionid & " -- " & _ipaddr & " -- User: rappi_webhook -- REQUEST POST webhook/menu-approved/ .")

            'VALIDA QUE HAY SIGNATURE EN HEADER
            If Not _signaturecheck Then
                WebApi_VarsSubsFunc.WriteActivityLog("Error SignatureHeader ", 2)
                Dim _unresponse As System.Net.Http.HttpResponseMessage = Request.CreateResponse(HttpStatusCode.InternalServerError)
                Return Me.ResponseMessage(_unresponse)
            End If

            ' Acknowledged with the fixed "OK"/"Ok" payload, serialized with indentation.
            Dim _rappiorder As New Rappi_NEW_ORDER_Webhook_Response With {.status = "OK", .description = "Ok"}
            _objjson = JsonConvert.SerializeObject(_rappiorder, Formatting.Indented).ToString()

            Dim _port As HttpResponseMessage = Request.CreateResponse(HttpStatusCode.OK)
            _port.Content = New StringContent(_objjson, Encoding.UTF8, "application/json")

            _stopWatch.Stop()
            WebApi_VarsSubsFunc.WriteActivityLog("IP ADDR: " & _ipaddr & " -- Controller POST webhook/menu-approved/  Time Elapsed: " & _
                        _stopWatch.ElapsedMilliseconds.ToString().PadLeft(8, "0"c) & " ms", 3)
            Return Me.ResponseMessage(_port)
        End Function

        ' POST: rappi/webhook/menu-rejected
        ''' <summary>
        ''' Valida y recibe webhooks de eventos menu-rejected.
        ''' </summary>
        ''' <returns></returns>
        <HttpPost>
        <Route("rappi/webhook/menu-rejected")>
        <ResponseType(GetType(Rappi_NEW_ORDER_Webhook_Response))>
        <OverrideAuthorization>
        Async Function PostRappiMenuRejectedEvent() As Task(Of IHttpActionResult)
            ' The menu-rejected webhook is handled exactly like menu-approved. The two differ only
            ' in route and log text.
            Dim _stopWatch As Stopwatch = New Stopwatch()
            _stopWatch.Start()
            If HttpContext.Current IsNot Nothing Then Web.Hosting.HostingEnvironment.MapPath("~/")

            Dim _sessionid As String = Guid.NewGuid.ToString()
            Dim _ipaddr As String = WebApi_GetIpAddress.GetIpAddress()
            Dim _method = Me.ActionContext.Request.Method.ToString()
            Dim _rawurl = Me.ActionContext.Request.RequestUri.PathAndQuery()

            Dim _rpheaders = Me.Request.Headers
            Dim _rpsignature As String = String.Empty
            Dim _rpheaderslog As String = String.Empty
            Dim _signaturecheck As Boolean = False

            Dim _bodystring As String = Await Me.Request.Content.ReadAsStringAsync()
            Dim _objjson As String = String.Empty

            'CAPTURA HEADERS
            Dim _arrheader
            Try
                _arrheader = Me.Request.Headers.ToString().Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
                For Each _titemr As Object In _arrheader
                    _rpheaderslog &= _titemr & vbCrLf
                Next
            Catch _ex As Exception
                WebApi_VarsSubsFunc.WriteActivityLog("Error rpheaders." & _ex.Message, 2)
            End Try

            Try
                ' The signature header is checked the same way as in the other webhook actions.
                If _rpheaders.Contains("Rappi-Signature") Then
                    _rpsignature = _rpheaders.GetValues("Rappi-Signature").FirstOrDefault().ToString()
                    _signaturecheck = True
                End If
            Catch _ex As Exception
                WebApi_VarsSubsFunc.WriteActivityLog("Error en lectura de SignatureHeader " & _ex.Message, 2)
                Dim _unresponse As System.Net.Http.HttpResponseMessage = Request.CreateResponse(HttpStatusCode.InternalServerError)
                Return Me.ResponseMessage(_unresponse)
            End Try


            WebApi_VarsSubsFunc.WriteActivityLog("SessionID: " & _sessionid & " -- " & _ipaddr & " -- User: rappi_webhook -- REQUEST POST webhook/menu-rejected/ .")

            'VALIDA QUE HAY SIGNATURE EN HEADER
            If Not _signaturecheck Then
                WebApi_VarsSubsFunc.WriteActivityLog("Error SignatureHeader ", 2)
                Dim _unresponse As System.Net.Http.HttpResponseMessage = Request.CreateResponse(HttpStatusCode.InternalServerError)
                Return Me.ResponseMessage(_unresponse)
            End If

            ' The same fixed acknowledgement as menu-approved, so a rejection event gets an
            ' identical 200 reply.
            Dim _rappiorder As New Rappi_NEW_ORDER_Webhook_Response With {.status = "OK", .description = "Ok"}
            _objjson = JsonConvert.SerializeObject(_rappiorder, Formatting.Indented).ToString()

            Dim _port As HttpResponseMessage = Request.CreateResponse(HttpStatusCode.OK)
            _port.Content = New StringContent(_objjson, Encoding.UTF8, "application/json")

            _stopWatch.Stop()
            WebApi_VarsSubsFunc.WriteActivityLog("IP ADDR: " & _ipaddr & " -- Controller POST webhook/menu-rejected/  Time Elapsed: " & _
                        _stopWatch.ElapsedMilliseconds.ToString().PadLeft(8, "0"c) & " ms", 3)
            Return Me.ResponseMessage(_port)
        End Function

        ' POST: rappi/webhook/ping
        ''' <summary>
        ''' Valida y recibe webhooks de eventos ping.
        ''' </summary>
        ''' <returns></returns>
        <HttpPost>
        <Route("rappi/webhook/ping")>
        <ResponseType(GetType(Rappi_NEW_ORDER_Webhook_Response))>
        <OverrideAuthorization>
        Async Function PostRappiPingEvent() As Task(Of IHttpActionResult)
            ' The ping webhook goes through the same signature-presence gate. It is answered
            ' locally with a description different from the other acknowledgements.
            Dim _stopWatch As Stopwatch = New Stopwatch()
            _stopWatch.Start()
            If HttpContext.Current IsNot Nothing Then Web.Hosting.HostingEnvironment.MapPath("~/")

            Dim _sessionid As String = Guid.NewGuid.ToString()
            Dim _ipaddr As String = WebApi_GetIpAddress.GetIpAddress()
            Dim _method = Me.ActionContext.Request.Method.ToString()
            Dim _rawurl = Me.ActionContext.Request.RequestUri.PathAndQuery()

            Dim _rpheaders = Me.Request.Headers
            Dim _rpsignature As String = String.Empty
            Dim _rpheaderslog As String = String.Empty
            Dim _signaturecheck As Boolean = False

            Dim _bodystring As String = Await Me.Request.Content.ReadAsStringAsync()
            Dim _objjson As String = String.Empty

            'CAPTURA HEADERS
            Dim _arrheader
            Try
                _arrheader = Me.Request.Headers.ToString().Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
                For Each _titemr As Object In _arrheader
                    _rpheaderslog &= _titemr & vbCrLf
                Next
            Catch _ex As Exception
                WebApi_VarsSubsFunc.WriteActivityLog("Error rpheaders." & _ex.Message, 2)
            End Try

            Try
                ' Presence of Rappi-Signature is the only condition for the 200 reply below.
                If _rpheaders.Contains("Rappi-Signature") Then
                    _rpsignature = _rpheaders.GetValues("Rappi-Signature").FirstOrDefault().ToString()
                    _signaturecheck = True
                End If
            Catch _ex As Exception
                WebApi_VarsSubsFunc.WriteActivityLog("Error en lectura de SignatureHeader " & _ex.Message, 2)
                Dim _unresponse As System.Net.Http.HttpResponseMessage = Request.CreateResponse(HttpStatusCode.InternalServerError)
                Return Me.ResponseMessage(_unresponse)
            End Try


            WebApi_VarsSubsFunc.WriteActivityLog("SessionID: " & _sessionid & " -- " & _ipaddr & " -- User: rappi_webhook -- REQUEST POST webhook/ping/ .")

            'VALIDA QUE HAY SIGNATURE EN HEADER
            If Not _signaturecheck Then
                WebApi_VarsSubsFunc.WriteActivityLog("Error SignatureHeader ", 2)
                Dim _unresponse As System.Net.Http.HttpResponseMessage = Request.CreateResponse(HttpStatusCode.InternalServerError)
                Return Me.ResponseMessage(_unresponse)
            End If

            ' The ping reply uses the description "Tienda Prendida" instead of "Ok". The status
            ' field is still "OK".
            Dim _rappiorder As New Rappi_NEW_ORDER_Webhook_Response With {.status = "OK", .description = "Tienda Prendida"}
            _objjson = JsonConvert.SerializeObject(_rappiorder, Formatting.Indented).ToString()

            Dim _port As HttpResponseMessage = Request.CreateResponse(HttpStatusCode.OK)
            _port.Content = New StringContent(_objjson, Encoding.UTF8, "application/json")

            _stopWatch.Stop()
            WebApi_VarsSubsFunc.WriteActivityLog("IP ADDR: " & _ipaddr & " -- Controller POST webhook/ping/  Time Elapsed: " & _
                        _stopWatch.ElapsedMilliseconds.ToString().PadLeft(8, "0"c) & " ms", 3)
            Return Me.ResponseMessage(_port)
        End Function

        ' POST: rappi/webhook/store-connectivity
        ''' <summary>
        ''' Valida y recibe webhooks de eventos de estado de la tienda.
        ''' </summary>
        ''' <returns></returns>
        <HttpPost>
        <Route("rappi/webhook/store-connectivity")>
        <ResponseType(GetType(Rappi_NEW_ORDER_Webhook_Response))>
        <OverrideAuthorization>
        Async Function PostRappiStoreConnectivityEvent() As Task(Of IHttpActionResult)
            ' The store-connectivity webhook shares the ping reply text. It is gated only by the
            ' presence of the signature header and never calls the backend.
            Dim _stopWatch As Stopwatch = New Stopwatch()
            _stopWatch.Start()
            If HttpContext.Current IsNot Nothing Then Web.Hosting.HostingEnvironment.MapPath("~/")

            Dim _sessionid As String = Guid.NewGuid.ToString()
            Dim _ipaddr As String = WebApi_GetIpAddress.GetIpAddress()
            Dim _method = Me.ActionContext.Request.Method.ToString()
            Dim _rawurl = Me.ActionContext.Request.RequestUri.PathAndQuery()

            Dim _rpheaders = Me.Request.Headers
            Dim _rpsignature As String = String.Empty
            Dim _rpheaderslog As String = String.Empty
            Dim _signaturecheck As Boolean = False

            Dim _bodystring As String = Await Me.Request.Content.ReadAsStringAsync()
            Dim _objjson As String = String.Empty

            'CAPTURA HEADERS
            Dim _arrheader
            Try
                _arrheader = Me.Request.Headers.ToString().Split(New String() {vbCrLf}, StringSplitOptions.RemoveEmptyEntries)
                For Each _titemr As Object In _arrheader
                    _rpheaderslog &= _titemr & vbCrLf
                Next
            Catch _ex As Exception
                WebApi_VarsSubsFunc.WriteActivityLog("Error rpheaders." & _ex.Message, 2)
            End Try

            Try
                ' The signature header is read the same way as in the other webhook actions. A
                ' read failure returns 500 before logging.
                If _rpheaders.Contains("Rappi-Signature") Then
                    _rpsignature = _rpheaders.GetValues("Rappi-Signature").FirstOrDefault().ToString()
                    _signaturecheck = True
                End If
            Catch _ex As Exception
                WebApi_VarsSubsFunc.WriteActivityLog("Error en lectura de SignatureHeader " & _ex.Message, 2)
                Dim _unresponse As System.Net.Http.HttpResponseMessage = Request.CreateResponse(HttpStatusCode.InternalServerError)
                Return Me.ResponseMessage(_unresponse)
            End Try


            WebApi_VarsSubsFunc.WriteActivityLog("SessionID: " & _sessionid & " -- " & _ipaddr & " -- User: rappi_webhook -- REQUEST POST webhook/store-connectivity/ .")

            'VALIDA QUE HAY SIGNATURE EN HEADER
            If Not _signaturecheck Then
                WebApi_VarsSubsFunc.WriteActivityLog("Error SignatureHeader ", 2)
                Dim _unresponse As System.Net.Http.HttpResponseMessage = Request.CreateResponse(HttpStatusCode.InternalServerError)
                Return Me.ResponseMessage(_unresponse)
            End If

            ' The same "OK"/"Tienda Prendida" reply as ping, whatever connectivity state the
            ' payload carries.
            Dim _rappiorder As New Rappi_NEW_ORDER_Webhook_Response With {.status = "OK", .description = "Tienda Prendida"}
            _objjson = JsonConvert.SerializeObject(_rappiorder, Formatting.Indented).ToString()

            Dim _port As HttpResponseMessage = Request.CreateResponse(HttpStatusCode.OK)
            _port.Content = New StringContent(_objjson, Encoding.UTF8, "application/json")

            _stopWatch.Stop()
            WebApi_VarsSubsFunc.WriteActivityLog("IP ADDR: " & _ipaddr & " -- Controller POST webhook/store-connectivity/  Time Elapsed: " & _
                        _stopWatch.ElapsedMilliseconds.ToString().PadLeft(8, "0"c) & " ms", 3)
            Return Me.ResponseMessage(_port)
        End Function

        ' POST rappi/terminal/6000
        ''' <summary>
        ''' Actualizacion estatus de tienda Rappi.
        ''' </summary>
        ''' <param name="terminal">Codigo de la terminal.</param>
        ''' <returns></returns>
        <HttpPost>
        <Route("rappi/terminal/{terminal}")>
        <ResponseType(GetType(Rappi_Terminal_Response))>
        Async Function PostRappiTerminal(ByVal terminal As String, <FromBody()> ByVal value As Rappi_Terminal_Post) As Task(Of IHttpActionResult)
            ' Back-office action under MyAuthorize that updates a terminal's state through the
            ' backend. Unlike the webhooks, it validates the user before doing any work.
            Dim _stopWatch As Stopwatch = New Stopwatch()
            _stopWatch.Start()
            If HttpContext.Current IsNot Nothing Then Web.Hosting.HostingEnvironment.MapPath("~/")

            Dim _sessionid As String = Guid.NewGuid.ToString()
            Dim _ipaddr As String = WebApi_GetIpAddress.GetIpAddress()
            Dim _method = Me.ActionContext.Request.Method.ToString()
            Dim _rawurl = Me.ActionContext.Request.RequestUri.PathAndQuery()
            ' The body forwarded to the backend is the bound Rappi_Terminal_Post re-serialized
            ' with Newtonsoft defaults, not the raw request text. If the body did not bind, value
            ' is Nothing and this string becomes "null".
            Dim _bodystring As String = JsonConvert.SerializeObject(value).ToString()
            Dim _rpsignature As String = String.Empty
            Dim _retrbbody As String = String.Empty
            ' The raw OWIN body stream is rewound and copied into a separate string, which is kept
            ' apart from the serialized copy above.
            Using _reqstream As System.IO.MemoryStream = New System.IO.MemoryStream()
                Dim _controlctx As Microsoft.Owin.IOwinContext = Me.Request.GetOwinContext()
                _controlctx.Request.Body.Seek(0, System.IO.SeekOrigin.Begin)
                _controlctx.Request.Body.CopyTo(_reqstream)
                _retrbbody = Encoding.UTF8.GetString(_reqstream.ToArray)
            End Using
            _retrbbody = _retrbbody

            'AUTHORIZE REQUEST
            Dim _uservalidation As UserValidation = Await UserAuthorization.ValidateUser(Me.User, Me.Request, _sessionid, _ipaddr)
            ' User validation happens after the body has been read, so even an unauthorized
            ' request is fully read before it is rejected.
            If Not _uservalidation.status Then
                Return Me.ResponseMessage(_uservalidation.response)
            End If

            Dim _user As User_Data = _uservalidation.user
            ' The terminal route value is only logged. The backend call below receives the
            ' serialized body, not the route parameter.
            WebApi_VarsSubsFunc.WriteActivityLog("SessionID: " & _sessionid & " -- " & _ipaddr & " -- User: " & _user.user & " -- REQUEST POST terminal/" & terminal)

            Dim _pdvrappi As Pdv_Deliveries_Rappi = New Pdv_Deliveries_Rappi()
            ' The backend receives the serialized terminal payload plus the request context and
            ' user identity for its own logging.
            Dim _objjson As String = Await _pdvrappi.POSTRappiTerminal(_bodystring, _sessionid, _ipaddr, _rawurl, _user.userid, _user.user, _method)
            ' The reply is parsed only to read status, which must be a JSON object with a status
            ' field. Its original text remains the response body.
            Dim _rappiorder = JsonConvert.DeserializeObject(Of Rappi_Terminal_Response)(_objjson)
            Dim _port As HttpResponseMessage
            ' Only the exact string "200" maps to HTTP 200. For example, "202" or "500" from the
            ' backend give 404.
            If _rappiorder.status = "200" Then
                _port = Request.CreateResponse(HttpStatusCode.OK)
            Else
                _port = Request.CreateResponse(HttpStatusCode.NotFound)
            End If

            _port.Content = New StringContent(_objjson, Encoding.UTF8, "application/json")
            _stopWatch.Stop()
            WebApi_VarsSubsFunc.WriteActivityLog("IP ADDR: " & _ipaddr & " -- Controller POST terminal/" & terminal & " Time Elapsed: " & _
                        _stopWatch.ElapsedMilliseconds.ToString().PadLeft(8, "0"c) & " ms", 3)

            Return Me.ResponseMessage(_port)
        End Function

        ' GET rappi/terminal/6000
        ''' <summary>
        ''' Obtiene status de la terminal Rappi.
        ''' </summary>
        ''' <param name="terminal">Codigo terminal Rappi.</param>
        ''' <returns></returns>
        <HttpGet>
        <Route("rappi/terminal/{terminal}")>
        <ResponseType(GetType(Rappi_Terminal_Post))>
        Async Function GETRappiTerminal(ByVal terminal As String) As Task(Of IHttpActionResult)
            ' Read-only counterpart of the terminal POST: it asks the backend for one terminal's
            ' data and derives the status code from the returned object.
            Dim _stopWatch As Stopwatch = New Stopwatch()
            _stopWatch.Start()
            If HttpContext.Current IsNot Nothing Then Web.Hosting.HostingEnvironment.MapPath("~/")

            Dim _sessionid As String = Guid.NewGuid.ToString()
            Dim _ipaddr As String = WebApi_GetIpAddress.GetIpAddress()
            Dim _method = Me.ActionContext.Request.Method.ToString()
            Dim _rawurl = Me.ActionContext.Request.RequestUri.PathAndQuery()

            'AUTHORIZE REQUEST
            Dim _uservalidation As UserValidation = Await UserAuthorization.ValidateUser(Me.User, Me.Request, _sessionid, _ipaddr)
            If Not _uservalidation.status Then
                Return Me.ResponseMessage(_uservalidation.response)
            End If

            Dim _user As User_Data = _uservalidation.user
            WebApi_VarsSubsFunc.WriteActivityLog("SessionID: " & _sessionid & " -- " & _ipaddr & " -- User: " & _user.user & " -- REQUEST GET terminal/" & terminal)

            Dim _pdvrappi As Pdv_Deliveries_Rappi = New Pdv_Deliveries_Rappi()
            ' Here the terminal code from the route is forwarded directly, with no numeric or
            ' format check in this action.
            Dim _objjson As String = Await _pdvrappi.GETRappiTerminal(terminal, _sessionid, _ipaddr, _rawurl, _user.userid, _user.user, _method)

            Dim _port As HttpResponseMessage
            ' The backend reply is parsed as Rappi_Terminal_Post. The action assumes the string is
            ' a JSON object, since .terminal is read right after.
            Dim _rappiterm = JsonConvert.DeserializeObject(Of Rappi_Terminal_Post)(_objjson)
            ' A reply without a terminal field, such as {}, means the terminal was not found and
            ' becomes 404. The backend JSON is still returned as the body in both branches.
            If IsNothing(_rappiterm.terminal) Then
                _port = Request.CreateResponse(HttpStatusCode.NotFound)
            Else
                _port = Request.CreateResponse(HttpStatusCode.OK)
            End If
            _port.Content = New StringContent(_objjson, Encoding.UTF8, "application/json")
            _stopWatch.Stop()
            ' Elapsed time is logged with the same eight-digit zero padding as the other actions.
            ' For example, 1234 ms becomes 00001234 ms.
            WebApi_VarsSubsFunc.WriteActivityLog("IP ADDR: " & _ipaddr & " -- Controller GET terminal/" & terminal & " Time Elapsed: " & _
                        _stopWatch.ElapsedMilliseconds.ToString().PadLeft(8, "0"c) & " ms", 3)

            Return Me.ResponseMessage(_port)
        End Function

    End Class

End Namespace
