''' <summary>
''' Plain auto-properties with no logic hold a batch of report results. AllReportsResponse carries
''' header values (cliente, sucursal, local and UTC creation times, count, versions, elapsed time)
''' and allReportsData, a list that stays Nothing until assigned, whose entries each pair a report
''' id and date with one ReportsResponse.
''' </summary>
Public Class AllReportsResponse
    Public Property cliente As String
    Public Property sucursal As String
    Public Property descripcion As String
    Public Property horaCreacion As DateTime
    Public Property horaCreacionUTC As DateTime
    Public Property generateReportsVersion As String
    Public Property count As Integer
    Public Property reportsVector As String
    Public Property system As String
    Public Property elapsedTime As Integer

    Public Property osversion As String
    Public Property netversion As String
    Public Property pdvversion As String
    Public Property backendpdvversion As String
    Public Property allReportsData As List(Of AllReportsData)
    Public Property errorLog As String


End Class

Public Class AllReportsData

    Public Property reportid As Integer
    Public Property reportdate As DateTime
    Public Property reportdata As ReportsResponse

End Class
