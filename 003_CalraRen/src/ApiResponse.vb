''' <summary>
''' Bare status answer of the v2 API calls; status carries the HTTP-like code.
''' </summary>
Public Class ApiResponse(Of T)
    Public Property status As T

    Public Sub New(status As T)
        Me.status = status
    End Sub
End Class
