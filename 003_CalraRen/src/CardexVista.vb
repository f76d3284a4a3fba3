''' <summary>
''' Holds one record as a flat set of get/set properties: identifiers, times and dates kept as text,
''' amounts as Decimal, several status values as String, and a PLUVista under plu. No member
''' computes, validates or cross-checks anything. Every relationship between fields holds only if
''' the code that fills the object keeps it. Examples are cuenta_perteneciente against cuenta_id,
''' plu_id against plu, and sub and iva against sub_calc, iva_calc and dsc_calc. Properties can be
''' set in any order. A fresh instance reads 0 in every Integer and Decimal member and Nothing in
''' every String member.
''' </summary>
Public Class CardexVista
#Region "Propiedades"
    ''' <summary>
    ''' Integer backing field, so a new object reports id 0 until it is assigned. A reader cannot
    ''' tell an unset id from an explicit 0.
    ''' </summary>
    Private _id As Integer
    Public Property id() As Integer
        Get
            Return Me._id
        End Get
        Set(ByVal value As Integer)
            Me._id = value
        End Set
    End Property

    ''' <summary>
    ''' Stored as an Integer, while cuenta_id below is a String. They are separate fields, and
    ''' setting one never updates the other.
    ''' </summary>
    Private _cuenta_perteneciente As Integer
    Public Property cuenta_perteneciente() As Integer
        Get
            Return Me._cuenta_perteneciente
        End Get
        Set(ByVal value As Integer)
            Me._cuenta_perteneciente = value
        End Set
    End Property


    ''' <summary>
    ''' Kept as plain text, so no parsing or format check happens here. String comparison goes
    ''' character by character, so "9:05" sorts after "10:00" unless every writer pads to a fixed
    ''' width.
    ''' </summary>
    Private _hora As String
    Public Property hora() As String
        Get
            Return Me._hora
        End Get
        Set(ByVal value As String)
            Me._hora = value
        End Set
    End Property

    ''' <summary>
    ''' Same as hora: text whose format is chosen entirely by whoever sets it. Anything needing a
    ''' real date value must parse it itself.
    ''' </summary>
    Private _fecha As String
    Public Property fecha() As String
        Get
            Return Me._fecha
        End Get
        Set(ByVal value As String)
            Me._fecha = value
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
    ''' A String keeps values such as "007" intact, where an Integer would drop the leading zeros.
    ''' </summary>
    Private _cuenta_id As String
    Public Property cuenta_id() As String
        Get
            Return Me._cuenta_id
        End Get
        Set(ByVal value As String)
            Me._cuenta_id = value
        End Set
    End Property

    Private _not As Integer
    ''' <summary>
    ''' The square brackets are required because Not is a Visual Basic keyword. The backing field
    ''' _not needs none because the underscore makes it an ordinary identifier.
    ''' </summary>
    Public Property [not]() As Integer
        Get
            Return Me._not
        End Get
        Set(ByVal value As Integer)
            Me._not = value
        End Set
    End Property

    Private _sta_env As String
    Public Property sta_env() As String
        Get
            Return Me._sta_env
        End Get
        Set(ByVal value As String)
            Me._sta_env = value
        End Set
    End Property

    ''' <summary>
    ''' Decimal holds base-10 values exactly, so adding 0.1 three times gives exactly 0.3, which
    ''' Double would not. This applies to every Decimal member of the class.
    ''' </summary>
    Private _can As Decimal
    Public Property can() As Decimal
        Get
            Return Me._can
        End Get
        Set(ByVal value As Decimal)
            Me._can = value
        End Set
    End Property

    Private _uni As Decimal
    Public Property uni() As Decimal
        Get
            Return Me._uni
        End Get
        Set(ByVal value As Decimal)
            Me._uni = value
        End Set
    End Property

    Private _sub As Decimal
    ''' <summary>
    ''' Bracketed because Sub is a Visual Basic keyword. Nothing links this stored value to sub_calc
    ''' further down, so the two may differ.
    ''' </summary>
    Public Property [sub]() As Decimal
        Get
            Return Me._sub
        End Get
        Set(ByVal value As Decimal)
            Me._sub = value
        End Set
    End Property

    Private _vod As String
    Public Property vod() As String
        Get
            Return Me._vod
        End Get
        Set(ByVal value As String)
            Me._vod = value
        End Set
    End Property

    ''' <summary>
    ''' A String rather than a Boolean, so Nothing, an empty string and any other text are all
    ''' distinct values. Interpreting them is up to the reader.
    ''' </summary>
    Private _cancelado_gerente As String
    Public Property cancelado_gerente() As String
        Get
            Return Me._cancelado_gerente
        End Get
        Set(ByVal value As String)
            Me._cancelado_gerente = value
        End Set
    End Property

    Private _hora_cancelado As String
    Public Property hora_cancelado() As String
        Get
            Return Me._hora_cancelado
        End Get
        Set(ByVal value As String)
            Me._hora_cancelado = value
        End Set
    End Property

    ''' <summary>
    ''' This text id and the plu property below are independent. Assigning one leaves the other
    ''' unchanged.
    ''' </summary>
    Private _plu_id As String
    Public Property plu_id() As String
        Get
            Return Me._plu_id
        End Get
        Set(ByVal value As String)
            Me._plu_id = value
        End Set
    End Property

    Private _plu As PLUVista

    Public Property plu() As PLUVista
        Get
            Return _plu
        End Get
        Set(ByVal value As PLUVista)
            _plu = value
        End Set
    End Property


    ''' <summary>
    ''' Stored separately from iva_calc and tab_iva. The class never derives any of them from the
    ''' others.
    ''' </summary>
    Private _iva As Decimal
    Public Property iva() As Decimal
        Get
            Return Me._iva
        End Get
        Set(ByVal value As Decimal)
            Me._iva = value
        End Set
    End Property

    Private _abr As String
    Public Property abr() As String
        Get
            Return Me._abr
        End Get
        Set(ByVal value As String)
            Me._abr = value
        End Set
    End Property

    Private _ord As String
    Public Property ord() As String
        Get
            Return Me._ord
        End Get
        Set(ByVal value As String)
            Me._ord = value
        End Set
    End Property

    Private _loc As String
    Public Property loc() As String
        Get
            Return Me._loc
        End Get
        Set(ByVal value As String)
            Me._loc = value
        End Set
    End Property

    Private _mca As String
    Public Property mca() As String
        Get
            Return Me._mca
        End Get
        Set(ByVal value As String)
            Me._mca = value
        End Set
    End Property

    Private _reo As String
    Public Property reo() As String
        Get
            Return Me._reo
        End Get
        Set(ByVal value As String)
            Me._reo = value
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

    Private _vod_imp As String
    Public Property vod_imp() As String
        Get
            Return Me._vod_imp
        End Get
        Set(ByVal value As String)
            Me._vod_imp = value
        End Set
    End Property


    ''' <summary>
    ''' Another status kept as free text. No set of allowed values is enforced here.
    ''' </summary>
    Private _status_abierto As String
    Public Property status_abierto() As String
        Get
            Return Me._status_abierto
        End Get
        Set(ByVal value As String)
            Me._status_abierto = value
        End Set
    End Property

    Private _fwd As String
    Public Property fwd() As String
        Get
            Return Me._fwd
        End Get
        Set(ByVal value As String)
            Me._fwd = value
        End Set
    End Property

    Private _sku As String
    Public Property sku() As String
        Get
            Return Me._sku
        End Get
        Set(ByVal value As String)
            Me._sku = value
        End Set
    End Property

    Private _num_vendedor As String
    Public Property num_vendedor() As String
        Get
            Return Me._num_vendedor
        End Get
        Set(ByVal value As String)
            Me._num_vendedor = value
        End Set
    End Property

    Private _bono As String
    Public Property bono() As String
        Get
            Return Me._bono
        End Get
        Set(ByVal value As String)
            Me._bono = value
        End Set
    End Property

    Private _sta_cort As String
    Public Property sta_cort() As String
        Get
            Return Me._sta_cort
        End Get
        Set(ByVal value As String)
            Me._sta_cort = value
        End Set
    End Property

    ''' <summary>
    ''' A String, unlike the Decimal iva above, so the two cannot be compared without a conversion
    ''' by the caller.
    ''' </summary>
    Private _tab_iva As String
    Public Property tab_iva() As String
        Get
            Return Me._tab_iva
        End Get
        Set(ByVal value As String)
            Me._tab_iva = value
        End Set
    End Property


    ''' <summary>
    ''' The three *_calc members are plain storage like the rest. Their getters compute nothing and
    ''' return whatever was last assigned, or 0 on a new instance.
    ''' </summary>
    Private _sub_calc As Decimal
    Public Property sub_calc() As Decimal
        Get
            Return Me._sub_calc
        End Get
        Set(ByVal value As Decimal)
            Me._sub_calc = value
        End Set
    End Property

    Private _iva_calc As Decimal
    Public Property iva_calc() As Decimal
        Get
            Return Me._iva_calc
        End Get
        Set(ByVal value As Decimal)
            Me._iva_calc = value
        End Set
    End Property

    ''' <summary>
    ''' Has no link to any other member. A value set here changes neither sub nor sub_calc.
    ''' </summary>
    Private _dsc_calc As Decimal
    Public Property dsc_calc() As Decimal
        Get
            Return Me._dsc_calc
        End Get
        Set(ByVal value As Decimal)
            Me._dsc_calc = value
        End Set
    End Property

#End Region

End Class
