' Gets, refreshes and checks bearer tokens against an HTTP token server, blocking on each call and
' returning plain results to the caller. GetNewToken and RefreshToken both POST an AuthRequest as
' JSON and unpack the reply the same way into a TokenResponse. Each also overwrites the shared
' clTokenData with the full TokenData. VerifyToken and VerifyTokenUpload send a GET with the token
' as a Bearer header and return True only for a success status. Every function first resets the
' process-wide ServicePointManager settings, so they can be called in any order.
Imports System.Threading
Imports System.ServiceModel
Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security

''' <summary>
''' Body of every token POST. Newtonsoft serializes all of these properties under their exact names,
''' so fields left at their defaults are still sent, for example "pdvapi":false and "terminal":"".
''' </summary>
Public Class AuthRequest
    Public Property username As String = ""
    Public Property password As String = ""
    <System.ComponentModel.DataAnnotations.Required> 'The grant type is always required for token requests
    Public Property grant_type As String = "password"
    Public Property refresh_token As String = ""
    Public Property pdvapi As Boolean = False
    Public Property terminal As String = ""
    Public Property uploadReportsData As Boolean = False
    Public Property client_id As String = ""
    Public Property client_secret As String = ""
End Class
''' <summary>
''' Typed copy of the token server's JSON reply. Newtonsoft matches the JSON keys to these
''' properties by name.
''' </summary>
Public Class TokenData
    Public Property access_token As String
    Public Property refresh_token As String
    Public Property token_type As String
    Public Property expires_in As Integer
    Public Property username As String
    Public Property issued As String
    Public Property expires As String

