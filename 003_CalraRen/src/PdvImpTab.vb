''' <summary>
''' Groups an integer ptr with pos, empleado_impr, status and nota strings; no behavior.
''' </summary>
Public Class PdvImpTab
    Public Property ptr As Integer
    Public Property pos As String
    Public Property empleado_impr As String
    Public Property status As String
    Public Property nota As String
End Class
