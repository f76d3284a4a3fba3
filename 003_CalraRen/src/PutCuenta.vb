''' <summary>
''' Holds one name string, which stays Nothing until assigned because no default is given.
''' </summary>
Public Class PutCuenta
    Public Property name As String
End Class
