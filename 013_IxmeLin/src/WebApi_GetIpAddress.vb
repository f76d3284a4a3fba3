' Works out the client's IPv4 address for the current request, stores it in mIpaddr padded to 15
' characters, and returns it. It returns Nothing, without storing, when no address can be read.
' Without an HttpContext it reads the address from the logical call context. Under ASP.NET it
' prefers the first X-Forwarded-For entry and otherwise uses the connecting host. Any exception is
' logged and gives the placeholder "xxx.xxx.xxx.xxx".
Imports System.Net
Imports System.Net.Sockets

Module WebApi_GetIpAddress

    Function GetIpAddress() As String

        Try

            ' Self-hosted (no HttpContext): the address the OWIN pipeline stored for this request.
            If System.Web.HttpContext.Current Is Nothing Then mIpaddr = CStr(Runtime.Remoting.Messaging.CallContext.LogicalGetData("RemoteIpAddress")).PadLeft(15) : Return mIpaddr
            Dim ipAddress As String = System.Web.HttpContext.Current.Request.ServerVariables("HTTP_X_FORWARDED_FOR")
            Dim ipAddres2 As String = System.Web.HttpContext.Current.Request.ServerVariables("REMOTE_ADDR")
            Dim ipAddres3 As String = System.Web.HttpContext.Current.Request.UserHostAddress

            Dim tmpStr3 As String = ipAddress
            If tmpStr3 Is Nothing Then tmpStr3 = ""
            ' Only runs when debug logging is on, and tmpStr3 stands in for a header that may be
            ' Nothing.
            If mBolDebugLog Then WriteActivityLog("IP ADDR: " & ipAddres3.ToString().PadLeft(15) & " -- REMOTE_ADDR: " & ipAddres2.ToString().PadLeft(15) & " -- HTTP_X_FORWARDED_FOR: " & tmpStr3.ToString().PadLeft(15) & ".", 3, Nothing)

            If IsNothing(ipAddress) Then
                ipAddres3 = System.Web.HttpContext.Current.Request.UserHostAddress
            Else
                ipAddres3 = System.Web.HttpContext.Current.Request.Headers("X-Forwarded-For").Split(","c).FirstOrDefault()
            End If

            If ipAddres3 Is Nothing Then Return Nothing

            Dim address As IPAddress = Nothing

            ' An entry that is not a bare address (a port or a placeholder) falls back to the connecting host.
            If Not System.Net.IPAddress.TryParse(ipAddres3.Trim(), address) Then
                System.Net.IPAddress.TryParse(System.Web.HttpContext.Current.Request.UserHostAddress, address)
            End If

            ' An IPv6 address is swapped for the first IPv4 address in its DNS entry. If there is
            ' none, First throws and the Catch returns the placeholder.
            If address.AddressFamily = AddressFamily.InterNetworkV6 Then
                address = Dns.GetHostEntry(address).AddressList.First(Function(x) x.AddressFamily = AddressFamily.InterNetwork)
            End If

            mIpaddr = address.ToString().PadLeft(15)

            Return address.ToString().PadLeft(15)

        Catch ex As Exception : WriteActivityLog("Error on GetIpAddress -- " + ex.Message, 2, Nothing) : mIpaddr = "xxx.xxx.xxx.xxx" : Return "xxx.xxx.xxx.xxx" : End Try

    End Function

End Module
