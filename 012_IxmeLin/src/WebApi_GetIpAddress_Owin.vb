''' <summary>
''' Returns one fixed loopback address string and ignores bolActivity.
''' </summary>
Module WebApi_GetIPAddress_Owin

    Public Function GetIpAddress(Optional bolActivity As Boolean = False) As String

        Return "127.000.000.001"

    End Function

End Module
