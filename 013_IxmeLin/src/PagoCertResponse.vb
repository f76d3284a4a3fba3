' Shape of the certificate-payment result, declared for Swagger; status is text, not Boolean.
Imports System

Public Class PagoCertResponse
    Public Property status As String
    Public Property msg As String
    Public Property certificado As String
    Public Property QRData As String
    Public Property cuenta As String
    Public Property cargo As Decimal
    Public Property saldo As Decimal
End Class
