''' <summary>
''' Groups Integer client, site and batch ids with one data string.
''' </summary>
Public Class CardexSendData
    Public Property client As Integer
    Public Property site As Integer
    Public Property batchId As Integer
    Public Property data As String

End Class
