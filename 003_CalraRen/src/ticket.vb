''' <summary>
''' One note as returned to callers: the folio and branch from the decoded number, the account's
''' text fields, decimal amounts where subTotal already excludes the discount and total adds IVA,
''' and lists of lines, payments and customer rows.
''' </summary>
Public Class ticket
    Public Property folio As String
    Public Property sucursalId As String
    Public Property sucursal As String
    Public Property cuenta As String
    Public Property fecha As String
    Public Property mesero As String
    Public Property pos As String
    Public Property cajero As String
    Public Property personas As String
    Public Property notas As String
    Public Property subTotal As Decimal
    Public Property iva As Decimal
    Public Property total As Decimal
    Public Property cambio As Decimal
    Public Property tipoCambio As Decimal
    Public Property plus As List(Of PluTicket)
    Public Property pagos As List(Of PagoTicket)
    Public Property cliente As List(Of ClienteOrden)
End Class
