Public Class TiposVentaResponse
    Public Property status As String
    Public Property msg As String
    Public Property count As Integer
    Public Property tiposVenta As List(Of TiposDeVenta)
End Class

''' <summary>
''' One PdvTpo row. Cve comes first because the test tools index the table built from this list
''' by its first column.
''' </summary>
Public Class TiposDeVenta
    Public Property Cve As Integer
    Public Property Des As String
    Public Property Tab As Integer
End Class
