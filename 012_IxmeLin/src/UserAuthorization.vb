Imports System.Web.Http
Imports System.Net.Http
Imports System.Security.Claims
Imports System.Net
Imports Newtonsoft.Json
Imports System.Web
Imports System.Security.Principal
Imports System.Text

''' <summary>
''' Checks a caller's claims-based identity and returns a UserValidation that carries either the
''' user's data or a ready-made JSON error response. When claims exist, the "user" claim is read. If
''' mBolAuthUsers or the auth argument is set, the user's record is looked up: inactive accounts get
''' 401 and lookup failures get 503. Otherwise the claim value is accepted as is, and with no claims
''' the caller becomes an anonymous user.
''' </summary>
Module UserAuthorization
    Public Function ValidateUser(User As IPrincipal, request As HttpRequestMessage, strGUID As String, ip As String, Optional auth As Boolean = False) As UserValidation
        Dim UV As New UserValidation
        Dim sUser As String = String.Empty
        Dim R As JSON_Token_ResponseError
        Dim identity = TryCast(User.Identity, ClaimsIdentity)
        Dim UserData As New User_Data

        Try
            If identity.Claims.Count > 0 Then
                If identity IsNot Nothing Then
                    ' Yields Nothing when there is no "user" claim.
                    sUser = identity?.Claims?.FirstOrDefault(Function(p) Equals(p.Type, "user"))?.Value
                End If
                If mBolAuthUsers OrElse auth Then
                    UserData = QueryUserData(sUser, 0)
                    ' Success is assumed first and reset to False by either failure branch below.
                    UV.status = True
                    UV.user = UserData
                    If UserData.status Then
                        ' valid is text, so empty or "0" means inactive and any other value, such
                        ' as "1", passes.
                        If String.IsNullOrEmpty(UserData.valid) OrElse UserData.valid = "0" Then
                            R = New JSON_Token_ResponseError With {.error = "invalid_grant", .msg = "Sorry your account is inactive. Please contact your administrator."}
                            Dim output As String = JsonConvert.SerializeObject(R)
                            WriteActivityLog($"SessionID: {strGUID} -- {ip} -- User: {sUser} -- {R.error} {R.msg}", 1)
                            UV.status = False
                            UV.response = request.CreateResponse(HttpStatusCode.Unauthorized)
                            UV.response.Content = New StringContent(output, Encoding.UTF8, "application/json")
                            UV.response.Headers.Location = New Uri(request.RequestUri.ToString())
                        End If
                    Else
                        ' A False status from QueryUserData means the lookup failed, and its msg
                        ' is sent to the client.
                        R = New JSON_Token_ResponseError With {.error = "sqlite_error", .msg = UserData.msg}
                        WriteActivityLog($"SessionID: {strGUID} -- {ip} -- User: {sUser} -- {R.error} {R.msg}", 1)
                        Dim output As String = JsonConvert.SerializeObject(R)
                        UV.status = False
                        UV.response = request.CreateResponse(HttpStatusCode.ServiceUnavailable)
                        UV.response.Content = New StringContent(output, Encoding.UTF8, "application/json")
                        UV.response.Headers.Location = New Uri(request.RequestUri.ToString())
                    End If
                Else
                    ' Without a lookup, userid stays unset.
                    UV.status = True

                    UserData.user = sUser
                    UserData.status = True
                    UserData.valid = "1"
                    UV.user = UserData
                End If
            Else
                ' No claims at all gives a fixed anonymous user with id "999".
                UV.status = True
                UserData.status = True
                UserData.valid = "1"
                UserData.userid = "999"
                UserData.user = "Anonymous"
                UV.user = UserData
            End If

        Catch ex As Exception
            ' After an exception, status stays False and response is Nothing.
            WriteActivityLog($"User Error! - {ex.Message}", 2)
        End Try

        Return UV
    End Function
End Module

''' <summary>
''' Result of ValidateUser. When status is False, response holds the reply to send back, except
''' after an exception.
''' </summary>
Public Class UserValidation
    Public Property status As Boolean
    Public Property user As User_Data
    Public Property response As HttpResponseMessage
End Class
