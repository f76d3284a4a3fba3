' Guards requests whose path or query contains "/swagger". SwaggerAccessMessageHandler2 reads HTTP
' Basic credentials and checks them with IsAuthorized against the SQLite swagger table: the user
' must exist, must not have status "0" and must match the stored SHA256 hash. It logs every
' guarded request through AddSwaggerCardex, either as Accepted and passed to the inner handler, or
' as Unauthorized and answered with a 401 challenge. SwaggerAccessMessageHandler instead redirects
' unauthenticated callers to the site root.
Imports System.Data
Imports System.Data.SQLite
Imports System.Net
Imports System.Net.Http
Imports System.Threading
Imports System.Threading.Tasks
Imports Newtonsoft.Json.Linq

Public Class SwaggerAccessMessageHandler2
    Inherits DelegatingHandler
    ''' <summary>
    ''' Returns True only when a row matches the username, its status is neither "0" nor empty, and
    ''' the password verifies against the stored hash.
    ''' </summary>
    Public Function IsAuthorized(username As String, password As String) As Boolean
        Dim strIdFromDb As String = String.Empty
        Dim strHashFromDb As String = String.Empty
        Dim strStatusFromDb As String = String.Empty
        ' Lowercased here and compared against lower(username) in SQL, so "Admin" and "admin"
        ' match the same row.
        If Not String.IsNullOrEmpty(username) Then username = username.ToLower()
        Dim dtAccessTime As DateTime = DateTime.UtcNow
        Dim strSQLCommand As String
        ' The second statement stamps lastaccess (UTC) and the caller's IP on every row with that
        ' username.
        strSQLCommand = "
