''' <summary>
''' One item line of a ticket, the same fields as an order line without its tax table.
''' </summary>
Public Class PluTicket
    Public Property plu As String
    Public Property cantidad As Decimal
    Public Property unitario As Decimal
    Public Property subTotal As Decimal
    Public Property iva As Decimal
End Class
