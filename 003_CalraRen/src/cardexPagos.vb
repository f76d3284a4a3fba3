''' <summary>
''' One PdvPag payment line, named after the aliases of the ticket query.
''' </summary>
Public Class cardexPagos
    Public Property id As Int32
    Public Property pointer As Int32
    Public Property hora As String
    ''' <summary>
    ''' The date and time of a payment are split: fecha is a DateTime while hora stays a String, so
    ''' one full moment needs both.
    ''' </summary>
    Public Property fecha As DateTime
    Public Property pos As String
    Public Property cuenta As String
    Public Property notas As Int32
    Public Property statusEnviado As String
    Public Property abre As String
    Public Property ordena As String
    Public Property localizacion As String
    Public Property plu As String
    Public Property nombreLargo As String
    Public Property nombreCorto As String
    ''' <summary>
    ''' importe, propina and tipoCambio are Decimal, so money amounts and the exchange rate keep
    ''' exact values.
    ''' </summary>
    Public Property importe As Decimal
    Public Property propina As Decimal
    Public Property tipoCambio As Decimal
    Public Property nota As String
    Public Property ext As String
End Class
