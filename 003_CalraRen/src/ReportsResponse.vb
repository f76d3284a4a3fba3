''' <summary>
''' Holds status, msg, the sucess flag, a DataSet, fileName and pdfFile64 text.
''' </summary>
Public Class ReportsResponse
    Public Property status As String
    Public Property msg As String
    Public Property sucess As Boolean
    Public Property data As DataSet
    Public Property fileName As String
    Public Property pdfFile64 As String
End Class
