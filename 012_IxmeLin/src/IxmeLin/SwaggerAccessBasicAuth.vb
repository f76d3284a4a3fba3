' Guards the Swagger pages of the Web API with two alternative message handlers.
' SwaggerAccessMessageHandler2 demands HTTP Basic credentials on any URL containing /swagger,
' checks them against the swagger table in SQLite, logs each outcome through
' WebApi_VarsSubsFunc.AddSwaggerCardex and answers 401 with a Basic challenge on failure.
' SwaggerAccessMessageHandler instead redirects unauthenticated callers to the site root.
' Non-Swagger requests pass straight down the pipeline in both, and each credential check opens
' its own connection, so no state is shared between requests.
Imports System.Net
Imports System.Net.Http
Imports System.Web.Http
Imports System.Data.SqlClient
Imports System.Text
Imports System.Data.SQLite
Imports System.Threading

Namespace IxmeLin

    Public Class SwaggerAccessMessageHandler2
        Inherits DelegatingHandler

#Region "Methodi public"
        ''' <summary>
        ''' Returns True only when a row is found for the lowercased username, its status is neither
        ''' empty nor "0", and SimpleHash.VerifyHash accepts the password against the stored
        ''' password column; any exception also yields False.
        ''' </summary>
        Public Function IsAuthorized(username As String, password As String) As Boolean
            Dim retStr As String = String.Empty
            Dim retSaltStr As String = String.Empty
            Dim retStatus As String = String.Empty


            If Not String.IsNullOrEmpty(username) Then
                ' Lowercased to match the lower(username) comparison in the query; an empty or
                ' null name is passed through unchanged.
                username = username.ToLower()
            End If

            '01.Get Salt in DB
            Dim mdtDateTimeUTC As DateTime = DateTime.UtcNow
            ' One command text holding a SELECT plus an UPDATE that stamps the UTC access time and
            ' caller IP for the same username.
            Dim sqlSelectSalt As String = "
SELECT id, username, password, status
FROM swagger
WHERE lower(username) = @username;
UPDATE swagger SET lastaccess = @lastaccess, lastipaddr = @ipaddr WHERE lower(username) = @username;"

            Dim retId As Integer

            Try
                Using sqlite_conn As New SQLiteConnection(WebApi_VarsSubsFunc.mStrSQLiteConnString)
                    Using sqlite_cmd As New SQLiteCommand(sqlSelectSalt, sqlite_conn)
                        sqlite_cmd.CommandType = CommandType.Text
                        sqlite_cmd.Parameters.Add(New SQLiteParameter("@username", username))
                        sqlite_cmd.Parameters.Add("@lastaccess", DbType.DateTime)
                        sqlite_cmd.Parameters("@lastaccess").Value = mdtDateTimeUTC

                        sqlite_cmd.Parameters.Add("@ipaddr", DbType.String)
                        ' The caller's address, trimmed, is both written to lastipaddr and reused
                        ' later for the log entries.
                        sqlite_cmd.Parameters("@ipaddr").Value = WebApi_GetIPAddress_Owin.GetIpAddress(False).Trim

                        sqlite_conn.Open()
                        Using sqlite_datareader As SQLiteDataReader = sqlite_cmd.ExecuteReader()
                            If sqlite_datareader.HasRows Then
                                ' If several rows match, the loop leaves the values of the last
                                ' one read.
                                While sqlite_datareader.Read()
                                    retId = CInt(sqlite_datareader(0))
                                    retStr = sqlite_datareader(1).ToString
                                    retSaltStr = sqlite_datareader(2).ToString
                                    retStatus = sqlite_datareader(3).ToString
                                End While
                            End If
                        End Using
                    End Using
                End Using

                ' retStr starts empty, so an unknown user with no row lands here and is rejected.
                If (retStr Is Nothing) OrElse (retStr = "") OrElse (retStr = String.Empty) Then
                    Return False
                End If
                ' A status of "0" or an empty status disables the account even with a correct
                ' password.
                If (retStatus Is Nothing) OrElse (retStatus = "0") OrElse (retStatus = String.Empty) Then
                    Return False
                End If

                '02.Verify
                If Not SimpleHash.VerifyHash(password, "SHA256", retSaltStr) Then
                    ' Reached when SimpleHash.VerifyHash rejects the supplied password using
                    ' SHA256 against the stored password column value.
                    Return False
                End If

                Return True
            Catch ex As Exception
                ' Database, conversion or hashing errors all deny access rather than propagate.
                Return False
            End Try
        End Function
#End Region

#Region "Method Private"

        ' Swagger Whitelisting
        Private Function IsSwagger(request As HttpRequestMessage) As Boolean
            ' Case-insensitive substring test on path plus query, so /Swagger/ui/index matches and
            ' so does /api/x?r=/swagger.
            Return request.RequestUri.PathAndQuery.ToString().ToLower().Contains("/swagger")
        End Function

#End Region

#Region "Method Overrides"

        ''' <summary>
        ''' Swagger requests must carry valid Basic credentials to reach the next handler; every
        ''' other request is forwarded untouched.
        ''' </summary>
        Protected Overrides Async Function SendAsync(request As HttpRequestMessage, cancellationToken As CancellationToken) As Task(Of HttpResponseMessage)
            If (IsSwagger(request)) Then
                Dim strParams As String = String.Empty
                Dim username As String = String.Empty
                Dim password As String = String.Empty
                If IsSwagger(request) Then
                    Dim header As IEnumerable(Of String) = Nothing
                    ' When the header is absent, header stays Nothing and the ?. below gives
                    ' Nothing, which leads straight to the 401 branch.
                    request.Headers.TryGetValues("Authorization", header)
                    Dim authToken As String = header?.FirstOrDefault()
                    ' The prefix test is case-sensitive, so a header starting "basic " is treated
                    ' as missing.
                    If authToken IsNot Nothing AndAlso authToken.StartsWith("Basic ") Then
                        '  grap the Base64 string
                        Dim token As String = authToken.Split(" "c)(1)?.Trim
                        ' Base64 decode
                        Dim tokenEncoded As String = String.Empty
                        Try
                            ' Bad Base64 is swallowed, leaving tokenEncoded empty; the split then
                            ' has one element and the request ends in 401.
                            tokenEncoded = Encoding.UTF8.GetString(Convert.FromBase64String(token))
                        Catch ex As FormatException
                        End Try
                        ' .. and split at the first ":" 
                        Dim usernameAndPassword = tokenEncoded.Split(New Char() {":"c}, 2)
                        ' Splitting with a count of 2 keeps later colons in the password, so
                        ' "bob:a:b" gives name bob and password a:b.
                        Dim name As String = usernameAndPassword(0)
                        ' Without a colon the password is empty, and the Length test below refuses
                        ' the login without querying the database.
                        Dim pass As String = If(usernameAndPassword.Length > 1, usernameAndPassword(1), String.Empty)
                        username = name
                        password = pass
                        If usernameAndPassword.Length > 1 AndAlso IsAuthorized(name, pass) Then
                            '--add IxmeLin Log
                            '----------------------------------------------------------------------------
                            '[/swagger/api]((HTTP/1.1 202 - Accepted (), login in swagger from clientip)
                            '----------------------------------------------------------------------------
                            WebApi_VarsSubsFunc.AddSwaggerCardex(request.RequestUri.PathAndQuery.ToString(), 202, System.Net.HttpStatusCode.Accepted.ToString(), WebApi_GetIPAddress_Owin.GetIpAddress(False).Trim(), username)

                            ' The 202 in the log records the successful login only; the client
                            ' receives whatever response the inner pipeline produces.
                            Return Await MyBase.SendAsync(request, cancellationToken)
                        End If
                    End If
                    '--add IxmeLin Log
                    '----------------------------------------------------------------------------
                    '[/swagger/api]((HTTP/1.1 401 - Unauthorized (), login in swagger from clientip)
                    '----------------------------------------------------------------------------
                    WebApi_VarsSubsFunc.AddSwaggerCardex(request.RequestUri.PathAndQuery.ToString(), 401, System.Net.HttpStatusCode.Unauthorized.ToString(), WebApi_GetIPAddress_Owin.GetIpAddress(False).Trim(), username)

                    ' The log entry above records whatever username was decoded, which is empty
                    ' when the header was missing or malformed.
                    Dim unauthorizedResponse = request.CreateResponse(HttpStatusCode.Unauthorized)
                    ' The Basic challenge makes browsers prompt for credentials and retry the
                    ' request.
                    unauthorizedResponse.Headers.Add("WWW-Authenticate", "Basic")
                    Return unauthorizedResponse
                End If
            End If

            Return Await MyBase.SendAsync(request, cancellationToken)
        End Function
#End Region

    End Class

    ''' <summary>
    ''' Alternative guard that relies on an identity already set on Thread.CurrentPrincipal instead
    ''' of checking credentials itself.
    ''' </summary>
    Public Class SwaggerAccessMessageHandler
        Inherits DelegatingHandler

#Region "Method Overrides"

        Protected Overrides Function SendAsync(request As HttpRequestMessage, cancellationToken As CancellationToken) As Task(Of HttpResponseMessage)
            If (IsSwagger(request)) Then
                If (Not Thread.CurrentPrincipal.Identity.IsAuthenticated) Then
                    Dim message As New HttpResponseMessage(HttpStatusCode.Found)
                    Dim authority As String = String.Format("{0}://{1}", request.RequestUri.Scheme, request.RequestUri.Authority)
                    message.Headers.Location = New Uri(authority)
                    ' Short-circuits without calling the inner handler; the method is not Async,
                    ' so the response is wrapped in a completed task.
                    Return Task.FromResult(message)
                End If
            End If

            Return MyBase.SendAsync(request, cancellationToken)
        End Function
#End Region

#Region "Method Private"

        ' Swagger Whitelisting
        Private Function IsSwagger(request As HttpRequestMessage) As Boolean
            ' Same matching rule as in SwaggerAccessMessageHandler2.
            Return request.RequestUri.PathAndQuery.ToString().ToLower().Contains("/swagger")
        End Function

#End Region

    End Class

End Namespace
