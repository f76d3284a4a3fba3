Imports Swagger.Net.Annotations
Imports System.Web.Http.Description
Imports System.Net
Imports System.Net.Http
Imports Newtonsoft.Json
Imports System.Web.Http


Namespace Controllers

    <SwaggerResponse(HttpStatusCode.Unauthorized, "Ha sido negada esta solicitud por falta de autorizacion.")>
    <SwaggerResponse(HttpStatusCode.Forbidden, "No tiene permisos para esta solicitud.")>
    <SwaggerResponse(HttpStatusCode.BadRequest, "Error en solicitud.")>
    <SwaggerResponse(HttpStatusCode.InternalServerError, "Error de aplicacion interno.")>
    <MyAuthorize>
    Public Class TicketsController
        Inherits ApiController

        <Route("tickets/{folio}")>
        <ResponseType(GetType(TicketsResponse))>
        <HttpGet>
        Function [Get](folio As String) As IHttpActionResult

            Dim requestID As String = Guid.NewGuid.ToString
            Dim localIP As String = GetIpAddress()
            ' Logged before validation, so rejected callers are recorded too, without a user name.
            WriteActivityLog($"SessionID: {requestID} -- {localIP} -- REQUEST GET Tickets -- {folio}", 1, Nothing)
            Dim requestMethod As String = Me.ActionContext.Request.Method.ToString
            Dim requestUri As String = Me.ActionContext.Request.RequestUri.PathAndQuery


            '--- Validar permisos de usuario con JWT
            Dim validate As UserValidation = ValidateUser(Me.User, Request, requestID, localIP, False).Result
            ' A failed check returns its prepared response before the backend is queried.
            If validate.status = False Then Return ResponseMessage(validate.response)
            Dim usr As User_Data = validate.user

            Dim Json As String = New CalraRen.PdvTickets().GetTicket(folio, requestID, localIP, requestUri, usr.userid, usr.user, requestMethod)
            ' The parsed object only decides the status code; the body sent back is the raw Json
            ' string, not a reserialized oTickets.
            Dim oTickets = JsonConvert.DeserializeObject(Of TicketsResponse)(Json, WebApi_JSONDecimalSettings)

            Dim response As HttpResponseMessage
            If oTickets.status = False Then
                ' No content is attached here, so a backend failure reaches the client as a bare
                ' 500 without its msg or code.
                response = Request.CreateResponse(HttpStatusCode.InternalServerError)
            Else
                response = Request.CreateResponse(HttpStatusCode.OK)
                response.Content = New StringContent(Json, System.Text.Encoding.UTF8, "application/json")
            End If

            ' Set on both outcomes. For /tickets/A12 this gives /tickets/A12, without the query
            ' string.
            response.Headers.Location = New Uri(Me.Request.RequestUri.GetLeftPart(UriPartial.Path))
            Return ResponseMessage(response)


        End Function
    End Class

End Namespace
