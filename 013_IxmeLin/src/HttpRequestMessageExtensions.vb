Imports System.Data.SQLite
Imports System.Net.Http
Imports System.Web.Http.Owin
Imports Microsoft.Owin
Imports Newtonsoft.Json.Linq
''' <summary>
''' Rebuilds the base URL the client originally addressed by preferring the first entry of the
''' X-Forwarded-Host, -Proto and -Port headers over the request's own URI, then appending
''' mStrBasePath.
''' </summary>
Public Module HttpRequestMessageExtensions
    Public Function ComputeHostAsSeenByOriginalClient(ByVal req As HttpRequestMessage) As String
        ' Authority keeps a non-default port, such as host:8080, so later steps avoid appending a
        ' second one.
        Dim strHost As String = req.RequestUri.Authority
        Dim strScheme As String = req.RequestUri.Scheme
        Dim intPort As Integer = req.RequestUri.Port
        If req.Headers.Contains("X-Forwarded-Host") Then
            ' Only the first comma-separated value is kept, because proxies append later hops
            ' after it.
            strHost = req.Headers.GetValues("X-Forwarded-Host").First().Split(",")(0)
        End If
        If req.Headers.Contains("X-Forwarded-Proto") Then
            Dim strFwdScheme As String = req.Headers.GetValues("X-Forwarded-Proto").First()
            If strFwdScheme.IndexOf(",") <> -1 Then
                strFwdScheme = strFwdScheme.Split(",")(0)
            End If
            strScheme = strFwdScheme
        End If
        ' Without this header, intPort stays the request URI's own port.
        If req.Headers.Contains("X-Forwarded-Port") Then
            Dim strPortValue As String = req.Headers.GetValues("X-Forwarded-Port").First()
            If strPortValue.IndexOf(",") <> -1 Then
                strPortValue = strPortValue.Split(",")(0)
            End If
            ' An unparsable port leaves intPort at 0, since TryParse sets its output to 0 on
            ' failure.
            Integer.TryParse(strPortValue, intPort)
        End If
        If mBolDebugLog Then
            ' Logging failures are swallowed so they cannot change the returned URL.
            Try
                Call WriteActivityLog(strScheme + "://" + strHost + mStrBasePath, 9, Nothing)
            Catch ex As Exception
            End Try
        End If
        ' A default port for the scheme gets no suffix. Otherwise a port is added only when
        ' X-Forwarded-Port parsed above zero and the host has no colon after its last ']': "[::1]"
        ' gives 3 <= 4 and gets a port, while "[::1]:8080" gives 5 > 4 and does not.
        If ("http".Equals(strScheme, StringComparison.InvariantCultureIgnoreCase) AndAlso intPort = 80) OrElse ("https".Equals(strScheme, StringComparison.InvariantCultureIgnoreCase) AndAlso intPort = 443) Then
            Return String.Concat(strScheme, "://", strHost, mStrBasePath)
        End If
        ' Use the scheme from the original client request.
        Return String.Concat(strScheme, "://", strHost, If(req.Headers.Contains("X-Forwarded-Port") AndAlso intPort > 0 AndAlso strHost.LastIndexOf(":") <= strHost.LastIndexOf("]"), ":" & intPort.ToString(), ""), mStrBasePath)
    End Function

End Module
