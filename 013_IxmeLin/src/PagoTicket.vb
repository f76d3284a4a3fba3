' One ticket payment entry: a plu code and a Decimal unitario.
Imports System
Public Class PagoTicket
    Public Property plu As String
    Public Property unitario As Decimal
End Class
