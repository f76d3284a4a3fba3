''' <summary>
''' Carries three text values, num_empleado, pos and ipTablet, through plain get/set pairs with no
''' checks. All three read Nothing until assigned.
''' </summary>
Public Class EmpleadoLog

#Region "Propiedades"
    Private _num_empleado As String
    Public Property num_empleado() As String
        Get
            Return Me._num_empleado
        End Get
        Set(ByVal value As String)
            Me._num_empleado = value
        End Set
    End Property

    Private _pos As String
    Public Property pos() As String
        Get
            Return Me._pos
        End Get
        Set(ByVal value As String)
            Me._pos = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as free text with no format check.
    ''' </summary>
    Private _ipTablet As String
    Public Property ipTablet() As String
        Get
            Return Me._ipTablet
        End Get
        Set(ByVal value As String)
            Me._ipTablet = value
        End Set
    End Property
#End Region
End Class
