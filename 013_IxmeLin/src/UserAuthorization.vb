Imports System.Data
Imports System.Data.SqlClient
Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Security.Claims
Imports System.Security.Principal
Imports System.Text
Imports System.Threading.Tasks
Imports Newtonsoft.Json
Imports IxmeLin.IxmeLin.Security

''' <summary>
''' Both functions return a UserValidation: status True with user filled on success, or status False
''' with a ready-made HTTP error response for the caller to send back.
''' </summary>
Module UserAuthorization
    ''' <summary>
    ''' Chooses the path by whether the principal carries claims. With claims, it reads the "user"
    ''' and "aud" claims and, when mBolAuthUsers or auth is set, checks the audience against the URL
    ''' and loads the account. Without claims, it returns a fixed Api-Key or Anonymous identity.
    ''' </summary>
    Public Async Function ValidateUser(ByVal User As IPrincipal, ByVal request As HttpRequestMessage, strGUID As String, ip As String, Optional auth As Boolean = False) As Task(Of UserValidation)
        Dim uservalidation As New UserValidation
        Dim strTokenIssuer As String = String.Empty
        Dim strTokenUser As String = String.Empty
        Dim identity As ClaimsIdentity = TryCast(User.Identity, ClaimsIdentity)
        Dim User_Data As New User_Data
        Dim isApiKey As Boolean = False
        Dim requestHeaders As System.Net.Http.Headers.HttpRequestHeaders = request.Headers

        'API Request URL
        Dim strRequestUri As String = request.RequestUri.PathAndQuery.ToLower()
        Try
            ' Either header name counts as an API key; the flag is only read in the no-claims
            ' branch.
            If requestHeaders.Contains("X-Api-Key") Or requestHeaders.Contains("Api-Key") Then
                isApiKey = True
            End If

            'Is user logged in with Password Grant?
            If identity.Claims.Count > 0 Then '--- A user logged on using Password Grant!

                'Extract user and audience (token issuer) from the user Identity after Token validation.
                If identity IsNot Nothing Then
                    Dim claims As IEnumerable(Of Claim) = identity.Claims
                    'Note: the token "sub" claim is the user ID in our case, but since we can also log in with username,
                    'I will not use it. Instead I will use the user ID written to the token as a new claim called "user".
                    strTokenUser = claims.FirstOrDefault(Function(p) String.Equals(p.Type, "user"))?.Value
                    ' The audience decides which backend resolves the user: the v2 audience goes
                    ' to QueryServerData and any other value goes to QueryUserData.
                    strTokenIssuer = claims.FirstOrDefault(Function(p) String.Equals(p.Type, "aud"))?.Value
                End If

                'Still need to validate?
                If mBolAuthUsers Or auth Then

                    ' Rejects a mismatch between request version and token audience, except on
                    ' paths ending in /auth. A /v2/ path with the v2 audience gives True Xor True
                    ' = False and passes. A non-v2 path with the v2 audience, or a /v2/ path with
                    ' another audience, gives True and returns 401.
                    If strRequestUri.EndsWith("/auth", True, Nothing) = False AndAlso (strRequestUri.Contains("/v2/") Xor String.Equals(strTokenIssuer, "https://localhost/api/v2")) Then '--- The Token is not an ServerV1 Token for an ServerV1 request!
                        Dim responseErr As New JSON_Token_ResponseError
                        responseErr.error = "invalid_grant"
                        responseErr.msg = "Invalid token audience. Please contact your administrator."
                        Dim responseJson As String = JsonConvert.SerializeObject(responseErr)
                        ' Level 1 is used for rejected requests; the catch block below logs at
                        ' level 2.
                        WriteActivityLog("SessionID: " + strGUID + " -- " + ip + " -- User: " + strTokenUser + " -- " + responseErr.error + " " + responseErr.msg, 1, Nothing)
                        Dim response = request.CreateResponse(HttpStatusCode.Unauthorized)
                        response.Content = New StringContent(responseJson, Encoding.UTF8, "application/json")
                        ' Every error response in this module echoes the original request URI in
                        ' the Location header.
                        response.Headers.Location = New Uri(request.RequestUri.ToString())
                        uservalidation.status = False
                        uservalidation.response = response
                        Return uservalidation
                    End If


                    ' Maps the server record onto User_Data; autorizacion fills both role and
                    ' roleId, and valid is forced to "1" so a found record always counts as
                    ' active.
                    If String.Equals(strTokenIssuer, "https://localhost/api/v2") Then
                        Dim result As ServerV1 = Await QueryServerData(strTokenUser)
                        Dim v2 As ServerV1 = result
                        If v2.status = System.Net.HttpStatusCode.OK Then
                            User_Data.user = v2.id
                            User_Data.role = v2.autorizacion
                            User_Data.roleId = v2.autorizacion
                            User_Data.userid = v2.id
                            User_Data.status = True
                            User_Data.valid = "1"
                            User_Data.msg = v2.nombre_largo
                        Else
                            User_Data.status = False
                            User_Data.msg = v2.msg
                        End If
                    Else
                        'Get user data from User table
                        User_Data = Await QueryUserData(strTokenUser, 0)
                    End If

                    ' Status is set optimistically here and overwritten with False in both failure
                    ' branches below.
                    uservalidation.status = True
                    uservalidation.user = User_Data

                    ' A failed lookup answers 503 with the error code "sqlite_error" and passes
                    ' the lookup's own message through to the client.
                    If User_Data.status = False Then
                        Dim responseErr As New JSON_Token_ResponseError
                        responseErr.error = "sqlite_error"
                        responseErr.msg = User_Data.msg
                        WriteActivityLog("SessionID: " + strGUID + " -- " + ip + " -- User: " + strTokenUser + " -- " + responseErr.error + " " + responseErr.msg, 1, Nothing)
                        Dim responseJson As String = JsonConvert.SerializeObject(responseErr)
                        Dim response = request.CreateResponse(HttpStatusCode.ServiceUnavailable)
                        response.Content = New StringContent(responseJson, Encoding.UTF8, "application/json")
                        response.Headers.Location = New Uri(request.RequestUri.ToString())
                        uservalidation.status = False
                        uservalidation.response = response
                    ElseIf Not String.IsNullOrEmpty(User_Data.valid) AndAlso User_Data.valid <> "0" Then
                        ' Returning here gives the same result as falling through to the final
                        ' Return.
                        Return uservalidation
                    Else
                        ' Reached when valid is Nothing, empty or "0"; an inactive account answers
                        ' 401.
                        Dim responseErr As New JSON_Token_ResponseError
                        responseErr.error = "invalid_grant"
                        responseErr.msg = "Sorry your account is inactive. Please contact your administrator."
                        Dim responseJson As String = JsonConvert.SerializeObject(responseErr)
                        WriteActivityLog("SessionID: " + strGUID + " -- " + ip + " -- User: " + strTokenUser + " -- " + responseErr.error + " " + responseErr.msg, 1, Nothing)
                        Dim response = request.CreateResponse(HttpStatusCode.Unauthorized)
                        response.Content = New StringContent(responseJson, Encoding.UTF8, "application/json")
                        response.Headers.Location = New Uri(request.RequestUri.ToString())
                        uservalidation.status = False
                        uservalidation.response = response
                    End If
                Else
                    ' Without the extra check, the token's user claim is accepted as is, with no
                    ' lookup; role and userid stay unset.
                    User_Data.user = strTokenUser
                    User_Data.status = True
                    User_Data.valid = "1"
                    uservalidation.status = True
                    uservalidation.user = User_Data
                End If
            Else '--- A user logged on using Client Credential Grant?   
                ' Calls without claims get fixed pseudo-users, id "998" with an API key header and
                ' "999" without, both marked active.
                If isApiKey Then
                    User_Data.user = "Api-Key"
                    User_Data.userid = "998"
                Else
                    User_Data.user = "Anonymous"
                    User_Data.userid = "999"
                End If
                User_Data.status = True
                User_Data.valid = "1"
                uservalidation.status = True
                uservalidation.user = User_Data
            End If
        Catch ex As Exception
            ' Any exception, including a missing header or claim, yields a bare 500 with no JSON
            ' body.
            WriteActivityLog("User Error! - ValidateUser - " + ex.Message, 2, Nothing)
            uservalidation.status = False
            uservalidation.response = request.CreateResponse(HttpStatusCode.InternalServerError)
        End Try
        Return uservalidation
    End Function

    ''' <summary>
    ''' Looks up clientId in the usuarios table on the mBDSvcConn SQL Server connection, then maps
    ''' the result to success, 401 for a missing or inactive account, or 503 on any exception.
    ''' </summary>
    Public Async Function ValidateUserMSSQL(ByVal clientId As String, ByVal request As HttpRequestMessage, strGUID As String, ip As String, Optional auth As Boolean = False) As Task(Of UserValidation)
        Dim response As UserValidation = New UserValidation
        Dim User_Data As New User_Data
        Dim strSQL As String

        Try
            ' The column is lowercased but the parameter is not, so a clientId containing capitals
            ' never matches.
            strSQL = "SELECT id, usuario,  rol, estado, rol_Id FROM usuarios WHERE lower(usuario) = @usuario"
            Using cn As New SqlConnection(mBDSvcConn)
                Using cmd As New SqlCommand(strSQL, cn)
                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.Add(New SqlParameter("@usuario", clientId))
                    Await cn.OpenAsync()
                    Using dr As SqlDataReader = cmd.ExecuteReader()
                        If dr.HasRows Then
                            ' If several rows match, each overwrites the previous, and the last
                            ' row read wins.
                            While Await dr.ReadAsync()
                                ' Assignments rely on implicit conversion from the reader's Object
                                ' values.
                                User_Data.userid = dr.Item(0)
                                User_Data.user = dr.Item(1).ToString.Trim()
                                User_Data.role = dr.Item(2).ToString.Trim()
                                User_Data.valid = dr.Item(3).ToString.Trim()
                                User_Data.roleId = dr.Item(4)
                                ' msg receives the reader's column count, which is 5 for this
                                ' query, not a text message.
                                User_Data.msg = dr.FieldCount
                            End While
                        End If
                    End Using
                    ' Status is True whenever the query completes, even with no rows; the branches
                    ' below decide the outcome.
                    User_Data.status = True
                End Using
            End Using
            ' An unset user means no row was read, because a read row always assigns a trimmed
            ' string.
            If IsNothing(User_Data.user) Then
                Dim responseErr As New JSON_Token_ResponseError
                responseErr.error = "invalid_grant"
                responseErr.msg = "Sorry your account does not exists. Please contact your administrator."
                Dim responseJson As String = JsonConvert.SerializeObject(responseErr)
                WriteActivityLog("SessionID: " + strGUID + " -- " + ip + " -- User: " + clientId + " -- " + responseErr.error + " " + responseErr.msg, 1, Nothing)
                Dim resp = request.CreateResponse(HttpStatusCode.Unauthorized)
                resp.Content = New StringContent(responseJson, Encoding.UTF8, "application/json")
                resp.Headers.Location = New Uri(request.RequestUri.ToString())
                response.status = False
                response.response = resp
            ElseIf User_Data.valid = 0 Then
                Dim responseErr As New JSON_Token_ResponseError
                responseErr.error = "invalid_grant"
                responseErr.msg = "Sorry your account is inactive. Please contact your administrator."
                Dim responseJson As String = JsonConvert.SerializeObject(responseErr)
                WriteActivityLog("SessionID: " + strGUID + " -- " + ip + " -- User: " + clientId + " -- " + responseErr.error + " " + responseErr.msg, 1, Nothing)
                Dim resp = request.CreateResponse(HttpStatusCode.Unauthorized)
                resp.Content = New StringContent(responseJson, Encoding.UTF8, "application/json")
                resp.Headers.Location = New Uri(request.RequestUri.ToString())
                response.status = False
                response.response = resp
            Else
                response.status = True
                response.user = User_Data
            End If
        Catch ex As Exception
            WriteActivityLog("User Error! - ValidateUserMSSQL - " + ex.Message, 2, Nothing)
            response.status = False
            ' Unlike ValidateUser, failures here answer 503 rather than 500.
            response.response = request.CreateResponse(HttpStatusCode.ServiceUnavailable)
        End Try
        Return response
    End Function
End Module

''' <summary>
''' The status flag decides which member is meaningful: user on True, response on False.
''' </summary>
Public Class UserValidation
    Public Property status As Boolean
    Public Property user As User_Data
    Public Property response As HttpResponseMessage
End Class
