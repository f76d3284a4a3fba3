' Serves a POST that takes QR data from the route, checks the caller, logs the request and passes
' the QR data to Pdv_PagosCertRec.PostPagoCertificado. The caller's role id and user name go along
' with it. The JSON text that call returns is sent back unparsed with status 200, whatever its
' content. The only early exit is a failed user check.
Imports System.Web.Http.Description
Imports Swagger.Net.Annotations
Imports System.Net
Imports System.Net.Http
Imports System.Web.Http

Namespace Controllers

    <SwaggerResponse(HttpStatusCode.Unauthorized, "Ha sido negada esta solicitud por falta de autorizacion.")>
    <SwaggerResponse(HttpStatusCode.Forbidden, "No tiene permisos para esta solicitud.")>
    <SwaggerResponse(HttpStatusCode.BadRequest, "Error en solicitud.")>
    <SwaggerResponse(HttpStatusCode.InternalServerError, "Error de aplicacion interno.")>
    <MyAuthorize>
    Public Class PagosCertRecController
        Inherits ApiController

        <Route("pagocert/{certificado}/{qrdata}")>
        <HttpPost>
        <ResponseType(GetType(PagoCertResponse))>
        <SwaggerProduces("application/json")>
        Async Function PostPagoCer(qrdata As String) As Task(Of IHttpActionResult)

            Dim requestId As String = Guid.NewGuid.ToString
            Dim oStopWatch As New Stopwatch
            oStopWatch.Start()

            Dim localIP As String = GetIpAddress()
            Dim requestMethod = Me.ActionContext.Request.Method.ToString
            Dim requestUri = Me.ActionContext.Request.RequestUri.PathAndQuery

            ' On failure, ValidateUser's own prepared response is returned as it is, so nothing is
            ' logged and the backend is not called.
            Dim validate As UserValidation = Await ValidateUser(Me.User, Request, requestId, localIP, False)
            If validate.status = False Then Return ResponseMessage(validate.response)
            Dim usr As User_Data = validate.user


            WriteActivityLog($"SessionID: {requestId} -- {localIP} -- User: {usr.user} -- REQUEST POST PagoCertificado -- QRCode:{qrdata}", 1, Nothing)

            Dim oPagoCert As New CalraRen.Pdv_PagosCertRec()
            ' Unlike the tickets endpoint, this passes roleId rather than userid.
            Dim Json = Await oPagoCert.PostPagoCertificado(qrdata, requestId, localIP, requestUri, usr.roleId, usr.user, requestMethod)


            Dim response As HttpResponseMessage
            response = Request.CreateResponse(HttpStatusCode.OK)
            response.Content = New StringContent(Json, System.Text.Encoding.UTF8, "application/json")
            Return ResponseMessage(response)


        End Function


    End Class


End Namespace
