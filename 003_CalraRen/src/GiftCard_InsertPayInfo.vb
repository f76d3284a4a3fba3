''' <summary>
''' Holds a status flag plus cta, folio and caj values as plain properties.
''' </summary>
Public Class GiftCard_InsertPayInfo
    Public Property status As Boolean
    Public Property cta As String
    Public Property folio As String
    Public Property caj As String
End Class
