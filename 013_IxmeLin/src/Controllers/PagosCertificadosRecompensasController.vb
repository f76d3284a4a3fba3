' Provides three authorized HTTP endpoints: gift card redemption, reward redemption, and ticket
' lookup by QR data. Each action runs the same sequence. It creates a per-request GUID and
' captures the client IP, HTTP method and path, then validates the user through
' UserAuthorization.ValidateUser and writes an activity log line. Next it checks the route
' parameters and delegates to Pdv_PagosCertRec. The JSON text that call returns is parsed only to
' read its status, which selects the HTTP code, while the unchanged text becomes the response
' body.
Imports CalraRen
Imports System.Net
Imports System.Net.Http
Imports System.Web.Http
Imports Newtonsoft.Json
Imports Swagger.Net.Annotations

Namespace Controllers
    <SwaggerResponse(HttpStatusCode.Unauthorized, "Ha sido negada esta solicitud por falta de autorizacion.")>
    <SwaggerResponse(HttpStatusCode.Forbidden, "No tiene permisos para esta solicitud.")>
    <SwaggerResponse(HttpStatusCode.BadRequest, "Error en solicitud.")>
    <SwaggerResponse(HttpStatusCode.InternalServerError, "Error de aplicacion interno.")>
    <MyAuthorize>
    Public Class PagosCertificadosRecompensasController
        Inherits ApiController
        ''' <summary>
        ''' Gift card redemption. The card, qrdata and note values must all pass IsNumeric. The call
        ''' to PostPagoCard passes 0 as its fifth argument, where the reward route passes 1; that
        ''' flag is the only difference in the downstream call between the two routes.
        ''' </summary>
        <Route("redeem/giftcard/{card}/{qrdata}/{note}")>
        <SwaggerResponse(HttpStatusCode.OK, "Transaccion aceptada.", GetType(PagoCertRecResponse))>
        <SwaggerProduces("application/json")>
        <HttpPost>
        Public Async Function PostPagoCer(card As String, qrdata As String, note As String) As Threading.Tasks.Task(Of IHttpActionResult)
            ' The same GUID is logged as SessionID and passed downstream as the transaction id, so
            ' the log line and the backend call can be matched for one request.
            Dim TransactionID As String = Guid.NewGuid().ToString()
            Dim ipAdress As String = WebApi_GetIpAddress.GetIpAddress()

            Dim methodval As String = Me.ActionContext.Request.Method.ToString()
            Dim uriRequest As String = Me.ActionContext.Request.RequestUri.PathAndQuery
            'Validamos usuario
            Dim userValidate As UserValidation = Await UserAuthorization.ValidateUser(Me.User, Me.Request, TransactionID, ipAdress, False)
            ' On failed validation, the response built by ValidateUser is returned as is, before
            ' any logging or parameter checks.
            If Not userValidate.status Then
                Return ResponseMessage(userValidate.response)
            End If
            ' Validation has to come before the log write, because the log line reads the
            ' validated user's name.
            Dim _user As User_Data = userValidate.user
            'escribimos log
            WriteActivityLog("SessionID: " & TransactionID & " -- " & ipAdress & " -- User: " & _user.user & " -- REQUEST " & methodval & " " & uriRequest & " -- QRCode:" & qrdata, 1, Nothing)
            ' These checks run after the log write, so rejected requests still appear in the
            ' activity log. IsNumeric accepts any string Visual Basic can convert to a number, not
            ' only plain digit strings.
            If Not IsNumeric(card) Then
                Return ResponseMessage(Request.CreateResponse(HttpStatusCode.BadRequest))
            End If
            If Not IsNumeric(qrdata) Then
                Return ResponseMessage(Request.CreateResponse(HttpStatusCode.BadRequest))
            End If
            If Not IsNumeric(note) Then
                Return ResponseMessage(Request.CreateResponse(HttpStatusCode.BadRequest))
            End If

            Dim objPagosCertRec = New Pdv_PagosCertRec
            Dim TextPost As String = Await objPagosCertRec.PostPagoCard(card, qrdata, note, TransactionID, 0, ipAdress, uriRequest, _user.roleId, _user.user, methodval)
            ' Only the status field of the deserialized object is read. The decimal settings
            ' govern how numeric values in the text are parsed.
            Dim objAd As PagoCertRecResponse = JsonConvert.DeserializeObject(Of PagoCertRecResponse)(TextPost, WebApi_JSONDecimalSettings)
            Dim resp As HttpResponseMessage
            ' Maps the backend status to the HTTP code: 200, 404, 400 and 500 map directly. Any
            ' other value, for example 403, falls through to OK.
            If objAd.status = 200 Then
                resp = Request.CreateResponse(HttpStatusCode.OK)
            ElseIf objAd.status = 404 Then
                resp = Request.CreateResponse(HttpStatusCode.NotFound)
            ElseIf objAd.status = 400 Then
                resp = Request.CreateResponse(HttpStatusCode.BadRequest)
            ElseIf objAd.status = 500 Then
                resp = Request.CreateResponse(HttpStatusCode.InternalServerError)
            Else
                resp = Request.CreateResponse(HttpStatusCode.OK)
            End If

            ' The body is the backend's original JSON text, so the client sees the same status
            ' field that chose the HTTP code.
            resp.Content = New StringContent(TextPost, System.Text.Encoding.UTF8, "application/json")
            Return ResponseMessage(resp)
        End Function
        ''' <summary>
        ''' Reward redemption. Only card and qrdata are checked with IsNumeric here; note is passed
        ''' downstream without a numeric check.
        ''' </summary>
        <Route("redeem/reward/{card}/{qrdata}/{note}")>
        <SwaggerResponse(HttpStatusCode.OK, "Transaccion aceptada.", GetType(PagoCertRecResponse))>
        <SwaggerProduces("application/json")>
        <HttpPost>
        Public Async Function PostPagoRec(card As String, qrdata As String, note As String) As Threading.Tasks.Task(Of IHttpActionResult)
            Dim TransactionID As String = Guid.NewGuid().ToString()
            Dim ipAdress As String = WebApi_GetIpAddress.GetIpAddress()
            Dim methodval As String = Me.ActionContext.Request.Method.ToString()
            Dim uriRequest As String = Me.ActionContext.Request.RequestUri.PathAndQuery
            'Validamos usuario
            Dim userValidate As UserValidation = Await UserAuthorization.ValidateUser(Me.User, Me.Request, TransactionID, ipAdress, False)
            If Not userValidate.status Then
                Return ResponseMessage(userValidate.response)
            End If
            Dim _user As User_Data = userValidate.user
            'escribimos log
            WriteActivityLog("SessionID: " & TransactionID & " -- " & ipAdress & " -- User: " & _user.user & " -- REQUEST " & methodval & " " & uriRequest & " -- QRCode:" & qrdata, 1, Nothing)
            If Not IsNumeric(card) Then
                Return ResponseMessage(Request.CreateResponse(HttpStatusCode.BadRequest))
            End If
            If Not IsNumeric(qrdata) Then
                Return ResponseMessage(Request.CreateResponse(HttpStatusCode.BadRequest))
            End If

            Dim objPagosCertRec = New Pdv_PagosCertRec
            ' Passes 1 as the fifth argument to PostPagoCard, where the gift card route passes 0.
            Dim TextPost As String = Await objPagosCertRec.PostPagoCard(card, qrdata, note, TransactionID, 1, ipAdress, uriRequest, _user.roleId, _user.user, methodval)
            Dim objAd As PagoCertRecResponse = JsonConvert.DeserializeObject(Of PagoCertRecResponse)(TextPost, WebApi_JSONDecimalSettings)
            Dim resp As HttpResponseMessage
            ' The same status mapping as the gift card route: unlisted status values still produce
            ' OK.
            If objAd.status = 200 Then
                resp = Request.CreateResponse(HttpStatusCode.OK)
            ElseIf objAd.status = 404 Then
                resp = Request.CreateResponse(HttpStatusCode.NotFound)
            ElseIf objAd.status = 400 Then
                resp = Request.CreateResponse(HttpStatusCode.BadRequest)
            ElseIf objAd.status = 500 Then
                resp = Request.CreateResponse(HttpStatusCode.InternalServerError)
            Else
                resp = Request.CreateResponse(HttpStatusCode.OK)
            End If

            resp.Content = New StringContent(TextPost, System.Text.Encoding.UTF8, "application/json")
            Return ResponseMessage(resp)
        End Function
        ''' <summary>
        ''' Ticket lookup. The qrdata value must be numeric and exactly 26 characters long before
        ''' the backend is called.
        ''' </summary>
        <Route("redeem/ticket/{qrdata}")>
        <SwaggerResponse(HttpStatusCode.OK, "", GetType(List(Of cuentaPos)))>
        <SwaggerProduces("application/json")>
        <HttpGet>
        Public Async Function TicketInfo(qrdata As String) As Threading.Tasks.Task(Of IHttpActionResult)
            Dim TransactionID As String = Guid.NewGuid().ToString()
            Dim ipAdress As String = WebApi_GetIpAddress.GetIpAddress()
            Dim methodval As String = Me.ActionContext.Request.Method.ToString()
            Dim uriRequest As String = Me.ActionContext.Request.RequestUri.PathAndQuery
            'Validamos usuario
            Dim userValidate As UserValidation = Await UserAuthorization.ValidateUser(Me.User, Me.Request, TransactionID, ipAdress, False)
            If Not userValidate.status Then
                Return ResponseMessage(userValidate.response)
            End If
            Dim _user As User_Data = userValidate.user
            'escribimos log
            WriteActivityLog("SessionID: " & TransactionID & " -- " & ipAdress & " -- User: " & _user.user & " -- REQUEST " & methodval & " " & uriRequest & " -- QRCode:" & qrdata, 1, Nothing)
            If Not IsNumeric(qrdata) Then
                Return ResponseMessage(Request.CreateResponse(HttpStatusCode.BadRequest))
            End If
            ' This runs after the numeric check. A 25-digit string passes IsNumeric but is
            ' rejected here with 400.
            If qrdata.Length <> 26 Then
                Return ResponseMessage(Request.CreateResponse(HttpStatusCode.BadRequest))
            End If

            Dim objPagosCertRec = New Pdv_PagosCertRec
            Dim TextPost As String = Await objPagosCertRec.GetTicketInfo(qrdata, TransactionID, ipAdress, uriRequest, _user.roleId, _user.user, methodval)
            ' The text is parsed as TicketResponse rather than PagoCertRecResponse, but again only
            ' its status is read.
            Dim objAd As TicketResponse = JsonConvert.DeserializeObject(Of TicketResponse)(TextPost, WebApi_JSONDecimalSettings)
            Dim resp As HttpResponseMessage

            ' Unlike the redemption routes, there is no explicit 400 branch here. A status of 400,
            ' or any unlisted value, reaches the Else branch and becomes BadRequest rather than
            ' OK.
            If objAd.status = 200 Then
                resp = Request.CreateResponse(HttpStatusCode.OK)
            ElseIf objAd.status = 404 Then
                resp = Request.CreateResponse(HttpStatusCode.NotFound)
            ElseIf objAd.status = 500 Then
                resp = Request.CreateResponse(HttpStatusCode.InternalServerError)
            Else
                resp = Request.CreateResponse(HttpStatusCode.BadRequest)
            End If
            ' As in the other actions, the raw backend text is returned as the JSON body, whatever
            ' HTTP code was chosen.
            resp.Content = New StringContent(TextPost, System.Text.Encoding.UTF8, "application/json")
            Return ResponseMessage(resp)
        End Function
    End Class
End Namespace
