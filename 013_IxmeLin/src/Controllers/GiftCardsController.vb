' Exposes gift card operations over HTTP and relays each one to Pdv_CertRec, which returns a JSON
' string that is passed back to the caller. The actions share one path: create a GUID SessionID
' and read the caller's IP, reject malformed input with 400, run UserAuthorization.ValidateUser
' and return its response on failure, write an activity log line, call the backend, then
' deserialize the reply as GiftCardsResponse only to choose the status code. The raw backend
' string, not the deserialized object, becomes the response body. Option Strict Off is what lets
' resp, declared As Object, be read late-bound through resp.count and resp.status.
Option Strict Off
Imports System
Imports System.Collections.Generic
Imports System.Diagnostics.CodeAnalysis
Imports System.Linq
Imports System.Net
Imports System.Net.Http
Imports System.Web.Http
Imports System.Web.Http.Description
Imports Swagger.Net.Annotations
Imports System.Web
Imports System.Web.Http.Filters
Imports CalraRen

Namespace Controllers
    ''' <summary>
    ''' The Swagger attributes document the 401, 403, 400 and 500 outcomes for every action.
    ''' MyAuthorize applies to the whole controller, and each action still calls ValidateUser itself
    ''' to get the User_Data it logs and forwards.
    ''' </summary>
    <SwaggerResponse(HttpStatusCode.Unauthorized, "Ha sido negada esta solicitud por falta de autorizacion.")>
    <SwaggerResponse(HttpStatusCode.Forbidden, "No tiene permisos para esta solicitud.")>
    <SwaggerResponse(HttpStatusCode.BadRequest, "Error en solicitud.")>
    <SwaggerResponse(HttpStatusCode.InternalServerError, "Error de aplicacion interno.")>
    <MyAuthorize>
    Public Class GiftCardsController
        Inherits ApiController

        ''' <summary>
        ''' Lists all cards: GiftcardQueryResponse is called with no card number, which it turns
        ''' into the "All" request.
        ''' </summary>
        <Route("giftcards")>
        <ResponseType(GetType(GiftCardsResponse))>
        <HttpGet()>
        Async Function GetAll() As Task(Of IHttpActionResult)
            ' ResponseMessage wraps whatever HttpResponseMessage the helper built, including its
            ' 400 or an authorization failure.
            Return ResponseMessage(Await GiftcardQueryResponse())
        End Function

        ''' <summary>
        ''' The route value goes straight to the shared query helper, which rejects non-numeric
        ''' numbers with 400 before any authorization check.
        ''' </summary>
        <Route("giftcards/{cardnumber}")>
        <ResponseType(GetType(GiftCardsResponse))>
        <HttpGet()>
        Async Function [Get](cardnumber As String) As Task(Of IHttpActionResult)
            Return ResponseMessage(Await GiftcardQueryResponse(cardnumber))
        End Function

        ''' <summary>
        ''' Hidden from the API explorer. Creates a card from the body and answers 201, 303 or 500
        ''' depending on the backend reply.
        ''' </summary>
        <Route("giftcards")>
        <ResponseType(GetType(GiftCardsResponse))>
        <HttpPost>
        <ApiExplorerSettings(IgnoreApi:=True)>
        Async Function Post(<FromBody()> ByVal value As GiftCard_Post) As Task(Of IHttpActionResult)

            Dim SessionID As String
            SessionID = Guid.NewGuid.ToString
            Dim IpAddress As String
            IpAddress = WebApi_GetIpAddress.GetIpAddress
            Dim ArgumentsJson As String
            ' Serialized before the null check, so a missing body yields the JSON text null here;
            ' it is only used after the checks pass, for the log line and as the backend payload.
            ArgumentsJson = Newtonsoft.Json.JsonConvert.SerializeObject(value).ToString

            If IsNothing(value) Then
                Dim badresp As HttpResponseMessage
                badresp = Request.CreateResponse(HttpStatusCode.BadRequest)
                Return ResponseMessage(badresp)
            End If

            ' cardNumber must parse as a number, e.g. "123456" passes and "12A4" returns 400.
            ' Validation runs before ValidateUser, so bad input never reaches authorization or
            ' logging.
            If Not IsNumeric(value.cardNumber) Then
                Dim badresp As HttpResponseMessage
                badresp = Request.CreateResponse(HttpStatusCode.BadRequest)
                Return ResponseMessage(badresp)
            End If

            ' The HTTP verb and path are forwarded so the backend receives the request context
            ' alongside the user identity.
            Dim method As String = ActionContext.Request.Method.ToString
            Dim pathandquery As String = ActionContext.Request.RequestUri.PathAndQuery
            ' On failure the response prepared by the validation is returned unchanged; user data
            ' is only available past this check.
            Dim userValidation As UserValidation = Await UserAuthorization.ValidateUser(User, Request, SessionID, IpAddress, False)
            If Not userValidation.status Then
                Return ResponseMessage(userValidation.response)
            End If

            Dim user_data As User_Data = userValidation.user

            ' The SessionID in this line is the same one passed to PostGiftCards, which ties the
            ' log entry to the backend call.
            WriteActivityLog("SessionID: " & SessionID & " -- " & IpAddress & " -- User: " & user_data.user & " -- REQUEST POST GiftCards -- " & ArgumentsJson, 1, Nothing)

            Dim sresp As String
            sresp = Await New Pdv_CertRec().PostGiftCards(ArgumentsJson, SessionID, IpAddress, pathandquery, user_data.userid, user_data.user, method)
            Dim resp As Object

            resp = Newtonsoft.Json.JsonConvert.DeserializeObject(Of GiftCardsResponse)(sresp, WebApi_JSONDecimalSettings)

            Dim httpresp As HttpResponseMessage
            ' A count of 0 is treated as no result and mapped to 500; otherwise status selects 201
            ' Created or 303 See Other. For example, count 1 with status False gives 303.
            If resp.count = 0 Then
                httpresp = Request.CreateResponse(HttpStatusCode.InternalServerError)
            ElseIf resp.status Then
                httpresp = Request.CreateResponse(HttpStatusCode.Created)
                httpresp.Content = New StringContent(sresp, System.Text.Encoding.UTF8, "application/json")
            Else
                httpresp = Request.CreateResponse(HttpStatusCode.SeeOther)
            End If

            ' Assigned for every branch, so 500 and 303 responses also carry the backend JSON.
            httpresp.Content = New StringContent(sresp, System.Text.Encoding.UTF8, "application/json")
            ' Location points at the card under this collection, e.g. request URI .../giftcards
            ' plus /123456 gives .../giftcards/123456; it is set whatever the status is.
            httpresp.Headers.Location = New Uri(Request.RequestUri.ToString & "/" & value.cardNumber)
            Return ResponseMessage(httpresp)

        End Function

        ''' <summary>
        ''' Updates the card named in the route from the body and answers 200 or 500. The route
        ''' number is what gets passed to PutGiftcards, alongside the serialized body.
        ''' </summary>
        <Route("giftcards/{cardnumber}")>
        <ResponseType(GetType(GiftCardsResponse))>
        <HttpPut>
        <ApiExplorerSettings(IgnoreApi:=True)>
        Async Function Put(ByVal cardnumber As String, <FromBody()> ByVal value As GiftCard_Put) As Task(Of IHttpActionResult)
            Dim SessionID As String
            SessionID = Guid.NewGuid.ToString
            Dim IpAddress As String
            IpAddress = WebApi_GetIpAddress.GetIpAddress
            Dim ArgumentsJson As String
            ArgumentsJson = Newtonsoft.Json.JsonConvert.SerializeObject(value).ToString

            If IsNothing(value) Then
                Dim badresp As HttpResponseMessage
                badresp = Request.CreateResponse(HttpStatusCode.BadRequest)
                Return ResponseMessage(badresp)
            End If

            If Not IsNumeric(cardnumber) Then
                Dim badresp As HttpResponseMessage
                badresp = Request.CreateResponse(HttpStatusCode.BadRequest)
                Return ResponseMessage(badresp)
            End If

            ' amount has to be numeric and non-zero: "0" passes IsNumeric but is then rejected by
            ' the next check, so only a non-zero amount reaches the backend.
            If Not IsNumeric(value.amount) Then
                Dim badresp As HttpResponseMessage
                badresp = Request.CreateResponse(HttpStatusCode.BadRequest)
                Return ResponseMessage(badresp)
            End If

            If value.amount = 0 Then
                Dim badresp As HttpResponseMessage
                badresp = Request.CreateResponse(HttpStatusCode.BadRequest)
                Return ResponseMessage(badresp)
            End If

            Dim method As String = ActionContext.Request.Method.ToString
            Dim pathandquery As String = ActionContext.Request.RequestUri.PathAndQuery

            Dim userValidation As UserValidation = Await UserAuthorization.ValidateUser(User, Request, SessionID, IpAddress, False)
            If Not userValidation.status Then
                Return ResponseMessage(userValidation.response)
            End If

            Dim user_data As User_Data = userValidation.user

            WriteActivityLog("SessionID: " & SessionID & " -- " & IpAddress & " -- User: " & user_data.user & " -- REQUEST PUT GiftCards -- " & ArgumentsJson, 1, Nothing)

            Dim sresp As String
            sresp = Await New Pdv_CertRec().PutGiftcards(cardnumber, ArgumentsJson, SessionID, IpAddress, pathandquery, user_data.userid, user_data.user, method)
            Dim resp As Object

            resp = Newtonsoft.Json.JsonConvert.DeserializeObject(Of GiftCardsResponse)(sresp, WebApi_JSONDecimalSettings)

            Dim httpresp As HttpResponseMessage
            ' Only a true status gets the backend JSON as body; both failure branches return a 500
            ' with no content.
            If resp.count = 0 Then
                httpresp = Request.CreateResponse(HttpStatusCode.InternalServerError)
            ElseIf resp.status Then
                httpresp = Request.CreateResponse(HttpStatusCode.OK)
                httpresp.Content = New StringContent(sresp, System.Text.Encoding.UTF8, "application/json")
            Else
                httpresp = Request.CreateResponse(HttpStatusCode.InternalServerError)
            End If
            ' Location echoes the request URI itself, since the card is already addressed by it.
            httpresp.Headers.Location = New Uri(Request.RequestUri.ToString)

            Return ResponseMessage(httpresp)
        End Function

        ''' <summary>
        ''' Same validation and backend call as the card-number Put. The only argument to
        ''' PutGiftcards that differs is method, which here carries PATCH.
        ''' </summary>
        <Route("giftcards/{cardnumber}")>
        <ResponseType(GetType(GiftCardsResponse))>
        <HttpPatch>
        <ApiExplorerSettings(IgnoreApi:=True)>
        Async Function Patch(ByVal cardnumber As String, <FromBody()> ByVal value As GiftCard_Put) As Task(Of IHttpActionResult)
            Dim SessionID As String
            SessionID = Guid.NewGuid.ToString
            Dim IpAddress As String
            IpAddress = WebApi_GetIpAddress.GetIpAddress
            Dim ArgumentsJson As String
            ArgumentsJson = Newtonsoft.Json.JsonConvert.SerializeObject(value).ToString

            If IsNothing(value) Then
                Dim badresp As HttpResponseMessage
                badresp = Request.CreateResponse(HttpStatusCode.BadRequest)
                Return ResponseMessage(badresp)
            End If

            If Not IsNumeric(cardnumber) Then
                Dim badresp As HttpResponseMessage
                badresp = Request.CreateResponse(HttpStatusCode.BadRequest)
                Return ResponseMessage(badresp)
            End If

            If Not IsNumeric(value.amount) Then
                Dim badresp As HttpResponseMessage
                badresp = Request.CreateResponse(HttpStatusCode.BadRequest)
                Return ResponseMessage(badresp)
            End If

            If value.amount = 0 Then
                Dim badresp As HttpResponseMessage
                badresp = Request.CreateResponse(HttpStatusCode.BadRequest)
                Return ResponseMessage(badresp)
            End If

            Dim method As String = ActionContext.Request.Method.ToString
            Dim pathandquery As String = ActionContext.Request.RequestUri.PathAndQuery

            Dim userValidation As UserValidation = Await UserAuthorization.ValidateUser(User, Request, SessionID, IpAddress, False)
            If Not userValidation.status Then
                Return ResponseMessage(userValidation.response)
            End If

            Dim user_data As User_Data = userValidation.user

            WriteActivityLog("SessionID: " & SessionID & " -- " & IpAddress & " -- User: " & user_data.user & " -- REQUEST PATCH GiftCards -- " & ArgumentsJson, 1, Nothing)

            Dim sresp As String
            sresp = Await New Pdv_CertRec().PutGiftcards(cardnumber, ArgumentsJson, SessionID, IpAddress, pathandquery, user_data.userid, user_data.user, method)
            Dim resp As Object

            resp = Newtonsoft.Json.JsonConvert.DeserializeObject(Of GiftCardsResponse)(sresp, WebApi_JSONDecimalSettings)

            Dim httpresp As HttpResponseMessage
            If resp.count = 0 Then
                httpresp = Request.CreateResponse(HttpStatusCode.InternalServerError)
            ElseIf resp.status Then
                httpresp = Request.CreateResponse(HttpStatusCode.OK)
                httpresp.Content = New StringContent(sresp, System.Text.Encoding.UTF8, "application/json")
            Else
                httpresp = Request.CreateResponse(HttpStatusCode.InternalServerError)
            End If
            httpresp.Headers.Location = New Uri(Request.RequestUri.ToString)

            Return ResponseMessage(httpresp)
        End Function

        ''' <summary>
        ''' Deletes the card in the route. There is no body, so the card number itself is what gets
        ''' logged.
        ''' </summary>
        <HttpDelete()>
        <Route("giftcards/{cardnumber}")>
        <ResponseType(GetType(GiftCardsResponse))>
        Async Function Delete(ByVal cardnumber As String) As Task(Of IHttpActionResult)
            Dim SessionID As String
            SessionID = Guid.NewGuid.ToString
            Dim IpAddress As String
            IpAddress = WebApi_GetIpAddress.GetIpAddress

            If Not IsNumeric(cardnumber) Then
                Dim badresp As HttpResponseMessage
                badresp = Request.CreateResponse(HttpStatusCode.BadRequest)
                Return ResponseMessage(badresp)
            End If

            Dim method As String = ActionContext.Request.Method.ToString
            Dim pathandquery As String = ActionContext.Request.RequestUri.PathAndQuery

            Dim userValidation As UserValidation = Await UserAuthorization.ValidateUser(User, Request, SessionID, IpAddress, False)
            If Not userValidation.status Then
                Return ResponseMessage(userValidation.response)
            End If

            Dim user_data As User_Data = userValidation.user

            WriteActivityLog("SessionID: " & SessionID & " -- " & IpAddress & " -- User: " & user_data.user & " -- REQUEST DELETE GiftCards -- " & cardnumber, 1, Nothing)

            Dim sresp As String
            sresp = Await New Pdv_CertRec().DeleteGiftcards(cardnumber, SessionID, IpAddress, pathandquery, user_data.userid, user_data.user, method)
            Dim resp As Object

            resp = Newtonsoft.Json.JsonConvert.DeserializeObject(Of GiftCardsResponse)(sresp, WebApi_JSONDecimalSettings)

            Dim httpresp As HttpResponseMessage
            ' Same status mapping as Put, but no Location header is set on any branch.
            If resp.count = 0 Then
                httpresp = Request.CreateResponse(HttpStatusCode.InternalServerError)
            ElseIf resp.status Then
                httpresp = Request.CreateResponse(HttpStatusCode.OK)
                httpresp.Content = New StringContent(sresp, System.Text.Encoding.UTF8, "application/json")
            Else
                httpresp = Request.CreateResponse(HttpStatusCode.InternalServerError)
            End If

            Return ResponseMessage(httpresp)
        End Function

        ''' <summary>
        ''' Changes a card's PIN. Unlike the other writes, authorization and logging run before the
        ''' input check, and the request body text, not the bound object, is forwarded to the
        ''' backend. The literal segment cambioPin is ranked ahead of the {cardnumber} template by
        ''' attribute routing, so this PUT does not reach Put(cardnumber, value).
        ''' </summary>
        <HttpPut()>
        <Route("giftcards/cambioPin")>
        <ResponseType(GetType(GiftCardsResponse))>
        Async Function Put(<FromBody()> ByVal value As GiftCard_ChangePin) As Task(Of IHttpActionResult)
            Dim SessionID As String
            SessionID = Guid.NewGuid.ToString
            Dim IpAddress As String
            IpAddress = WebApi_GetIpAddress.GetIpAddress

            Dim method As String = ActionContext.Request.Method.ToString
            Dim pathandquery As String = ActionContext.Request.RequestUri.PathAndQuery

            Dim userValidation As UserValidation = Await UserAuthorization.ValidateUser(User, Request, SessionID, IpAddress, False)
            If Not userValidation.status Then
                Return ResponseMessage(userValidation.response)
            End If

            Dim user_data As User_Data = userValidation.user
            Dim bodydata As String
            ' Both paths of the Try block below overwrite this value before it is used.
            bodydata = Await Request.Content.ReadAsStringAsync()

            Dim ArgumentsJson As String
            ArgumentsJson = bodydata

            ' Disposed in Finally whether the copy succeeds or throws.
            Dim memorystream = New IO.MemoryStream()
            Try

                '***** SECCION PARA LEER EL CUERPO DEL REQUEST AL CONTROLADOR WEB PARA OBTENER LOS PARAMETROS DEL BODY DE LA PETICION

                ' Self-hosted (OWIN) there is no IIS context and binding has read the body: the bound value stands for it.
                If Not Me.Request.Properties.ContainsKey("MS_HttpContext") Then ArgumentsJson = Newtonsoft.Json.JsonConvert.SerializeObject(value) : Exit Try
                Dim response As HttpContextBase = CType(Me.Request.Properties("MS_HttpContext"), HttpContextBase)

                ' Rewinding to the start lets CopyTo capture the whole body even if an earlier
                ' reader left the stream position at the end.
                response.Request.InputStream.Seek(0, IO.SeekOrigin.Begin)
                response.Request.InputStream.CopyTo(memorystream)

                ' The copied bytes are decoded as UTF-8; a body sent in another encoding would be
                ' mis-read here.
                ArgumentsJson = System.Text.Encoding.UTF8.GetString(memorystream.ToArray())

                '******************************************************************************************************************

            Finally
                If Not memorystream Is Nothing Then memorystream.Dispose()
            End Try

            WriteActivityLog("SessionID: " & SessionID & " -- " & IpAddress & " -- User: " & user_data.user & " -- REQUEST " & method & " " & pathandquery, 1, Nothing)

            ' Runs after the log line, so a request with a missing body or a non-numeric
            ' cardnumber is still logged before getting 400.
            If IsNothing(value) OrElse Not IsNumeric(value.cardnumber) Then
                Dim badresp As HttpResponseMessage
                badresp = Request.CreateResponse(HttpStatusCode.BadRequest)
                Return ResponseMessage(badresp)
            End If

            Dim sresp As String
            sresp = Await New Pdv_CertRec().PutGiftcardChangePin(ArgumentsJson, SessionID, IpAddress, pathandquery, user_data.userid, user_data.user, method)
            Dim resp As GiftCardsResponse

            resp = Newtonsoft.Json.JsonConvert.DeserializeObject(Of GiftCardsResponse)(sresp, WebApi_JSONDecimalSettings)

            Dim httpresp As HttpResponseMessage
            ' Here count 0 becomes 400 rather than 500, and status is not consulted: any non-zero
            ' count gives 200. The backend JSON is the body in both cases.
            If resp.count = 0 Then
                httpresp = Request.CreateResponse(HttpStatusCode.BadRequest)
            Else
                httpresp = Request.CreateResponse(HttpStatusCode.OK)
            End If
            httpresp.Content = New StringContent(sresp, System.Text.Encoding.UTF8, "application/json")
            Return ResponseMessage(httpresp)
        End Function

        ''' <summary>
        ''' Shared by both GETs. A missing card number means "All"; the log uses that label while
        ''' GetGiftCards still receives the original argument, so for the list request it gets
        ''' Nothing.
        ''' </summary>
        Private Async Function GiftcardQueryResponse(Optional ByVal cardnumber As String = Nothing) As Task(Of HttpResponseMessage)
            Dim SessionID As String
            SessionID = Guid.NewGuid.ToString
            Dim IpAddress As String

            Dim requestcardnumber As String

            ' With a String operand, = Nothing also matches an empty string, so "" is treated like
            ' a missing number and becomes "All".
            If cardnumber = Nothing Then
                requestcardnumber = "All"
            Else
                requestcardnumber = cardnumber
            End If

            IpAddress = WebApi_GetIpAddress.GetIpAddress

            ' Passes numeric values and the literal "All": e.g. "987" or "All" continue, "abc"
            ' returns 400. A route value of exactly "All" therefore also gets through and reaches
            ' GetGiftCards as "All".
            If Not IsNumeric(requestcardnumber) AndAlso requestcardnumber <> "All" Then
                Return Request.CreateResponse(HttpStatusCode.BadRequest)
            End If

            Dim method As String = ActionContext.Request.Method.ToString
            Dim pathandquery As String = ActionContext.Request.RequestUri.PathAndQuery

            Dim userValidation As UserValidation = Await UserAuthorization.ValidateUser(User, Request, SessionID, IpAddress, False)
            If Not userValidation.status Then
                Return userValidation.response
            End If

            Dim user_data As User_Data = userValidation.user

            WriteActivityLog("SessionID: " & SessionID & " -- " & IpAddress & " -- User: " & user_data.user & " -- REQUEST GET GiftCards -- " & requestcardnumber, 1, Nothing)

            Dim sresp As String
            sresp = Await New Pdv_CertRec().GetGiftCards(cardnumber, SessionID, IpAddress, pathandquery, user_data.userid, user_data.user, method)

            Dim resp As Object

            resp = Newtonsoft.Json.JsonConvert.DeserializeObject(Of GiftCardsResponse)(sresp, WebApi_JSONDecimalSettings)

            ' The count check has an empty body, so every reply reaching this point becomes 200,
            ' even one with count 0.
            If resp.count = 0 Then
            End If

            Dim httpresp As HttpResponseMessage
            httpresp = Request.CreateResponse(HttpStatusCode.OK)
            httpresp.Content = New StringContent(sresp, System.Text.Encoding.UTF8, "application/json")
            httpresp.Headers.Location = New Uri(Request.RequestUri.ToString)
            Return httpresp
        End Function

    End Class
End Namespace
