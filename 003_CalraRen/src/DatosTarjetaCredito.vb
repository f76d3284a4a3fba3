''' <summary>
''' Property-only data classes with no behaviour of their own. They describe reward postings and
''' reward details, client records looked up or created by RFC, ticket lookups, and requests to
''' invoice a ticket. Three of them nest others: RewardsDetails holds a list of RewardsDetailsData,
''' RfcClientResponse holds a list of RfcClientData, and RfcTicketResponse carries one DatosFactura.
''' Reference-typed properties stay Nothing until a caller assigns them.
''' </summary>
Public Class Reward_Put
    Public Property amount As Decimal
    Public Property store As String
    Public Property note As String
    Public Property cashier As String
    Public Property folio As String
End Class
Public Class RewardClientData
    Public Property nombre As String
    Public Property domicilio As String
    Public Property colonia As String
    Public Property ciudad As String
    Public Property codigoPostal As String
    Public Property estado As String
    Public Property telefono As String
    Public Property celular As String
    Public Property email As String
    Public Property grupo As String
    Public Property sexo As String
    Public Property estadoCivil As String
    ''' <summary>
    ''' Unlike the String dates in the ticket classes, these are DateTime values and default to
    ''' DateTime.MinValue when never set.
    ''' </summary>
    Public Property fecNacimiento As DateTime
    Public Property fecAlta As DateTime
    Public Property categoria As String
End Class
Public Class RewardsDetails
    Public Property status As Boolean
    Public Property request As String
    Public Property msg As String
    Public Property redeemPointsMethod As Integer
    Public Property redeemPointsMethodDescription As String
    Public Property accumulatePointsMethod As Integer
    Public Property accumulatePointsMethodDescription As String
    Public Property requiredPoints As Integer
    ''' <summary>
    ''' Stays Nothing unless assigned, so code that walks the entries must check for Nothing first.
    ''' </summary>
    Public Property data As List(Of RewardsDetailsData)
End Class
Public Class RewardsDetailsData
    Public Property cve As String
    Public Property pun As Integer
    Public Property val As Decimal
End Class
Public Class RfcClientResponse
    Public Property query As String
    Public Property request As String
    Public Property status As Boolean
    Public Property msg As String
    ''' <summary>
    ''' Held as a String rather than a number, so it must be parsed before any arithmetic or
    ''' comparison with the list size.
    ''' </summary>
    Public Property count As String
    Public Property code As String
    Public Property clients As List(Of RfcClientData)
End Class
Public Class RfcClientData
    Public Property numCliente As String
    Public Property rfc As String
    Public Property nombre As String
    Public Property calle As String
    Public Property numero As String
    Public Property colonia As String
    Public Property ciudad As String
    Public Property codigopostal As String
    Public Property municipio As String
    Public Property estado As String
    Public Property pais As String
    Public Property email As String
    Public Property CC As String
    ''' <summary>
    ''' Both client classes share this nested RegimenFiscal type, so a value can be moved between
    ''' them without conversion.
    ''' </summary>
    Public Property regimenFiscal As RegimenFiscal

End Class
''' <summary>
''' Matches RfcClientData but has no numCliente field. Its postal-code and cc names also differ in
''' case, so mapping by name with a case-sensitive comparison would skip those two fields.
''' </summary>
Public Class RfcNewClientData
    Public Property rfc As String
    Public Property nombre As String
    Public Property calle As String
    Public Property numero As String
    Public Property colonia As String
    Public Property ciudad As String
    Public Property codigoPostal As String
    Public Property municipio As String
    Public Property estado As String
    Public Property pais As String
    Public Property email As String
    Public Property cc As String
    Public Property regimenFiscal As RegimenFiscal
End Class
Public Class RfcTicketResponse
    Public Property nota As String
    Public Property success As Boolean
    Public Property request As String
    ''' <summary>
    ''' Here status is a String, while RfcClientResponse and RewardsDetails type it as Boolean.
    ''' Success is reported separately in success.
    ''' </summary>
    Public Property status As String
    Public Property code As String
    Public Property msg As String
    Public Property fechaNota As String
    Public Property factura As Boolean
    Public Property suma As Decimal
    Public Property descuento As Decimal
    Public Property subtotal As Decimal
    Public Property iva As Decimal
    Public Property total As Decimal
    Public Property propinas As Decimal
    ''' <summary>
    ''' Each of the three DataTable properties has columns that are not defined here. They are
    ''' Nothing until a caller fills them.
    ''' </summary>
    Public Property articulos As DataTable
    Public Property descuentos As DataTable
    Public Property pagos As DataTable
    Public Property datosFactura As DatosFactura
End Class
Public Class DatosFactura
    Public Property rfc As String
    Public Property razonSocial As String
    Public Property serie As String
    Public Property folio As String
    Public Property uuid As String
    Public Property fecha As String
    Public Property fileName As String
    ''' <summary>
    ''' Both file contents are carried as plain Strings. No encoding or decoding takes place in this
    ''' class.
    ''' </summary>
    Public Property pdfFile64 As String
    Public Property xmlFile64 As String
End Class
Public Class RfcFacturarTicket
    Public Property rfc As String
    Public Property nota As String
    Public Property correo As String
    Public Property correoCc As String
    Public Property usoCFDI As String
End Class
