''' <summary>
''' Holds status, msg, nota, folio and a time stamp as plain properties.
''' </summary>
Public Class OrdenarResponse
    Public Property status As String
    Public Property msg As String
    Public Property nota As String
    Public Property folio As String
    Public Property time As DateTime
End Class
