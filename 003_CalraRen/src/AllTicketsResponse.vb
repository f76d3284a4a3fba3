''' <summary>
''' The WebCta tickets list. Tickets starts empty, not Nothing, so rows can be added at once.
''' </summary>
Public Class AllTicketsResponse
    Public Property request As String
    Public Property status As String
    Public Property msg As String
    Public Property count As Integer
    Public Property Tickets As New List(Of TicketInfoMin)
End Class

''' <summary>
''' One WebCta ticket: folio, date as MMddyy, the ticket code with its check digit, and amounts.
''' </summary>
Public Class TicketInfoMin
    Public Property Folio As String
    Public Property Fecha As String
    Public Property Ticket As String
    Public Property SubTotal As Decimal
    Public Property Descuento As Decimal
    Public Property Neto As Decimal
    Public Property Iva As Decimal
    Public Property Total As Decimal
    Public Property Propina As Decimal
End Class
