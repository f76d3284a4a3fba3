''' <summary>
''' Holds a stats reply as plain auto-properties with no logic. Flags and counters such as status,
''' sucess, system, now and isBatch are Integers rather than Booleans, timeZoneOffset is a String,
''' and results travel in data, a DataSet left Nothing until assigned.
''' </summary>
Public Class StatsResponse
    Public Property status As Integer
    Public Property sucess As Integer
    Public Property msg As String
    Public Property creationdatetimeUTC As DateTime
    Public Property client As Integer
    Public Property site As Integer
    Public Property sitename As String
    Public Property salesdate As DateTime
    Public Property system As Integer
    Public Property now As Integer
    Public Property generatereportsversion As String
    Public Property elapsedTime As Integer
    Public Property newSalesDate As Integer
    Public Property newSalesYear As Integer
    Public Property yearToCalculate As Integer
    Public Property timeZoneOffset As String
    Public Property isBatch As Integer
    Public Property batchId As Integer
    Public Property data As DataSet
End Class
