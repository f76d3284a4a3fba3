''' <summary>
''' Holds status, site details, SalesDate and data; client and site are Strings here, unlike
''' elsewhere.
''' </summary>
Public Class ReportsSendDataStats
    Public Property status As String
    Public Property client As String
    Public Property site As String
    Public Property siteName As String
    Public Property SalesDate As DateTime
    Public Property data As String
End Class
