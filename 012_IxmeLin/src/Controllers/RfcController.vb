Imports System.Net
Imports System.Net.Http
Imports System.Web.Http
Imports System.Web.Http.Description
Imports Newtonsoft.Json
Imports CalraRen
Imports Swagger.Net.Annotations

Namespace Controllers
    ''' <summary>
    ''' The Rfc Clients API
    ''' </summary>
    <SwaggerResponse(HttpStatusCode.Unauthorized, "Ha sido negada esta solicitud por falta de autorizacion.")>
    <SwaggerResponse(HttpStatusCode.Forbidden, "No tiene permisos para esta solicitud.")>
    <SwaggerResponse(HttpStatusCode.BadRequest, "Error en solicitud.")>
    <SwaggerResponse(HttpStatusCode.InternalServerError, "Error de aplicacion interno.")>
    <MyAuthorize>
    Public Class RfcController
        Inherits ApiController


        ''' <summary>
        ''' Parameterless constructor with no setup; each action gathers all of its state from the
        ''' current request.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Get all the Rfc Clients Registered in the System.
        ''' </summary>
        <Route("rfcclientes")>
        <ResponseType(GetType(RfcClientResponse))>
        <HttpGet>
        Public Function GetAll() As IHttpActionResult

            ' A fresh GUID per request serves as the session id that ties the activity log line to
            ' the backend call made below.
            Dim mStrSessionId As String = Guid.NewGuid().ToString() 'Nueva sesion
            Dim mStrIpAddress As String = WebApi_GetIPAddress_Owin.GetIpAddress(False) 'IP
            ' The "%" criterion goes to the same backend method that GetRfc calls, where GetRfc
            ' passes the requested rfc instead.
            Dim mStrCriterio As String = "%" 'criterio
            Dim mStrMethod As String = ActionContext.Request.Method.ToString() 'Metodo http
            Dim mStrAbsoluteUri As String = ActionContext.Request.RequestUri.AbsolutePath
            ' This runs after the class-level MyAuthorize filter has already admitted the request.
            ' A failed validation returns the response object that validation built, unchanged,
            ' and the backend is never called.
            Dim _Valida As UserValidation = UserAuthorization.ValidateUser(User, Request, mStrSessionId, mStrIpAddress, False)
            If Not _Valida.status = True Then Return ResponseMessage(_Valida.response)
            Dim mUserData As User_Data = _Valida.user
            ' Written only for validated callers, so the user name in the log line always comes
            ' from the validation result.
            WebApi_VarsSubsFunc.WriteActivityLog("SessionID: " & mStrSessionId & " -- " & mStrIpAddress & " -- User: " & mUserData.user & " -- REQUEST GET RFC Clients -- " & mStrCriterio, 1)


            'ejecutamos el comando 
            Dim mStrItems As String = New CalraRen.RfcClients().GetRfcClients(mStrCriterio, mStrSessionId, mStrIpAddress, mStrAbsoluteUri, CStr(mUserData.userid), mUserData.user, mStrMethod)

            ' The backend returns JSON text. It is parsed here only to read its status, while the
            ' original text is what the client receives.
            Dim _ValidateResponse As RfcClientResponse = JsonConvert.DeserializeObject(Of RfcClientResponse)(mStrItems)

            Dim _Response As HttpResponseMessage
            ' A status other than True yields 500 with no body, so the backend text is not
            ' attached on this path.
            If Not _ValidateResponse.status = True Then
                _Response = Request.CreateResponse(HttpStatusCode.InternalServerError)
            Else
                _Response = Request.CreateResponse(HttpStatusCode.OK)
                _Response.Content = New StringContent(mStrItems, System.Text.Encoding.UTF8, "application/json")
            End If
            ' Location is the request URI plus a trailing slash, so .../rfcclientes becomes
            ' .../rfcclientes/.
            _Response.Headers.Location = New Uri(Request.RequestUri.ToString() & "/")

            Return ResponseMessage(_Response)
        End Function

        ''' <summary>
        ''' Get customer RFC details.
        ''' </summary>
        ''' <param name="rfc">RFC of the client will be searched.</param>
        <Route("rfcclientes/{rfc}")>
        <ResponseType(GetType(RfcClientResponse))>
        <HttpGet>
        Public Function GetRfc(Optional rfc As String = "") As IHttpActionResult

            ' Same validate, call and parse-status flow as GetAll. Only the criterion, taken from
            ' the rfc route value, and the Location differ.
            Dim mStrSessionId As String = Guid.NewGuid().ToString() 'Nueva sesion
            Dim mStrIpAddress As String = WebApi_GetIPAddress_Owin.GetIpAddress(False) 'IP
            Dim mStrMethod As String = ActionContext.Request.Method.ToString() 'Metodo http
            Dim mStrAbsoluteUri As String = ActionContext.Request.RequestUri.AbsolutePath
            Dim _Valida As UserValidation = UserAuthorization.ValidateUser(User, Request, mStrSessionId, mStrIpAddress, False)
            If Not _Valida.status = True Then Return ResponseMessage(_Valida.response)
            Dim mUserData As User_Data = _Valida.user
            ' The rfc route value is written into the log line exactly as received.
            WebApi_VarsSubsFunc.WriteActivityLog("SessionID: " & mStrSessionId & " -- " & mStrIpAddress & " -- User: " & mUserData.user & " -- REQUEST GET RFC Clients -- " & rfc, 1)


            'ejecutamos el comando 
            Dim mStrItems As String = New CalraRen.RfcClients().GetRfcClients(rfc, mStrSessionId, mStrIpAddress, mStrAbsoluteUri, CStr(mUserData.userid), mUserData.user, mStrMethod)

            Dim _ValidateResponse As RfcClientResponse = JsonConvert.DeserializeObject(Of RfcClientResponse)(mStrItems)

            Dim _Response As HttpResponseMessage
            If Not _ValidateResponse.status = True Then
                _Response = Request.CreateResponse(HttpStatusCode.InternalServerError)
            Else
                _Response = Request.CreateResponse(HttpStatusCode.OK)
                _Response.Content = New StringContent(mStrItems, System.Text.Encoding.UTF8, "application/json")
            End If
            _Response.Headers.Location = New Uri(Request.RequestUri.ToString() & "/" & rfc)

            Return ResponseMessage(_Response)
        End Function

        ''' <summary>
        ''' Get ticket details by folio.
        ''' </summary>
        ''' <param name="ticket">Folio ticket to be searched.</param>
        <Route("rfcticket/{ticket}")>
        <ResponseType(GetType(TicketResponse))>
        <HttpGet>
        Public Function GetTicket(ticket As String) As IHttpActionResult

            ' Same validate, call and parse-status flow as GetRfc, but against the ticket backend,
            ' with the result read as a TicketResponse.
            Dim mStrSessionId As String = Guid.NewGuid().ToString() 'Nueva sesion
            Dim mStrIpAddress As String = WebApi_GetIPAddress_Owin.GetIpAddress(False) 'IP
            Dim mStrMethod As String = ActionContext.Request.Method.ToString() 'Metodo http
            Dim mStrAbsoluteUri As String = ActionContext.Request.RequestUri.AbsolutePath
            Dim _Valida As UserValidation = UserAuthorization.ValidateUser(User, Request, mStrSessionId, mStrIpAddress, False)
            If Not _Valida.status = True Then Return ResponseMessage(_Valida.response)
            Dim mUserData As User_Data = _Valida.user
            WebApi_VarsSubsFunc.WriteActivityLog("SessionID: " & mStrSessionId & " -- " & mStrIpAddress & " -- User: " & mUserData.user & " -- REQUEST GET RfcTicket -- " & ticket, 1)

            'ejecutamos el comando 
            Dim mStrItem As String = New CalraRen.RfcTickets().GetTicket(ticket, mStrSessionId, mStrIpAddress, mStrAbsoluteUri, CStr(mUserData.userid), mUserData.user, mStrMethod)

            Dim _ValidateResponse As TicketResponse = JsonConvert.DeserializeObject(Of TicketResponse)(mStrItem)

            Dim _Response As HttpResponseMessage
            If Not _ValidateResponse.status = True Then
                _Response = Request.CreateResponse(HttpStatusCode.InternalServerError)
            Else
                _Response = Request.CreateResponse(HttpStatusCode.OK)
                _Response.Content = New StringContent(mStrItem, System.Text.Encoding.UTF8, "application/json")
            End If
            ' Location echoes the request URI as is, with nothing appended.
            _Response.Headers.Location = New Uri(Request.RequestUri.ToString())

            Return ResponseMessage(_Response)
        End Function

        ''' <summary>
        ''' Get all ticket the last 'count' tickets.
        ''' </summary>
        ''' <param name="count">Number of recent records to display.</param>
        <Route("rfcalltickets")>
        <ResponseType(GetType(AllTicketsResponse))>
        <HttpGet>
        <Authorize(Roles:="admins")>
        <Global.IxmeLin.IxmeLin.SwaggerProduces("application/json")>
        <System.Web.Http.Description.ApiExplorerSettings(IgnoreApi:=True)>
        Public Function GetAllTickets(Optional count As Integer = 100) As IHttpActionResult

            ' Two authorization attributes apply here: the controller's MyAuthorize and this
            ' action's Authorize limited to the admins role. Both must pass before this body runs.
            Dim mStrSessionId As String = Guid.NewGuid().ToString() 'Nueva sesion
            Dim mStrIpAddress As String = WebApi_GetIPAddress_Owin.GetIpAddress(False) 'IP
            Dim mStrMethod As String = ActionContext.Request.Method.ToString() 'Metodo http
            Dim mStrAbsoluteUri As String = ActionContext.Request.RequestUri.AbsolutePath
            Dim _Valida As UserValidation = UserAuthorization.ValidateUser(User, Request, mStrSessionId, mStrIpAddress, False)
            If Not _Valida.status = True Then Return ResponseMessage(_Valida.response)

            Dim mUserData As User_Data = _Valida.user
            WebApi_VarsSubsFunc.WriteActivityLog("SessionID: " & mStrSessionId & " -- " & mStrIpAddress & " -- User: " & mUserData.user & " -- REQUEST GET AllTickets.", 1)


            'ejecutamos el comando 
            Dim mStrItem As String = New CalraRen.RfcTickets().GetAllTickets(count, mStrSessionId, mStrIpAddress, mStrAbsoluteUri, CStr(mUserData.userid), mUserData.user, mStrMethod)
            Dim allTicketsResponse As AllTicketsResponse = JsonConvert.DeserializeObject(Of AllTicketsResponse)(mStrItem)
            Dim _Response As HttpResponseMessage
            ' Unlike the lookups above, the backend status is not checked, so the backend text is
            ' always returned with 200.
            _Response = Request.CreateResponse(HttpStatusCode.OK)
            _Response.Content = New StringContent(mStrItem, System.Text.Encoding.UTF8, "application/json")
            _Response.Headers.Location = New Uri(Request.RequestUri.ToString())

            Return ResponseMessage(_Response)
        End Function

        ''' <summary>
        ''' Get all ticket the last 'count' tickets.
        ''' </summary>
        ''' <param name="count">Number of recent records to display.</param>
        <Route("rfcallticketstxt")>
        <HttpGet>
        <Global.IxmeLin.IxmeLin.SwaggerProduces("text/plain")>
        <OverrideAuthorization>
        <Authorize(Roles:="admins")>
        Public Function GetAllTicketsTxt(Optional count As String = "100") As IHttpActionResult

            ' OverrideAuthorization discards authorization filters from the controller and global
            ' scopes, so the class-level MyAuthorize does not run for this route. Only the
            ' action's admins-role Authorize guards it.
            Dim mStrSessionId As String = Guid.NewGuid().ToString() 'Nueva sesion
            Dim mStrIpAddress As String = WebApi_GetIPAddress_Owin.GetIpAddress(False) 'IP
            Dim mStrMethod As String = ActionContext.Request.Method.ToString() 'Metodo http
            Dim mStrAbsoluteUri As String = ActionContext.Request.RequestUri.AbsolutePath
            Dim _Valida As UserValidation = UserAuthorization.ValidateUser(User, Request, mStrSessionId, mStrIpAddress, False)
            If Not _Valida.status = True Then Return ResponseMessage(_Valida.response)
            Dim mUserData As User_Data = _Valida.user
            WebApi_VarsSubsFunc.WriteActivityLog("SessionID: " & mStrSessionId & " -- " & mStrIpAddress & " -- User: " & mUserData.user & " -- REQUEST GET AllTickets.", 1)

            'ejecutamos el comando 
            Dim mStrItem As String = New CalraRen.RfcTickets().GetAllTicketsTxt(count, mStrSessionId, mStrIpAddress, mStrAbsoluteUri, CStr(mUserData.userid), mUserData.user, mStrMethod)

            ' The backend text is returned as text/plain with 200 whatever it contains. The count
            ' is forwarded as the string received, with "100" as its default.
            Dim _Response As HttpResponseMessage
            _Response = Request.CreateResponse(HttpStatusCode.OK)
            _Response.Content = New StringContent(mStrItem, System.Text.Encoding.UTF8, "text/plain")
            _Response.Headers.Location = New Uri(Request.RequestUri.ToString())

            Return ResponseMessage(_Response)
        End Function

        ''' <summary>
        ''' Invoices a ticket or tickets.
        ''' </summary>
        ''' <param name="value">numero_nota, factura_tipo, cliente, razon_social, calle, colonia, delegacion, estado, oficial_pagoid, activar_email, email_destino, restablecer_descuento, importe_restablecer_descuento, uso_cfdiid</param>
        <Route("rfcfacturar")>
        <ResponseType(GetType(RespFactura))>
        <HttpPost>
        Public Function PostFacturarNota(<FromBody()> value As RfcFacturarTicket) As Object


            ' The session id and IP are taken before the body checks, but rejected bodies return
            ' before anything is logged.
            Dim mStrSessionId As String = Guid.NewGuid().ToString() 'Nueva sesion
            Dim mStrIpAddress As String = WebApi_GetIPAddress_Owin.GetIpAddress(False) 'IP

            ' Serialization runs before the null check. Json.NET turns Nothing into the text
            ' "null", so this line does not throw on an empty body.
            Dim mStrContent As String = JsonConvert.SerializeObject(value).ToString

            ' An absent or unbindable body arrives as Nothing and is answered with 400 before the
            ' user is validated.
            If IsNothing(value) Then
                Dim mHttpResponseMsg As HttpResponseMessage = Request.CreateResponse(HttpStatusCode.BadRequest)
                Return ResponseMessage(mHttpResponseMsg)
            End If

            ' The note number must pass IsNumeric: "1234" continues, while "A12" returns 400. This
            ' check also runs before ValidateUser.
            If Not IsNumeric(value.nota) Then
                Dim mHttpResponseMsg As HttpResponseMessage = Request.CreateResponse(HttpStatusCode.BadRequest)
                Return ResponseMessage(mHttpResponseMsg)
            End If

            Dim mStrMethod As String = ActionContext.Request.Method.ToString() 'Metodo http
            Dim mStrAbsoluteUri As String = ActionContext.Request.RequestUri.AbsolutePath
            Dim _Valida As UserValidation = UserAuthorization.ValidateUser(User, Request, mStrSessionId, mStrIpAddress, False)
            If Not _Valida.status = True Then Return ResponseMessage(_Valida.response)
            Dim mUserData As User_Data = _Valida.user

            ' The whole serialized request body is logged, not just the note number.
            WebApi_VarsSubsFunc.WriteActivityLog("SessionID: " & mStrSessionId & " -- " & mStrIpAddress & " -- User: " & mUserData.user & " -- REQUEST POST Facturar -- " & mStrContent, 1)

            'ejecutamos el comando 
            Dim mStrItem As String = New CalraRen.Rfc_Facturar().PostFacturarNota(mStrContent, mStrSessionId, mStrIpAddress, mStrAbsoluteUri, CStr(mUserData.userid), mUserData.user, mStrMethod)
            ' The status is compared as text. "201" maps to 201 Created, "303" to 303 See Other
            ' and "200" to 200 OK, and any other value maps to 500.
            Dim _ValidateItem As RespFactura = JsonConvert.DeserializeObject(Of RespFactura)(mStrItem)
            Dim _Response As HttpResponseMessage
            If _ValidateItem.status = "201" Then
                _Response = Request.CreateResponse(HttpStatusCode.Created)
            ElseIf _ValidateItem.status = "303" Then
                _Response = Request.CreateResponse(HttpStatusCode.SeeOther)
            ElseIf _ValidateItem.status = "200" Then
                _Response = Request.CreateResponse(HttpStatusCode.OK)
            Else
                _Response = Request.CreateResponse(HttpStatusCode.InternalServerError)
            End If
            ' Unlike the GET lookups, the backend text is attached for every outcome, including
            ' 500, so the caller always receives its message.
            _Response.Content = New StringContent(mStrItem, System.Text.Encoding.UTF8, "application/json")

            Return ResponseMessage(_Response)
        End Function

        ''' <summary>
        ''' Get the catalog Uso_CFDI.
        ''' </summary>
        <Route("usocfdi")>
        <ResponseType(GetType(UsoCFDIResponse))>
        <HttpGet>
        <Global.IxmeLin.IxmeLin.SwaggerProduces("application/json")>
        Public Function GetUsoCFDI() As IHttpActionResult

            ' Catalog lookup with the same validation and logging as the other actions; the
            ' backend call takes no criterion.
            Dim mStrSessionId As String = Guid.NewGuid().ToString() 'Nueva sesion
            Dim mStrIpAddress As String = WebApi_GetIPAddress_Owin.GetIpAddress(False) 'IP
            Dim mStrMethod As String = ActionContext.Request.Method.ToString() 'Metodo http
            Dim mStrAbsoluteUri As String = ActionContext.Request.RequestUri.AbsolutePath
            Dim _Valida As UserValidation = UserAuthorization.ValidateUser(User, Request, mStrSessionId, mStrIpAddress, False)
            If Not _Valida.status = True Then Return ResponseMessage(_Valida.response)

            Dim mUserData As User_Data = _Valida.user
            WebApi_VarsSubsFunc.WriteActivityLog("SessionID: " & mStrSessionId & " -- " & mStrIpAddress & " -- User: " & mUserData.user & " -- REQUEST GET UsoCFDI.", 1)


            'ejecutamos el comando 
            Dim mStrItem As String = New CalraRen.Rfc_Facturar().GetUsoCFDI_(mStrSessionId, mStrIpAddress, mStrAbsoluteUri, CStr(mUserData.userid), mUserData.user, mStrMethod)
            Dim allTicketsResponse As AllTicketsResponse = JsonConvert.DeserializeObject(Of AllTicketsResponse)(mStrItem)
            Dim _Response As HttpResponseMessage
            ' The result is always 200 with the backend JSON, and its status field is not
            ' consulted.
            _Response = Request.CreateResponse(HttpStatusCode.OK)
            _Response.Content = New StringContent(mStrItem, System.Text.Encoding.UTF8, "application/json")
            _Response.Headers.Location = New Uri(Request.RequestUri.ToString())

            Return ResponseMessage(_Response)
        End Function

    End Class
End Namespace
