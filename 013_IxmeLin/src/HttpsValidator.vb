Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Web.Http.Controllers
Imports System.Web.Http.Filters

''' <summary>
''' Authorization filter that answers 403 with a JSON message for non-HTTPS requests, but only when
''' an instance of this exact type is among the controller's or the action's registered filters.
''' </summary>
Public Class HttpsValidator
    Inherits AuthorizationFilterAttribute

    Public Overrides Sub OnAuthorization(actionContext As HttpActionContext)

        If (actionContext IsNot Nothing) AndAlso (actionContext.Request IsNot Nothing) Then

            ' The scheme test is a case-sensitive ordinal comparison, so only a scheme equal to
            ' "https" passes untouched.
            If Not actionContext.Request.RequestUri.Scheme.Equals(Uri.UriSchemeHttps) Then

                Dim controllerFilters = actionContext.ControllerContext.ControllerDescriptor.GetFilters()
                Dim actionFilters = actionContext.ActionDescriptor.GetFilters()

                ' The match is on the exact type, so a subclass would not count. Controller
                ' filters are checked before action filters, and both branches send the same
                ' reply.
                If (controllerFilters IsNot Nothing) AndAlso (controllerFilters.Any(Function(t) t.GetType() = GetType(HttpsValidator))) Then
                    ' Setting Response stops the pipeline here, so the action never runs.
                    actionContext.Response = actionContext.Request.CreateResponse(HttpStatusCode.Forbidden, New With {.message = "HTTPS Required for this call."}, New MediaTypeHeaderValue("text/json"))
                ElseIf (actionFilters IsNot Nothing) AndAlso (actionFilters.Any(Function(t) t.GetType() = GetType(HttpsValidator))) Then
                    actionContext.Response = actionContext.Request.CreateResponse(HttpStatusCode.Forbidden, New With {.message = "HTTPS Required for this call."}, New MediaTypeHeaderValue("text/json"))
                End If

            End If

        End If

    End Sub


End Class
