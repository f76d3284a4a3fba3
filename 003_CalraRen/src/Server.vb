''' <summary>
''' One PdvEmp employee as the v2 API lists it. password is sent as Base64 of the stored text.
''' </summary>
Public Class Server
    Public Property id As String
    Public Property nombre_largo As String
    Public Property nombre_corto As String
    Public Property autorizacion As String
    Public Property email As String
    Public Property estado As String
    Public Property password As String
    Public Property turno As String
    Public Property vector As String
    Public Property vectorPos As String
    Public Property max_cuentas As Integer
    Public Property efectivo_caja As Decimal
    Public Property max_efectivo As Decimal
    Public Property ultima_cuenta As Integer
End Class
