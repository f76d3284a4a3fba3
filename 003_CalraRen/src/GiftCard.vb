' Gift card data shapes: a response envelope wrapping a list of cards, each with its own history
' entries, plus request bodies for creating a card and for applying an amount to one. Only the
' request classes carry DataAnnotations Required marks, so a validator can check them; response
' types hold plain values.
Imports System.ComponentModel.DataAnnotations

Public Class GiftCardsResponse
    Public Property number As String
    Public Property status As Boolean
    Public Property request As String
    Public Property count As Integer
    ''' <summary>
    ''' count is a separate property, not derived from this list, so the two can disagree.
    ''' </summary>
    Public Property giftcards As List(Of GiftCard)
End Class
Public Class GiftCard
    Public Property id As Integer
    Public Property cardNumber As String
    Public Property success As Boolean
    Public Property name As String
    Public Property nip As String
    Public Property email As String
    Public Property balance As Decimal
    Public Property activationDate As Date
    Public Property history As List(Of GiftCardHistory)
End Class
Public Class GiftCardHistory
    Public Property Fec As Date
    Public Property Suc As String
    Public Property Cta As String
    Public Property Caj As String
    Public Property Fol As String
    Public Property Car As Decimal
    Public Property Abo As Decimal
End Class

Public Class GiftCard_Post
    ''' <summary>
    ''' Required fails on a null, empty or whitespace-only cardNumber; the other fields of this
    ''' class are unchecked.
    ''' </summary>
    <Required()> _
    Public Property cardNumber As String
    Public Property name As String
    Public Property group As Integer
    Public Property email As String
    Public Property nip As String
    Public Property amount As Decimal

    Public Property store As Integer
    Public Property paypal As String
End Class

Public Class GiftCard_Put
    ''' <summary>
    ''' amount is a non-nullable Decimal, so Required cannot see it as missing; an absent value
    ''' arrives as 0.
    ''' </summary>
    <Required()> _
    Public Property amount As Decimal
    Public Property store As Integer
    Public Property paypal As String
End Class
