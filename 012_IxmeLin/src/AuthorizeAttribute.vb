Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Text
Imports System.Web.Http.Controllers
Imports System.Web.Http.Owin
Imports Newtonsoft.Json
Imports CalraRen

''' <summary>
''' Authorize an Attribute.
''' </summary>
''' <seealso cref="System.Web.Http.AuthorizeAttribute" />
Public Class AuthorizeAttribute
    Inherits System.Web.Http.AuthorizeAttribute

    ''' <summary>Processes requests that fail authorization.</summary>
    ''' <param name="actionContext">The context.</param>
    Protected Overrides Sub HandleUnauthorizedRequest(ByVal actionContext As HttpActionContext)

        ' Web API calls this only when IsAuthorized returned False, and the two branches split
        ' that failure by identity. A caller with no authenticated OWIN identity gets 401. An
        ' authenticated caller who failed the base user or role checks gets 403.
        If Not (CType(actionContext.Request, HttpRequestMessage).GetOwinContext().Request.User.Identity.IsAuthenticated) Then
            ' The base call sets its own 401 response, which stays only until the response is
            ' replaced further down, after the failure has been recorded.
            MyBase.HandleUnauthorizedRequest(actionContext)

            Dim mStrToken As String = String.Empty

            With actionContext.Request
                Dim _headers As HttpRequestHeaders = .Headers
                Dim _method As String = .Method.ToString

                If _headers.Contains("Authorization") Then
                    ' Only the first Authorization header value is used. When the header is
                    ' absent, the token stays the empty string, and that is what gets recorded.
                    mStrToken = _headers.GetValues("Authorization").FirstOrDefault.ToString()
                End If

                ' Strips the scheme so the stored token is the bare credential: "Bearer abc123" is
                ' recorded as "abc123". Values with any other scheme are recorded unchanged.
                If mStrToken.StartsWith("Bearer ") Then
                    mStrToken = mStrToken.Replace("Bearer ", "")
                End If

                ' Records the rejected call with its path, HTTP method, numeric status and status
                ' name (401, "Unauthorized"), the client IP with surrounding whitespace trimmed,
                ' and the token.
                AddCardexTokens(actionContext.Request.RequestUri.AbsolutePath, _method, HttpStatusCode.Unauthorized, HttpStatusCode.Unauthorized.ToString, WebApi_GetIPAddress_Owin.GetIpAddress(False).Trim, mStrToken)
            End With
            Dim _ip As String = WebApi_GetIPAddress_Owin.GetIpAddress(False)
            WriteActivityLog(_ip & " -- " & mStrTokenUserName & " -- " & HttpStatusCode.Unauthorized & " -- " & HttpStatusCode.Unauthorized.ToString & " -- Authorization has been denied for this request.", 9)
            'we will write an json object to the response, depends on your requirement you can change following lines.
            Dim mStr As String = JsonConvert.SerializeObject(New With {.Message = "Authorization has been denied for this request."})
            ' Assigning a response here stops the pipeline, so the action never runs and the
            ' client receives this JSON body, {"Message":"Authorization has been denied for this
            ' request."}.
            actionContext.Response = New HttpResponseMessage()
            actionContext.Response.StatusCode = HttpStatusCode.Unauthorized
            actionContext.Response.Content = New StringContent(mStr, Encoding.UTF8, "application/json")
        Else
            ' Authenticated but rejected: the token is extracted and recorded the same way as
            ' above, but with 403/Forbidden, so the log separates identity failures from
            ' permission failures.
            Dim mStrToken As String = String.Empty

            With actionContext.Request
                Dim _headers As HttpRequestHeaders = .Headers
                Dim _method As String = .Method.ToString

                If _headers.Contains("Authorization") Then
                    mStrToken = _headers.GetValues("Authorization").FirstOrDefault.ToString()
                End If

                If mStrToken.StartsWith("Bearer ") Then
                    mStrToken = mStrToken.Replace("Bearer ", "")
                End If

                AddCardexTokens(actionContext.Request.RequestUri.AbsolutePath, _method, HttpStatusCode.Forbidden, HttpStatusCode.Forbidden.ToString, WebApi_GetIPAddress_Owin.GetIpAddress(False).Trim, mStrToken)
            End With
            Dim _ip As String = WebApi_GetIPAddress_Owin.GetIpAddress(False)
            WriteActivityLog(_ip & " -- " & mStrTokenUserName & " -- " & HttpStatusCode.Forbidden & " -- " & HttpStatusCode.Forbidden.ToString & " -- Client authenticated but does not have permission to access the requested resource.", 9)
            'we will write an json object to the response, depends on your requirement you can change following lines.
            Dim mStr As String = JsonConvert.SerializeObject(New With {.Message = "Client authenticated but does not have permission to access the requested resource."})
            actionContext.Response = New HttpResponseMessage()
            actionContext.Response.StatusCode = HttpStatusCode.Forbidden
            actionContext.Response.Content = New StringContent(mStr, Encoding.UTF8, "application/json")
        End If


    End Sub

    Public Overrides Sub OnAuthorization(ByVal actionContext As HttpActionContext)

        ' An AllowAnonymous marker on either the action or its controller skips every check and
        ' every log write, including the successful-access record below.
        If actionContext.ActionDescriptor.GetCustomAttributes(Of System.Web.Http.AllowAnonymousAttribute)().Any() OrElse
           actionContext.ControllerContext.ControllerDescriptor.GetCustomAttributes(Of System.Web.Http.AllowAnonymousAttribute)().Any() Then
            Return
        End If

        'Validar que la solicitud es autorizada.
        If Not IsAuthorized(actionContext) Then
            HandleUnauthorizedRequest(actionContext)
        Else

            ' Successful access is also recorded, with 202/Accepted as the logged status. This is
            ' only a log value and does not change the status the action actually returns.
            Dim mStrToken As String = String.Empty

            With actionContext.Request
                Dim _headers As HttpRequestHeaders = .Headers
                Dim _method As String = .Method.ToString

                If _headers.Contains("Authorization") Then
                    mStrToken = _headers.GetValues("Authorization").FirstOrDefault.ToString()
                End If

                If mStrToken.StartsWith("Bearer ") Then
                    mStrToken = mStrToken.Replace("Bearer ", "")
                End If

                Dim mUri As String = actionContext.Request.RequestUri.AbsolutePath
                ' The flag is set by the IsAuthorized override in MyAuthorizeAttribute during this
                ' same call, so it must be read after IsAuthorized has run. When it is set, the
                ' literal "DEBUG MODE" is recorded instead of the real token.
                If mStrAuthorizationOverride Then
                    mStrToken = "DEBUG MODE"
                End If 'debug forced mode 
                Dim mStrIpAddress As String = WebApi_GetIPAddress_Owin.GetIpAddress(False)
                AddCardexTokens(mUri, _method, HttpStatusCode.Accepted, HttpStatusCode.Accepted.ToString, mStrIpAddress.Trim, mStrToken)
                WriteActivityLog(mStrIpAddress & " -- " & mStrTokenUserName & " -- " & HttpStatusCode.Accepted & " -- " & HttpStatusCode.Accepted.ToString, 9)
            End With
        End If
    End Sub


