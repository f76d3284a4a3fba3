''' <summary>
''' Answer of the report and branch lists; data holds the list tables.
''' </summary>
Public Class ListsResponse
    Public Property status As String
    Public Property msg As String
    Public Property sucess As Boolean
    Public Property data As DataSet
End Class
