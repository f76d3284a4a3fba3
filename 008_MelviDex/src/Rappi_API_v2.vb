Imports Newtonsoft.Json
Imports System.Threading
Imports System.Web
Imports log4net
Imports System.Data.SQLite
Imports System.Text
Imports System.Net.Http.Headers
Imports System.Net.Http
Imports System.Net

''' <summary>
''' Each public function here makes one call to the Rappi restaurants integration API, except
''' GetNewToken, which gets or renews an access token. Base URLs come from the idxRappiDomains and
''' idxRappiAuthDomains lookups, column 2. Results also go into module-level fields
''' (mStrResponseMessageError, mResponseJSON, the mRappiAccessToken* fields), so these calls share
''' state and the last call overwrites it.
''' </summary>
Module Rappi_API_v2


    ''' <summary>
    ''' Checks a bearer token by sending a GET to the stores-pa endpoint and returns True only for a
    ''' 2xx status. The call blocks synchronously. Every failure gives False and is not logged: a
    ''' missing domain row, a network error, a timeout or a non-success status. GetNewToken uses it
    ''' to decide whether a token that has not expired still works.
    ''' </summary>
    Public Function ValidateToken(access_token As String) As Boolean

        ValidateToken = False

        Try

            Dim drURL As DataRow = Nothing
            Dim urlService As String = String.Empty

            ' If mRappiURL has no row in idxRappiDomains, urlService stays empty. The Uri
            ' constructor then receives a relative path and throws, and the Catch turns that into
            ' False.
            If idxRappiDomains.TryGetValue(mRappiURL, drURL) Then
                urlService = drURL.Item(2)
            End If

            Dim client As HttpClient = New HttpClient() With {
                        .BaseAddress = New Uri($"{urlService}/api/v2/restaurants-integrations-public-api/stores-pa")
                    }

            client.DefaultRequestHeaders.Clear()
            client.DefaultRequestHeaders.Accept.Clear()
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
            ' Rappi reads the token from the custom x-authorization header, not the standard
            ' Authorization header. The "bearer " prefix is written in lower case here, as in
            ' every other call in this module except DELETEWebhook.
            client.DefaultRequestHeaders.Add("x-authorization", $"bearer {access_token}")

            ' TimeSpan(0, 0, 160) normalises to 2 minutes 40 seconds, the same limit every API
            ' call in this module uses.
            client.Timeout = New TimeSpan(0, 0, 160)

            ' ServicePointManager settings apply to the whole process, not just this client. This
            ' method sets TLS 1.2 only, while most other methods here also allow older protocols,
            ' so whichever method ran last decides what the next connection negotiates.
            ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
            ServicePointManager.Expect100Continue = True
            ServicePointManager.DefaultConnectionLimit = 9999
            ' The callback returns True only when sslPolicyErrors is None, so a certificate is
            ' accepted only when the platform reported no chain, name or availability error.
            ServicePointManager.ServerCertificateValidationCallback = Function(s As Object, certificate As System.Security.Cryptography.X509Certificates.X509Certificate, chain As System.Security.Cryptography.X509Certificates.X509Chain, sslPolicyErrors As Security.SslPolicyErrors) sslPolicyErrors = System.Net.Security.SslPolicyErrors.None

            Dim response As HttpResponseMessage = New HttpResponseMessage()
            ' An empty relative URI resolves to BaseAddress itself. .Result blocks the thread
            ' until the response arrives, and a transport failure surfaces as an
            ' AggregateException that the Catch below absorbs.
            response = client.GetAsync("").Result

            If Not IsNothing(response.Content) Then

                ' Any 2xx status counts as a valid token. A 401 or 403 gives False, and so does
                ' any other failing status such as a 500.
                If response.IsSuccessStatusCode Then
                    ValidateToken = True
                Else
                    ValidateToken = False
                End If

            Else
                ValidateToken = False
            End If

        Catch ex As Exception
            ' Exceptions are swallowed without logging, so callers cannot tell a rejected token
            ' from a failed request.
            ValidateToken = False
        End Try

    End Function

    ''' <summary>
    ''' Fetches the webhooks configured for the store's credentials. It first obtains a token
    ''' through GetNewToken, then sends a GET to the webhook endpoint and deserializes a 2xx body
    ''' into a list. On any failure it returns an empty list, never Nothing, and the raw response
    ''' body is left in mStrResponseMessageError for callers to inspect.
    ''' </summary>
    Public Async Function GetWebhook(storeId As Long) As Task(Of List(Of Rappi_Webhook_Get_Response))

        ' The error field is shared by all methods here and is cleared at the start so that a
        ' caller does not see a previous call's body.
        mStrResponseMessageError = String.Empty

        Dim webhooks As List(Of Rappi_Webhook_Get_Response) = New List(Of Rappi_Webhook_Get_Response)

        ' This Await sits outside the Try, so exceptions from GetNewToken reach the caller. The
        ' string is converted implicitly to GetNewToken's Integer parameter: a storeId of
        ' 3000000000 exceeds Integer.MaxValue (2147483647) and throws an OverflowException here.
        Dim token = Await GetNewToken(storeId.ToString)

        Try

            ' An empty token skips the request entirely and returns the empty list. GetNewToken
            ' has already logged and recorded why no token was obtained.
            If Not String.IsNullOrEmpty(token.access_token) Then

                Dim drURL As DataRow = Nothing
                Dim urlService As String = String.Empty

                If idxRappiDomains.TryGetValue(mRappiURL, drURL) Then
                    urlService = drURL.Item(2)
                End If

                Dim client As HttpClient = New HttpClient()
                client.BaseAddress = New Uri($"{urlService}/api/v2/restaurants-integrations-public-api/webhook")

                client.DefaultRequestHeaders.Clear()
                client.DefaultRequestHeaders.Accept.Clear()
                client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
                client.DefaultRequestHeaders.Add("x-authorization", $"bearer {token.access_token}")

                client.Timeout = New TimeSpan(0, 0, 160)

                ServicePointManager.SecurityProtocol = SecurityProtocolType.Ssl3 Or SecurityProtocolType.Tls Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls12
                ServicePointManager.Expect100Continue = True
                ServicePointManager.DefaultConnectionLimit = 9999
                ServicePointManager.ServerCertificateValidationCallback = Function(s As Object, certificate As System.Security.Cryptography.X509Certificates.X509Certificate, chain As System.Security.Cryptography.X509Certificates.X509Chain, sslPolicyErrors As Security.SslPolicyErrors) sslPolicyErrors = System.Net.Security.SslPolicyErrors.None

                ' This placeholder stays in place when the request throws, so the Content check
                ' below decides whether anything is parsed.
                Dim response As HttpResponseMessage = New HttpResponseMessage()

                WriteLog($"GET Webhook Request storeId ->  {storeId}", dmsgType.Informativo, Nothing)

                Try

                    Try

                        ' A failure from .Result arrives wrapped in an AggregateException, which
                        ' the WebException clause does not match. The outer Exception clause logs
                        ' it instead.
                        response = client.GetAsync("").Result

                    Catch wex As WebException
                        WriteLog($"Error GET webexception.", dmsgType.Error, wex)
                    End Try

                Catch ex As Exception
                    WriteLog($"Error GET exception.", dmsgType.Error, ex)
                End Try

                If Not IsNothing(response.Content) Then

                    Dim responseContent = response.Content.ReadAsStringAsync().Result
                    ' The raw body is stored even on success, so mStrResponseMessageError holds
                    ' the last response text whatever the status was.
                    mStrResponseMessageError = responseContent

                    ' Parsing to Object and calling ToString produces indented JSON for the log
                    ' and for mResponseJSON. A body that is not JSON throws here and ends up in
                    ' the method's outer Catch.
                    mResponseJSON = JsonConvert.DeserializeObject(Of Object)(responseContent).ToString()
                    WriteLog($"GET Webhook Response storeId ->  {storeId}{vbCrLf}{mResponseJSON}", dmsgType.Informativo, Nothing)

                    If response.IsSuccessStatusCode Then
                        ' Only a 2xx body is mapped to the typed list. An error body is only
                        ' logged and stored, and the method returns an empty list.
                        webhooks = JsonConvert.DeserializeObject(Of List(Of Rappi_Webhook_Get_Response))(responseContent)
                    End If

                End If

            End If

        Catch ex As Exception
            WriteLog($"Error GetWebhook.", dmsgType.Error, ex)
        End Try

        ' The result is empty both when the store has no webhooks and when the call failed.
        ' mStrResponseMessageError is what tells these cases apart.
        Return webhooks

    End Function

    ''' <summary>
    ''' Registers a webhook URL for one store and one event by sending a POST with a body of the
    ''' form {event, data:[{stores:[id], url}]}. On a 2xx it returns the parsed response. Otherwise
    ''' it returns a new empty Rappi_Webhook_Post_Response, with the raw body left in
    ''' mStrResponseMessageError.
    ''' </summary>
    Public Async Function POSTWebHook(storeId As Long, url As String, eventId As Integer) As Task(Of Rappi_Webhook_Post_Response)

        Dim response_object As Rappi_Webhook_Post_Response = New Rappi_Webhook_Post_Response()

        mStrResponseMessageError = String.Empty
        mResponseJSON = String.Empty

        Try

            Dim storeIds As List(Of String) = New List(Of String)
            Dim data As List(Of Rappi_Webhook_Request_Data) = New List(Of Rappi_Webhook_Request_Data)

            ' Adding a Long to a List(Of String) converts it implicitly, so store 900 is
            ' serialized as "900" (a string). DELETEWebhook sends store ids as numbers instead.
            storeIds.Add(storeId)

            Dim webhook As Rappi_Webhook_Request_Data = New Rappi_Webhook_Request_Data() With {.stores = storeIds, .url = url}
            data.Add(webhook)

            ' The event is sent by its enum member name. If eventId matches no member of
            ' WebHook_Events, GetName returns Nothing and the event property is serialized as
            ' null.
            Dim request_object As Rappi_WebHook_Request = New Rappi_WebHook_Request() With {.[event] = [Enum].GetName(GetType(WebHook_Events), eventId), .data = data}

            ' The body is built and logged before the token is requested, so the log shows the
            ' intended request even when no token is obtained.
            Dim requestBodyJson As String = JsonConvert.SerializeObject(request_object, Formatting.Indented).ToString()

            WriteLog($"POST Webhook Request storeId -> {storeId} // eventIdName -> {[Enum].GetName(GetType(WebHook_Events), eventId)}{vbCrLf}{requestBodyJson}", dmsgType.Informativo, Nothing)

            ' Unlike GetWebhook, this token call is inside the Try, so an overflow or token
            ' failure is logged and the empty default is returned.
            Dim token = Await GetNewToken(storeId)

            If Not String.IsNullOrEmpty(token.access_token) Then

                Dim drURL As DataRow = Nothing
                Dim urlService As String = String.Empty

                If idxRappiDomains.TryGetValue(mRappiURL, drURL) Then
                    urlService = drURL.Item(2)
                End If

                Dim client As HttpClient = New HttpClient()
                client.BaseAddress = New Uri($"{urlService}/api/v2/restaurants-integrations-public-api/webhook")

                client.DefaultRequestHeaders.Clear()
                client.DefaultRequestHeaders.Accept.Clear()
                client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
                client.DefaultRequestHeaders.Add("x-authorization", $"bearer {token.access_token}")

                client.Timeout = New TimeSpan(0, 0, 160)

                ' StringContent already sets this media type. Assigning ContentType again replaces
                ' the header with one that has no charset parameter.
                Dim content = New StringContent(requestBodyJson, Encoding.UTF8, "application/json")
                content.Headers.ContentType = New MediaTypeHeaderValue("application/json")

                ServicePointManager.SecurityProtocol = SecurityProtocolType.Ssl3 Or SecurityProtocolType.Tls Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls12
                ServicePointManager.Expect100Continue = True
                ServicePointManager.DefaultConnectionLimit = 9999
                ServicePointManager.ServerCertificateValidationCallback = Function(s As Object, certificate As System.Security.Cryptography.X509Certificates.X509Certificate, chain As System.Security.Cryptography.X509Certificates.X509Chain, sslPolicyErrors As Security.SslPolicyErrors) sslPolicyErrors = System.Net.Security.SslPolicyErrors.None

                Dim response As HttpResponseMessage = New HttpResponseMessage()

                Try

                    Try

                        ' The empty relative URI posts to BaseAddress, the webhook endpoint
                        ' itself.
                        response = client.PostAsync("", content).Result

                    Catch wex As WebException
                        WriteLog($"Error POST webexception.", dmsgType.Error, wex)
                    End Try

                Catch ex As Exception
                    WriteLog($"Error POST exception.", dmsgType.Error, ex)
                End Try

                If Not IsNothing(response.Content) Then

                    Dim responseContent = response.Content.ReadAsStringAsync().Result
                    mStrResponseMessageError = responseContent

                    mResponseJSON = JsonConvert.DeserializeObject(Of Object)(responseContent).ToString()

                    WriteLog($"POST Webhook Response: {vbCrLf}{mResponseJSON}", dmsgType.Informativo, Nothing)

                    ' Only a 2xx body is deserialized into the typed response. Otherwise the
                    ' caller gets the empty object created at the start.
                    If response.IsSuccessStatusCode Then
                        response_object = JsonConvert.DeserializeObject(Of Rappi_Webhook_Post_Response)(responseContent)
                    Else
                        ' This repeats the assignment made above, so the field already holds the
                        ' error body.
                        mStrResponseMessageError = responseContent
                    End If

                End If

            End If

        Catch ex As Exception
            WriteLog($"Error POSTWebHook.", dmsgType.Error, ex)
        End Try

        ' Callers must check the returned object's fields or mStrResponseMessageError, because a
        ' failed call still returns a non-null object.
        Return response_object

    End Function

    ''' <summary>
    ''' Changes the callback URL of an existing webhook for one store. The event name goes in the
    ''' path (/webhook/{event}/change-url) and the body is sent with a PUT. A 2xx body is parsed as
    ''' a Rappi_Webhook_Get_Response; any failure returns an empty instance, with the raw body left
    ''' in mStrResponseMessageError.
    ''' </summary>
    Public Async Function PUTUpdateURLStoresWebhook(storeId As Long, url As String, eventId As Integer) As Task(Of Rappi_Webhook_Get_Response)

        Dim response_object As Rappi_Webhook_Get_Response = New Rappi_Webhook_Get_Response()

        mStrResponseMessageError = String.Empty
        mResponseJSON = String.Empty

        Try

            Dim storeIds As List(Of String) = New List(Of String)
            Dim request_object As Rappi_Webhook_Request_Data

            storeIds.Add(storeId)

            ' The body here is just {stores, url}, without the event and data wrapper used by
            ' POSTWebHook, because the event is carried in the URL.
            request_object = New Rappi_Webhook_Request_Data() With {.stores = storeIds, .url = url}

            Dim requestBodyJson As String = JsonConvert.SerializeObject(request_object, Formatting.Indented).ToString()

            WriteLog($"PUT UpdateURL Webhook Request:{vbCrLf}{requestBodyJson}", dmsgType.Informativo, Nothing)

            Dim token = Await GetNewToken(storeId)

            If Not String.IsNullOrEmpty(token.access_token) Then

                Dim drURL As DataRow = Nothing
                Dim urlService As String = String.Empty

                If idxRappiDomains.TryGetValue(mRappiURL, drURL) Then
                    urlService = drURL.Item(2)
                End If

                Dim client As HttpClient = New HttpClient()
                ' If eventId has no enum name, the segment becomes empty and the URL reads
                ' .../webhook//change-url.
                client.BaseAddress = New Uri($"{urlService}/api/v2/restaurants-integrations-public-api/webhook/{[Enum].GetName(GetType(WebHook_Events), eventId)}/change-url")

                client.DefaultRequestHeaders.Clear()
                client.DefaultRequestHeaders.Accept.Clear()
                client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
                client.DefaultRequestHeaders.Add("x-authorization", $"bearer {token.access_token}")

                client.Timeout = New TimeSpan(0, 0, 160)

                Dim content = New StringContent(requestBodyJson, Encoding.UTF8, "application/json")
                content.Headers.ContentType = New MediaTypeHeaderValue("application/json")

                ServicePointManager.SecurityProtocol = SecurityProtocolType.Ssl3 Or SecurityProtocolType.Tls Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls12
                ServicePointManager.Expect100Continue = True
                ServicePointManager.DefaultConnectionLimit = 9999
                ServicePointManager.ServerCertificateValidationCallback = Function(s As Object, certificate As System.Security.Cryptography.X509Certificates.X509Certificate, chain As System.Security.Cryptography.X509Certificates.X509Chain, sslPolicyErrors As Security.SslPolicyErrors) sslPolicyErrors = System.Net.Security.SslPolicyErrors.None

                Dim response As HttpResponseMessage = New HttpResponseMessage()

                Try

                    Try

                        response = client.PutAsync("", content).Result

                    Catch wex As WebException
                        WriteLog($"Error PUTUpdateURLStoresWebhook webexception.", dmsgType.Error, wex)
                    End Try

                Catch ex As Exception
                    WriteLog($"Error PUTUpdateURLStoresWebhook exception.", dmsgType.Error, ex)
                End Try

                If Not IsNothing(response.Content) Then

                    Dim responseContent = response.Content.ReadAsStringAsync().Result
                    mStrResponseMessageError = responseContent

                    mResponseJSON = JsonConvert.DeserializeObject(Of Object)(responseContent).ToString()

                    WriteLog($"PUT UpdateURL Webhook Response: {vbCrLf}{mResponseJSON}", dmsgType.Informativo, Nothing)

                    If response.IsSuccessStatusCode Then
                        ' A successful change-url response has the same shape as a single entry
                        ' from the webhook GET, so it is parsed with that type.
                        response_object = JsonConvert.DeserializeObject(Of Rappi_Webhook_Get_Response)(responseContent)
                    Else
                        mStrResponseMessageError = responseContent
                    End If

                End If

            End If

        Catch ex As Exception
            WriteLog($"Error PUT URL WebHook.", dmsgType.Error, ex)
        End Try

        Return response_object

    End Function

    ''' <summary>
    ''' Asks Rappi to generate a new webhook secret for the given event by sending a PUT with an
    ''' empty body to /webhook/{event}/reset-secret. A 2xx body is returned as a
    ''' Rappi_Webhook_Post_Response; otherwise an empty instance is returned.
    ''' </summary>
    Public Async Function PUTResetSecretKeyStoresWebhook(storeId As Long, eventId As Integer) As Task(Of Rappi_Webhook_Post_Response)

        Dim response_object As Rappi_Webhook_Post_Response = New Rappi_Webhook_Post_Response()

        mStrResponseMessageError = String.Empty
        mResponseJSON = String.Empty

        ' As in GetWebhook, this call is outside the Try, so a token exception or an overflowing
        ' storeId reaches the caller.
        Dim token = Await GetNewToken(storeId.ToString)

        Try

            If Not String.IsNullOrEmpty(token.access_token) Then

                Dim drURL As DataRow = Nothing
                Dim urlService As String = String.Empty

                If idxRappiDomains.TryGetValue(mRappiURL, drURL) Then
                    urlService = drURL.Item(2)
                End If

                Dim client As HttpClient = New HttpClient()
                client.BaseAddress = New Uri($"{urlService}/api/v2/restaurants-integrations-public-api/webhook/{[Enum].GetName(GetType(WebHook_Events), eventId)}/reset-secret")

                client.DefaultRequestHeaders.Clear()
                client.DefaultRequestHeaders.Accept.Clear()
                client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
                client.DefaultRequestHeaders.Add("x-authorization", $"bearer {token.access_token}")

                client.Timeout = New TimeSpan(0, 0, 160)

                ' The endpoint takes no payload, but a JSON content type is still sent with an
                ' empty string body.
                Dim content = New StringContent("", Encoding.UTF8, "application/json")
                content.Headers.ContentType = New MediaTypeHeaderValue("application/json")

                ServicePointManager.SecurityProtocol = SecurityProtocolType.Ssl3 Or SecurityProtocolType.Tls Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls12
                ServicePointManager.Expect100Continue = True
                ServicePointManager.DefaultConnectionLimit = 9999
                ServicePointManager.ServerCertificateValidationCallback = Function(s As Object, certificate As System.Security.Cryptography.X509Certificates.X509Certificate, chain As System.Security.Cryptography.X509Certificates.X509Chain, sslPolicyErrors As Security.SslPolicyErrors) sslPolicyErrors = System.Net.Security.SslPolicyErrors.None

                Dim response As HttpResponseMessage = New HttpResponseMessage()

                WriteLog($"PUT Reset SecretKey Webhook Request storeId ->  {storeId}", dmsgType.Informativo, Nothing)

                Try

                    Try

                        response = client.PutAsync("", content).Result

                    Catch wex As WebException
                        WriteLog($"Error PUTResetSecretKey webexception.", dmsgType.Error, wex)
                    End Try

                Catch ex As Exception
                    WriteLog($"Error PUTResetSecretKey exception.", dmsgType.Error, ex)
                End Try

                If Not IsNothing(response.Content) Then

                    Dim responseContent = response.Content.ReadAsStringAsync().Result
                    mStrResponseMessageError = responseContent

                    mResponseJSON = JsonConvert.DeserializeObject(Of Object)(responseContent).ToString()

                    ' Only the status code is written to the log here. The full body is still kept
                    ' in mStrResponseMessageError and mResponseJSON.
                    WriteLog($"PUT Reset SecretKey Webhook Response: {response.StatusCode}", dmsgType.Informativo, Nothing)

                    If response.IsSuccessStatusCode Then
                        response_object = JsonConvert.DeserializeObject(Of Rappi_Webhook_Post_Response)(responseContent)
                    End If

                End If

            End If

        Catch ex As Exception
            WriteLog($"PUT Reset SecretKey Webhook.", dmsgType.Error, ex)
        End Try

        Return response_object

    End Function

    ''' <summary>
    ''' Removes one store from the webhook for an event by sending a DELETE with a JSON body
    ''' {stores:[id]} to /webhook/{event}/remove-stores. Unlike the other calls, it parses the body
    ''' regardless of status and then sets the status field from the HTTP result, so callers can
    ''' read the outcome from the returned object.
    ''' </summary>
    Public Async Function DELETEWebhook(storeId As Long, eventId As Integer) As Task(Of Rappi_Webhook_Delete_Response)

        Dim response_object As Rappi_Webhook_Delete_Response

        mStrResponseMessageError = String.Empty
        mResponseJSON = String.Empty
        response_object = New Rappi_Webhook_Delete_Response()

        Try

            ' A List(Of Long) makes the ids serialize as JSON numbers: store 900 becomes [900],
            ' not ["900"].
            Dim storeIds As List(Of Long) = New List(Of Long)
            Dim request_object As Rappi_Webhook_Delete_Request

            storeIds.Add(storeId)

            request_object = New Rappi_Webhook_Delete_Request() With {.stores = storeIds}

            Dim requestBodyJson As String = JsonConvert.SerializeObject(request_object, Formatting.Indented).ToString()

            WriteLog($"DELETE Webhook Request:{vbCrLf}{requestBodyJson}", dmsgType.Informativo, Nothing)

            Dim token = Await GetNewToken(storeId)

            If Not String.IsNullOrEmpty(token.access_token) Then

                Dim drURL As DataRow = Nothing
                Dim urlService As String = String.Empty

                If idxRappiDomains.TryGetValue(mRappiURL, drURL) Then
                    urlService = drURL.Item(2)
                End If

                Dim client As HttpClient = New HttpClient()
                client.BaseAddress = New Uri($"{urlService}/api/v2/restaurants-integrations-public-api/webhook/{[Enum].GetName(GetType(WebHook_Events), eventId)}/remove-stores")

                ' The default headers are not cleared and no x-authorization default is added
                ' here. Authorization is attached to the request message itself below.
                client.DefaultRequestHeaders.Accept.Clear()
                client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))

                client.Timeout = New TimeSpan(0, 0, 160)

                ServicePointManager.SecurityProtocol = SecurityProtocolType.Ssl3 Or SecurityProtocolType.Tls Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls12
                ServicePointManager.Expect100Continue = True
                ServicePointManager.DefaultConnectionLimit = 9999
                ServicePointManager.ServerCertificateValidationCallback = Function(s As Object, certificate As System.Security.Cryptography.X509Certificates.X509Certificate, chain As System.Security.Cryptography.X509Certificates.X509Chain, sslPolicyErrors As Security.SslPolicyErrors) sslPolicyErrors = System.Net.Security.SslPolicyErrors.None

                Dim response As HttpResponseMessage = New HttpResponseMessage()

                Try

                    Try

                        ' HttpClient.DeleteAsync has no overload that takes content, so a body can
                        ' only be sent with a DELETE by building an HttpRequestMessage and using
                        ' SendAsync.
                        Dim requestWebhook = New HttpRequestMessage(HttpMethod.Delete, "") With {
                            .Content = New StringContent(requestBodyJson, Encoding.UTF8, "application/json")
                            }

                        ' This is the only call in the module that writes the prefix as "Bearer",
                        ' with a capital letter, and joins it with + instead of interpolation.
                        requestWebhook.Headers.Add("x-authorization", "Bearer " + token.access_token)
                        response = client.SendAsync(requestWebhook).Result

                    Catch wex As WebException
                        WriteLog($"Error DELETEWebhook webexception.", dmsgType.Error, wex)
                    End Try

                Catch ex As Exception
                    WriteLog($"Error DELETEWebhook exception.", dmsgType.Error, ex)
                End Try

                If Not IsNothing(response.Content) Then

                    Dim responseContent = response.Content.ReadAsStringAsync().Result
                    mStrResponseMessageError = responseContent

                    ' The null-conditional operator means an empty body, which parses to Nothing,
                    ' leaves mResponseJSON as Nothing instead of throwing.
                    mResponseJSON = JsonConvert.DeserializeObject(Of Object)(responseContent)?.ToString()

                    ' An empty or null body falls back to a new instance, so status can always be
                    ' assigned below.
                    response_object = If(JsonConvert.DeserializeObject(Of Rappi_Webhook_Delete_Response)(responseContent), New Rappi_Webhook_Delete_Response())

                    WriteLog($"DELETE Webhook Response:{vbCrLf}{mResponseJSON}", dmsgType.Informativo, Nothing)

                    ' The status comes from the HTTP code, not from the body. A 2xx response with
                    ' an empty body still yields status True.
                    If response.IsSuccessStatusCode Then
                        response_object.status = True
                    Else
                        response_object.status = False
                    End If

                End If

            End If

        Catch ex As Exception
            WriteLog($"Error DELETEWebhook.", dmsgType.Error, ex)
        End Try

        Return response_object

    End Function

    ''' <summary>
    ''' Enables or disables one store on a webhook event by sending a PUT to
    ''' /webhook/{event}/change-status with a body of {stores:{enable:[...]}} or
    ''' {stores:{disable:[...]}}. A 2xx body is parsed as a Rappi_Webhook_Get_Response; otherwise an
    ''' empty instance is returned.
    ''' </summary>
    Public Async Function PUTChangeStatusStoresWebhook(storeId As Long, eventId As Integer, status As String) As Task(Of Rappi_Webhook_Get_Response)

        Dim response_object As Rappi_Webhook_Get_Response = New Rappi_Webhook_Get_Response()

        mStrResponseMessageError = String.Empty
        mResponseJSON = String.Empty

        ' This token call sits outside the Try, so its exceptions reach the caller.
        Dim token = Await GetNewToken(storeId.ToString)

        Try

            If Not String.IsNullOrEmpty(token.access_token) Then

                ' Exactly one of these lists receives the id, depending on the lower-cased status.
                ' A Nothing status throws on ToLower, and the outer Catch logs that.
                Dim storeIdsEnable As List(Of String) = New List(Of String)
                Dim storeIdsDisable As List(Of String) = New List(Of String)

                If status.ToLower = "disable" Then
                    storeIdsEnable.Add(storeId.ToString)
                Else
                    storeIdsDisable.Add(storeId.ToString)

                End If

                Dim webhook_stores As Rappi_Webhook_Change_Status_Stores_Request_Data = New Rappi_Webhook_Change_Status_Stores_Request_Data()

                ' Only the non-empty list is assigned. The other property is left Nothing, and
                ' NullValueHandling.Ignore below omits it from the JSON, so for store 123 the body
                ' holds a single key with ["123"].
                If storeIdsDisable.Count > 0 Then
                    webhook_stores.disable = storeIdsDisable
                End If

                If storeIdsEnable.Count > 0 Then
                    webhook_stores.enable = storeIdsEnable
                End If

                Dim request_object As Rappi_Webhook_Change_Status_Request_Data = New Rappi_Webhook_Change_Status_Request_Data()
                request_object.stores = webhook_stores

                Dim _jsonsettings As Newtonsoft.Json.JsonSerializerSettings = New Newtonsoft.Json.JsonSerializerSettings()
                ' Without Ignore, the unused list would be sent as an explicit null next to the
                ' used one.
                _jsonsettings.NullValueHandling = Newtonsoft.Json.NullValueHandling.Ignore

                Dim requestBodyJson As String = JsonConvert.SerializeObject(request_object, Formatting.Indented, _jsonsettings).ToString()

                WriteLog($"PUT Change_Status Webhook Request:{vbCrLf}{requestBodyJson}", dmsgType.Informativo, Nothing)

                Dim drURL As DataRow = Nothing
                Dim urlService As String = String.Empty

                If idxRappiDomains.TryGetValue(mRappiURL, drURL) Then
                    urlService = drURL.Item(2)
                End If

                Dim client As HttpClient = New HttpClient()
                client.BaseAddress = New Uri($"{urlService}/api/v2/restaurants-integrations-public-api/webhook/{[Enum].GetName(GetType(WebHook_Events), eventId)}/change-status")

                client.DefaultRequestHeaders.Clear()
                client.DefaultRequestHeaders.Accept.Clear()
                client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
                client.DefaultRequestHeaders.Add("x-authorization", $"bearer {token.access_token}")

                client.Timeout = New TimeSpan(0, 0, 160)

                Dim content = New StringContent(requestBodyJson, Encoding.UTF8, "application/json")
                content.Headers.ContentType = New MediaTypeHeaderValue("application/json")

                ServicePointManager.SecurityProtocol = SecurityProtocolType.Ssl3 Or SecurityProtocolType.Tls Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls12
                ServicePointManager.Expect100Continue = True
                ServicePointManager.DefaultConnectionLimit = 9999
                ServicePointManager.ServerCertificateValidationCallback = Function(s As Object, certificate As System.Security.Cryptography.X509Certificates.X509Certificate, chain As System.Security.Cryptography.X509Certificates.X509Chain, sslPolicyErrors As Security.SslPolicyErrors) sslPolicyErrors = System.Net.Security.SslPolicyErrors.None

                Dim response As HttpResponseMessage = New HttpResponseMessage()

                Try

                    Try

                        response = client.PutAsync("", content).Result

                    Catch wex As WebException
                        WriteLog($"Error PUTChangeStatus webexception.", dmsgType.Error, wex)
                    End Try

                Catch ex As Exception
                    WriteLog($"Error PUTChangeStatus exception.", dmsgType.Error, ex)
                End Try

                If Not IsNothing(response.Content) Then

                    Dim responseContent = response.Content.ReadAsStringAsync().Result
                    mStrResponseMessageError = responseContent

                    mResponseJSON = JsonConvert.DeserializeObject(Of Object)(responseContent).ToString()

                    WriteLog($"PUT ChangeStatus Webhook Response: {vbCrLf}{mResponseJSON}", dmsgType.Informativo, Nothing)

                    If response.IsSuccessStatusCode Then
                        ' Any non-2xx status leaves the empty default object, with the body only
                        ' in mStrResponseMessageError.
                        response_object = JsonConvert.DeserializeObject(Of Rappi_Webhook_Get_Response)(responseContent)
                    End If

                End If

            End If

        Catch ex As Exception
            WriteLog($"Error PUTChangeStatusStoresWebhook.", dmsgType.Error, ex)
        End Try

        Return response_object

    End Function

    ''' <summary>
    ''' Downloads the Rappi menu for a store with a GET to /menu/rappi/{storeid}. On a 2xx it
    ''' returns the body re-indented as a JSON string; on any failure it returns an empty string.
    ''' </summary>
    Public Async Function GetRappiMenu(storeid As Long) As Task(Of String)

        Dim responseFinal As String = String.Empty

        mStrResponseMessageError = String.Empty
        mResponseJSON = String.Empty

        ' Unlike the webhook calls, the menu request is sent whether or not this produced an
        ' access token. With an empty token the header is just "bearer ".
        Dim token = Await GetNewToken(storeid.ToString)

        Try

            WriteLog($"GET Rappi Menu Request: StoreId: {storeid}", dmsgType.Informativo, Nothing)

            Dim drURL As DataRow = Nothing
            Dim urlService As String = String.Empty

            If idxRappiDomains.TryGetValue(mRappiURL, drURL) Then
                urlService = drURL.Item(2)
            End If

            Dim client As HttpClient = New HttpClient()
            ' The store id goes into the path here rather than into a body.
            client.BaseAddress = New Uri($"{urlService}/api/v2/restaurants-integrations-public-api/menu/rappi/{storeid}")

            client.DefaultRequestHeaders.Clear()
            client.DefaultRequestHeaders.Accept.Clear()
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
            client.DefaultRequestHeaders.Add("x-authorization", $"bearer {token.access_token}")

            client.Timeout = New TimeSpan(0, 0, 160)

            ServicePointManager.SecurityProtocol = SecurityProtocolType.Ssl3 Or SecurityProtocolType.Tls Or SecurityProtocolType.Tls11 Or SecurityProtocolType.Tls12
            ServicePointManager.Expect100Continue = True
            ServicePointManager.DefaultConnectionLimit = 9999
            ServicePointManager.ServerCertificateValidationCallback = Function(s As Object, certificate As System.Security.Cryptography.X509Certificates.X509Certificate, chain As System.Security.Cryptography.X509Certificates.X509Chain, sslPolicyErrors As Security.SslPolicyErrors) sslPolicyErrors = System.Net.Security.SslPolicyErrors.None

            Dim response As HttpResponseMessage = New HttpResponseMessage()

            Try

                Try

                    response = client.GetAsync("").Result

                Catch wex As WebException
                    WriteLog($"Error GET webexception.", dmsgType.Error, wex)
                End Try

            Catch ex As Exception
                WriteLog($"Error GET exception.", dmsgType.Error, ex)
            End Try

            If Not IsNothing(response.Content) Then

                Dim responseContent = response.Content.ReadAsStringAsync().Result
                mStrResponseMessageError = responseContent

                mResponseJSON = JsonConvert.DeserializeObject(Of Object)(responseContent).ToString()
                WriteLog($"GET Rappi Menu Response storeId ->  {storeid}{vbCrLf}{mResponseJSON}", dmsgType.Informativo, Nothing)

                If response.IsSuccessStatusCode Then

                    ' The reformatted (indented) JSON is returned, not the raw response text, so
                    ' the result may differ in whitespace from what the server sent.
                    responseFinal = mResponseJSON

                End If

            End If

        Catch ex As Exception
            WriteLog($"Error GetRappiMenu.", dmsgType.Error, ex)
        End Try

        Return responseFinal

    End Function

    ''' <summary>
    ''' Returns a usable access token for the store, either from stored data or from a
    ''' client-credentials request. The stored state (mRappiAccessToken, its JSON and its expiry) is
    ''' loaded first. A new token is requested when the stored one has expired or when ValidateToken
    ''' rejects it. New tokens are written back through UpdateTokenMSSQL and to the module fields,
    ''' which every API call in this module then relies on.
    ''' </summary>
    Public Async Function GetNewToken(storeId As Integer) As Task(Of Rappi_Access_Token_Response)

        Dim responseAccess As New Rappi_Access_Token_Response()

        mStrResponseMessageError = String.Empty
        ' The expiry check below reads mRappiAccessTokenExpirationDate, so this awaited load must
        ' come first.
        Await ReadTokenDataMSSQL(storeId)

        'Si hay token validar
        Dim expire As Date
        ' An empty expiry becomes "now", which never satisfies the check below, so a store with no
        ' saved expiry goes through ValidateToken rather than straight to a new request.
        If (String.IsNullOrEmpty(mRappiAccessTokenExpirationDate)) Then
            expire = Date.UtcNow
        Else
            expire = mRappiAccessTokenExpirationDate
        End If
        ' The token is renewed only once it is more than 30 seconds past its expiry. For an expiry
        ' of 10:00:00, a check at 10:00:20 compares 09:59:50 and reuses the token, while a check
        ' at 10:00:31 compares 10:00:01 and renews it.
        If (Date.UtcNow.AddSeconds(-30) > expire) Then

            Try

                ' This again sets the process-wide protocol to TLS 1.2 only, overriding the wider
                ' setting that the calling method applied just before.
                ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                ServicePointManager.Expect100Continue = True
                ServicePointManager.DefaultConnectionLimit = 9999
                ServicePointManager.ServerCertificateValidationCallback = Function(s As Object, certificate As System.Security.Cryptography.X509Certificates.X509Certificate, chain As System.Security.Cryptography.X509Certificates.X509Chain, sslPolicyErrors As Security.SslPolicyErrors) sslPolicyErrors = System.Net.Security.SslPolicyErrors.None

                Dim client As HttpClient = New HttpClient()
                client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))

                ' These are the four fields of an OAuth 2.0 client-credentials grant, taken from
                ' module-level configuration.
                Dim nvColl = New List(Of KeyValuePair(Of String, String)) From {
                    New KeyValuePair(Of String, String)("grant_type", "client_credentials"),
                    New KeyValuePair(Of String, String)("audience", mAudience),
                    New KeyValuePair(Of String, String)("client_secret", mClientSecret),
                    New KeyValuePair(Of String, String)("client_id", mClientId)
                }

                ' FormUrlEncodedContent sends the fields as application/x-www-form-urlencoded and
                ' escapes each value.
                Dim formcontent = New FormUrlEncodedContent(nvColl)

                Try

                    Dim urlService As String = String.Empty
                    Dim DrRappiAuth As DataRow = Nothing

                    ' A missing auth row leaves urlService empty. New Uri("") then throws, and the
                    ' inner Catch logs it, leaving responseAccess empty.
                    If idxRappiAuthDomains.TryGetValue(mRappiAuth, DrRappiAuth) Then
                        urlService = DrRappiAuth.Item(2)
                    End If

                    Dim response = client.PostAsync(New Uri(urlService), formcontent).Result
                    ' The time is taken after the response arrives, so the computed expiry errs
                    ' slightly late rather than early.
                    Dim tiempoActual = Date.UtcNow

                    If response.IsSuccessStatusCode Then

                        With response.Content.ReadAsStringAsync()
                            Dim responseContent = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(.Result)
                            responseAccess.access_token = responseContent.Item("access_token")
                            responseAccess.expires_in = responseContent.Item("expires_in")
                            responseAccess.scope = responseContent.Item("scope")
                            responseAccess.token_type = responseContent.Item("token_type")
                            ' With expires_in 3600 and a response at 12:00:00 UTC, expires is set
                            ' to 13:00:00 UTC. A body missing any of these keys throws
                            ' KeyNotFoundException, which the Catch below logs.
                            responseAccess.expires = tiempoActual.AddSeconds(responseContent.Item("expires_in"))
                            ' The raw JSON is kept so that a later call can rebuild the token
                            ' object from it in the reuse path.
                            mRappiAccessTokenJSON = .Result
                            mRappiAccessToken = responseAccess.access_token
                            mRappiAccessTokenExpirationDate = responseAccess.expires

                            ' The new token is persisted for this store so that the next
                            ' ReadTokenDataMSSQL returns it instead of triggering another request.
                            Await UpdateTokenMSSQL(storeId, responseAccess, mRappiAccessTokenJSON)
                        End With

                    End If
                Catch ex As Exception
                    WriteLog($"Error GetNewToken", dmsgType.Error, ex)
                End Try
            Catch ex As WebException
                WriteLog($"Error GetNewToken", dmsgType.Error, ex)
            End Try
        Else
            'Validar que el token sea correcto si es 401 no continuar
            If Not ValidateToken(mRappiAccessToken) Then
                ' The stored record is marked as expired now, before any new request, so it stays
                ' expired in storage if the request below fails.
                responseAccess.expires = Date.UtcNow
                responseAccess.access_token = mRappiAccessTokenJSON
                ' The store id, the response object and the unchanged JSON are passed as in the
                ' success path.
                Await UpdateTokenMSSQL(storeId, responseAccess, mRappiAccessTokenJSON)
                Try

                    ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                    ServicePointManager.Expect100Continue = True
                    ServicePointManager.DefaultConnectionLimit = 9999
                    ServicePointManager.ServerCertificateValidationCallback = Function(s As Object, certificate As System.Security.Cryptography.X509Certificates.X509Certificate, chain As System.Security.Cryptography.X509Certificates.X509Chain, sslPolicyErrors As Security.SslPolicyErrors) sslPolicyErrors = System.Net.Security.SslPolicyErrors.None

                    Dim client As HttpClient = New HttpClient()
                    client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))

                    Dim nvColl = New List(Of KeyValuePair(Of String, String)) From {
                    New KeyValuePair(Of String, String)("grant_type", "client_credentials"),
                    New KeyValuePair(Of String, String)("audience", mAudience),
                    New KeyValuePair(Of String, String)("client_secret", mClientSecret),
                    New KeyValuePair(Of String, String)("client_id", mClientId)
                }
                    Dim formcontent = New FormUrlEncodedContent(nvColl)

                    Try

                        Dim urlService As String = String.Empty
                        Dim DrRappiAuth As DataRow = Nothing

                        If idxRappiAuthDomains.TryGetValue(mRappiAuth, DrRappiAuth) Then
                            urlService = DrRappiAuth.Item(2)
                        End If

                        ' This is the same client-credentials exchange as in the expired branch.
                        ' The new token replaces the module fields only on a 2xx status.
                        Dim response = client.PostAsync(New Uri(urlService), formcontent).Result
                        Dim tiempoActual = Date.UtcNow

                        If response.IsSuccessStatusCode Then
                            With response.Content.ReadAsStringAsync()
                                Dim responseContent = JsonConvert.DeserializeObject(Of Dictionary(Of String, Object))(.Result)
                                responseAccess.access_token = responseContent.Item("access_token")
                                responseAccess.expires_in = responseContent.Item("expires_in")
                                responseAccess.scope = responseContent.Item("scope")
                                responseAccess.token_type = responseContent.Item("token_type")
                                responseAccess.expires = tiempoActual.AddSeconds(responseContent.Item("expires_in"))
                                mRappiAccessTokenJSON = .Result
                                mRappiAccessToken = responseAccess.access_token
                                mRappiAccessTokenExpirationDate = responseAccess.expires

                                Await UpdateTokenMSSQL(storeId, responseAccess, mRappiAccessTokenJSON)
                            End With
                        Else
                            ' On a rejected credential request, the auth server's body is exposed
                            ' to callers through mStrResponseMessageError and also written to the
                            ' log. The body is read twice, once for each.
                            mStrResponseMessageError = "Error al obtener nuevo token! - " & response.Content.ReadAsStringAsync().Result
                            WriteLog($"Error GetNewToken - " & response.Content.ReadAsStringAsync().Result, dmsgType.Error, Nothing)
                        End If

                    Catch ex As Exception
                        WriteLog($"Error GetNewToken", dmsgType.Error, ex)
                    End Try

                Catch ex As WebException
                    WriteLog($"Error GetNewToken", dmsgType.Error, ex)
                End Try
            End If

            ' This block runs only on the validate path. Whether the stored token was accepted or
            ' a new one was just fetched, the returned object is rebuilt from the current JSON, so
            ' callers get all the token fields.
            If Not String.IsNullOrEmpty(mRappiAccessTokenJSON) Then
                responseAccess = JsonConvert.DeserializeObject(Of Rappi_Access_Token_Response)(mRappiAccessTokenJSON)
                ' The expiry comes from the module field, not from the JSON, because the parsed
                ' JSON holds only expires_in and no absolute time.
                responseAccess.expires = mRappiAccessTokenExpirationDate
            End If

        End If

        ' When no token could be obtained, the object's access_token is empty, and the webhook
        ' methods check for exactly that before sending a request.
        Return responseAccess

    End Function

End Module
