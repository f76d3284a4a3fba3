''' <summary>
''' Thirteen String auto-properties with no logic, covering clave, nombre, address fields, contact
''' fields and memo1 to memo4; each stays Nothing until set.
''' </summary>
Public Class ClienteOrden

    Public Property clave As String
    Public Property nombre As String
    Public Property domicilio As String
    Public Property colonia As String
    Public Property ciudad As String
    Public Property cp As String
    Public Property correo As String
    Public Property tel As String
    Public Property cel As String
    Public Property memo1 As String
    Public Property memo2 As String
    Public Property memo3 As String
    Public Property memo4 As String

End Class
