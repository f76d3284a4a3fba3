''' <summary>
''' Envelope that GetTicket serializes: folio number, outcome flag, code, message, request method
''' and notes.
''' </summary>
Public Class TicketsResponse
    Public Property number As String
    Public Property status As Boolean
    Public Property request As String
    Public Property code As String
    Public Property msg As String
    Public Property count As Integer
    Public Property ticket As List(Of ticket)
End Class
