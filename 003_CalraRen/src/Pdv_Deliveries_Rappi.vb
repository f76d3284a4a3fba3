Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Security.Cryptography
Imports System.Text
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

''' <summary>
''' Rappi orders kept in BDDel (orders, rappiStores, rappiStoresWebhooks, rappiDomains,
''' rappiAuthDomains): the NEW_ORDER webhook stores an order, the tills list and change it, and a
''' change that Rappi must know of (accept, reject, ready) is sent to Rappi with the store's token.
''' The tills' Rappi settings live in the SQLite table rappiTerminals.
''' </summary>
Public Class Pdv_Deliveries_Rappi

    ''' <summary>
    ''' Fixed path between the store's domain and each order path; SendRappiOrder joins them as
    ''' domain, then this, then "/orders/...".
    ''' </summary>
    Private Const mRappiApiPath As String = "/api/v2/restaurants-integrations-public-api"

    ''' <summary>
    ''' Copies the request identity into shared Vars fields before any other step, so later steps
    ''' and shared helpers can read it; the values stay until the next request overwrites them.
    ''' </summary>
    Private Sub SetRequest(strip As String, strguid As String, uri As String, userid As String, username As String)
        Vars.mIp = strip
        Vars.mStrGUID = strguid
        Vars.mStrUri = uri
        Vars.mStrUserid = userid
        Vars.mStrUsername = username
    End Sub

    ''' <summary>
    ''' Reads by position, so the columns must arrive in the order of mOrderColumns. Index 15 is the
    ''' stored orderdata JSON, and orderData stays Nothing when it is empty.
    ''' </summary>
    Private Shared Function ReadOrder(reader As SqlDataReader) As order
        Dim objOrder As New order With {
            .orderId = reader.ReadStringOrEmpty(0).Trim, .platform = reader.ReadStringOrEmpty(1).Trim,
            .storeId = reader.ReadStringOrEmpty(2).Trim, .status = reader.ReadIntegerOrZero(3),
            .subTotal = reader.ReadDecimalOrZero(4), .total = reader.ReadDecimalOrZero(5),
            .createdTime = reader.ReadStringOrEmpty(6), .acceptedTime = reader.ReadStringOrEmpty(7),
            .readyTime = reader.ReadStringOrEmpty(8), .rejectedTime = reader.ReadStringOrEmpty(9),
            .rejectedReason = reader.ReadStringOrEmpty(10), .cookingTime = reader.ReadIntegerOrZero(11),
            .deliveryMethod = reader.ReadStringOrEmpty(12), .clientName = reader.ReadStringOrEmpty(13),
            .clientPhone = reader.ReadStringOrEmpty(14)}
        Dim strData As String = reader.ReadStringOrEmpty(15)
        If strData <> String.Empty Then objOrder.orderData = JsonConvert.DeserializeObject(Of RappiOrder)(strData)
        Return objOrder
    End Function

    ''' <summary>
    ''' Changing this list means changing ReadOrder's indexes too.
    ''' </summary>
    Private Const mOrderColumns As String = "orderid, platform, storeid, status, subTotal, total, createdTime, acceptedTime, readyTime, rejectedTime, rejectedReason, cookingTime, deliveryMethod, clientName, clientPhone, orderdata"

#Region "Orders"
    ''' <summary>
    ''' The Rappi orders with the given status, oldest first: JSON list of order, String.Empty on
    ''' error.
    ''' </summary>
    Public Async Function GETRappiOrders(status As String, strguid As String, strip As String, uri As String, userid As String,
                                         username As String, method As String) As Task(Of String)
        SetRequest(strip, strguid, uri, userid, username)
        Dim lstOrders As New List(Of order)
        Try
            ' Settings, connection strings included, are reloaded on each call. On failure
            ' Vars.mDllMsg carries the reason to the Cardex entry and the caller gets an empty
            ' string.
            If Not Await SubsFunc_Generic.ReadCFGJSONFile(False, "", False) Then
                Call SubsFunc.AddToCardex(uri, method, 500, Vars.mDllMsg, userid, username)
                Return String.Empty
            End If
            Using sqlConn As New SqlConnection(Vars.mStrBDDelConn)
                Using sqlCmd As New SqlCommand("SELECT " & mOrderColumns & " FROM orders WHERE platform = 'rappi' AND status = @status ORDER BY id", sqlConn)
                    ' CInt rejects non-numeric text such as "abc", which the catch reports as 500
                    ' with an empty answer.
                    sqlCmd.Parameters.AddWithValue("@status", CInt(status))
                    Await sqlConn.OpenAsync()
                    Using reader = Await sqlCmd.ExecuteReaderAsync()
                        While Await reader.ReadAsync()
                            lstOrders.Add(ReadOrder(reader))
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            SubsFunc_Generic.WriteErrorLog("GETRappiOrders //>> " & ex.Message)
            Call SubsFunc.AddToCardex(uri, method, 500, ex.Message, userid, username)
            Return String.Empty
        End Try
        Call SubsFunc.AddToCardex(uri, method, 200, lstOrders.Count & " orders found", userid, username)
        Return JsonConvert.SerializeObject(lstOrders, Formatting.Indented).ToString
    End Function

    ''' <summary>
    ''' One Rappi order if it has the given status: JSON of order, without orderId when none matches.
    ''' </summary>
    Public Async Function GETRappiOrder(orderid As String, status As String, strguid As String, strip As String, uri As String,
                                        userid As String, username As String, method As String) As Task(Of String)
        SetRequest(strip, strguid, uri, userid, username)
        Dim objOrder As New order
        Try
            If Not Await SubsFunc_Generic.ReadCFGJSONFile(False, "", False) Then
                Call SubsFunc.AddToCardex(uri, method, 500, Vars.mDllMsg, userid, username)
                Return String.Empty
            End If
            Using sqlConn As New SqlConnection(Vars.mStrBDDelConn)
                Using sqlCmd As New SqlCommand("SELECT " & mOrderColumns & " FROM orders WHERE platform = 'rappi' AND orderid = @orderid AND status = @status", sqlConn)
                    sqlCmd.Parameters.AddWithValue("@orderid", orderid)
                    sqlCmd.Parameters.AddWithValue("@status", CInt(status))
                    Await sqlConn.OpenAsync()
                    Using reader = Await sqlCmd.ExecuteReaderAsync()
                        ' Only the first match is read. With none, objOrder stays a blank order:
                        ' its null orderId makes the Cardex code 404, but the blank JSON is still
                        ' returned.
                        If Await reader.ReadAsync() Then objOrder = ReadOrder(reader)
                    End Using
                End Using
            End Using
        Catch ex As Exception
            SubsFunc_Generic.WriteErrorLog("GETRappiOrder //>> " & ex.Message)
            Call SubsFunc.AddToCardex(uri, method, 500, ex.Message, userid, username)
            Return String.Empty
        End Try
        Call SubsFunc.AddToCardex(uri, method, If(objOrder.orderId Is Nothing, 404, 200), "order " & orderid, userid, username)
        Return JsonConvert.SerializeObject(objOrder, Formatting.Indented).ToString
    End Function

    ''' <summary>
    ''' Changes an order's status. Accepting (1, with the cooking time), rejecting (86, with the
    ''' reason) and ready (3) are first sent to Rappi; the stored status changes only when Rappi
    ''' takes them. Answers Rappi_Terminal_Response: status "202" when changed.
    ''' </summary>
    Public Async Function PUTRappiOrder(orderid As String, status As String, cookingTime As Integer, reason As String, strguid As String,
                                        strip As String, uri As String, userid As String, username As String, method As String) As Task(Of String)
        SetRequest(strip, strguid, uri, userid, username)
        ' Starting as 404 means an order id absent from BDDel answers 404 without any call to
        ' Rappi.
        Dim objSalida As New Rappi_Terminal_Response With {.status = "404", .message = "Pedido " & orderid & " no encontrado"}
        Try
            If Not Await SubsFunc_Generic.ReadCFGJSONFile(False, "", False) Then
                objSalida.status = "500"
                objSalida.message = Vars.mDllMsg
                Return JsonConvert.SerializeObject(objSalida, Formatting.Indented).ToString
            End If

            Dim strStoreId As String = String.Empty
            Using sqlConn As New SqlConnection(Vars.mStrBDDelConn)
                Using sqlCmd As New SqlCommand("SELECT storeid FROM orders WHERE platform = 'rappi' AND orderid = @orderid", sqlConn)
                    sqlCmd.Parameters.AddWithValue("@orderid", orderid)
                    Await sqlConn.OpenAsync()
                    ' Convert.ToString turns a missing row (Nothing) into an empty string, which
                    ' skips the whole change below.
                    strStoreId = Convert.ToString(Await sqlCmd.ExecuteScalarAsync())
                End Using
            End Using

            If strStoreId <> String.Empty Then
                Dim strSet As String = String.Empty
                Dim objResponse As HttpResponseMessage = Nothing
                ' Only 1, 3 and 86 call Rappi; any other number leaves objResponse Nothing and
                ' strSet empty, so only the status column is updated. Example: status "3" posts
                ' ready-for-pickup, then sets status 3 and readyTime.
                Select Case CInt(status)
                    Case 1
                        strSet = ", acceptedTime = @time, cookingTime = @cookingTime"
                        ' The cooking time is part of the path itself, for example take/15 for
                        ' cookingTime 15.
                        objResponse = Await SendRappiOrder(strStoreId, HttpMethod.Put, "/orders/" & orderid & "/take/" & cookingTime, Nothing)
                    Case 3
                        strSet = ", readyTime = @time"
                        objResponse = Await SendRappiOrder(strStoreId, HttpMethod.Post, "/orders/" & orderid & "/ready-for-pickup", Nothing)
                    Case 86
                        strSet = ", rejectedTime = @time, rejectedReason = @reason"
                        objResponse = Await SendRappiOrder(strStoreId, HttpMethod.Put, "/orders/" & orderid & "/reject",
                                                           JsonConvert.SerializeObject(New With {.reason = reason}))
                End Select

                ' A non-success answer keeps the stored order unchanged and passes back Rappi's
                ' HTTP code and body, for example "401". This includes a failed token request,
                ' which SendRappiOrder returns in place of the order call.
                If objResponse IsNot Nothing AndAlso Not objResponse.IsSuccessStatusCode Then
                    objSalida.status = CInt(objResponse.StatusCode).ToString
                    objSalida.message = "Rappi: " & Await objResponse.Content.ReadAsStringAsync()
                Else
                    Using sqlConn As New SqlConnection(Vars.mStrBDDelConn)
                        ' strSet adds only the columns of the chosen change. The other parameters
                        ' are still bound but unused by the text.
                        Using sqlCmd As New SqlCommand("UPDATE orders SET status = @status" & strSet & " WHERE platform = 'rappi' AND orderid = @orderid", sqlConn)
                            sqlCmd.Parameters.AddWithValue("@status", CInt(status))
                            ' Times are stored as UTC text in ISO form with milliseconds and a
                            ' trailing Z.
                            sqlCmd.Parameters.AddWithValue("@time", DateTime.UtcNow.ToString("yyyy-MM-ddTHH:mm:ss.fffZ"))
                            sqlCmd.Parameters.AddWithValue("@cookingTime", cookingTime)
                            sqlCmd.Parameters.AddWithValue("@reason", If(reason, String.Empty))
                            sqlCmd.Parameters.AddWithValue("@orderid", orderid)
                            Await sqlConn.OpenAsync()
                            Await sqlCmd.ExecuteNonQueryAsync()
                        End Using
                    End Using
                    objSalida.status = "202"
                    objSalida.message = "Pedido " & orderid & " con estatus " & status
                End If
            End If
        Catch ex As Exception
            SubsFunc_Generic.WriteErrorLog("PUTRappiOrder //>> " & ex.Message)
            objSalida.status = "500"
            objSalida.message = ex.Message
        End Try
        ' Every outcome, errors included, goes to the Rappi log with its final status before the
        ' Cardex entry.
        SubsFunc_Generic.WriteRappiLog("SessionID: " & strguid & " -- PUT order " & orderid & " status " & status & " -> " & objSalida.status & " " & objSalida.message, 1)
        Call SubsFunc.AddToCardex(uri, method, objSalida.status, objSalida.message, userid, username)
        Return JsonConvert.SerializeObject(objSalida, Formatting.Indented).ToString
    End Function

    ''' <summary>
    ''' Stores a NEW_ORDER webhook's order with status 0, once the Rappi-Signature
    ''' ("t=...,sign=..." : HMAC-SHA256 of "t.body" with the webhook's secret for the store) matches.
    ''' An order already stored is answered OK again without a second row.
    ''' </summary>
    Public Async Function POSTWebhookNewOrder(body As String, signature As String, strguid As String, strip As String, uri As String,
                                              userid As String, username As String, method As String) As Task(Of String)
        SetRequest(strip, strguid, uri, userid, username)
        Dim objSalida As New Rappi_NEW_ORDER_Webhook_Response With {.status = "ERROR", .description = "Error"}
        Try
            If Not Await SubsFunc_Generic.ReadCFGJSONFile(False, "", False) Then
                objSalida.description = Vars.mDllMsg
                Return JsonConvert.SerializeObject(objSalida, Formatting.Indented).ToString
            End If

            Dim objOrder As RappiOrder = JsonConvert.DeserializeObject(Of RappiOrder)(body)
            ' Store and order ids come from the parsed body. A body without store or order_detail
            ' throws here and ends in the catch as ERROR.
            Dim strStoreId As String = objOrder.store.internal_id
            Dim strOrderId As String = objOrder.order_detail.order_id

            Using sqlConn As New SqlConnection(Vars.mStrBDDelConn)
                Await sqlConn.OpenAsync()
                ' eventId 0 selects this store's NEW_ORDER webhook secret. CLng throws on a
                ' non-numeric store id, and that also ends in the catch.
                Using sqlCmd As New SqlCommand("SELECT secretKey FROM rappiStoresWebhooks WHERE storeId = @storeId AND eventId = 0", sqlConn)
                    sqlCmd.Parameters.AddWithValue("@storeId", CLng(strStoreId))
                    Vars.mWebhookSecretKey = Convert.ToString(Await sqlCmd.ExecuteScalarAsync())
                End Using

                Dim strT As String = String.Empty
                Dim strSign As String = String.Empty
                ' Example: "t=123, sign=AB12" gives strT "123" and strSign "AB12"; Trim removes
                ' spaces around each part. A Nothing signature throws here into the catch.
                For Each strPart As String In signature.Split(","c)
                    If strPart.Trim.StartsWith("t=") Then strT = strPart.Trim.Substring(2)
                    If strPart.Trim.StartsWith("sign=") Then strSign = strPart.Trim.Substring(5)
                Next
                Dim strExpected As String = String.Empty
                Using hmac As New HMACSHA256(Encoding.UTF8.GetBytes(Vars.mWebhookSecretKey))
                    ' The signed text is the timestamp, a dot and the body exactly as received, so
                    ' the body must not be reformatted before this. The hash is written as
                    ' lowercase hex without dashes.
                    strExpected = BitConverter.ToString(hmac.ComputeHash(Encoding.UTF8.GetBytes(strT & "." & body))).Replace("-", "").ToLower
                End Using
                ' A store with no stored secret is rejected even if the sign matches. The sign is
                ' lowercased, so either hex case passes.
                If Vars.mWebhookSecretKey = String.Empty OrElse Not String.Equals(strExpected, strSign.ToLower) Then
                    objSalida.description = "Firma invalida para tienda " & strStoreId
                    SubsFunc_Generic.WriteRappiLog("SessionID: " & strguid & " -- NEW_ORDER " & strOrderId & " : " & objSalida.description, 2)
                    Return JsonConvert.SerializeObject(objSalida, Formatting.Indented).ToString
                End If

                ' The existence check makes a repeated delivery of the same order insert nothing,
                ' while the method still answers OK.
                Dim strSQL As String = "
IF NOT EXISTS (SELECT * FROM orders WHERE platform = 'rappi' AND orderid = @orderid)
INSERT INTO orders (orderid, platform, storeid, status, subTotal, total, createdTime, cookingTime, deliveryMethod, clientName, clientPhone,
terminal_pdv, server_pdv, cashier_pdv, orderdata, orderdataoriginal)
VALUES (@orderid, 'rappi', @storeid, 0, @subTotal, @total, @createdTime, @cookingTime, @deliveryMethod, @clientName, @clientPhone,
@terminal, @server, @cashier, @orderdata, @orderdataoriginal)"
                Using sqlCmd As New SqlCommand(strSQL, sqlConn)
                    With objOrder.order_detail
                        sqlCmd.Parameters.AddWithValue("@orderid", strOrderId)
                        sqlCmd.Parameters.AddWithValue("@storeid", strStoreId)
                        ' Missing totals store 0 for both amounts.
                        sqlCmd.Parameters.AddWithValue("@subTotal", If(.totals Is Nothing, 0D, .totals.total_products_with_discount))
                        sqlCmd.Parameters.AddWithValue("@total", If(.totals Is Nothing, 0D, .totals.total_order))
                        sqlCmd.Parameters.AddWithValue("@createdTime", If(.created_at, String.Empty))
                        sqlCmd.Parameters.AddWithValue("@cookingTime", .cooking_time)
                        sqlCmd.Parameters.AddWithValue("@deliveryMethod", If(.delivery_method, String.Empty))
                    End With
                    ' A missing customer becomes an empty one: the name joins to " ", which Trim
                    ' makes "", and the phone is empty.
                    Dim objCustomer As customer = If(objOrder.customer, New customer)
                    sqlCmd.Parameters.AddWithValue("@clientName", (objCustomer.first_name & " " & objCustomer.last_name).Trim)
                    sqlCmd.Parameters.AddWithValue("@clientPhone", If(objCustomer.phone_number, String.Empty))
                    ' Till, waiter and cashier are whatever Vars holds after the settings load, or
                    ' empty.
                    sqlCmd.Parameters.AddWithValue("@terminal", If(Vars.mStrRappiPdvTerminal, String.Empty))
                    sqlCmd.Parameters.AddWithValue("@server", If(Vars.mStrRappiPdvMesero, String.Empty))
                    sqlCmd.Parameters.AddWithValue("@cashier", If(Vars.mStrRappiPdvCajero, String.Empty))
                    ' orderdata is the parsed model serialized again, the form ReadOrder reads
                    ' back. orderdataoriginal keeps the raw body, including fields the model has
                    ' no property for.
                    sqlCmd.Parameters.AddWithValue("@orderdata", JsonConvert.SerializeObject(objOrder))
                    sqlCmd.Parameters.AddWithValue("@orderdataoriginal", body)
                    Await sqlCmd.ExecuteNonQueryAsync()
                End Using
            End Using

            objSalida.status = "OK"
            objSalida.description = "Pedido " & strOrderId & " recibido"
            SubsFunc_Generic.WriteRappiLog("SessionID: " & strguid & " -- NEW_ORDER " & strOrderId & " store " & strStoreId & " stored.", 1)
        Catch ex As Exception
            SubsFunc_Generic.WriteErrorLog("POSTWebhookNewOrder //>> " & ex.Message)
            SubsFunc_Generic.WriteRappiLog("SessionID: " & strguid & " -- NEW_ORDER error", 3, ex)
            objSalida.description = ex.Message
        End Try
        ' Cardex gets 200 only for a stored or already stored order, otherwise 400, with the raw
        ' body attached.
        Call SubsFunc.AddToCardex(uri, method, If(objSalida.status = "OK", 200, 400), objSalida.description, userid, username, body)
        Return JsonConvert.SerializeObject(objSalida, Formatting.Indented).ToString
    End Function

    ''' <summary>
    ''' Sends an order call to Rappi for the store: its client credentials and domains from
    ''' rappiStores/rappiDomains/rappiAuthDomains, a stored token while it lasts or a new one, then
    ''' the call on the order.
    ''' </summary>
    Private Async Function SendRappiOrder(storeId As String, httpMethod As HttpMethod, path As String, body As String) As Task(Of HttpResponseMessage)
        ' MinValue stands for no stored expiry and forces a new token below.
        Dim dteExpire As DateTime = DateTime.MinValue
        Using sqlConn As New SqlConnection(Vars.mStrBDDelConn)
            Using sqlCmd As New SqlCommand("
SELECT s.clientId, s.clientSecret, s.audience, s.rappiAccessToken, s.rappiAccessTokenExpirationDate, d.domainURL, a.authURL
FROM rappiStores s
LEFT JOIN rappiDomains d ON d.id = s.rappiURL
LEFT JOIN rappiAuthDomains a ON a.id = s.rappiAuth
WHERE s.storeId = @storeId", sqlConn)
                sqlCmd.Parameters.AddWithValue("@storeId", CLng(storeId))
                Await sqlConn.OpenAsync()
                Using reader = Await sqlCmd.ExecuteReaderAsync()
                    ' An unregistered store throws, and PUTRappiOrder's catch reports that as 500.
                    If Not Await reader.ReadAsync() Then Throw New Exception("Tienda Rappi " & storeId & " no registrada")
                    mClientId = reader.ReadStringOrEmpty(0).Trim
                    mClientSecret = reader.ReadStringOrEmpty(1).Trim
                    mAudience = reader.ReadStringOrEmpty(2).Trim
                    mRappiAccessToken = reader.ReadStringOrEmpty(3).Trim
                    If Not reader.IsDBNull(4) Then dteExpire = reader.GetDateTime(4)
                    mRappiAccessTokenExpirationDate = dteExpire.ToString("o")
                    ' The trailing slash is dropped because mRappiApiPath starts with one.
                    mRappiApiURL = reader.ReadStringOrEmpty(5).Trim.TrimEnd("/"c)
                    mRappiApiAuthURL = reader.ReadStringOrEmpty(6).Trim
                End Using
            End Using
        End Using

        ' This sets TLS 1.2 for the whole process, not only for this client.
        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
        Using client As New HttpClient() With {.Timeout = New TimeSpan(0, 0, 160)}
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))

            ' A token is renewed when missing or due within 30 seconds. Example: expiry 12:00:00
            ' and now 11:59:45 give 12:00:15, which is later than the expiry, so a new token is
            ' fetched.
            If mRappiAccessToken = String.Empty OrElse DateTime.UtcNow.AddSeconds(30) > dteExpire Then
                Dim formcontent = New FormUrlEncodedContent(New List(Of KeyValuePair(Of String, String)) From {
                    New KeyValuePair(Of String, String)("grant_type", "client_credentials"),
                    New KeyValuePair(Of String, String)("audience", mAudience),
                    New KeyValuePair(Of String, String)("client_secret", mClientSecret),
                    New KeyValuePair(Of String, String)("client_id", mClientId)})
                ' Client-credentials grant, sent form-encoded to the store's auth URL.
                Dim tokenResponse = Await client.PostAsync(New Uri(mRappiApiAuthURL), formcontent)
                mRappiAccessTokenJSON = Await tokenResponse.Content.ReadAsStringAsync()
                If Not tokenResponse.IsSuccessStatusCode Then
                    mStrResponseMessageError = "Error al obtener nuevo token! - " & mRappiAccessTokenJSON
                    SubsFunc_Generic.WriteRappiLog(mStrResponseMessageError, 2)
                    ' The failed token response is returned in place of the order call, so the
                    ' caller sees its status and body.
                    Return tokenResponse
                End If
                Dim objToken = JObject.Parse(mRappiAccessTokenJSON)
                mRappiAccessToken = objToken("access_token").ToString
                ' expires_in counts seconds from now, so 3600 gives one hour ahead. It is kept in
                ' UTC to match the check above.
                dteExpire = DateTime.UtcNow.AddSeconds(CInt(objToken("expires_in")))
                mRappiAccessTokenExpirationDate = dteExpire.ToString("o")
                Using sqlConn As New SqlConnection(Vars.mStrBDDelConn)
                    ' Saving the token lets later calls for the same store reuse it until it nears
                    ' expiry.
                    Using sqlCmd As New SqlCommand("UPDATE rappiStores SET rappiAccessToken = @token, rappiAccessTokenExpirationDate = @expire, rappiAccessTokenJSON = @json WHERE storeId = @storeId", sqlConn)
                        sqlCmd.Parameters.AddWithValue("@token", mRappiAccessToken)
                        sqlCmd.Parameters.AddWithValue("@expire", dteExpire)
                        sqlCmd.Parameters.AddWithValue("@json", mRappiAccessTokenJSON)
                        sqlCmd.Parameters.AddWithValue("@storeId", CLng(storeId))
                        Await sqlConn.OpenAsync()
                        Await sqlCmd.ExecuteNonQueryAsync()
                    End Using
                End Using
            End If

            Dim request As New HttpRequestMessage(httpMethod, mRappiApiURL & mRappiApiPath & path)
            ' The token goes in the x-authorization header with a "bearer " prefix.
            request.Headers.Add("x-authorization", "bearer " & mRappiAccessToken)
            If body IsNot Nothing Then request.Content = New StringContent(body, Encoding.UTF8, "application/json")
            Dim response = Await client.SendAsync(request)
            ' The body is buffered so it can be read here for the log and again by the caller
            ' after the client is disposed.
            Await response.Content.LoadIntoBufferAsync()
            SubsFunc_Generic.WriteRappiLog(httpMethod.ToString & " " & request.RequestUri.ToString & " -> " & CInt(response.StatusCode) & vbCrLf & Await response.Content.ReadAsStringAsync(), 1)
            Return response
        End Using
    End Function
#End Region

#Region "Stores"
    ''' <summary>
    ''' The Rappi stores registered in rappiStores: JSON list of rappiStoreJSONData.
    ''' </summary>
    Public Async Function GETRappiStores(strguid As String, strip As String, uri As String, userid As String, username As String,
                                         method As String) As Task(Of String)
        SetRequest(strip, strguid, uri, userid, username)
        Dim lstStores As New List(Of rappiStoreJSONData)
        Try
            If Not Await SubsFunc_Generic.ReadCFGJSONFile(False, "", False) Then
                Call SubsFunc.AddToCardex(uri, method, 500, Vars.mDllMsg, userid, username)
                Return String.Empty
            End If
            Using sqlConn As New SqlConnection(Vars.mStrBDDelConn)
                Using sqlCmd As New SqlCommand("SELECT storeId, name FROM rappiStores ORDER BY storeId", sqlConn)
                    Await sqlConn.OpenAsync()
                    Using reader = Await sqlCmd.ExecuteReaderAsync()
                        While Await reader.ReadAsync()
                            ' storeId is converted with CInt, so a non-numeric value throws and
                            ' the whole call answers an empty string.
                            lstStores.Add(New rappiStoreJSONData With {.storeId = CInt(reader(0)), .storeName = reader.ReadStringOrEmpty(1).Trim})
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            SubsFunc_Generic.WriteErrorLog("GETRappiStores //>> " & ex.Message)
            Call SubsFunc.AddToCardex(uri, method, 500, ex.Message, userid, username)
            Return String.Empty
        End Try
        Call SubsFunc.AddToCardex(uri, method, 200, lstStores.Count & " stores found", userid, username)
        Return JsonConvert.SerializeObject(lstStores, Formatting.Indented).ToString
    End Function
#End Region

#Region "Terminals"
    ''' <summary>
    ''' Saves a till's Rappi settings (Rappi_Terminal_Post in body) in rappiTerminals; without an
    ''' address the caller's is kept. Answers Rappi_Terminal_Response, status "200" when saved.
    ''' </summary>
    Public Async Function POSTRappiTerminal(body As String, strguid As String, strip As String, uri As String, userid As String,
                                            username As String, method As String) As Task(Of String)
        SetRequest(strip, strguid, uri, userid, username)
        ' Starts as 400, which is kept when the body is null or names no terminal.
        Dim objSalida As New Rappi_Terminal_Response With {.status = "400", .message = "Terminal requerida"}
        Try
            Dim objTerminal As Rappi_Terminal_Post = JsonConvert.DeserializeObject(Of Rappi_Terminal_Post)(body)
            If objTerminal IsNot Nothing AndAlso Not String.IsNullOrEmpty(objTerminal.terminal) Then
                If Not Await SubsFunc_Generic.ReadCFGJSONFile(False, "", False) Then
                    objSalida.status = "500"
                    objSalida.message = Vars.mDllMsg
                    Return JsonConvert.SerializeObject(objSalida, Formatting.Indented).ToString
                End If
                ' Without ipaddr, the caller's address is stored, trimmed.
                If String.IsNullOrEmpty(objTerminal.ipaddr) Then objTerminal.ipaddr = If(strip, String.Empty).Trim
                Using sqlConn As New SQLiteConnection(Vars.mStrSQLiteDataDBConnString)
                    sqlConn.Open()
                    Using sqlCmd As New SQLiteCommand("UPDATE rappiTerminals SET ipaddr = @ipaddr, storeid = @storeid, status = @status WHERE terminal = @terminal", sqlConn)
                        sqlCmd.Parameters.AddWithValue("@terminal", objTerminal.terminal)
                        sqlCmd.Parameters.AddWithValue("@ipaddr", objTerminal.ipaddr)
                        sqlCmd.Parameters.AddWithValue("@storeid", If(objTerminal.storeid, String.Empty))
                        sqlCmd.Parameters.AddWithValue("@status", objTerminal.status)
                        ' Update first and insert only when no row matched, which keeps one row
                        ' per terminal name through this method.
                        If Await sqlCmd.ExecuteNonQueryAsync() = 0 Then
                            sqlCmd.CommandText = "INSERT INTO rappiTerminals (terminal, ipaddr, storeid, status) VALUES (@terminal, @ipaddr, @storeid, @status)"
                            Await sqlCmd.ExecuteNonQueryAsync()
                        End If
                    End Using
                End Using
                objSalida.status = "200"
                objSalida.message = "Terminal " & objTerminal.terminal & " actualizada"
            End If
        Catch ex As Exception
            SubsFunc_Generic.WriteErrorLog("POSTRappiTerminal //>> " & ex.Message)
            objSalida.status = "500"
            objSalida.message = ex.Message
        End Try
        ' The Cardex entry keeps the raw body with the final status.
        Call SubsFunc.AddToCardex(uri, method, objSalida.status, objSalida.message, userid, username, body)
        Return JsonConvert.SerializeObject(objSalida, Formatting.Indented).ToString
    End Function

    ''' <summary>
    ''' A till's Rappi settings from rappiTerminals: JSON of Rappi_Terminal_Post, without terminal
    ''' when it has none.
    ''' </summary>
    Public Async Function GETRappiTerminal(terminal As String, strguid As String, strip As String, uri As String, userid As String,
                                           username As String, method As String) As Task(Of String)
        SetRequest(strip, strguid, uri, userid, username)
        Dim objTerminal As New Rappi_Terminal_Post
        Try
            ' When settings cannot load or no row matches, the blank object is returned and Cardex
            ' records 404; exceptions are only logged.
            If Await SubsFunc_Generic.ReadCFGJSONFile(False, "", False) Then
                Using sqlConn As New SQLiteConnection(Vars.mStrSQLiteDataDBConnString)
                    sqlConn.Open()
                    Using sqlCmd As New SQLiteCommand("SELECT terminal, ipaddr, storeid, status, lastUpdate FROM rappiTerminals WHERE terminal = @terminal", sqlConn)
                        sqlCmd.Parameters.AddWithValue("@terminal", terminal)
                        Using reader = sqlCmd.ExecuteReader()
                            If reader.Read() Then
                                objTerminal.terminal = reader.ReadStringOrEmpty(0)
                                objTerminal.ipaddr = reader.ReadStringOrEmpty(1)
                                objTerminal.storeid = reader.ReadStringOrEmpty(2)
                                objTerminal.status = reader.ReadIntegerOrZero(3)
                                objTerminal.lastUpdate = reader.ReadDateTimeOr19000101(4)
                            End If
                        End Using
                    End Using
                End Using
            End If
        Catch ex As Exception
            SubsFunc_Generic.WriteErrorLog("GETRappiTerminal //>> " & ex.Message)
        End Try
        Call SubsFunc.AddToCardex(uri, method, If(objTerminal.terminal Is Nothing, 404, 200), "terminal " & terminal, userid, username)
        Return JsonConvert.SerializeObject(objTerminal, Formatting.Indented).ToString
    End Function
#End Region

End Class
