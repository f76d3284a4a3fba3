''' <summary>
''' Holds a numeric status, msg, and Integer ids with names for client and site.
''' </summary>
Public Class StatusResponse
    Public Property status As Integer
    Public Property msg As String
    Public Property client As Integer
    Public Property clientName As String
    Public Property site As Integer
    Public Property siteName As String
End Class
