' Returns a fixed JSON message naming the authenticated user, serving as a check that
' UserAuthorization.ValidateUser accepts the caller. It makes no backend call and writes no
' activity log.
Imports System.Net
Imports System.Net.Http
Imports Newtonsoft.Json
Imports System.Web.Http
Imports IxmeLin.IxmeLin
Imports Swagger.Net.Annotations


Namespace Controllers


    <SwaggerResponse(HttpStatusCode.Unauthorized, "Ha sido negada esta solicitud por falta de autorizacion.")>
    <SwaggerResponse(HttpStatusCode.Forbidden, "No tiene permisos para esta solicitud.")>
    <SwaggerResponse(HttpStatusCode.BadRequest, "Error en solicitud.")>
    <SwaggerResponse(HttpStatusCode.InternalServerError, "Error de aplicacion interno.")>
    <MyAuthorize>
    Public Class TestController
        Inherits ApiController
        ' GET: api/test
        <Route("test")>
        <SwaggerProduces("application/json")>
        <HttpGet>
        Public Function GetAll() As IHttpActionResult
            ' Recuperar los datos de la peticion.
            Dim sMethod = ActionContext.Request.Method.ToString()
            Dim sUri = ActionContext.Request.RequestUri.AbsolutePath

            ' Recuperar los cabeceros del cuerpo de la peticion.
            Dim sGuid = System.Guid.NewGuid.ToString()
            ' No client IP is looked up; ValidateUser receives an empty string in its place.
            Dim sIPAddress = String.Empty

            ' Validacion del usuario para el acceso al API
            Dim ValidateUser = UserAuthorization.ValidateUser(User, Request, sGuid, sIPAddress, False)
            If Not ValidateUser.status Then Return (ResponseMessage(ValidateUser.response))
            Dim userData = ValidateUser.user

            ' The data field holds "USER: " followed by the user name that ValidateUser returned.
            Dim sResult = JsonConvert.SerializeObject(New JSON_Token_ResponseTest With {
                                                .msg = "Test Response.",
                                                .data = "USER: " & userData.user})

            Dim response = Request.CreateResponse(HttpStatusCode.OK)
            response.Content = New StringContent(sResult, Text.Encoding.UTF8, "application/json")
            ' Location simply repeats the request URI.
            response.Headers.Location = New Uri(Request.RequestUri.ToString)
            Return (ResponseMessage(response))

        End Function

    End Class

End Namespace
