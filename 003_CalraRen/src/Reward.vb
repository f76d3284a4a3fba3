''' <summary>
''' Reward shapes that mirror the gift card ones: an envelope with msg and a list of cards, each
''' holding totals, client data and history. RewardHistory repeats GiftCardHistory's fields and adds
''' StaMan.
''' </summary>
Public Class RewardsResponse
    Public Property number As String
    Public Property status As Boolean
    Public Property request As String
    Public Property msg As String
    Public Property count As Integer
    Public Property rewards As List(Of RewardCard)
End Class

Public Class RewardCard
    Public Property id As Integer
    Public Property number As String
    Public Property success As Boolean
    Public Property balance As Decimal
    Public Property sales As Decimal
    Public Property redemptions As Decimal
    ''' <summary>
    ''' Reward_Post uses this same RewardClientData type, so one client shape serves both responses
    ''' and posts.
    ''' </summary>
    Public Property client As RewardClientData
    Public Property history As List(Of RewardHistory)
End Class

Public Class RewardHistory
    Public Property Fec As Date
    Public Property Suc As String
    Public Property Cta As String
    Public Property Caj As String
    Public Property Fol As String
    Public Property Car As Decimal
    Public Property Abo As Decimal
    Public Property StaMan As String
End Class

Public Class Reward_Post
    Public Property cardNumber As String
    Public Property client As RewardClientData

End Class
