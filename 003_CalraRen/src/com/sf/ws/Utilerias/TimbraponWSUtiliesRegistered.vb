' Defines XML-serializable data classes in a single XML namespace. ResponseBuscar carries a count,
' an array of CFDIDatos records, a message and a status. ParametrosBuscar holds filter values plus
' limit and offset, CampoPersonalizado holds three strings, and ContratosEmisores records are
' listed by ResponseContratosEmisores; ResponseManifiesto and ResponseFecha also derive from
' Response. Every setter stores the value in a private backing field and then raises
' PropertyChanged with the property's name. XmlSerializer reads the attributes: Order fixes
' element sequence, IsNullable permits xsi:nil, and each Boolean ...Specified property decides
' whether its partner element is written, so callers must set a value and its flag together.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Runtime.CompilerServices
Imports System.Xml.Serialization

Namespace com.sf.ws.Utilerias
    
    ''' <summary>
    ''' Holds three strings written in the order etiqueta, nombre, valor. Because each is IsNullable
    ''' and has no Specified flag, a Nothing value is still written as an xsi:nil element rather
    ''' than left out, so all three elements appear in every serialized instance.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com/xsd")>  _
    Public Class CampoPersonalizado
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Backing fields are meant to be changed only through the property setters below;
        ''' assigning them directly would skip the PropertyChanged notification that observers rely
        ''' on.
        ''' </summary>
        Private etiquetaField As String
        
        Private nombreField As String
        
        Private valorField As String
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=0)>  _
        Public Property etiqueta() As String
            Get
                Return Me.etiquetaField
            End Get
            Set
                ' There is no equality check, so assigning the same value a second time still
                ' raises PropertyChanged.
                Me.etiquetaField = value
                ' The name is a literal string checked by nothing at compile time; renaming the
                ' property without editing this text would make observers receive a name that no
                ' longer matches any property.
                Me.RaisePropertyChanged("etiqueta")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=1)>  _
        Public Property nombre() As String
            Get
                Return Me.nombreField
            End Get
            Set
                Me.nombreField = value
                Me.RaisePropertyChanged("nombre")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=2)>  _
        Public Property valor() As String
            Get
                Return Me.valorField
            End Get
            Set
                Me.valorField = value
                Me.RaisePropertyChanged("valor")
            End Set
        End Property
        
        ''' <summary>
        ''' Listeners attach here. In this class the event fires only from RaisePropertyChanged,
        ''' once per setter call.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Protected so subclasses can announce their own properties. RaiseEvent does nothing when
        ''' no handler is attached, so no Nothing check is needed before raising.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Describes one record carried in ResponseBuscar.cfdis, serialized as fourteen elements in
    ''' Order 0 to 13. The Boolean, Date and Decimal members are Nullable and each has a Specified
    ''' partner; the String members have none and are always written, as xsi:nil when Nothing.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com/xsd")>  _
    Public Class CFDIDatos
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' The Nullable value alone cannot tell XmlSerializer whether to emit the element, which is
        ''' why it is paired with canceladoFieldSpecified below.
        ''' </summary>
        Private canceladoField As System.Nullable(Of Boolean)
        
        ''' <summary>
        ''' False in a new instance, so cancelado is left out of the XML until a caller sets
        ''' canceladoSpecified to True; when reading a document that contains the element,
        ''' XmlSerializer sets this flag to True itself.
        ''' </summary>
        Private canceladoFieldSpecified As Boolean
        
        Private emisorNombreField As String
        
        Private emisorRFCField As String
        
        Private fechaCancelacionField As System.Nullable(Of Date)
        
        Private fechaCancelacionFieldSpecified As Boolean
        
        Private fechaEmisionField As System.Nullable(Of Date)
        
        Private fechaEmisionFieldSpecified As Boolean
        
        Private fechaTimbradoField As System.Nullable(Of Date)
        
        Private fechaTimbradoFieldSpecified As Boolean
        
        Private folioField As String
        
        Private receptorNombreField As String
        
        Private receptorRFCField As String
        
        Private selloDigitalField As String
        
        Private selloSATField As String
        
        Private serieField As String
        
        Private totalField As System.Nullable(Of Decimal)
        
        Private totalFieldSpecified As Boolean
        
        Private uuidField As String
        
        ''' <summary>
        ''' With canceladoSpecified True and the value Nothing, the element is written as xsi:nil;
        ''' with canceladoSpecified False it is omitted whatever the value is. Example: cancelado =
        ''' True and canceladoSpecified = False produce no cancelado element at all.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=0)>  _
        Public Property cancelado() As System.Nullable(Of Boolean)
            Get
                Return Me.canceladoField
            End Get
            Set
                Me.canceladoField = value
                Me.RaisePropertyChanged("cancelado")
            End Set
        End Property
        
        ''' <summary>
        ''' XmlIgnore keeps the flag itself out of the XML. XmlSerializer recognises the Specified
        ''' suffix on a Boolean member and consults it for the element of the same base name.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property canceladoSpecified() As Boolean
            Get
                Return Me.canceladoFieldSpecified
            End Get
            Set
                Me.canceladoFieldSpecified = value
                Me.RaisePropertyChanged("canceladoSpecified")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=1)>  _
        Public Property emisorNombre() As String
            Get
                Return Me.emisorNombreField
            End Get
            Set
                Me.emisorNombreField = value
                Me.RaisePropertyChanged("emisorNombre")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=2)>  _
        Public Property emisorRFC() As String
            Get
                Return Me.emisorRFCField
            End Get
            Set
                Me.emisorRFCField = value
                Me.RaisePropertyChanged("emisorRFC")
            End Set
        End Property
        
        ''' <summary>
        ''' No DataType is given, so this Date is written as a full xs:dateTime with its time part,
        ''' unlike ContratosEmisores.fecha, which keeps only the date.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=3)>  _
        Public Property fechaCancelacion() As System.Nullable(Of Date)
            Get
                Return Me.fechaCancelacionField
            End Get
            Set
                Me.fechaCancelacionField = value
                Me.RaisePropertyChanged("fechaCancelacion")
            End Set
        End Property
        
        ''' <summary>
        ''' Set this to True together with fechaCancelacion; a date assigned without the flag is
        ''' silently not sent.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property fechaCancelacionSpecified() As Boolean
            Get
                Return Me.fechaCancelacionFieldSpecified
            End Get
            Set
                Me.fechaCancelacionFieldSpecified = value
                Me.RaisePropertyChanged("fechaCancelacionSpecified")
            End Set
        End Property
        
        ''' <summary>
        ''' Same Nullable-plus-flag pattern as fechaCancelacion; fechaEmisionSpecified must be True
        ''' for this date to reach the XML.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=4)>  _
        Public Property fechaEmision() As System.Nullable(Of Date)
            Get
                Return Me.fechaEmisionField
            End Get
            Set
                Me.fechaEmisionField = value
                Me.RaisePropertyChanged("fechaEmision")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property fechaEmisionSpecified() As Boolean
            Get
                Return Me.fechaEmisionFieldSpecified
            End Get
            Set
                Me.fechaEmisionFieldSpecified = value
                Me.RaisePropertyChanged("fechaEmisionSpecified")
            End Set
        End Property
        
        ''' <summary>
        ''' Follows the same rule: the value is written only while fechaTimbradoSpecified is True,
        ''' and as xsi:nil if the value is Nothing at that time.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=5)>  _
        Public Property fechaTimbrado() As System.Nullable(Of Date)
            Get
                Return Me.fechaTimbradoField
            End Get
            Set
                Me.fechaTimbradoField = value
                Me.RaisePropertyChanged("fechaTimbrado")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property fechaTimbradoSpecified() As Boolean
            Get
                Return Me.fechaTimbradoFieldSpecified
            End Get
            Set
                Me.fechaTimbradoFieldSpecified = value
                Me.RaisePropertyChanged("fechaTimbradoSpecified")
            End Set
        End Property
        
        ''' <summary>
        ''' Strings such as folio have no Specified flag; Nothing becomes an xsi:nil element instead
        ''' of an omitted one.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=6)>  _
        Public Property folio() As String
            Get
                Return Me.folioField
            End Get
            Set
                Me.folioField = value
                Me.RaisePropertyChanged("folio")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=7)>  _
        Public Property receptorNombre() As String
            Get
                Return Me.receptorNombreField
            End Get
            Set
                Me.receptorNombreField = value
                Me.RaisePropertyChanged("receptorNombre")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=8)>  _
        Public Property receptorRFC() As String
            Get
                Return Me.receptorRFCField
            End Get
            Set
                Me.receptorRFCField = value
                Me.RaisePropertyChanged("receptorRFC")
            End Set
        End Property
        
        ''' <summary>
        ''' Stored and serialized as opaque text; this class does not check or transform its
        ''' content.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=9)>  _
        Public Property selloDigital() As String
            Get
                Return Me.selloDigitalField
            End Get
            Set
                Me.selloDigitalField = value
                Me.RaisePropertyChanged("selloDigital")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=10)>  _
        Public Property selloSAT() As String
            Get
                Return Me.selloSATField
            End Get
            Set
                Me.selloSATField = value
                Me.RaisePropertyChanged("selloSAT")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=11)>  _
        Public Property serie() As String
            Get
                Return Me.serieField
            End Get
            Set
                Me.serieField = value
                Me.RaisePropertyChanged("serie")
            End Set
        End Property
        
        ''' <summary>
        ''' Decimal keeps base-10 amounts exactly, and XmlSerializer writes it with invariant
        ''' culture, so the separator is always a dot whatever the machine's regional settings.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=12)>  _
        Public Property total() As System.Nullable(Of Decimal)
            Get
                Return Me.totalField
            End Get
            Set
                Me.totalField = value
                Me.RaisePropertyChanged("total")
            End Set
        End Property
        
        ''' <summary>
        ''' Must be True alongside total for the amount to be sent; reading XML that contains a
        ''' total element sets it to True.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property totalSpecified() As Boolean
            Get
                Return Me.totalFieldSpecified
            End Get
            Set
                Me.totalFieldSpecified = value
                Me.RaisePropertyChanged("totalSpecified")
            End Set
        End Property
        
        ''' <summary>
        ''' The last element in Order; adding a member later means giving it Order 14 or
        ''' renumbering, since XmlSerializer reads and writes the elements in this sequence.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=13)>  _
        Public Property uuid() As String
            Get
                Return Me.uuidField
            End Get
            Set
                Me.uuidField = value
                Me.RaisePropertyChanged("uuid")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Groups cantidad, the cfdis array, mensaje and status. Unlike the three Response subclasses
    ''' below, it derives directly from Object and declares its own PropertyChanged event and
    ''' RaisePropertyChanged.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com/xsd")>  _
    Public Class ResponseBuscar
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' A plain Integer, not Nullable. A missing element leaves 0 here, so only
        ''' cantidadSpecified distinguishes an absent count from a count of zero.
        ''' </summary>
        Private cantidadField As Integer
        
        Private cantidadFieldSpecified As Boolean
        
        ''' <summary>
        ''' Nothing here ties cantidad to the length of this array; the two are set independently.
        ''' The setter stores the caller's array reference, so later edits to its items raise no
        ''' PropertyChanged.
        ''' </summary>
        Private cfdisField() As CFDIDatos
        
        Private mensajeField As String
        
        Private statusField As Integer
        
        Private statusFieldSpecified As Boolean
        
        ''' <summary>
        ''' No IsNullable is given, since an Integer cannot be Nothing; the element is omitted only
        ''' when cantidadSpecified is False.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property cantidad() As Integer
            Get
                Return Me.cantidadField
            End Get
            Set
                Me.cantidadField = value
                Me.RaisePropertyChanged("cantidad")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property cantidadSpecified() As Boolean
            Get
                Return Me.cantidadFieldSpecified
            End Get
            Set
                Me.cantidadFieldSpecified = value
                Me.RaisePropertyChanged("cantidadSpecified")
            End Set
        End Property
        
        ''' <summary>
        ''' XmlElement on an array flattens it, writing each item as a sibling cfdis element with no
        ''' wrapping list element. Example: two records produce two consecutive cfdis elements
        ''' between cantidad and mensaje. A Nothing entry inside the array becomes an xsi:nil cfdis
        ''' element.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("cfdis", IsNullable:=true, Order:=1)>  _
        Public Property cfdis() As CFDIDatos()
            Get
                Return Me.cfdisField
            End Get
            Set
                Me.cfdisField = value
                Me.RaisePropertyChanged("cfdis")
            End Set
        End Property
        
        ''' <summary>
        ''' A plain string with no Specified flag, so it is always written, as xsi:nil when Nothing.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=2)>  _
        Public Property mensaje() As String
            Get
                Return Me.mensajeField
            End Get
            Set
                Me.mensajeField = value
                Me.RaisePropertyChanged("mensaje")
            End Set
        End Property
        
        ''' <summary>
        ''' Like cantidad, a non-nullable Integer whose presence in the XML is controlled by
        ''' statusSpecified; a status of 0 with the flag False is never sent.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=3)>  _
        Public Property status() As Integer
            Get
                Return Me.statusField
            End Get
            Set
                Me.statusField = value
                Me.RaisePropertyChanged("status")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property statusSpecified() As Boolean
            Get
                Return Me.statusFieldSpecified
            End Get
            Set
                Me.statusFieldSpecified = value
                Me.RaisePropertyChanged("statusSpecified")
            End Set
        End Property
        
        ''' <summary>
        ''' This class has its own event, separate from the one declared by Response for the
        ''' subclasses further down.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Collects fourteen optional elements in Order 0 to 13: the cancelada flag, emisor and
    ''' receptor strings, two pairs of Inicio and Fin dates, folio, serie, uuid, and the integers
    ''' limit and offset. Order follows alphabetical names, so each Fin date is written before its
    ''' Inicio date. No check relates an Inicio date to its Fin date; any combination is serialized
    ''' exactly as assigned.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com/xsd")>  _
    Public Class ParametrosBuscar
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Nullable Boolean paired with canceladaFieldSpecified; both must be set for the element
        ''' to be sent.
        ''' </summary>
        Private canceladaField As System.Nullable(Of Boolean)
        
        Private canceladaFieldSpecified As Boolean
        
        Private emisorNombreField As String
        
        Private emisorRFCField As String
        
        ''' <summary>
        ''' Each of the four dates below has its own Specified flag, so one bound of a range can be
        ''' sent without the other. Example: fechaEmisionInicioSpecified True and
        ''' fechaEmisionFinSpecified False write only the Inicio element.
        ''' </summary>
        Private fechaEmisionFinField As System.Nullable(Of Date)
        
        Private fechaEmisionFinFieldSpecified As Boolean
        
        Private fechaEmisionInicioField As System.Nullable(Of Date)
        
        Private fechaEmisionInicioFieldSpecified As Boolean
        
        Private fechaTimbradoFinField As System.Nullable(Of Date)
        
        Private fechaTimbradoFinFieldSpecified As Boolean
        
        Private fechaTimbradoInicioField As System.Nullable(Of Date)
        
        Private fechaTimbradoInicioFieldSpecified As Boolean
        
        Private folioField As String
        
        ''' <summary>
        ''' Plain Integer with its own flag. Example: limit = 50 with limitSpecified = True, and
        ''' offset = 0 with offsetSpecified = False, write a limit element containing 50 and no
        ''' offset element.
        ''' </summary>
        Private limitField As Integer
        
        Private limitFieldSpecified As Boolean
        
        ''' <summary>
        ''' Left at 0 in a new instance, but that 0 is sent only if offsetSpecified is set to True.
        ''' </summary>
        Private offsetField As Integer
        
        Private offsetFieldSpecified As Boolean
        
        Private receptorNombreField As String
        
        Private receptorRFCField As String
        
        Private serieField As String
        
        Private uuidField As String
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=0)>  _
        Public Property cancelada() As System.Nullable(Of Boolean)
            Get
                Return Me.canceladaField
            End Get
            Set
                Me.canceladaField = value
                Me.RaisePropertyChanged("cancelada")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property canceladaSpecified() As Boolean
            Get
                Return Me.canceladaFieldSpecified
            End Get
            Set
                Me.canceladaFieldSpecified = value
                Me.RaisePropertyChanged("canceladaSpecified")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=1)>  _
        Public Property emisorNombre() As String
            Get
                Return Me.emisorNombreField
            End Get
            Set
                Me.emisorNombreField = value
                Me.RaisePropertyChanged("emisorNombre")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=2)>  _
        Public Property emisorRFC() As String
            Get
                Return Me.emisorRFCField
            End Get
            Set
                Me.emisorRFCField = value
                Me.RaisePropertyChanged("emisorRFC")
            End Set
        End Property
        
        ''' <summary>
        ''' Order 3 places this before fechaEmisionInicio at Order 4; changing either number changes
        ''' the element sequence the other side receives.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=3)>  _
        Public Property fechaEmisionFin() As System.Nullable(Of Date)
            Get
                Return Me.fechaEmisionFinField
            End Get
            Set
                Me.fechaEmisionFinField = value
                Me.RaisePropertyChanged("fechaEmisionFin")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property fechaEmisionFinSpecified() As Boolean
            Get
                Return Me.fechaEmisionFinFieldSpecified
            End Get
            Set
                Me.fechaEmisionFinFieldSpecified = value
                Me.RaisePropertyChanged("fechaEmisionFinSpecified")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=4)>  _
        Public Property fechaEmisionInicio() As System.Nullable(Of Date)
            Get
                Return Me.fechaEmisionInicioField
            End Get
            Set
                Me.fechaEmisionInicioField = value
                Me.RaisePropertyChanged("fechaEmisionInicio")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property fechaEmisionInicioSpecified() As Boolean
            Get
                Return Me.fechaEmisionInicioFieldSpecified
            End Get
            Set
                Me.fechaEmisionInicioFieldSpecified = value
                Me.RaisePropertyChanged("fechaEmisionInicioSpecified")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=5)>  _
        Public Property fechaTimbradoFin() As System.Nullable(Of Date)
            Get
                Return Me.fechaTimbradoFinField
            End Get
            Set
                Me.fechaTimbradoFinField = value
                Me.RaisePropertyChanged("fechaTimbradoFin")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property fechaTimbradoFinSpecified() As Boolean
            Get
                Return Me.fechaTimbradoFinFieldSpecified
            End Get
            Set
                Me.fechaTimbradoFinFieldSpecified = value
                Me.RaisePropertyChanged("fechaTimbradoFinSpecified")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=6)>  _
        Public Property fechaTimbradoInicio() As System.Nullable(Of Date)
            Get
                Return Me.fechaTimbradoInicioField
            End Get
            Set
                Me.fechaTimbradoInicioField = value
                Me.RaisePropertyChanged("fechaTimbradoInicio")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property fechaTimbradoInicioSpecified() As Boolean
            Get
                Return Me.fechaTimbradoInicioFieldSpecified
            End Get
            Set
                Me.fechaTimbradoInicioFieldSpecified = value
                Me.RaisePropertyChanged("fechaTimbradoInicioSpecified")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=7)>  _
        Public Property folio() As String
            Get
                Return Me.folioField
            End Get
            Set
                Me.folioField = value
                Me.RaisePropertyChanged("folio")
            End Set
        End Property
        
        ''' <summary>
        ''' No IsNullable here because an Integer cannot be Nothing; limitSpecified alone decides
        ''' whether the element appears.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=8)>  _
        Public Property limit() As Integer
            Get
                Return Me.limitField
            End Get
            Set
                Me.limitField = value
                Me.RaisePropertyChanged("limit")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property limitSpecified() As Boolean
            Get
                Return Me.limitFieldSpecified
            End Get
            Set
                Me.limitFieldSpecified = value
                Me.RaisePropertyChanged("limitSpecified")
            End Set
        End Property
        
        ''' <summary>
        ''' Same rule as limit: assigning offset without setting offsetSpecified to True sends
        ''' nothing.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=9)>  _
        Public Property offset() As Integer
            Get
                Return Me.offsetField
            End Get
            Set
                Me.offsetField = value
                Me.RaisePropertyChanged("offset")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property offsetSpecified() As Boolean
            Get
                Return Me.offsetFieldSpecified
            End Get
            Set
                Me.offsetFieldSpecified = value
                Me.RaisePropertyChanged("offsetSpecified")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=10)>  _
        Public Property receptorNombre() As String
            Get
                Return Me.receptorNombreField
            End Get
            Set
                Me.receptorNombreField = value
                Me.RaisePropertyChanged("receptorNombre")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=11)>  _
        Public Property receptorRFC() As String
            Get
                Return Me.receptorRFCField
            End Get
            Set
                Me.receptorRFCField = value
                Me.RaisePropertyChanged("receptorRFC")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=12)>  _
        Public Property serie() As String
            Get
                Return Me.serieField
            End Get
            Set
                Me.serieField = value
                Me.RaisePropertyChanged("serie")
            End Set
        End Property
        
        ''' <summary>
        ''' uuid has no Specified flag; leaving it Nothing still emits an xsi:nil uuid element at
        ''' the end of the sequence.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=13)>  _
        Public Property uuid() As String
            Get
                Return Me.uuidField
            End Get
            Set
                Me.uuidField = value
                Me.RaisePropertyChanged("uuid")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Holds fecha, folios, rfc and tipoContrato for one item of
    ''' ResponseContratosEmisores.contratosEmisor. The Date and Long values use Specified flags; the
    ''' strings are always written.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com/xsd")>  _
    Public Class ContratosEmisores
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Paired with fechaFieldSpecified; the date is only written while that flag is True.
        ''' </summary>
        Private fechaField As System.Nullable(Of Date)
        
        Private fechaFieldSpecified As Boolean
        
        ''' <summary>
        ''' A Nullable Long, so values beyond the Integer range fit; it is written as xs:long when
        ''' foliosSpecified is True.
        ''' </summary>
        Private foliosField As System.Nullable(Of Long)
        
        Private foliosFieldSpecified As Boolean
        
        Private rfcField As String
        
        Private tipoContratoField As String
        
        ''' <summary>
        ''' DataType date makes XmlSerializer write only the year-month-day part and drop any time;
        ''' reading it back yields a Date at midnight. Example: a value at 15:30 on some day is sent
        ''' as that day alone, and the 15:30 is lost.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="date", IsNullable:=true, Order:=0)>  _
        Public Property fecha() As System.Nullable(Of Date)
            Get
                Return Me.fechaField
            End Get
            Set
                Me.fechaField = value
                Me.RaisePropertyChanged("fecha")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property fechaSpecified() As Boolean
            Get
                Return Me.fechaFieldSpecified
            End Get
            Set
                Me.fechaFieldSpecified = value
                Me.RaisePropertyChanged("fechaSpecified")
            End Set
        End Property
        
        ''' <summary>
        ''' With foliosSpecified True and the value Nothing, the element is written as xsi:nil; with
        ''' the flag False it is left out.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=1)>  _
        Public Property folios() As System.Nullable(Of Long)
            Get
                Return Me.foliosField
            End Get
            Set
                Me.foliosField = value
                Me.RaisePropertyChanged("folios")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property foliosSpecified() As Boolean
            Get
                Return Me.foliosFieldSpecified
            End Get
            Set
                Me.foliosFieldSpecified = value
                Me.RaisePropertyChanged("foliosSpecified")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=2)>  _
        Public Property rfc() As String
            Get
                Return Me.rfcField
            End Get
            Set
                Me.rfcField = value
                Me.RaisePropertyChanged("rfc")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=3)>  _
        Public Property tipoContrato() As String
            Get
                Return Me.tipoContratoField
            End Get
            Set
                Me.tipoContratoField = value
                Me.RaisePropertyChanged("tipoContrato")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Adds one byte payload to Response. It declares neither PropertyChanged nor
    ''' RaisePropertyChanged, so the setter calls the member inherited from Response. XmlSerializer
    ''' writes the base class's elements before manifiestoContent.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com/xsd")>  _
    Public Class ResponseManifiesto
        Inherits Response
        
        ''' <summary>
        ''' The setter keeps the caller's array reference; changing its bytes afterwards alters what
        ''' is serialized without raising PropertyChanged.
        ''' </summary>
        Private manifiestoContentField() As Byte
        
        ''' <summary>
        ''' base64Binary makes the bytes travel as Base64 text, and IsNullable turns a Nothing array
        ''' into an xsi:nil element. Example: the three bytes 1, 2, 3 are written as the text AQID.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", IsNullable:=true, Order:=0)>  _
        Public Property manifiestoContent() As Byte()
            Get
                Return Me.manifiestoContentField
            End Get
            Set
                Me.manifiestoContentField = value
                Me.RaisePropertyChanged("manifiestoContent")
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Extends Response with a count and a flattened array of ContratosEmisores. Order numbers here
    ''' restart at 0 and place only this class's elements, which follow those of Response.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com/xsd")>  _
    Public Class ResponseContratosEmisores
        Inherits Response
        
        ''' <summary>
        ''' Plain Integer; cantidadSpecified is the only way to tell an absent count from 0, and
        ''' nothing keeps it equal to the array length.
        ''' </summary>
        Private cantidadField As Integer
        
        Private cantidadFieldSpecified As Boolean
        
        Private contratosEmisorField() As ContratosEmisores
        
        <System.Xml.Serialization.XmlElementAttribute(Order:=0)>  _
        Public Property cantidad() As Integer
            Get
                Return Me.cantidadField
            End Get
            Set
                Me.cantidadField = value
                Me.RaisePropertyChanged("cantidad")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property cantidadSpecified() As Boolean
            Get
                Return Me.cantidadFieldSpecified
            End Get
            Set
                Me.cantidadFieldSpecified = value
                Me.RaisePropertyChanged("cantidadSpecified")
            End Set
        End Property
        
        ''' <summary>
        ''' Flattened like ResponseBuscar.cfdis: each item becomes a repeated contratosEmisor
        ''' element with no wrapping element, and a Nothing item becomes an xsi:nil element.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("contratosEmisor", IsNullable:=true, Order:=1)>  _
        Public Property contratosEmisor() As ContratosEmisores()
            Get
                Return Me.contratosEmisorField
            End Get
            Set
                ' Stores the caller's array reference, so later changes to its items are
                ' serialized but not announced.
                Me.contratosEmisorField = value
                Me.RaisePropertyChanged("contratosEmisor")
            End Set
        End Property
    End Class
    
    ''' <summary>
    ''' Extends Response with a single optional Date.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com/xsd")>  _
    Public Class ResponseFecha
        Inherits Response
        
        Private fechaField As System.Nullable(Of Date)
        
        Private fechaFieldSpecified As Boolean
        
        ''' <summary>
        ''' Without a DataType this is a full xs:dateTime, keeping the time that
        ''' ContratosEmisores.fecha drops. It is written only while fechaSpecified is True, and as
        ''' xsi:nil if Nothing at that point.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=0)>  _
        Public Property fecha() As System.Nullable(Of Date)
            Get
                Return Me.fechaField
            End Get
            Set
                Me.fechaField = value
                Me.RaisePropertyChanged("fecha")
            End Set
        End Property
        
        ''' <summary>
        ''' Set to True by XmlSerializer when a fecha element is read, so after deserialization it
        ''' shows whether the date was present.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property fechaSpecified() As Boolean
            Get
                Return Me.fechaFieldSpecified
            End Get
            Set
                Me.fechaFieldSpecified = value
                Me.RaisePropertyChanged("fechaSpecified")
            End Set
        End Property
    End Class
    
End Namespace
