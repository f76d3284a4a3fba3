''' <summary>
''' Holds one record as mutable auto-implemented properties with no logic, validation or defaults,
''' so every value is whatever the caller assigns. Only fecha is a DateTime, while hora, horaCancela
''' and the status fields are strings, and the amounts and iva are Decimal. subCalculado,
''' ivaCalculado and dscCalculado are stored, not computed here from cantidad and unitario, so they
''' must be set explicitly.
''' </summary>
Public Class cardexPlus
    Public Property id As Int32
    Public Property pointer As Int32

    Public Property hora As String
    Public Property fecha As DateTime
    Public Property pos As String
    Public Property cuenta As String
    Public Property nota As Int32
    Public Property statusEnviado As String
    Public Property cantidad As Decimal
    Public Property unitario As Decimal
    Public Property subTotal As Decimal
    Public Property _void As String
    Public Property gerenteCancela As String
    Public Property horaCancela As String
    Public Property plu As String
    Public Property iva As Decimal
    Public Property abre As String
    Public Property ordena As String
    Public Property localizacion As String
    Public Property motivoCancelacion As String
    Public Property reordenar As String
    Public Property nombreLargo As String
    Public Property nombreCorto As String
    Public Property impresionCancela As String
    Public Property statusAbierto As String
    Public Property forward As String
    Public Property sku As String
    Public Property numVendedor As String
    Public Property bono As Decimal
    Public Property statusCorte As String
    Public Property tablaIva As String
    Public Property subCalculado As Decimal
    Public Property ivaCalculado As Decimal
    Public Property dscCalculado As Decimal
End Class
