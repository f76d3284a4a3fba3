' Envelope parsed from the ticket backend's JSON; TicketsController reads status to choose 200 or
' 500.
Imports System

Public Class TicketsResponse
    Public Property number As String
    Public Property status As Boolean
    Public Property request As String
    Public Property code As String
    Public Property msg As String
    Public Property count As Integer
    Public Property ticket As List(Of ticket)
End Class
