''' <summary>
''' Describes one cell of a grid: its row and column, how many rows and columns it spans, and the
''' weights of those rows and columns. It also holds color_image, font flags and size, a view_type
''' code and an ItemTableroVista under item_aspecto. All members are independent get/set pairs with
''' no validation. Consistency, such as spans fitting inside the grid or has_item agreeing with
''' item_aspecto, depends entirely on the code that fills the object.
''' </summary>
Public Class ItemTableroVistaAndroid

#Region "Propiedades"
    ''' <summary>
    ''' Spans default to 0, not 1, on a new instance. Code that needs a span of at least one must
    ''' set both row_span and column_span explicitly.
    ''' </summary>
    Private _row_span As Integer
    Public Property row_span() As Integer
        Get
            Return Me._row_span
        End Get
        Set(ByVal value As Integer)
            Me._row_span = value
        End Set
    End Property

    Private _column_span As Integer
    Public Property column_span() As Integer
        Get
            Return Me._column_span
        End Get
        Set(ByVal value As Integer)
            Me._column_span = value
        End Set
    End Property

    ''' <summary>
    ''' Row and column are not bounded here. Negative or oversized positions are kept as given.
    ''' </summary>
    Private _row As Integer
    Public Property row() As Integer
        Get
            Return Me._row
        End Get
        Set(ByVal value As Integer)
            Me._row = value
        End Set
    End Property

    Private _column As Integer
    Public Property column() As Integer
        Get
            Return Me._column
        End Get
        Set(ByVal value As Integer)
            Me._column = value
        End Set
    End Property

    Private _color_image As String
    Public Property color_image() As String
        Get
            Return Me._color_image
        End Get
        Set(ByVal value As String)
            Me._color_image = value
        End Set
    End Property

    ''' <summary>
    ''' Set independently of item_aspecto. This flag and the reference can disagree unless the
    ''' filling code keeps them in step.
    ''' </summary>
    Private _has_item As Boolean
    Public Property has_item() As Boolean
        Get
            Return Me._has_item
        End Get
        Set(ByVal value As Boolean)
            Me._has_item = value
        End Set
    End Property

    ''' <summary>
    ''' Weights are stored raw, with nothing normalising them. Weights of 1 and 3 on two columns
    ''' stay 1 and 3 rather than becoming 0.25 and 0.75.
    ''' </summary>
    Private _column_weight As Decimal
    Public Property column_weight() As Decimal
        Get
            Return Me._column_weight
        End Get
        Set(ByVal value As Decimal)
            Me._column_weight = value
        End Set
    End Property

    Private _row_weight As Decimal
    Public Property row_weight() As Decimal
        Get
            Return Me._row_weight
        End Get
        Set(ByVal value As Decimal)
            Me._row_weight = value
        End Set
    End Property

    Private _item_aspecto As ItemTableroVista
    Public Property item_aspecto() As ItemTableroVista
        Get
            Return Me._item_aspecto
        End Get
        Set(ByVal value As ItemTableroVista)
            Me._item_aspecto = value
        End Set
    End Property

    Private _letra_blanca As Boolean
    Public Property letra_blanca() As Boolean
        Get
            Return Me._letra_blanca
        End Get
        Set(ByVal value As Boolean)
            Me._letra_blanca = value
        End Set
    End Property

    Private _letra_negrita As Boolean
    Public Property letra_negrita() As Boolean
        Get
            Return Me._letra_negrita
        End Get
        Set(ByVal value As Boolean)
            Me._letra_negrita = value
        End Set
    End Property

    ''' <summary>
    ''' An Integer with no bounds check, and 0 on a new instance.
    ''' </summary>
    Private _tamanio_letra As Integer
    Public Property tamanio_letra() As Integer
        Get
            Return Me._tamanio_letra
        End Get
        Set(ByVal value As Integer)
            Me._tamanio_letra = value
        End Set
    End Property

    ''' <summary>
    ''' A plain Integer code. The class defines no allowed values for it.
    ''' </summary>
    Private _view_type As Integer
    Public Property view_type() As Integer
        Get
            Return Me._view_type
        End Get
        Set(ByVal value As Integer)
            Me._view_type = value
        End Set
    End Property
#End Region

End Class
