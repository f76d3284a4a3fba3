''' <summary>
''' An order as the tills and the test tools post it. Property names are the JSON keys that
''' PostOrder reads, so renaming one drops that value from the order.
''' </summary>
Public Class OrdenarNota
    Public Property nota As String
    ''' <summary>
    ''' Left Nothing when the sender omits it, which makes the order fall back to the configured
    ''' waiter and cashier.
    ''' </summary>
    Public Property mesero As String
    Public Property cajero As String
    Public Property subtotal As Decimal
    Public Property iva As Decimal
    Public Property creditos As Decimal
    Public Property cambio As Decimal
    Public Property plus As List(Of PluOrden)
    Public Property pagos As List(Of PagoOrden)
    Public Property cliente As List(Of ClienteOrden)
    Public Property tipoVenta As Integer
    ''' <summary>
    ''' Text "0" or "1"; a number in the JSON is read as its text.
    ''' </summary>
    Public Property staAbierto As String
    Public Property folioPaypal As String
End Class

''' <summary>
''' One item line of an order. The names are also the column names of the table that
''' ListOfToDatatable builds from the list, and InsertOrder reads those columns.
''' </summary>
Public Class PluOrden
    Public Property plu As String
    Public Property cantidad As Decimal
    Public Property unitario As Decimal
    Public Property subTotal As Decimal
    Public Property iva As Decimal
    Public Property tablaIva As String
End Class

''' <summary>
''' One payment line of an order: the payment PLU (91xxx to 99xxx) and its amount.
''' </summary>
Public Class PagoOrden
    Public Property plu As String
    Public Property unitario As Decimal
End Class
