''' <summary>
''' Pairs a pos string with an emp_imp string, with no defaults or logic.
''' </summary>
Public Class ImprimirCuentaNumCuenta
    Public Property pos As String
    Public Property emp_imp As String
End Class