End Class
''' <summary>
''' Result handed back to callers. Status holds the numeric HTTP code as text (for example "200") or
''' a "999" marker from a caught exception. Token fields stay Nothing unless the status was a
''' success.
''' </summary>
Public Class TokenResponse
    Public Property Status As String
    Public Property Message As String
    Public Property Token As String
    Public Property Refresh_Token As String
    Public Property Expire As String
    Public Property JSONResponse As String
End Class

Public Module Tokens

''' <summary>
''' Password grant by default. uploadData adds uploadReportsData=True, and type 1 adds pdvapi=True
''' with the terminal. Both can be set together.
''' </summary>
Public Function GetNewToken(TokenSrv As String, username As String, password As String, Optional uploadData As Boolean = False, Optional type As Integer = 0, Optional terminal As String = "") As TokenResponse
    Dim row As New TokenResponse
    Dim data As New AuthRequest
    Try
        ' These ServicePointManager settings are process-wide, so they also affect any other
        ' request made by this process.
        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
        System.Net.ServicePointManager.Expect100Continue = True
        System.Net.ServicePointManager.DefaultConnectionLimit = 9999

        ' Accepts a server certificate only when the SSL policy check reported no errors.
        ServicePointManager.ServerCertificateValidationCallback = Function(sender, certificate, chain, errors) errors = SslPolicyErrors.None
        Using client = New HttpClient()
        client.DefaultRequestHeaders.Accept.Add(New System.Net.Http.Headers.MediaTypeWithQualityHeaderValue("application/json"))
        client.DefaultRequestHeaders.UserAgent.Add(New Headers.ProductInfoHeaderValue(".NET", "4.5.2"))
        client.DefaultRequestHeaders.UserAgent.Add(New Headers.ProductInfoHeaderValue(System.Reflection.Assembly.GetExecutingAssembly.GetName.Name, FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).ProductVersion))
        ' The single-argument form takes a User-Agent comment, which must be wrapped in
        ' parentheses.
        client.DefaultRequestHeaders.UserAgent.Add(New Headers.ProductInfoHeaderValue("(+" & TokenSrv & ")"))
        data.grant_type = "password"
        data.username = username
        data.password = password
        If uploadData Then
            Dim totp = New OtpNet.Totp(mOTPSecretKey)
            Dim bar = totp.ComputeTotp()
            data.grant_type = "password"
            data.username = username
            data.password = password
            data.uploadReportsData = True
        End If

        If type = 1 Then
            data.grant_type = "password"
            data.username = username
            data.password = password
            data.pdvapi = True
            data.terminal = terminal
        End If

        Dim content = New StringContent(Newtonsoft.Json.JsonConvert.SerializeObject(data).ToString(), System.Text.Encoding.UTF8, "application/json")
        content.Headers.ContentType = New Headers.MediaTypeHeaderValue("application/json")
        Try
            ' Result blocks the calling thread. A transport failure arrives as an
            ' AggregateException and lands in the inner catch as "999b".
            Using response = client.PostAsync(New Uri(TokenSrv), content).Result
            ' With late binding, the HttpStatusCode enum converts to its number, so OK gives
            ' Status "200" and Message "OK".
            row.Status = response.StatusCode
            row.Message = response.StatusCode.ToString

            If response.IsSuccessStatusCode Then
                Dim res1 = response.Content.ReadAsStringAsync()
                ' The shared clTokenData is replaced only on success; a failed request leaves the
                ' previous token there.
                clTokenData = Newtonsoft.Json.JsonConvert.DeserializeObject(Of TokenData)(res1.result)
                Dim tdata = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(res1.result)
                ' A reply missing "access_token", "refresh_token" or "expires" throws
                ' KeyNotFoundException, which becomes Status "999b".
                row.Token = tdata.Item("access_token")
                row.Refresh_Token = tdata.Item("refresh_token")
                ' "r" is the RFC 1123 pattern. For example, "Thu, 01 Jan 1970 00:01:40 GMT" parses
                ' to 00:01:40.
                Dim dt = Date.ParseExact(tdata.Item("expires"), "r", Globalization.DateTimeFormatInfo.InvariantInfo)
                Dim tts As String = SubsFunc_Generic.TimeToUnix(dt)
                ' The value kept is the seconds since 1970-01-01, so the example above gives
                ' Expire "100".
                tts = DateDiff(DateInterval.Second, #01/01/1970#, dt)
                row.Expire = tts
                row.JSONResponse = Newtonsoft.Json.JsonConvert.SerializeObject(tdata).ToString()
            End If
            End Using
        Catch ex As Exception
            row.Status = "999b"
            row.Message = ex.Message
            ' Message ends up as the full exception text, including the stack trace.
            row.Message = ex.ToString
        End Try
        End Using
    Catch ex As WebException
        ' Only a WebException raised outside the inner Try reaches this handler.
        row.Status = "999c"
        row.Message = ex.Message
    End Try

    Return row
End Function

''' <summary>
''' Sends grant_type "refresh_token" with the given token. The reply is unpacked the same way as in
''' GetNewToken, except JSONResponse is indented. The type argument is not read.
''' </summary>
Public Function RefreshToken(TokenSrv As String, refresh_token As String, Optional type As Integer = 0) As TokenResponse
    Dim row As New TokenResponse
    Dim data As New AuthRequest
    Try
        Try
            System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
            System.Net.ServicePointManager.Expect100Continue = True
            System.Net.ServicePointManager.DefaultConnectionLimit = 9999

            ServicePointManager.ServerCertificateValidationCallback = Function(sender, certificate, chain, errors) errors = SslPolicyErrors.None
            Using client = New HttpClient()
            client.DefaultRequestHeaders.UserAgent.Add(New Headers.ProductInfoHeaderValue(".NET", "4.5.2"))
            client.DefaultRequestHeaders.UserAgent.Add(New Headers.ProductInfoHeaderValue(System.Reflection.Assembly.GetExecutingAssembly.GetName.Name, FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).ProductVersion))
            client.DefaultRequestHeaders.UserAgent.Add(New Headers.ProductInfoHeaderValue("(+" & TokenSrv & ")"))

            data.grant_type = "refresh_token"
            data.refresh_token = refresh_token

            Dim content = New StringContent(Newtonsoft.Json.JsonConvert.SerializeObject(data).ToString(), System.Text.Encoding.UTF8, "application/json")
            content.Headers.ContentType = New Headers.MediaTypeHeaderValue("application/json")

            ' A failed request surfaces from Result as an AggregateException, not a WebException.
            ' It skips the inner handler and gives Status "999e".
            Using response = client.PostAsync(New Uri(TokenSrv), content).Result

            ' As in GetNewToken, Status becomes the numeric code as text, for example "401" with
            ' Message "Unauthorized".
            row.Status = response.StatusCode
            row.Message = response.StatusCode.ToString

            If response.IsSuccessStatusCode Then
                Dim res1 = response.Content.ReadAsStringAsync()

                clTokenData = Newtonsoft.Json.JsonConvert.DeserializeObject(Of TokenData)(res1.result)

                Dim tdata = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(res1.result)
                row.Token = tdata.Item("access_token")
                row.Refresh_Token = tdata.Item("refresh_token")
                Dim dt = Date.ParseExact(tdata.Item("expires"), "r", Globalization.DateTimeFormatInfo.InvariantInfo)
                Dim tts As String = SubsFunc_Generic.TimeToUnix(dt)
                tts = DateDiff(DateInterval.Second, #01/01/1970#, dt)
                row.Expire = tts
                row.JSONResponse = Newtonsoft.Json.JsonConvert.SerializeObject(tdata, Newtonsoft.Json.Formatting.Indented).ToString()
            End If
            End Using
            End Using
        Catch ex As WebException

            ' "999d" marks a WebException thrown anywhere inside the inner Try.
            row.Status = "999d"
            row.Message = ex.Message
        End Try

    Catch ex As Exception
        row.Status = "999e"
        row.Message = ex.Message
    End Try

    Return row
End Function

''' <summary>
''' Returns True only when GET {TokenSrv}/auth answers with a success status. A timeout, a network
''' error or any other exception is swallowed and gives False.
''' </summary>
Public Function VerifyToken(TokenSrv As String, token As String) As Boolean
    Dim result As Boolean = False
    Try
        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
        System.Net.ServicePointManager.Expect100Continue = True
        System.Net.ServicePointManager.DefaultConnectionLimit = 9999

        ServicePointManager.ServerCertificateValidationCallback = Function(sender, certificate, chain, errors) errors = SslPolicyErrors.None
        Using client = New HttpClient() With {.BaseAddress = New Uri(TokenSrv & "/auth")}
        client.DefaultRequestHeaders.Accept.Clear()
        client.DefaultRequestHeaders.Accept.Add(New Headers.MediaTypeWithQualityHeaderValue("application/json"))
        ' The request waits at most 160 seconds; on timeout an exception is thrown and the
        ' function returns False.
        client.Timeout = New TimeSpan(0, 0, 160)
        client.DefaultRequestHeaders.Add("Authorization", "Bearer " & token)
        client.DefaultRequestHeaders.UserAgent.Add(New Headers.ProductInfoHeaderValue(".NET", "4.5.2"))
        client.DefaultRequestHeaders.UserAgent.Add(New Headers.ProductInfoHeaderValue(System.Reflection.Assembly.GetExecutingAssembly.GetName.Name, FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).ProductVersion))
        client.DefaultRequestHeaders.UserAgent.Add(New Headers.ProductInfoHeaderValue("(+" & TokenSrv & ")"))
        Dim response As New System.Net.Http.HttpResponseMessage
        ' An empty relative URI makes the GET go to BaseAddress itself.
        response = client.GetAsync("").Result
        Using response
        If Not IsNothing(response.Content) Then
            Dim res = response.Content.ReadAsStringAsync().Result
            ' Only the status code decides the result; the body text is not examined.
            If response.IsSuccessStatusCode Then
                result = True
            End If

        End If
        End Using
        End Using
    Catch ex As Exception

    End Try
    Return result
End Function

Public Function VerifyTokenUpload(TokenSrv As String, token As String, StrNumClienteSierra As String, StrPdvSucursal As String) As Boolean
    Dim result As Boolean = False
    Try
        System.Net.ServicePointManager.SecurityProtocol = System.Net.SecurityProtocolType.Tls12
        System.Net.ServicePointManager.Expect100Continue = True
        System.Net.ServicePointManager.DefaultConnectionLimit = 9999

        ServicePointManager.ServerCertificateValidationCallback = Function(sender, certificate, chain, errors) errors = SslPolicyErrors.None

        Dim client = New HttpClient
#Region "CLIENT"

        With client
            ' The two segments are joined as given; a segment containing "/" adds extra path
            ' levels.
            .BaseAddress = New Uri(TokenSrv & "/auth/" & StrNumClienteSierra & "/" & StrPdvSucursal)

            .DefaultRequestHeaders.Accept.Clear()
            .DefaultRequestHeaders.Accept.Add(New System.Net.Http.Headers.MediaTypeWithQualityHeaderValue("application/json"))
            .Timeout = New TimeSpan(0, 0, 160)
            .DefaultRequestHeaders.Add("Authorization", "Bearer " & token)

            .DefaultRequestHeaders.UserAgent.Add(New Headers.ProductInfoHeaderValue(".NET", "4.5.2"))
            .DefaultRequestHeaders.UserAgent.Add(New Headers.ProductInfoHeaderValue(System.Reflection.Assembly.GetExecutingAssembly.GetName.Name, FileVersionInfo.GetVersionInfo(System.Reflection.Assembly.GetExecutingAssembly.Location).ProductVersion))
            .DefaultRequestHeaders.UserAgent.Add(New Headers.ProductInfoHeaderValue("(+" & TokenSrv & ")"))
        End With
#End Region

        Dim response As New System.Net.Http.HttpResponseMessage
        ' Blocks until the reply arrives or the 160-second timeout ends. Any failure falls to the
        ' empty handler below and gives False.
        response = client.GetAsync("").Result
        If Not IsNothing(response.Content) Then
            Dim res = response.Content.ReadAsStringAsync().Result
            ' A response whose Content is Nothing also gives False, whatever its status.
            If response.IsSuccessStatusCode Then
                result = True
            End If

        End If
    Catch ex As Exception

    End Try
    Return result
End Function

End Module
