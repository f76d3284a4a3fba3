''' <summary>
''' Answer of the card-payment ticket lookup. status is numeric here (200, 404, 5000), unlike
''' TicketsResponse.
''' </summary>
Public Class TicketResponse
    Public Property status As Integer
    Public Property msg As String
    Public Property ticket As List(Of cuentaPos)
End Class
