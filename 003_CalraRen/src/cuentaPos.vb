''' <summary>
''' Holds one account record as mutable auto-implemented properties plus three child collections,
''' with no logic or validation of its own. Several scalar names match cardexPlus (hora, fecha, pos,
''' cuenta, subTotal, iva, subCalculado, ivaCalculado), yet nothing here links or checks them
''' against the items in plus. plus, pagos and clientes start as empty lists with each new instance
''' through New, so items can be added at once without a null check, though the public setters let a
''' caller replace them or set them to Nothing. The nine Decimal fields pagos91 to pagos99 sit
''' alongside the pagos list and are not derived from it.
''' </summary>
Public Class cuentaPos
    Public Property id As Int32
    Public Property hora As String
    Public Property fecha As DateTime
    Public Property pos As String
    Public Property cuenta As String
    Public Property personas As Int32
    Public Property notas As Int32
    Public Property abre As String
    Public Property clasificacion As String
    Public Property numCliente As String
    Public Property subTotal As Decimal
    Public Property iva As Decimal
    Public Property credito As Decimal
    Public Property cambio As Decimal
    Public Property cajero As String
    Public Property folio As Int32
    Public Property localizacion As String
    Public Property horaCobro As String
    Public Property status As String
    Public Property envio As Int32
    Public Property nombreCuenta As String
    Public Property numeroImpresiones As Int32
    Public Property tipoVenta As String
    Public Property statusAbierto As String
    Public Property propina As Decimal
    Public Property pagos91 As Decimal
    Public Property pagos92 As Decimal
    Public Property pagos93 As Decimal
    Public Property pagos94 As Decimal
    Public Property pagos95 As Decimal
    Public Property pagos96 As Decimal
    Public Property pagos97 As Decimal
    Public Property pagos98 As Decimal
    Public Property pagos99 As Decimal
    Public Property folioTxt As String
    Public Property dia As Int32
    Public Property tipo As Int32
    Public Property hombres As Int32
    Public Property forward As String
    Public Property nota As Int32
    Public Property statusEntradasSalidasEfectivo As String
    Public Property numeroPromotor As String
    Public Property subCalculado As Decimal
    Public Property ivaCalculado As Decimal
    Public Property statusWeb As Int32
    Public Property fechaImpresion As DateTime
    Public Property tarjetaCertificado As String
    Public Property saldoCertificado As Decimal
    Public Property pagoCertificado As Decimal
    Public Property tarjetaPuntos As String
    Public Property saldoPuntos As Decimal
    Public Property statusMPdv As String

    Public Property plus As New List(Of cardexPlus)

    Public Property pagos As New List(Of cardexPagos)

    Public Property clientes As New List(Of cardexClientes)

End Class
