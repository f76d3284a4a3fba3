''' <summary>
''' What a branch uploads. data is its AllReportsResponse and data98 its report 98, each as the
''' cloud readers decode it: AES-CBC text of the base64 of the compressed JSON.
''' </summary>
Public Class ReportsSendData
    Public Property client As String
    Public Property site As String
    Public Property siteName As String
    Public Property commercialName As String
    Public Property data As String
    Public Property data98 As String
End Class
