''' <summary>
''' Answer of a gift-certificate or rewards card payment. status is text ("200", "400", "404",
''' "500"); charge is the note's subtotal plus tax.
''' </summary>
Public Class PagoCertRecResponse
    Public Property status As String
    Public Property msg As String
    Public Property card As String
    Public Property QRData As String
    Public Property account As String
    Public Property charge As Decimal
End Class
