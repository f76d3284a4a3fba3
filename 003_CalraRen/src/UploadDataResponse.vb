''' <summary>
''' Answer of an upload: status "200" stored, "403" data of another client or branch, "500" error.
''' </summary>
Public Class UploadDataResponse
    Public Property status As String
    Public Property msg As String
    Public Property client As String
    Public Property site As String
End Class
