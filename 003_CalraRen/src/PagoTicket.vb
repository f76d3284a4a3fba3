''' <summary>
''' One payment of a note, filled from the plu and amount columns that the PdvPag query aliases.
''' </summary>
Public Class PagoTicket
    Public Property plu As String
    Public Property unitario As Decimal
End Class
