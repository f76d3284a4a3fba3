''' <summary>
''' Holds the fields for opening an account; counts and tipo_cuenta default to zero, while
''' num_cuenta, num_empleado and nombre_cuenta start as Nothing.
''' </summary>
Public Class CuentaAbrir
    Public Property num_cuenta As String
    Public Property num_empleado As String
    Public Property num_personas As Integer = 0
    Public Property pos As String = ""
    Public Property num_notas As Integer = 0
    Public Property nombre_cuenta As String
    Public Property tipo_cuenta As Integer = 0
End Class
