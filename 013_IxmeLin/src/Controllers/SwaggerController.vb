' Answers a GET on the root route with a 302 redirect to the Swagger UI page, and keeps that route
' out of the generated API description.
Imports System.Web.Http

Namespace Controllers
    Public Class SwaggerController
        Inherits ApiController

        <Route("")>
        <HttpGet>
        <System.Web.Http.Description.ApiExplorerSettings(IgnoreApi:=True)>
        Public Function RedirectToSwaggerUi() As Net.Http.HttpResponseMessage

            Dim response = New Net.Http.HttpResponseMessage(Net.HttpStatusCode.Found)

            ' Trimming the trailing slash keeps the target from gaining a double slash: "/" gives
            ' "/swagger/ui/index", and "/app/" gives "/app/swagger/ui/index".
            Dim host As String = Me.ActionContext.Request.RequestUri.AbsolutePath.TrimEnd("/"c)
            response.Headers.Location = New Uri(host & "/swagger/ui/index", UriKind.Relative)

            Return response
        End Function
    End Class
End Namespace
