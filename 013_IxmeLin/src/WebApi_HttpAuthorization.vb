Imports Sys = System
Imports Net = System.Net
Imports NetHttp = System.Net.Http
Imports NetHFrmt = System.Net.Http.Formatting
Imports NetHUri = System.Net.Http.Headers
Imports NetHttpHdr = System.Net.Http.Headers
Imports Hdr = System.Web.Http
Imports WebHCntrls = System.Web.Http.Controllers
Imports Newtonsoft.Json
Imports System.Net.Http
Imports System.Security.Claims

''' <summary>
''' Web API authorization filter that admits a request by either an API key header or a bearer-token
''' principal, and answers every rejection with its own JSON body. OnAuthorization picks the path:
''' if an X-Api-Key or Api-Key header is present, the key is compared with mStrApiKey; otherwise the
''' "aud" claim is checked against the request path before IsAuthorized runs. Each failure goes to
''' one of three handlers, which set a 401 or 403 response on actionContext.Response and then pass
''' the path, verb, status, client IP and token to AddCardexTokens and a line to WriteActivityLog.
''' Accepted requests are passed on the same way with status 202. The shared flag
''' mStrAuthorizationOverride, set by MyAuthorizeAttribute.IsAuthorized, makes accepted requests
''' pass "DEBUG MODE" in place of the real token or key.
''' </summary>
Public Class AuthorizeAttribute
    Inherits Hdr.AuthorizeAttribute


    ''' <summary>
    ''' Interface to external calls for HandleUnauthorizdeRequest
    ''' </summary>
    ''' <param name="actionContext"></param>
    Private Sub OnHandleUnauthorizedRequest(ByVal actionContext As System.Web.Http.Controllers.HttpActionContext)
        ' Runs the framework's default unauthorized handling, which sets a 401 response. Each
        ' caller here then assigns its own JSON response to actionContext.Response, replacing that
        ' default.
        MyBase.HandleUnauthorizedRequest(actionContext)
    End Sub


    ''' <summary>
    ''' Handle the no Bearer token case here
    ''' </summary>
    ''' <param name="actionContext"></param>
    Protected Overrides Async Sub HandleUnauthorizedRequest(ByVal actionContext As Hdr.Controllers.HttpActionContext)

        ' User is not logged in, so access is denied
        If Not actionContext.Request.GetOwinContext().Request.User.Identity.IsAuthenticated Then
            ' This branch is for an anonymous identity. The base handler runs first, and the token
            ' is read only so it can be passed on below.
            OnHandleUnauthorizedRequest(actionContext)
            Dim myToken As String = String.Empty
            Dim Request As Net.Http.HttpRequestMessage = actionContext.Request

            Dim headers As NetHUri.HttpRequestHeaders = Request.Headers
            Dim MethodVerb As String = Request.Method.ToString
            If headers.Contains("Authorization") Then
                ' Only the first Authorization header value is used.
                myToken = headers.GetValues("Authorization").FirstOrDefault.ToString
            End If
            ' Strips the scheme, so "Bearer abc123" becomes "abc123". A header without that prefix
            ' is passed on as it is.
            If myToken.StartsWith("Bearer ") Then
                myToken = myToken.Replace("Bearer ", "")
            End If
            Dim NewResposeData = JsonConvert.SerializeObject(New With {.message = "Authorization has been denied for this request."})
            ' The response is assigned before the first Await. Because this is an Async Sub, that
            ' assignment is already in place when control returns to OnAuthorization.
            actionContext.Response = New Net.Http.HttpResponseMessage() With {
             .StatusCode = Net.HttpStatusCode.Unauthorized,
             .Content = New Net.Http.StringContent(NewResposeData, System.Text.Encoding.UTF8, "application/json")
         }
            ' The seventh argument is 1 for the 401 paths in this class, 2 for the 403 path and 3
            ' for accepted requests. False and an empty header name mark a request that did not
            ' use an API key.
            Await AddCardexTokens(actionContext.Request.RequestUri.PathAndQuery, MethodVerb, 401, Net.HttpStatusCode.Unauthorized.ToString, GetIpAddress().Trim, myToken, 1, False, "")
            WriteActivityLog(GetIpAddress() & " -- " & mStrTokenUserName & " -- " & Request.RequestUri.PathAndQuery & " -- " & 401 & " -- " & Net.HttpStatusCode.Unauthorized.ToString & " -- " & "Authorization has been denied for this request.", 9, Nothing)
            ' Returning here keeps the 403 code below from overwriting the 401 for anonymous
            ' users.
            Return
        End If
        ' Reached for an authenticated principal that IsAuthorized rejected. The base handler is
        ' not called, so the only response is the 403 set below.
        Dim Request2 As Net.Http.HttpRequestMessage = actionContext.Request
        Dim myToken2 As String = String.Empty
        Dim headers2 As NetHUri.HttpRequestHeaders = Request2.Headers
        Dim MethodVerb2 As String = Request2.Method.ToString
        If headers2.Contains("Authorization") Then
            myToken2 = headers2.GetValues("Authorization").FirstOrDefault.ToString
        End If
        If myToken2.StartsWith("Bearer ") Then
            myToken2 = myToken2.Replace("Bearer ", "")
        End If
        Dim NewResposeData2 = JsonConvert.SerializeObject(New With {.message = "Client authenticated but does not have permission to access the requested resource."})
        actionContext.Response = New Net.Http.HttpResponseMessage() With {
     .StatusCode = Net.HttpStatusCode.Forbidden,
     .Content = New Net.Http.StringContent(NewResposeData2, System.Text.Encoding.UTF8, "application/json")
 }
        ' The seventh argument is 2 here, the value used for an authenticated but forbidden
        ' request.
        Await AddCardexTokens(actionContext.Request.RequestUri.PathAndQuery, MethodVerb2, 403, Net.HttpStatusCode.Forbidden.ToString, GetIpAddress().Trim, myToken2, 2, False, "")
        ' Client authenticated but does not have permission
        WriteActivityLog(GetIpAddress() & " -- " & mStrTokenUserName & " -- " & Request2.RequestUri.PathAndQuery & " -- " & 403 & " -- " & Net.HttpStatusCode.Forbidden.ToString & " -- " & "Client authenticated but does not have permission to access the requested resource.", 9, Nothing)
    End Sub

    ''' <summary>
    ''' Handle the no Bearer token case here
    ''' </summary>
    ''' <param name="actionContext"></param>
    Public Async Sub HandleUnauthorizedRequestApiKey(ByVal actionContext As Hdr.Controllers.HttpActionContext)

        ' Called from OnAuthorization when an API key header is present but its value is empty or
        ' does not equal mStrApiKey.
        Call OnHandleUnauthorizedRequest(actionContext)
        Dim myToken As String = String.Empty
        Dim Request As Net.Http.HttpRequestMessage = actionContext.Request

        Dim headers As NetHUri.HttpRequestHeaders = Request.Headers
        Dim MethodVerb As String = Request.Method.ToString
        Dim ApiKeyUsed As Boolean = False
        Dim ApiKeyHeader As String = String.Empty
        If headers.Contains("X-Api-Key") Then
            myToken = headers.GetValues("X-Api-Key").FirstOrDefault.ToString
            ApiKeyHeader = "X-Api-Key"
            ApiKeyUsed = True
        End If
        ' This check comes second, so Api-Key wins when both headers are sent. For example,
        ' X-Api-Key "a" and Api-Key "b" give a token of "b".
        If headers.Contains("Api-Key") Then
            myToken = headers.GetValues("Api-Key").FirstOrDefault.ToString
            ApiKeyHeader = "Api-Key"
            ApiKeyUsed = True
        End If
        Dim NewResposeData = JsonConvert.SerializeObject(New With {.message = "API key is invalid."})
        actionContext.Response = New Net.Http.HttpResponseMessage() With {
     .StatusCode = Net.HttpStatusCode.Unauthorized,
     .Content = New Net.Http.StringContent(NewResposeData, System.Text.Encoding.UTF8, "application/json")
 }
        ' Unlike the bearer paths, this call passes True and the name of the header that supplied
        ' the key.
        Await AddCardexTokens(actionContext.Request.RequestUri.PathAndQuery, MethodVerb, 401, Net.HttpStatusCode.Unauthorized.ToString, GetIpAddress().Trim, myToken, 1, ApiKeyUsed, ApiKeyHeader)
        WriteActivityLog(GetIpAddress() & " -- " & mStrTokenUserName & " -- " & Request.RequestUri.PathAndQuery & " -- " & 401 & " -- " & Net.HttpStatusCode.Unauthorized.ToString & " -- " & "API key is invalid.", 9, Nothing)
    End Sub

    ''' <summary>
    ''' Called when the token's audience does not match the API version in the path. The username
    ''' from the "user" claim goes in the last argument, where other paths pass a header name.
    ''' </summary>
    Public Async Sub HandleUnauthorizedRequestAudience(ByVal actionContext As Hdr.Controllers.HttpActionContext, username As String)

        Call OnHandleUnauthorizedRequest(actionContext)
        Dim myToken As String = String.Empty
        Dim Request As Net.Http.HttpRequestMessage = actionContext.Request

        Dim headers As NetHUri.HttpRequestHeaders = Request.Headers
        Dim MethodVerb As String = Request.Method.ToString
        If headers.Contains("Authorization") Then
            myToken = headers.GetValues("Authorization").FirstOrDefault.ToString
        End If
        If myToken.StartsWith("Bearer ") Then
            myToken = myToken.Replace("Bearer ", "")
        End If

        Dim NewResposeData = JsonConvert.SerializeObject(New With {.message = "Invalid token audience. Please contact your administrator."})
        actionContext.Response = New Net.Http.HttpResponseMessage() With {
     .StatusCode = Net.HttpStatusCode.Unauthorized,
     .Content = New Net.Http.StringContent(NewResposeData, System.Text.Encoding.UTF8, "application/json")
 }
        Await AddCardexTokens(actionContext.Request.RequestUri.PathAndQuery, MethodVerb, 401, Net.HttpStatusCode.Unauthorized.ToString, GetIpAddress().Trim, myToken, 1, False, username)
        WriteActivityLog(GetIpAddress() & " -- " & mStrTokenUserName & " -- " & Request.RequestUri.PathAndQuery & " -- " & 401 & " -- " & Net.HttpStatusCode.Unauthorized.ToString & " -- " & "Invalid token audience. Please contact your administrator.", 9, Nothing)
    End Sub


    ''' <summary>
    ''' The whole decision is made here without calling the base OnAuthorization. A request with no
    ''' response set on actionContext goes on to the action.
    ''' </summary>
    Public Overrides Sub OnAuthorization(actionContext As WebHCntrls.HttpActionContext)
        Dim clientKey As String = String.Empty
        Dim myAud As String = String.Empty
        Dim myusername As String = String.Empty
        Dim localUrl As String
        Dim caller As String = String.Empty
        Dim Request As NetHttp.HttpRequestMessage = actionContext.Request
        Dim headers As NetHttpHdr.HttpRequestHeaders = Request.Headers
        ' The API key path takes precedence: if either key header is present, the bearer token is
        ' never examined.
        If (headers.Contains("X-Api-Key") Or headers.Contains("Api-Key")) Then
            Dim ApiKey As String = String.Empty
            Dim ApiHeaderUsed As String = String.Empty
            If headers.Contains("X-Api-Key") Then
                ApiKey = headers.GetValues("X-Api-Key").FirstOrDefault.ToString
                ApiHeaderUsed = "X-Api-Key"
            End If
            If headers.Contains("Api-Key") Then
                ApiKey = headers.GetValues("Api-Key").FirstOrDefault.ToString
                ApiHeaderUsed = "Api-Key"
            End If
            ' An empty key is rejected before the comparison. String.Equals compares ordinally, so
            ' the match is case-sensitive.
            If Not String.IsNullOrEmpty(ApiKey) AndAlso mStrApiKey.Equals(ApiKey) Then
                ' good to go
                Dim MethodVerb As String = Request.Method.ToString
                Dim path As String = actionContext.Request.RequestUri.PathAndQuery
                ' IsAuthorized is not called on this path, so the flag holds whatever value the
                ' last IsAuthorized call left.
                If mStrAuthorizationOverride Then
                    ApiKey = "DEBUG MODE"
                End If

                clientKey = GetIpAddress()
                localUrl = Request.RequestUri.PathAndQuery
                ' GetResult blocks until AddCardexTokens completes, because OnAuthorization itself
                ' is synchronous.
                AddCardexTokens(path, MethodVerb, 202, Net.HttpStatusCode.Accepted.ToString, clientKey.Trim, ApiKey, 3, True, ApiHeaderUsed).GetAwaiter().GetResult()
                WriteActivityLog(clientKey & " -- " & mStrTokenUserName & " -- " & localUrl & " -- " & 202 & " -- " & Net.HttpStatusCode.Accepted.ToString, 9, Nothing)
            Else
                HandleUnauthorizedRequestApiKey(actionContext)
            End If
        Else
            ' The identity is read as a ClaimsIdentity so the "aud" and "user" claims of the
            ' bearer token can be read.
            Dim WebClaimsId As ClaimsIdentity = TryCast(actionContext.RequestContext.Principal.Identity, ClaimsIdentity)
            If WebClaimsId.Claims.Count > 0 Then
                myAud = WebClaimsId.FindFirst("aud").Value
                myusername = WebClaimsId.FindFirst("user").Value
                ' The path is lowercased so the "/v2/" test below is case-insensitive.
                caller = actionContext.Request.RequestUri.PathAndQuery().ToLower
                If (Not caller.EndsWith("/auth", True, Nothing)) Then
                    ' The request is rejected when exactly one side is true. The path /api/v2/x
                    ' with a non-v2 audience gives True Xor False, which rejects it. Both sides
                    ' v2, or neither, passes. Paths ending in /auth skip this check entirely.
                    If (caller.Contains("/v2/")) Xor (String.Equals(myAud, "https://localhost/api/v2")) Then
                        HandleUnauthorizedRequestAudience(actionContext, myusername)
                        ' Returning keeps IsAuthorized and the 202 pass-through from running after
                        ' the audience rejection has set its response.
                        Return
                    End If
                End If

            End If
            ' For MyAuthorizeAttribute, this call can return True without any principal check when
            ' debug mode is on.
            If Not IsAuthorized(actionContext) Then
                HandleUnauthorizedRequest(actionContext)
            Else
                Dim myToken As String = String.Empty
                Dim Request2 As NetHttp.HttpRequestMessage = actionContext.Request

                Dim headers2 As NetHUri.HttpRequestHeaders = Request2.Headers
                ' Request and Request2 are the same message, so the verb is identical either way.
                Dim MethodVerb As String = Request.Method.ToString
                If headers2.Contains("Authorization") Then
                    myToken = headers2.GetValues("Authorization").FirstOrDefault.ToString
                End If
                If myToken.StartsWith("Bearer ") Then
                    myToken = myToken.Replace("Bearer ", "")
                End If
                Dim path As String = actionContext.Request.RequestUri.PathAndQuery
                If mStrAuthorizationOverride Then
                    myToken = "DEBUG MODE"
                End If

                clientKey = GetIpAddress()
                localUrl = Request.RequestUri.PathAndQuery
                ' Nothing as the header name and False mark a bearer request. The token passed is
                ' the stripped value, or "DEBUG MODE" when the override is set.
                AddCardexTokens(path, MethodVerb, 202, Net.HttpStatusCode.Accepted.ToString, clientKey.Trim, myToken, 3, False, Nothing).GetAwaiter().GetResult()
                WriteActivityLog(clientKey & " -- " & mStrTokenUserName & " -- " & localUrl & " -- " & 202 & " -- " & Net.HttpStatusCode.Accepted.ToString, 9, Nothing)
            End If
        End If

        Return
    End Sub

End Class

''' <summary>
''' Adds a debug bypass to the authorization check. Everything else, including the response
''' handling, is inherited from AuthorizeAttribute above.
''' </summary>
Public Class MyAuthorizeAttribute
    Inherits AuthorizeAttribute
    Protected Overrides Function IsAuthorized(actioncontext As WebHCntrls.HttpActionContext) As Boolean
        ' The flag is reset on every call so a True from an earlier request does not carry over
        ' when debug mode is off.
        mStrAuthorizationOverride = False
        ' Blocks on GetDebugVar. When it yields True, the request is authorized and the base
        ' principal check is skipped.
        If GetDebugVar().GetAwaiter().GetResult() Then
            mStrAuthorizationOverride = True
            Return True
        End If
        ' Falls back to the framework check of the authenticated principal against any configured
        ' Users and Roles.
        Return MyBase.IsAuthorized(actioncontext)
    End Function
End Class
