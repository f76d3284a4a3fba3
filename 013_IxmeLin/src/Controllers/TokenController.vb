Imports System.Data.SQLite
Imports System.IdentityModel.Tokens.Jwt
Imports System.Net
Imports System.Net.Http
Imports System.Security.Claims
Imports System.Text
Imports System.Web.Http
Imports Microsoft.IdentityModel.Tokens
Imports Newtonsoft.Json
Imports IxmeLin.IxmeLin.Security

Namespace Controllers

    ''' <summary>
    ''' Token route. grant_type "password" checks a user of the users store (SHA256 SimpleHash) or,
    ''' with pdvapi, a server of the till (v2 audience, terminal and names in the token);
    ''' "refresh_token" takes an active row of the tokens table, which is then retired. Each token
    ''' issued leaves a new refresh token in the tokens table. Expiry: JWT_EXPIRE_MINUTES.
    ''' </summary>
    Public Class TokenController
        Inherits ApiController

        ''' <summary>
        ''' Tokens for till servers (pdvapi) get this audience instead of mStrAudience, so their aud
        ''' claim tells them apart from tokens of the users store.
        ''' </summary>
        Public Const AudienceV2 As String = "https://localhost/api/v2"

        ''' <summary>
        ''' All three routes reach this one action and issue the same kind of token.
        ''' </summary>
        <HttpPost>
        <Route("authenticate")>
        <Route("gettoken")>
        <Route("v2/authenticate")>
        Public Async Function PostToken(<FromBody> value As AuthRequest) As Task(Of IHttpActionResult)
            ' sessionId only ties together the log lines of this request; it is not stored with
            ' the token.
            Dim sessionId As String = Guid.NewGuid.ToString
            Dim ip As String = GetIpAddress().Trim()
            Dim user As New User_Data
            Dim server As ServerV1 = Nothing
            Dim pdvapi As Boolean
            Dim terminal As String = String.Empty

            ' A missing or unreadable body binds as Nothing and gets a 400 before any field is
            ' read.
            If value Is Nothing Then Return TokenError(sessionId, ip, "", HttpStatusCode.BadRequest, "invalid_request", "The request has no grant.")
            ' grant_type is compared case-sensitively, so "Password" ends as
            ' unsupported_grant_type.
            If value.grant_type = "password" Then
                pdvapi = value.pdvapi
                terminal = value.terminal
                If pdvapi Then
                    ' For a till server only the lookup happens here; its password is compared
                    ' after the branch.
                    server = Await QueryServerData(value.username)
                Else
                    user = Await QueryUserData(value.username, 0)
                    ' When the lookup worked but the hash does not match, userid is cleared. The
                    ' check below then gives the same message as for an unknown user name.
                    If user.status AndAlso Not String.IsNullOrEmpty(user.userid) AndAlso Not SimpleHash.VerifyHash(value.password, "SHA256", user.password) Then user.userid = Nothing
                End If
            ElseIf value.grant_type = "refresh_token" Then
                ' pdvapi is passed ByRef and set from the stored row, so on refresh the flag comes
                ' from the token's first issue, not from the request.
                Dim rt As Refresh_Token_Data = ReadRefreshToken(value.refresh_token, pdvapi)
                ' An unknown, retired or unreadable refresh token returns 401 with the reader's
                ' message.
                If Not rt.Status Then Return TokenError(sessionId, ip, "", HttpStatusCode.Unauthorized, "invalid_grant", rt.Msg)
                terminal = rt.Terminal
                If pdvapi Then
                    server = Await QueryServerData(rt.UserId.ToString)
                Else
                    user = Await QueryUserData(rt.UserId.ToString, 1)
                End If
            Else
                Return TokenError(sessionId, ip, value.username, HttpStatusCode.BadRequest, "unsupported_grant_type", "The grant type is not supported.")
            End If

            ' Each token gets a fresh GUID as jti, so two tokens issued in the same second still
            ' differ.
            Dim claims As New List(Of Claim) From {New Claim(JwtRegisteredClaimNames.Jti, Guid.NewGuid.ToString)}
            If pdvapi Then
                If server.status = 500 Then Return TokenError(sessionId, ip, value.username, HttpStatusCode.ServiceUnavailable, "sql_error", server.msg)
                ' Any status other than 200 and 500 counts as a failed sign-in. Only the password
                ' grant compares passwords: a null password counts as empty and the supplied one
                ' is trimmed, so " 1234 " matches a stored "1234".
                If server.status <> 200 OrElse (value.grant_type = "password" AndAlso server.password <> If(value.password, "").Trim()) Then
                    Return TokenError(sessionId, ip, value.username, HttpStatusCode.Unauthorized, "invalid_grant", "The user name or password is incorrect.")
                End If
                claims.AddRange({New Claim("sub", server.id), New Claim("user", server.id), New Claim("role", server.autorizacion),
                                 New Claim("roleId", server.autorizacion), New Claim("email", server.email), New Claim("terminal", If(terminal, "")),
                                 New Claim("nombre_largo", server.nombre_largo), New Claim("nombre_corto", server.nombre_corto)})
                ' userid and user take the server id, so the token row, the log and the response's
                ' username all carry it.
                user.userid = server.id
                user.user = server.id
            Else
                If Not user.status Then Return TokenError(sessionId, ip, value.username, HttpStatusCode.ServiceUnavailable, "sqlite_error", user.msg)
                If String.IsNullOrEmpty(user.userid) Then Return TokenError(sessionId, ip, value.username, HttpStatusCode.Unauthorized, "invalid_grant", "The user name or password is incorrect.")
                ' Inactive accounts are refused on both grants, so a deactivated user can no
                ' longer refresh either.
                If String.IsNullOrEmpty(user.valid) OrElse user.valid = "0" Then
                    Return TokenError(sessionId, ip, user.user, HttpStatusCode.Unauthorized, "invalid_grant", "Sorry your account is inactive. Please contact your administrator.")
                End If
                claims.AddRange({New Claim("sub", user.userid), New Claim("user", user.user), New Claim("role", user.role),
                                 New Claim("roleId", user.roleId.ToString), New Claim("email", user.email)})
            End If

            Dim issued As DateTime = DateTime.UtcNow
            ' With mIntMinutes at 60, expires is one hour after issued and expires_in below is
            ' 3600.
            Dim expires As DateTime = issued.AddMinutes(mIntMinutes)
            ' iat is written in Unix seconds and typed as a 64-bit integer.
            claims.Add(New Claim(JwtRegisteredClaimNames.Iat, New DateTimeOffset(issued).ToUnixTimeSeconds().ToString, ClaimValueTypes.Integer64))
            ' The signing key is the UTF-8 bytes of mStrSecretKey under HMAC-SHA256, so whatever
            ' checks these tokens needs the same secret.
            Dim credentials As New SigningCredentials(New SymmetricSecurityKey(Encoding.UTF8.GetBytes(mStrSecretKey)), SecurityAlgorithms.HmacSha256)
            Dim jwt As New JwtSecurityToken(mStrIssuerURL, If(pdvapi, AudienceV2, mStrAudience), claims, issued, expires, credentials)
            Dim refreshToken As String = GenerateRandomBytesToHex(32)

            Try
                Using conn As New SQLiteConnection(mStrSQLiteConnString)
                    ' One command retires the refresh token just used and stores the new one as
                    ' active, so each refresh token works once. For the password grant @old is the
                    ' empty string.
                    Using cmd As New SQLiteCommand("
UPDATE tokens SET status = 0 WHERE refresh_token = @old;
INSERT INTO tokens (userid, ipaddr, refresh_token, status, date, terminal, pdvapi) VALUES (@userid, @ipaddr, @refresh_token, 1, @date, @terminal, @pdvapi);", conn)
                        cmd.Parameters.AddWithValue("@old", If(value.grant_type = "refresh_token", value.refresh_token, String.Empty))
                        cmd.Parameters.AddWithValue("@userid", user.userid)
                        cmd.Parameters.AddWithValue("@ipaddr", ip)
                        cmd.Parameters.AddWithValue("@refresh_token", refreshToken)
                        ' The date is the UTC issue time; ReadRefreshToken reads it back with
                        ' CDate.
                        cmd.Parameters.AddWithValue("@date", issued)
                        cmd.Parameters.AddWithValue("@terminal", If(terminal, ""))
                        ' pdvapi is stored as 1 or 0 and read back on refresh to pick the same
                        ' lookup and audience.
                        cmd.Parameters.AddWithValue("@pdvapi", If(pdvapi, 1, 0))
                        conn.Open()
                        cmd.ExecuteNonQuery()
                    End Using
                End Using
            Catch ex As Exception
                ' If the row cannot be written, the JWT already built is dropped, so a client
                ' never holds a refresh token the table does not know.
                Return TokenError(sessionId, ip, user.user, HttpStatusCode.ServiceUnavailable, "sqlite_error", ex.Message)
            End Try

            ' issued and expires use the "r" pattern, RFC 1123 text marked GMT, which fits these
            ' UTC values. username is the user name or, for a till server, its id.
            Dim body As String = JsonConvert.SerializeObject(New With {
                .access_token = New JwtSecurityTokenHandler().WriteToken(jwt),
                .refresh_token = refreshToken,
                .token_type = "bearer",
                .expires_in = CInt((expires - issued).TotalSeconds),
                .username = user.user,
                .issued = issued.ToString("r"),
                .expires = expires.ToString("r")})
            WriteActivityLog("SessionID: " & sessionId & " -- " & ip & " -- User: " & user.user & " -- REQUEST POST " & Request.RequestUri.AbsolutePath & " grant_type: " & value.grant_type & " -- 200 OK", 1)
            Dim response As HttpResponseMessage = Request.CreateResponse(HttpStatusCode.OK)
            response.Content = New StringContent(body, Encoding.UTF8, "application/json")
            Return ResponseMessage(response)
        End Function

        ''' <summary>The active tokens row of a refresh token; Status False with Msg otherwise.</summary>
        Private Function ReadRefreshToken(strRefreshToken As String, ByRef pdvapi As Boolean) As Refresh_Token_Data
            ' Status starts False with a generic message. Only a matching active row sets it True;
            ' an exception keeps it False but puts its text in Msg.
            Dim rt As New Refresh_Token_Data With {.Status = False, .Msg = "Invalid refresh token."}
            Try
                Using conn As New SQLiteConnection(mStrSQLiteConnString)
                    ' Only rows with status 1 match, so a token retired by PostToken is refused
                    ' here.
                    Using cmd As New SQLiteCommand("SELECT userid, status, date, ipaddr, terminal, pdvapi FROM tokens WHERE refresh_token = @refresh_token AND status = 1", conn)
                        cmd.Parameters.AddWithValue("@refresh_token", If(strRefreshToken, String.Empty))
                        conn.Open()
                        Using dr As SQLiteDataReader = cmd.ExecuteReader()
                            If dr.Read() Then
                                rt.Status = True
                                rt.Msg = String.Empty
                                rt.RefreshToken = strRefreshToken
                                rt.UserId = CInt(dr("userid"))
                                rt.IsValid = CInt(dr("status"))
                                rt.Date = CDate(dr("date"))
                                rt.Ip = ReadNullAsEmptyStringAPI_Users(dr, "ipaddr")
                                rt.Terminal = ReadNullAsEmptyStringAPI_Users(dr, "terminal")
                                ' pdvapi changes only when a row is found; otherwise the caller's
                                ' value stays as it was.
                                pdvapi = CInt(dr("pdvapi")) <> 0
                            End If
                        End Using
                    End Using
                End Using
            Catch ex As Exception
                rt.Msg = ex.Message
            End Try
            Return rt
        End Function

        Private Function TokenError(sessionId As String, ip As String, strUser As String, code As HttpStatusCode, strError As String, strMsg As String) As IHttpActionResult
            ' Every refusal is logged with its HTTP code, error code and message before the answer
            ' is built.
            WriteActivityLog("SessionID: " & sessionId & " -- " & ip & " -- User: " & strUser & " -- REQUEST POST " & Request.RequestUri.AbsolutePath & " -- " & CInt(code) & " " & strError & " " & strMsg, 1)
            Dim response As HttpResponseMessage = Request.CreateResponse(code)
            ' The body carries error and msg fields holding the same texts that were logged.
            response.Content = New StringContent(JsonConvert.SerializeObject(New JSON_Token_ResponseError With {.error = strError, .msg = strMsg}), Encoding.UTF8, "application/json")
            Return ResponseMessage(response)
        End Function

    End Class

End Namespace
