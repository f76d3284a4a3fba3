Public Class TablaIvaResponse
    Public Property status As String
    Public Property msg As String
    Public Property count As Integer
    Public Property iva As List(Of Iva)
End Class

''' <summary>
''' One PdvIva row. The test tools index by column 0 (Cve) and read the rate from column 1.
''' </summary>
Public Class Iva
    Public Property Cve As String
    Public Property Porc As Decimal
End Class