End Class

''' <seealso cref="System.Web.Http.AuthorizeAttribute" />
Public Class MyAuthorizeAttribute
    Inherits AuthorizeAttribute

    ''' <summary>
    ''' Runs inside the inherited OnAuthorization, which reads the flag written here immediately
    ''' afterward to decide what token text to record.
    ''' </summary>
    Protected Overrides Function IsAuthorized(actioncontext As HttpActionContext) As Boolean
        ' Reset on every call so that a True value left by an earlier request does not carry into
        ' this one when debug is off.
        mStrAuthorizationOverride = False
        'DEBUG PERMISSIONS
        If WebApi_VarsSubsFunc.GetDebugVar() Then
            mStrAuthorizationOverride = True
            ' With the debug variable on, every request passes without consulting the identity,
            ' users or roles, and HandleUnauthorizedRequest is never reached.
            Return True
        Else

            'default authorize checks here
            Return MyBase.IsAuthorized(actioncontext)
        End If
    End Function
End Class


''' <summary>
''' Validar si se solicita las llamada HTTPS en todas las llamadas
''' </summary>
Public Class RequireHttpsAttribute
    Inherits System.Web.Http.Filters.AuthorizationFilterAttribute

    ''' <summary>
    ''' Se encontró en la solicitud una solicitud HTTP y fallo esta validación.
    ''' </summary>
    ''' <param name="actionContext">The context.</param>
    Public Overrides Sub OnAuthorization(ByVal actionContext As HttpActionContext)
        ' Any scheme other than https, such as a plain http request, is answered with 403 and a
        ' plain-text body. The base filter runs only for https requests.
        If (Not actionContext.Request.RequestUri.Scheme = Uri.UriSchemeHttps) Then

            actionContext.Response = New HttpResponseMessage(HttpStatusCode.Forbidden) With {
                .ReasonPhrase = "HTTPS Required for this call",
                .Content = New StringContent("HTTPS Required for this call")
            }
        Else
            MyBase.OnAuthorization(actionContext)
        End If
    End Sub
End Class

Public Class HttpsValidator
    Inherits System.Web.Http.Filters.AuthorizationFilterAttribute

    Public Overrides Sub OnAuthorization(ByVal actionContext As HttpActionContext)

        ' A missing context or request falls through with no response set, so the request
        ' continues.
        If actionContext IsNot Nothing AndAlso actionContext.Request IsNot Nothing AndAlso actionContext.Request.RequestUri.Scheme.Equals(Uri.UriSchemeHttps) = False Then
            'Cuando no es Https

            Dim controllerFilters = actionContext.ControllerContext.ControllerDescriptor.GetFilters()
            Dim actionFilters = actionContext.ActionDescriptor.GetFilters()

            ' The type comparison is exact, so a subclass of HttpsValidator registered on the
            ' controller or action does not count. The check blocks only when this exact filter is
            ' found at one of those two scopes.
            Dim isSecureValidatorOnController = controllerFilters IsNot Nothing AndAlso (controllerFilters.Where(Function(filter) filter.[GetType]() = GetType(HttpsValidator)).Count() > 0)
            Dim isSecureValidatorOnMethod = actionFilters IsNot Nothing AndAlso (actionFilters.Where(Function(filter) filter.[GetType]() = GetType(HttpsValidator)).Count() > 0)

            If isSecureValidatorOnController OrElse isSecureValidatorOnMethod Then

                'NOTE:Otras opciones son enviar correo, log, etc
                Dim message = New With {.Message = "HTTPS Required for this call."}
                ' The explicit text/json media type picks the formatter directly instead of
                ' negotiating from the Accept header. The body becomes {"Message":"HTTPS Required
                ' for this call."}.
                actionContext.Response = actionContext.Request.CreateResponse(HttpStatusCode.Forbidden, message, New MediaTypeHeaderValue("text/json"))
            End If
        End If

    End Sub

End Class
