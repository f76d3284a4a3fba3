''' <summary>
''' GetPlus answer. status is text ("200", "404", "500") and count is the number of rows read.
''' </summary>
Public Class PlusResponse
    Public Property status As String
    Public Property msg As String
    Public Property count As Integer
    Public Property query As String
    Public Property plus As List(Of Plu)
End Class

''' <summary>
''' One catalogue row of GetPlus, named after the PdvPlu columns without their prefix.
''' </summary>
Public Class Plu
    Public Property Cve As String
    Public Property NomL As String
    Public Property NomC As String
    Public Property Pre1 As Decimal
    Public Property Tab As String
    Public Property [Mod] As String
    Public Property Pre2 As Decimal
    Public Property Pre3 As Decimal
    Public Property Pre4 As Decimal
    Public Property Pre5 As Decimal
    Public Property Pre6 As Decimal
    Public Property Pre7 As Decimal
    Public Property Pre8 As Decimal
    Public Property Pre9 As Decimal
    Public Property TabIva As String
End Class

''' <summary>
''' GetPlusV2 answer. plus is the query's table as read, so its columns are those of PluV2.
''' </summary>
Public Class PlusResponseV2
    Public Property status As String
    Public Property msg As String
    Public Property count As Integer
    Public Property query As String
    Public Property plus As DataTable
End Class

''' <summary>
''' One row of the v2 catalogue, named after the aliases of GetPlusV2's query.
''' </summary>
Public Class PluV2
    Public Property plu As String
    Public Property nombre_largo As String
    Public Property nombre_corto As String
    Public Property precio1 As Decimal
    Public Property precio2 As Decimal
    Public Property precio3 As Decimal
    Public Property precio4 As Decimal
    Public Property precio5 As Decimal
    Public Property precio6 As Decimal
    Public Property precio7 As Decimal
    Public Property precio8 As Decimal
    Public Property precio9 As Decimal
    Public Property tabla_iva As String
    Public Property tablero_mods As String
    Public Property [mod] As String
    Public Property vec As String
    Public Property category As Boolean
End Class
