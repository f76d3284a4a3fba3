''' <summary>
''' A branch's uploaded report data for one day: the stored AllReportsResponse with the answer's
''' status and the time taken to read it.
''' </summary>
Public Class AllDataResponse
    Inherits AllReportsResponse

    Public Property status As Integer
    Public Property elapsedMilliseconds As Long
End Class
