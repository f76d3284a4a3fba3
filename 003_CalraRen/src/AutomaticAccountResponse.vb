''' <summary>
''' Carries a Boolean status flag and an integer folio, as data only.
''' </summary>
Public Class AutomaticAccountResponse
    Public Property status As Boolean
    Public Property folio As Integer
End Class
