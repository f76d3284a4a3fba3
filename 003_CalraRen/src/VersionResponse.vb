''' <summary>
''' Software version answer read from versft.dat; status is "200", "202" (backup file used) or
''' "500".
''' </summary>
Public Class VersionResponse
    Public Property status As String
    Public Property sucess As Boolean
    Public Property msg As String
    Public Property system As String
    Public Property name As String
    Public Property version As String
    Public Property [date] As String
    Public Property updateFile As String
End Class
