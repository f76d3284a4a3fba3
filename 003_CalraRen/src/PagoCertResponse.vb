''' <summary>
''' Carries a status and message with certificate text, QR data, an account, and decimal charge and
''' balance amounts.
''' </summary>
Public Class PagoCertResponse
    Public Property status As String
    Public Property msg As String
    Public Property certificado As String
    Public Property QRData As String
    Public Property cuenta As String
    Public Property cargo As Decimal
    Public Property saldo As Decimal
End Class
