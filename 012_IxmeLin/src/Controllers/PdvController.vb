' Exposes the point-of-sale endpoints for placing an order and for reading the VAT table, the sale
' types and the PLU items. Every action follows the same path. It creates a new GUID session id
' and reads the client address. It calls UserAuthorization.ValidateUser and returns that call's
' prepared response when status is False. Otherwise it writes a level-1 activity log entry and
' calls a Pdv_* backend class with the session id, address, request path, user id, user name and
' HTTP verb. The backend's JSON string is parsed only to read its status, which picks the HTTP
' code, and that string is sent back unchanged as the body.
Imports System.Net
Imports System.Net.Http
Imports System.Web.Http
Imports CalraRen
Imports System.Web.Http.Description
Imports Newtonsoft.Json
Imports Swagger.Net.Annotations
Imports System.Web
Imports System.Web.Hosting

Namespace Controllers

    ''' <summary>
    ''' The attribute names MyAuthorize and documents the 401/403/400/500 responses for Swagger.
    ''' Each action below still runs its own token validation before it does any work.
    ''' </summary>
    <MyAuthorize(), SwaggerResponse(HttpStatusCode.Unauthorized, "Ha sido negada esta solicitud por falta de autorizacion."), SwaggerResponse(HttpStatusCode.Forbidden, "No tiene permisos para esta solicitud."), SwaggerResponse(HttpStatusCode.BadRequest, "Error en solicitud."), SwaggerResponse(HttpStatusCode.InternalServerError, "Error interno de aplicacion.")>
    Public Class PdvController
        Inherits ApiController

        ''' <summary>
        ''' Binds the JSON body to OrdenarNota. The response Location points at the created order
        ''' through the folio returned by the backend.
        ''' </summary>
        <Route("ordenar"), ResponseType(GetType(OrdenarResponse)), HttpPost()>
        Public Function [PostOrdenar](<FromBody()> value As OrdenarNota) As IHttpActionResult

            Dim Appath = HostingEnvironment.MapPath("~/")

            ' A fresh GUID for each request ties this request's log lines and its backend call
            ' together. It is never reused by a later request.
            Dim mySessionId = Guid.NewGuid.ToString()

            ' The bound body is serialized back to JSON text, so the log line and PostOrder see
            ' the same string. An absent body binds to Nothing and serializes as "null".
            Dim _jns = JsonConvert.SerializeObject(value).ToString()

            Dim myUserAddres As String = WebApi_GetIPAddress_Owin.GetIpAddress(False)

            ' Token Validation
            Dim validar As UserValidation = UserAuthorization.ValidateUser(Me.User, Me.Request, mySessionId, myUserAddres, False)
            ' Validation runs before any logging. A rejected request leaves no REQUEST line here
            ' and never reaches the backend.
            If validar.status = False Then
                Return ResponseMessage(validar.response)
            End If
            ' Token Validation
            Dim validaUser As User_Data = validar.user
            ' This level-1 entry carries the full request JSON, unlike the GET actions below,
            ' which log a placeholder.
            WriteActivityLog("SessionID: " & mySessionId & " -- " & myUserAddres & " -- User: " & validaUser.user & " -- " & "REQUEST POST Ordenar -- " & _jns, 1)

            Dim _LocalPath = Me.ActionContext.Request.RequestUri.AbsolutePath
            Dim myMethod As String = Me.ActionContext.Request.Method.ToString()

            ' PostOrder receives the JSON text rather than the OrdenarNota object. Its arguments
            ' put the payload first, then the session id before the address.
            Dim nota = (New Pdv_Ordenar).PostOrder(_jns, mySessionId, myUserAddres, _LocalPath, CStr(validaUser.userid), validaUser.user, myMethod)


            ' The backend result is parsed only to read status and folio. If the text is not valid
            ' JSON for OrdenarResponse, the deserializer throws and no response is built here.
            Dim respuesta As OrdenarResponse = JsonConvert.DeserializeObject(Of OrdenarResponse)(CStr(nota))
            Dim _resp As HttpResponseMessage

            ' Mapping: "200" gives 200, while "404" and "5000" give 500. Any other value,
            ' including "500", falls to the Else branch and gives 400.
            If respuesta.status = "200" Then
                _resp = Request.CreateResponse(HttpStatusCode.OK)
            ElseIf respuesta.status = "404" Then
                _resp = Request.CreateResponse(HttpStatusCode.InternalServerError)
            ElseIf respuesta.status = "5000" Then
                _resp = Request.CreateResponse(HttpStatusCode.InternalServerError)
            Else
                _resp = Request.CreateResponse(HttpStatusCode.BadRequest)
            End If

            ' The folio is appended to the request URI. For example, a request to ".../ordenar"
            ' with folio "123" gives ".../ordenar/123". A missing folio leaves a trailing slash.
            _resp.Headers.Location = New Uri(Request.RequestUri.ToString & "/" & respuesta.folio)
            ' The body is the backend string as returned, not a reserialization of respuesta, so
            ' fields that OrdenarResponse does not declare still reach the client.
            _resp.Content = New StringContent(CStr(nota), System.Text.Encoding.UTF8, "application/json")

            Return ResponseMessage(_resp)

        End Function

        ''' <summary>
        ''' Both route names map to this one action.
        ''' </summary>
        <Route("gettabiva"), Route("tablasiva"), ResponseType(GetType(TablaIvaResponse)), HttpGet()>
        Public Function GetTabIva() As IHttpActionResult

            Dim mySessionId = Guid.NewGuid.ToString()
            Dim myUserAddres As String = WebApi_GetIPAddress_Owin.GetIpAddress(False)
            ' Token Validation
            Dim validar As UserValidation = UserAuthorization.ValidateUser(Me.User, Me.Request, mySessionId, myUserAddres, False)
            If validar.status = False Then
                Return ResponseMessage(validar.response)
            End If
            ' Token Validation
            Dim validaUser As User_Data = validar.user
            ' "X" stands in the payload slot because this GET has no body.
            WriteActivityLog("SessionID: " & mySessionId & " -- " & myUserAddres & " -- User: " & validaUser.user & " -- " & "REQUEST GET PdvIvaCat -- " & "X", 1)

            Dim _LocalPath = Me.ActionContext.Request.RequestUri.AbsolutePath
            Dim myMethod As String = Me.ActionContext.Request.Method.ToString()
            ' GetIva takes the address before the session id, the opposite order from PostOrder.
            ' Keep each call's order when editing.
            Dim tabiva = (New Pdv_Iva).GetIva(myUserAddres, mySessionId, _LocalPath, CStr(validaUser.userid), validaUser.user, myMethod)

            Dim tabivares As TablaIvaResponse = JsonConvert.DeserializeObject(Of TablaIvaResponse)(CStr(tabiva))
            Dim _resp As HttpResponseMessage

            ' Mapping: "200" gives 200, while "404" and "500" give 500. Any other status gives
            ' 400.
            If tabivares.status = "200" Then
                _resp = Request.CreateResponse(HttpStatusCode.OK)
            ElseIf tabivares.status = "404" Then
                _resp = Request.CreateResponse(HttpStatusCode.InternalServerError)
            ElseIf tabivares.status = "500" Then
                _resp = Request.CreateResponse(HttpStatusCode.InternalServerError)
            Else
                _resp = Request.CreateResponse(HttpStatusCode.BadRequest)
            End If

            ' Location is simply the request URI, query string included.
            _resp.Headers.Location = New Uri(Request.RequestUri.ToString())
            _resp.Content = New StringContent(CStr(tabiva), System.Text.Encoding.UTF8, "application/json")

            Return ResponseMessage(_resp)
        End Function

        <Route("gettpovta"), Route("tiposdeventa"), ResponseType(GetType(TiposVentaResponse)), HttpGet()>
        Public Function GetTpoVta() As IHttpActionResult

            Dim mySessionId = Guid.NewGuid.ToString()

            Dim myUserAddres As String = WebApi_GetIPAddress_Owin.GetIpAddress(False)
            ' Token Validation
            Dim validar As UserValidation = UserAuthorization.ValidateUser(Me.User, Me.Request, mySessionId, myUserAddres, False)
            If validar.status = False Then
                Return ResponseMessage(validar.response)
            End If
            ' Token Validation
            Dim validaUser As User_Data = validar.user
            WriteActivityLog("SessionID: " & mySessionId & " -- " & myUserAddres & " -- User: " & validaUser.user & " -- " & "REQUEST GET PdvTpoVtaCat -- " & "X", 1)

            Dim _LocalPath = Me.ActionContext.Request.RequestUri.AbsolutePath
            Dim myMethod As String = Me.ActionContext.Request.Method.ToString()
            ' The argument order matches GetIva: address, session id, path, user id, user name,
            ' verb.
            Dim tpovta = (New Pdv_TpoVta).GetTpoVta(myUserAddres, mySessionId, _LocalPath, CStr(validaUser.userid), validaUser.user, myMethod)

            Dim tpovtares As TiposVentaResponse = JsonConvert.DeserializeObject(Of TiposVentaResponse)(CStr(tpovta))
            Dim _resp As HttpResponseMessage

            ' Same status mapping as the VAT table: "200" gives 200, "404" and "500" give 500, and
            ' anything else gives 400.
            If tpovtares.status = "200" Then
                _resp = Request.CreateResponse(HttpStatusCode.OK)
            ElseIf tpovtares.status = "404" Then
                _resp = Request.CreateResponse(HttpStatusCode.InternalServerError)
            ElseIf tpovtares.status = "500" Then
                _resp = Request.CreateResponse(HttpStatusCode.InternalServerError)
            Else
                _resp = Request.CreateResponse(HttpStatusCode.BadRequest)
            End If

            _resp.Headers.Location = New Uri(Request.RequestUri.ToString())
            _resp.Content = New StringContent(CStr(tpovta), System.Text.Encoding.UTF8, "application/json")

            Return ResponseMessage(_resp)
        End Function

        ''' <summary>
        ''' cat and noNull are optional query values. Both default to "0" and are forwarded to
        ''' GetPlus unchanged.
        ''' </summary>
        <Route("getplus"), Route("plus"), ResponseType(GetType(PlusResponse)), HttpGet()>
        Public Function [GetAll](Optional cat As String = "0", Optional noNull As String = "0") As IHttpActionResult

            Dim mySessionId = Guid.NewGuid.ToString()

            Dim myUserAddres As String = WebApi_GetIPAddress_Owin.GetIpAddress(False)
            ' Token Validation
            Dim validar As UserValidation = UserAuthorization.ValidateUser(Me.User, Me.Request, mySessionId, myUserAddres, False)
            If validar.status = False Then
                Return ResponseMessage(validar.response)
            End If
            ' Token Validation
            Dim validaUser As User_Data = validar.user
            WriteActivityLog("SessionID: " & mySessionId & " -- " & myUserAddres & " -- User: " & validaUser.user & " -- " & "REQUEST GET PdvPlusCat -- " & "%", 1)

            Dim _LocalPath = Me.ActionContext.Request.RequestUri.AbsolutePath
            Dim myMethod As String = Me.ActionContext.Request.Method.ToString()
            ' The literal "%" goes in the plu position, where the single-item action passes its
            ' route value. Otherwise both actions share GetPlus.
            Dim Pdv_plus = (New Pdv_Plus).GetPlus("%", myUserAddres, mySessionId, _LocalPath, CStr(validaUser.userid), validaUser.user, cat, noNull, myMethod)

            Dim pdvpluscatres As PlusResponse = JsonConvert.DeserializeObject(Of PlusResponse)(CStr(Pdv_plus))
            Dim _resp As HttpResponseMessage

            ' Same mapping as the other catalogue reads: "200" gives 200, "404" and "500" give
            ' 500, and anything else gives 400.
            If pdvpluscatres.status = "200" Then
                _resp = Request.CreateResponse(HttpStatusCode.OK)
            ElseIf pdvpluscatres.status = "404" Then
                _resp = Request.CreateResponse(HttpStatusCode.InternalServerError)
            ElseIf pdvpluscatres.status = "500" Then
                _resp = Request.CreateResponse(HttpStatusCode.InternalServerError)
            Else
                _resp = Request.CreateResponse(HttpStatusCode.BadRequest)
            End If

            _resp.Headers.Location = New Uri(Request.RequestUri.ToString())
            _resp.Content = New StringContent(CStr(Pdv_plus), System.Text.Encoding.UTF8, "application/json")

            Return ResponseMessage(_resp)
        End Function

        ''' <summary>
        ''' plu comes from the route segment. cat and NoNull are optional query values that default
        ''' to "0", as in GetAll.
        ''' </summary>
        <Route("getplus/{plu}"), Route("plus/{plu}"), ResponseType(GetType(PlusResponse)), HttpGet()>
        Public Function [Get](plu As String, Optional cat As String = "0", Optional NoNull As String = "0") As IHttpActionResult

            Dim mySessionId = Guid.NewGuid.ToString()

            Dim myUserAddres As String = WebApi_GetIPAddress_Owin.GetIpAddress(False)

            ' Token Validation
            Dim validar As UserValidation = UserAuthorization.ValidateUser(Me.User, Me.Request, mySessionId, myUserAddres, False)
            If validar.status = False Then
                Return ResponseMessage(validar.response)
            End If
            ' Token Validation
            Dim validaUser As User_Data = validar.user
            ' The log records the requested plu where GetAll records "%".
            WriteActivityLog("SessionID: " & mySessionId & " -- " & myUserAddres & " -- User: " & validaUser.user & " -- " & "REQUEST GET PdvPlusCat -- " & plu, 1)

            Dim _LocalPath = Me.ActionContext.Request.RequestUri.AbsolutePath
            Dim myMethod As String = Me.ActionContext.Request.Method.ToString()
            Dim Pdv_plus = (New Pdv_Plus).GetPlus(plu, myUserAddres, mySessionId, _LocalPath, CStr(validaUser.userid), validaUser.user, cat, NoNull, myMethod)

            ' The backend status is not read here. This action always answers 200, with the
            ' backend string as the body, whatever status that string contains.
            Dim _resp As HttpResponseMessage = Request.CreateResponse(HttpStatusCode.OK)
            _resp.Headers.Location = New Uri(Request.RequestUri.ToString())
            _resp.Content = New StringContent(CStr(Pdv_plus), System.Text.Encoding.UTF8, "application/json")

            Return ResponseMessage(_resp)
        End Function

    End Class
End Namespace
