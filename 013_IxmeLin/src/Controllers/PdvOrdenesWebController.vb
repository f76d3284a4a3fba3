' Exposes authorized HTTP endpoints that place a point-of-sale order and read catalog data: the
' tax table, the sale types and the item list, either whole or for one item. Every action follows
' the same path. It creates a new session GUID and reads the client IP. It calls
' UserAuthorization.ValidateUser and returns that call's own response if validation fails. It
' writes an activity log line, then passes the request path, HTTP method and user id and name to a
' Pdv_* class that returns JSON text. Except in the single-item Get, that text is deserialized
' only to read its status, which picks the HTTP code, while the original text becomes the body.
' The actions share no state beyond the current request.
Imports System.Net
Imports System.Web.Http
Imports System.Web.Http.Description
Imports Swagger.Net.Annotations
Imports System.Web.Http.Tracing
Imports IxmeLin.Models
Imports Newtonsoft.Json
Imports CalraRen
Imports System.Web.Hosting
Imports System.Net.Http

Namespace Controllers
    ''' <summary>
    ''' These attributes only describe the possible error responses for Swagger. MyAuthorize applies
    ''' to every action in the class, before each action runs its own ValidateUser check.
    ''' </summary>
    <SwaggerResponse(HttpStatusCode.Unauthorized, "Ha sido negada esta solicitud por falta de autorizacion.")>
    <SwaggerResponse(HttpStatusCode.Forbidden, "No tiene permisos para esta solicitud.")>
    <SwaggerResponse(HttpStatusCode.BadRequest, "Error en solicitud.")>
    <SwaggerResponse(HttpStatusCode.InternalServerError, "Error interno de aplicacion.")>
    <MyAuthorize>
    Public Class PdvOrdenesWebController
        Inherits System.Web.Http.ApiController

        <HttpPost>
        <Route("ordenar")>
        <ResponseType(GetType(OrdenarResponse))>
        Public Async Function PostOrdenar(<FromBody> value As OrdenarNota) As Task(Of IHttpActionResult)
            ' Resolves the application root only when there is a live HttpContext; otherwise the
            ' value stays Nothing.
            Dim rootPath = If(Web.HttpContext.Current Is Nothing, Nothing, HostingEnvironment.MapPath("~/"))
            ' A new GUID per request ties this request's log entry to the downstream call that
            ' receives the same sessionID.
            Dim sessionID As String = Guid.NewGuid.ToString()
            ' The bound model is serialized back to JSON, so the log and PostOrder both see the
            ' OrdenarNota shape. Any body fields the model does not declare are not carried
            ' forward.
            Dim jsonString = JsonConvert.SerializeObject(value).ToString
            Dim ipAddress As String
            ipAddress = WebApi_GetIpAddress.GetIpAddress
            ' If status is False, the prepared response from ValidateUser is returned as is,
            ' before any logging or order processing.
            Dim validateuser = Await UserAuthorization.ValidateUser(Me.User, Request, sessionID, ipAddress, False)
            If validateuser.status = False Then
                Return Me.ResponseMessage(validateuser.response)
            End If
            Dim user = validateuser.user

            WebApi_VarsSubsFunc.WriteActivityLog("SessionID: " & sessionID & " -- " & ipAddress & " -- " & "User: " & user.user & " -- " & "REQUEST POST Ordenar -- " & jsonString, 1, Nothing)

            Dim requri = ActionContext.Request.RequestUri.PathAndQuery()
            Dim reqmethod = ActionContext.Request.Method.ToString

            ' PostOrder returns JSON text, not an object. The request path, method and user
            ' identity go with it so the downstream call can record the request context alongside
            ' the order.
            Dim JsonData = Await New Pdv_Ordenar().PostOrder(jsonString, sessionID, ipAddress, requri, user.userid, user.user, reqmethod, False)
            ' The result is deserialized with the project's decimal settings, only to read status
            ' and folio. The client still receives JsonData unchanged.
            Dim deserialized = JsonConvert.DeserializeObject(Of OrdenarResponse)(JsonData, WebApi_VarsSubsFunc.WebApi_JSONDecimalSettings)

            Dim bsObj = deserialized
            Dim bsMsg = bsObj
            Dim response As Http.HttpResponseMessage
            ' The status text selects the HTTP code. "200" gives OK, while "404" and "5000" both
            ' give InternalServerError. Any other value, for example "400" or "500", falls to
            ' BadRequest.
            If bsMsg.status = "200" Then
                response = Request.CreateResponse(HttpStatusCode.OK)
            ElseIf bsMsg.status = "404" Then
                response = Request.CreateResponse(HttpStatusCode.InternalServerError)
            ElseIf bsMsg.status = "5000" Then
                response = Request.CreateResponse(HttpStatusCode.InternalServerError)
            Else
                response = Request.CreateResponse(HttpStatusCode.BadRequest)
            End If
            ' Location is the request URI plus "/" and the folio; for example, folio 123 gives
            ' .../ordenar/123. If folio is Nothing, the concatenation leaves a trailing slash.
            response.Headers.Location = New Uri(Request.RequestUri.ToString() & "/" & bsMsg.folio)
            ' The body is the downstream JSON string itself, not a re-serialization of the
            ' deserialized object, so fields that OrdenarResponse lacks still reach the client.
            response.Content = New StringContent(JsonData, System.Text.Encoding.UTF8, "application/json")
            Return Me.ResponseMessage(response)
        End Function

        <HttpGet>
        <Route("tablasiva")>
        <ResponseType(GetType(TablaIvaResponse))>
        Public Async Function GetTabIva() As Task(Of IHttpActionResult)

            Dim sessionID As String = Guid.NewGuid.ToString()
            Dim ipAddress As String
            ipAddress = WebApi_GetIpAddress.GetIpAddress
            Dim validateuser = Await UserAuthorization.ValidateUser(Me.User, Request, sessionID, ipAddress, False)
            If validateuser.status = False Then
                Return Me.ResponseMessage(validateuser.response)
            End If
            Dim user = validateuser.user
            WebApi_VarsSubsFunc.WriteActivityLog("SessionID: " & sessionID & " -- " & ipAddress & " -- " & "User: " & user.user & " -- " & "REQUEST GET PdvIvaCat -- X", 1, Nothing)
            Dim requri = ActionContext.Request.RequestUri.PathAndQuery()
            Dim reqmethod = ActionContext.Request.Method.ToString

            ' The three trailing arguments are passed as empty strings, so the tax table is
            ' requested with no extra filters from this endpoint.
            Dim JsonData = Await New Pdv_Iva().GetIva(ipAddress, sessionID, requri, user.userid, user.user, reqmethod, "", "", "")
            Dim deserialized = JsonConvert.DeserializeObject(Of TablaIvaResponse)(JsonData, WebApi_VarsSubsFunc.WebApi_JSONDecimalSettings)

            Dim bsObj = deserialized
            Dim bsMsg = bsObj
            Dim response As Http.HttpResponseMessage
            ' Here "404" and "500" give InternalServerError and any other non-"200" status gives
            ' BadRequest. The same mapping is used by the sale-types and item-list actions.
            If bsMsg.status = "200" Then
                response = Request.CreateResponse(HttpStatusCode.OK)
            ElseIf bsMsg.status = "404" Then
                response = Request.CreateResponse(HttpStatusCode.InternalServerError)
            ElseIf bsMsg.status = "500" Then
                response = Request.CreateResponse(HttpStatusCode.InternalServerError)
            Else
                response = Request.CreateResponse(HttpStatusCode.BadRequest)
            End If
            ' Catalog reads create no resource, so Location simply echoes the request URI.
            response.Headers.Location = New Uri(Request.RequestUri.ToString)
            response.Content = New StringContent(JsonData, System.Text.Encoding.UTF8, "application/json")
            Return Me.ResponseMessage(response)

        End Function


        <HttpGet>
        <Route("tiposdeventa")>
        <ResponseType(GetType(TiposVentaResponse))>
        Public Async Function GetTpoVta() As Task(Of IHttpActionResult)
            Dim sessionID As String = Guid.NewGuid.ToString()
            Dim ipAddress As String
            ipAddress = WebApi_GetIpAddress.GetIpAddress
            Dim validateuser = Await UserAuthorization.ValidateUser(Me.User, Request, sessionID, ipAddress, False)
            If validateuser.status = False Then
                Return Me.ResponseMessage(validateuser.response)
            End If
            Dim user = validateuser.user

            WebApi_VarsSubsFunc.WriteActivityLog("SessionID: " & sessionID & " -- " & ipAddress & " -- " & "User: " & user.user & " -- " & "REQUEST GET PdvTpoVtaCat -- X", 1, Nothing)

            Dim requri = ActionContext.Request.RequestUri.PathAndQuery()
            Dim reqmethod = ActionContext.Request.Method.ToString

            ' Same call shape as GetIva: client IP, session, path, user and method, with three
            ' empty trailing strings.
            Dim JsonData = Await New Pdv_TpoVta().GetTpoVta(ipAddress, sessionID, requri, user.userid, user.user, reqmethod, "", "", "")
            Dim deserialized = JsonConvert.DeserializeObject(Of TiposVentaResponse)(JsonData, WebApi_VarsSubsFunc.WebApi_JSONDecimalSettings)

            Dim bsObj = deserialized
            Dim bsMsg = bsObj
            Dim response As Http.HttpResponseMessage
            If bsMsg.status = "200" Then
                response = Request.CreateResponse(HttpStatusCode.OK)
            ElseIf bsMsg.status = "404" Then
                response = Request.CreateResponse(HttpStatusCode.InternalServerError)
            ElseIf bsMsg.status = "500" Then
                response = Request.CreateResponse(HttpStatusCode.InternalServerError)
            Else
                response = Request.CreateResponse(HttpStatusCode.BadRequest)
            End If
            response.Headers.Location = New Uri(Request.RequestUri.ToString)
            response.Content = New StringContent(JsonData, System.Text.Encoding.UTF8, "application/json")
            Return Me.ResponseMessage(response)
        End Function

        <HttpGet>
        <Route("plus")>
        <ResponseType(GetType(PlusResponse))>
        Public Async Function GetAll(Optional cat As String = "0", Optional noNull As String = "0") As Task(Of IHttpActionResult)
            Dim sessionID As String = Guid.NewGuid.ToString()
            Dim ipAddress As String
            ipAddress = WebApi_GetIpAddress.GetIpAddress
            Dim validateuser = Await UserAuthorization.ValidateUser(Me.User, Request, sessionID, ipAddress, False)
            If validateuser.status = False Then
                Return Me.ResponseMessage(validateuser.response)
            End If
            Dim user = validateuser.user

            WebApi_VarsSubsFunc.WriteActivityLog("SessionID: " & sessionID & " -- " & ipAddress & " -- " & "User: " & user.user & " -- " & "REQUEST GET PdvPlusCat -- %", 1, Nothing)


            Dim requri = ActionContext.Request.RequestUri.PathAndQuery()
            Dim reqmethod = ActionContext.Request.Method.ToString

            ' Passes "%" in the position where the single-item Get passes the plu from the route,
            ' and the log line records the same "%".
            Dim JsonData = Await New Pdv_Plus().GetPlus("%", ipAddress, sessionID, requri, user.userid, user.user, cat, noNull, reqmethod)
            Dim deserialized = JsonConvert.DeserializeObject(Of PlusResponse)(JsonData, WebApi_VarsSubsFunc.WebApi_JSONDecimalSettings)

            Dim bsObj = deserialized
            Dim bsMsg = bsObj
            Dim response As Http.HttpResponseMessage
            If bsMsg.status = "200" Then
                response = Request.CreateResponse(HttpStatusCode.OK)
            ElseIf bsMsg.status = "404" Then
                response = Request.CreateResponse(HttpStatusCode.InternalServerError)
            ElseIf bsMsg.status = "500" Then
                response = Request.CreateResponse(HttpStatusCode.InternalServerError)
            Else
                response = Request.CreateResponse(HttpStatusCode.BadRequest)
            End If
            response.Headers.Location = New Uri(Request.RequestUri.ToString)
            response.Content = New StringContent(JsonData, System.Text.Encoding.UTF8, "application/json")
            Return Me.ResponseMessage(response)
        End Function
        <HttpGet>
        <Route("plus/{plu}")>
        <ResponseType(GetType(PlusResponse))>
        Public Async Function [Get](plu As String, Optional cat As String = "0", Optional NoNull As String = "0") As Task(Of IHttpActionResult)


            Dim sessionID As String = Guid.NewGuid.ToString()
            Dim ipAddress As String
            ipAddress = WebApi_GetIpAddress.GetIpAddress
            Dim validateuser = Await UserAuthorization.ValidateUser(Me.User, Request, sessionID, ipAddress, False)
            If validateuser.status = False Then
                Return Me.ResponseMessage(validateuser.response)
            End If
            Dim user = validateuser.user

            WebApi_VarsSubsFunc.WriteActivityLog("SessionID: " & sessionID & " -- " & ipAddress & " -- " & "User: " & user.user & " -- " & "REQUEST GET PdvPlusCat -- " & plu, 1, Nothing)

            Dim requri = ActionContext.Request.RequestUri.PathAndQuery()
            Dim reqmethod = ActionContext.Request.Method.ToString

            ' Unlike the other actions, this result is not deserialized, so the HTTP code does not
            ' depend on the status in the JSON.
            Dim JsonData = Await New Pdv_Plus().GetPlus(plu, ipAddress, sessionID, requri, user.userid, user.user, cat, NoNull, reqmethod)

            Dim response As Http.HttpResponseMessage
            ' This action answers OK with the downstream JSON as the body, whatever status that
            ' JSON carries.
            response = Request.CreateResponse(HttpStatusCode.OK)
            response.Headers.Location = New Uri(Request.RequestUri.ToString)
            response.Content = New StringContent(JsonData, System.Text.Encoding.UTF8, "application/json")
            Return Me.ResponseMessage(response)
        End Function
    End Class
End Namespace
