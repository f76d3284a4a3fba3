''' <summary>
''' Holds a card number with its previous and new pin as plain strings.
''' </summary>
Public Class GiftCard_ChangePin
    Public Property cardnumber As String
    Public Property anteriorPin As String
    Public Property pin As String
End Class
