Imports System.Net
Imports System.Net.Http
Imports System.Web.Http
Imports System.Web.Http.Description
Imports Newtonsoft.Json
Imports CalraRen
Imports Swagger.Net.Annotations

Namespace Controllers
    ''' <summary>
    ''' The Tickets API
    ''' </summary>
    <SwaggerResponse(HttpStatusCode.Unauthorized, "Ha sido negada esta solicitud por falta de autorizacion.")>
    <SwaggerResponse(HttpStatusCode.Forbidden, "No tiene permisos para esta solicitud.")>
    <SwaggerResponse(HttpStatusCode.BadRequest, "Error en solicitud.")>
    <SwaggerResponse(HttpStatusCode.InternalServerError, "Error de aplicacion interno.")>
    <MyAuthorize>
    Public Class TicketsController
        Inherits ApiController

        ''' <summary>
        ''' Initializes a new instance of the <see cref="TicketsController"/> class.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' Get a ticket by folio.
        ''' </summary>
        ''' <param name="folio">Folio to be searched.</param>
        <Route("tickets/{folio}")>
        <ResponseType(GetType(TicketsResponse))>
        <HttpGet>
        Public Function [Get](folio As String) As IHttpActionResult
            ' The new session id links this log line to the backend call made for the same
            ' request.
            Dim mStrSessionId As String = Guid.NewGuid().ToString() 'Nueva sesion
            Dim mStrIpAddress As String = WebApi_GetIPAddress_Owin.GetIpAddress(False) 'IP
            ' This log line is written before user validation, so it is recorded even for callers
            ' that ValidateUser later rejects, and it carries no user name.
            WebApi_VarsSubsFunc.WriteActivityLog("SessionID: " & mStrSessionId & " -- " & mStrIpAddress & " -- REQUEST GET Tickets -- " & folio, 1)

            Dim mStrMethod As String = ActionContext.Request.Method.ToString() 'Metodo http
            Dim mStrAbsoluteUri As String = ActionContext.Request.RequestUri.AbsolutePath
            Dim _Valida As UserValidation = UserAuthorization.ValidateUser(User, Request, mStrSessionId, mStrIpAddress, False)
            ' A rejected validation returns its own prepared response and skips the backend
            ' entirely.
            If Not _Valida.status = True Then Return ResponseMessage(_Valida.response)

            Dim mUserData As User_Data = _Valida.user

            'ejecutamos el comando 
            Dim mStrItem As String = New CalraRen.PdvTickets().GetTicket(folio, mStrSessionId, mStrIpAddress, mStrAbsoluteUri, CStr(mUserData.userid), mUserData.user, mStrMethod)

            ' The backend JSON is parsed only to read its status; the original text is what gets
            ' returned.
            Dim _ValidateItem As TicketsResponse = JsonConvert.DeserializeObject(Of TicketsResponse)(mStrItem)

            Dim _Response As HttpResponseMessage
            ' A False status gives 500 with no body. Otherwise the backend JSON is returned
            ' unchanged with 200.
            If _ValidateItem.status = False Then
                _Response = Request.CreateResponse(HttpStatusCode.InternalServerError)
            Else
                _Response = Request.CreateResponse(HttpStatusCode.OK)
                _Response.Content = New StringContent(mStrItem, System.Text.Encoding.UTF8, "application/json")
            End If
            ' Location is set to the exact request URI, so a call to .../tickets/123 reports
            ' .../tickets/123.
            _Response.Headers.Location = Request.RequestUri

            Return ResponseMessage(_Response)
        End Function


    End Class
End Namespace
