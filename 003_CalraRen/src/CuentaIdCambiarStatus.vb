''' <summary>
''' Wraps a single status string, with no validation or conversion applied.
''' </summary>
Public Class CuentaIdCambiarStatus
    Public Property status As String
End Class
