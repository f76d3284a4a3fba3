''' <summary>
''' The PdvCli customer of an account, named after the aliases of the ticket query.
''' </summary>
Public Class cardexClientes
    ''' <summary>
    ''' fechaAlta is the only DateTime field here. The other customer data stays String, linea1 to
    ''' linea4 are four separate properties rather than a list, and the three maxCredito limits are
    ''' Decimal so amounts keep exact cents.
    ''' </summary>
    Public Property id As String
    Public Property nombre As String
    Public Property domicilio As String
    Public Property colonia As String
    Public Property ciudad As String
    Public Property codigoPostal As String
    Public Property email As String
    Public Property telefono As String
    Public Property movil As String
    Public Property vector As String
    Public Property fechaAlta As DateTime
    Public Property linea1 As String
    Public Property linea2 As String
    Public Property linea3 As String
    Public Property linea4 As String
    Public Property statusCredito As String
    Public Property maxCreditoDia As Decimal
    Public Property maxCreditoMes As Decimal
    Public Property maxCreditoAnio As Decimal
End Class