SELECT id, username, password, status
FROM swagger
WHERE lower(username) = @username;
UPDATE swagger SET lastaccess = @lastaccess, lastipaddr = @ipaddr WHERE lower(username) = @username;"
        Try
            Using SQLiteConn As New SQLiteConnection(mStrSQLiteConnString)
                Using SQLiteCmd As New SQLiteCommand(strSQLCommand, SQLiteConn)
                    SQLiteCmd.CommandType = CommandType.Text
                    SQLiteCmd.Parameters.Add(New SQLiteParameter("@username", username))
                    SQLiteCmd.Parameters.Add("@lastaccess", DbType.DateTime)
                    SQLiteCmd.Parameters("@lastaccess").Value = dtAccessTime
                    SQLiteCmd.Parameters.Add("@ipaddr", DbType.String)
                    SQLiteCmd.Parameters("@ipaddr").Value = GetIpAddress().Trim()
                    SQLiteConn.Open() '---| Open Connection before using Command
                    Using SQLiteDR As SQLiteDataReader = SQLiteCmd.ExecuteReader
                        If SQLiteDR.HasRows Then
                            ' If several rows match case-insensitively, the values from the last
                            ' row read win.
                            While SQLiteDR.Read
                                ' Column 0 must convert to Integer; a non-numeric id throws and
                                ' the Catch turns that into False.
                                Dim intIdUsrFromDb As Integer = SQLiteDR(0)
                                ' Column 1 is the username, and its emptiness is the user-exists
                                ' test below.
                                strIdFromDb = SQLiteDR(1).ToString
                                strHashFromDb = SQLiteDR(2).ToString
                                strStatusFromDb = SQLiteDR(3).ToString
                            End While
                        End If
                    End Using
                End Using
            End Using '---| Fin de Using SQLiteConn
            '---| Verificamos si el Usuario existe en la BD.
            If strIdFromDb Is Nothing OrElse strIdFromDb = "" OrElse strIdFromDb = String.Empty Then
                ' After this check, a status of "0" or empty means the user is locked; any other
                ' value, such as "1", goes on to the hash check.
                Return False
            End If
            '---| Verify the user status.
            If strStatusFromDb Is Nothing OrElse strStatusFromDb = "0" OrElse strStatusFromDb = String.Empty Then
                '---| The user is locked
                '--| Bloqueado: deja el status en 0.
                Return False
            Else
                '---| Verify the user passsword.
                If SimpleHash.VerifyHash(password, "SHA256", strHashFromDb) = False Then
                    Return False
                End If
            End If
            Return True '---| Pasa todas las validaciones.
        Catch ex As Exception
            ' Any failure, such as the database not opening or a bad cast, denies access instead
            ' of propagating.
            Return False
        End Try
    End Function '---| End of Function IsAuthorized
    ''' <summary>
    ''' Lowercased substring match anywhere in path or query, so "/Swagger/ui" and "/x?r=/swagger"
    ''' both count.
    ''' </summary>
    Private Function IsSwagger(ByVal request As HttpRequestMessage) As Boolean
        Return request.RequestUri.PathAndQuery.ToString().ToLower().Contains("/swagger")
    End Function '---| End of Function IsSwagger
    Protected Overrides Async Function SendAsync(request As HttpRequestMessage, cancellationToken As CancellationToken) As Task(Of HttpResponseMessage)
        Dim strUsrId As String = String.Empty
        If IsSwagger(request) Then
            Dim authHeaders As IEnumerable(Of String) = Nothing
            ' When the header is absent, authHeaders stays Nothing, and the ?. on the next line
            ' yields Nothing.
            request.Headers.TryGetValues("Authorization", authHeaders)
            Dim strBasicAuth As String = authHeaders?.FirstOrDefault()
            If strBasicAuth IsNot Nothing AndAlso strBasicAuth.StartsWith("Basic ") Then
                ' For "Basic abc==" this takes "abc=="; a bare "Basic " yields "", which decodes
                ' to an empty string.
                Dim base64EncodedCredentials As String = strBasicAuth.Split(" ")(1)?.Trim()
                Dim decodedCredentials As String = String.Empty
                Try
                    ' Invalid base64 leaves decodedCredentials empty, which produces no password
                    ' below and so a 401.
                    decodedCredentials = System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(base64EncodedCredentials))
                Catch ex As FormatException
                End Try
                ' Limit 2 keeps colons in the password: "user:se:cret" gives username "user" and
                ' password "se:cret".
                Dim parts As String() = decodedCredentials.Split(New Char() {":"c}, 2)
                Dim username As String = parts(0)
                Dim password As String = If(parts.Length > 1, parts(1), Nothing)
                ' Kept so the audit entry records the claimed username even when authorization
                ' fails.
                strUsrId = username
                ' Ahora puedes validar estas credenciales
                If password IsNot Nothing AndAlso IsAuthorized(username, password) Then
                    ' Si las credenciales son válidas , permitir el acceso
                    Await AddSwaggerCardex(request.RequestUri.PathAndQuery.ToString, HttpStatusCode.Accepted, HttpStatusCode.Accepted.ToString, GetIpAddress().Trim(), strUsrId)
                    Return Await MyBase.SendAsync(request, cancellationToken)
                End If
            End If
            ' Reached for a missing header, a non-Basic scheme, no colon in the credentials, or a
            ' failed check.
            Await AddSwaggerCardex(request.RequestUri.PathAndQuery.ToString, HttpStatusCode.Unauthorized, HttpStatusCode.Unauthorized.ToString, GetIpAddress().Trim(), strUsrId)
            Dim response As HttpResponseMessage = request.CreateResponse(HttpStatusCode.Unauthorized)
            ' The Basic challenge makes browsers show their login prompt.
            response.Headers.Add("WWW-Authenticate", "Basic")
            Return response
        End If
        Return Await MyBase.SendAsync(request, cancellationToken)
    End Function  '---| End of Function SendAsync
End Class '---| End of Class SwaggerAccessMessageHandler2

Public Class SwaggerAccessMessageHandler
    Inherits DelegatingHandler

    Protected Overrides Function SendAsync(request As HttpRequestMessage, cancellationToken As CancellationToken) As Task(Of HttpResponseMessage)
        If IsSwagger(request) Then
            ' Relies on an earlier stage having set Thread.CurrentPrincipal; anonymous callers are
            ' redirected.
            If Not Thread.CurrentPrincipal.Identity.IsAuthenticated Then
                Dim response As HttpResponseMessage = New HttpResponseMessage(HttpStatusCode.Found)
                Dim path = String.Format("{0}://{1}", request.RequestUri.Scheme, request.RequestUri.Authority)
                response.Headers.Location = New Uri(path)
                Return Task.FromResult(response)
            End If
        End If
        Return MyBase.SendAsync(request, cancellationToken)
    End Function

    Private Function IsSwagger(ByVal request As HttpRequestMessage) As Boolean
        Return request.RequestUri.PathAndQuery.ToString().ToLower().Contains("/swagger")
    End Function
End Class
