''' <summary>
''' Describes one employee record with plain get/set properties. These cover text identifiers and
''' names, autorizacion, contrasena, correo, and Integer values status, turno and max_ctas. Nothing
''' is validated, so empty, Nothing or out-of-range values pass through exactly as given. Integer
''' members read 0 and String members Nothing until assigned.
''' </summary>
Public Class EmpleadoVista

#Region "Propiedades"
    ''' <summary>
    ''' A String here, unlike the Integer id in CardexVista. Matching the two requires a conversion,
    ''' and "007" and "7" are different strings.
    ''' </summary>
    Private _id As String
    Public Property id() As String
        Get
            Return Me._id
        End Get
        Set(ByVal value As String)
            Me._id = value
        End Set
    End Property

    Private _nombre_largo As String
    Public Property nombre_largo() As String
        Get
            Return Me._nombre_largo
        End Get
        Set(ByVal value As String)
            Me._nombre_largo = value
        End Set
    End Property

    Private _nombre_corto As String
    Public Property nombre_corto() As String
        Get
            Return Me._nombre_corto
        End Get
        Set(ByVal value As String)
            Me._nombre_corto = value
        End Set
    End Property


    Private _autorizacion As String
    Public Property autorizacion() As String
        Get
            Return _autorizacion
        End Get
        Set(ByVal value As String)
            _autorizacion = value
        End Set
    End Property


    Private _contrasena As String
    Public Property contrasena() As String
        Get
            Return _contrasena
        End Get
        Set(ByVal value As String)
            _contrasena = value
        End Set
    End Property

    Private _correo As String
    Public Property correo() As String
        Get
            Return _correo
        End Get
        Set(ByVal value As String)
            _correo = value
        End Set
    End Property

    ''' <summary>
    ''' An Integer with no range check. 0 is both the default and a possible assigned value, so an
    ''' unset status looks the same as a stored 0.
    ''' </summary>
    Private _status As Integer
    Public Property status() As Integer
        Get
            Return _status
        End Get
        Set(ByVal value As Integer)
            _status = value
        End Set
    End Property

    ''' <summary>
    ''' Same as status: no allowed values are defined here, and 0 on a new instance.
    ''' </summary>
    Private _turno As Integer
    Public Property turno() As Integer
        Get
            Return _turno
        End Get
        Set(ByVal value As Integer)
            _turno = value
        End Set
    End Property

    Private _vec As String
    Public Property vec() As String
        Get
            Return Me._vec
        End Get
        Set(ByVal value As String)
            Me._vec = value
        End Set
    End Property

    Private _vec_emp_pos As String
    Public Property vec_emp_pos() As String
        Get
            Return Me._vec_emp_pos
        End Get
        Set(ByVal value As String)
            Me._vec_emp_pos = value
        End Set
    End Property

    ''' <summary>
    ''' No lower or upper bound is enforced. A negative or zero value is stored as given, and the
    ''' class does not compare it with any count.
    ''' </summary>
    Private _max_ctas As Integer
    Public Property max_ctas() As Integer
        Get
            Return Me._max_ctas
        End Get
        Set(ByVal value As Integer)
            Me._max_ctas = value
        End Set
    End Property
#End Region


End Class
