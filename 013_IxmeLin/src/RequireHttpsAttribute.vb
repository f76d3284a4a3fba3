Imports System.Net.Http
Imports System.Web.Http.Controllers
Imports System.Web.Http.Filters

''' <summary>
''' Rejects any request whose scheme is not exactly "https". The 403 carries the message as both
''' reason phrase and plain-text body.
''' </summary>
Public Class RequireHttpsAttribute
    Inherits AuthorizationFilterAttribute

    Public Overrides Sub OnAuthorization(actionContext As HttpActionContext)

        If Not Object.Equals(actionContext.Request.RequestUri.Scheme, Uri.UriSchemeHttps) Then
            actionContext.Response = New HttpResponseMessage(Net.HttpStatusCode.Forbidden) With
            {
             .ReasonPhrase = "HTTPS Required for this call",
             .Content = New StringContent("HTTPS Required for this call")
            }
        Else
            ' HTTPS requests continue to the base authorization.
            MyBase.OnAuthorization(actionContext)
        End If

    End Sub

End Class
