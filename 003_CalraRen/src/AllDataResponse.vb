''' <summary>
''' A branch's uploaded report data for one day: the stored AllReportsResponse with the answer's
''' status and the time taken to read it.
''' </summary>
Public Class AllDataResponse
    Inherits AllReportsResponse

    Public Property status As Integer
    Public Property elapsedMilliseconds As Long
End Class

''' <summary>
''' The shape of AllDataResponse shown by Swagger, with each report left as an object.
''' </summary>
Public Class AllDataResponseSwaggerUI
    Public Property status As Integer
    Public Property elapsedMilliseconds As Long
    Public Property cliente As String
    Public Property sucursal As String
    Public Property descripcion As String
    Public Property horaCreacion As DateTime
    Public Property horaCreacionUTC As DateTime
    Public Property generateReportsVersion As String
    Public Property count As Integer
    Public Property reportsVector As String
    Public Property system As String
    Public Property allReportsData As List(Of Object)
End Class
