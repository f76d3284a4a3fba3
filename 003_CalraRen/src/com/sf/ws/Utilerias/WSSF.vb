' Defines XML data classes that the .NET XmlSerializer maps to and from elements in one fixed
' schema namespace, for the requests and responses of a web service. Each class keeps its values
' in private fields behind properties. Each property setter writes its field and then calls
' RaisePropertyChanged, so any INotifyPropertyChanged listener hears about every assignment.
' Attributes on each property fix the element order and how Nothing is written. Each Integer or
' Date element has a companion Specified flag that decides whether that element is written at all,
' so callers must set a value and its flag together.
Option Strict Off
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Diagnostics
Imports System.Xml.Serialization

Namespace com.sf.ws.Utilerias
    
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com/xsd")>  _
    Partial Public Class ResponseEnvio
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Stays Nothing until it is assigned or read from XML. Because the element is nullable, a
        ''' Nothing value is written as an element marked nil instead of being left out.
        ''' </summary>
        Private mensajeField As String
        
        ''' <summary>
        ''' An Integer cannot hold Nothing, so a missing status element reads as 0. Check
        ''' statusSpecified to tell a real 0 from an absent element.
        ''' </summary>
        Private statusField As Integer
        
        ''' <summary>
        ''' The serializer pairs this flag with status by name. When the flag is False, it writes no
        ''' status element. After reading XML, the flag is True only if the element was present.
        ''' </summary>
        Private statusFieldSpecified As Boolean
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=0)>  _
        Public Property mensaje() As String
            Get
                Return Me.mensajeField
            End Get
            Set
                ' The field is stored before the event is raised, so a handler that reads the
                ' property sees the new value.
                Me.mensajeField = value
                ' Fires even when the new value equals the old one. Because there is no equality
                ' check, code that assigns in a loop will notify on every pass.
                Me.RaisePropertyChanged("mensaje")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property status() As Integer
            Get
                Return Me.statusField
            End Get
            Set
                ' Setting status leaves statusSpecified unchanged. For example, status = 5 with
                ' the flag still False produces XML that has a mensaje element but no status
                ' element.
                Me.statusField = value
                Me.RaisePropertyChanged("status")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property statusSpecified() As Boolean
            Get
                ' Carries XmlIgnore, so the flag itself never appears in the XML. It only steers
                ' whether status is written.
                Return Me.statusFieldSpecified
            End Get
            Set
                ' Assigning True with status still at 0 makes the serializer write a status
                ' element of 0.
                Me.statusFieldSpecified = value
                Me.RaisePropertyChanged("statusSpecified")
            End Set
        End Property
        
        ''' <summary>
        ''' Raised from every setter in this class with the property name as a string. Nothing is
        ''' raised when the serializer writes the private fields directly.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Protected so that a derived class can raise the same notification. The name passed in is
        ''' not checked against the real properties, so a misspelt name still compiles and reaches
        ''' listeners unchanged.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' In Visual Basic, RaiseEvent does nothing when no handler is attached, so setters on
            ' unwatched objects cost only the allocation of the event args.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com/xsd")>  _
    Partial Public Class ParametrosEliminarContrato
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Serialized as element 0 of this request. A Nothing value is written as a nil element
        ''' rather than being left out.
        ''' </summary>
        Private emisorRFCField As String
        
        ''' <summary>
        ''' Kept as a String, not a Date, so the serializer does no date formatting or parsing. The
        ''' text goes on the wire exactly as assigned, and its format is the caller's
        ''' responsibility.
        ''' </summary>
        Private fechaContratoField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=0)>  _
        Public Property emisorRFC() As String
            Get
                Return Me.emisorRFCField
            End Get
            Set
                ' The serializer writes emisorRFC before fechaContrato, following the Order values
                ' 0 and 1, whatever order the properties are set in.
                Me.emisorRFCField = value
                Me.RaisePropertyChanged("emisorRFC")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=1)>  _
        Public Property fechaContrato() As String
            Get
                Return Me.fechaContratoField
            End Get
            Set
                Me.fechaContratoField = value
                Me.RaisePropertyChanged("fechaContrato")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com/xsd")>  _
    Partial Public Class AcuseRecepcion
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' The first of seven elements, numbered with Order 0 through 6. Once Order is given on one
        ''' member, the serializer requires it on every serialized member, so a new property needs
        ''' its own Order value.
        ''' </summary>
        Private certificateField As String
        
        Private digestField As String
        
        ''' <summary>
        ''' Nullable, and also paired with fechaRecepcionFieldSpecified. Leaving it Nothing while
        ''' the flag is True gives a nil element. Leaving the flag False drops the element whatever
        ''' the value.
        ''' </summary>
        Private fechaRecepcionField As System.Nullable(Of Date)
        
        ''' <summary>
        ''' Both this flag and the value must be set for a reception date to be sent. Assigning
        ''' fechaRecepcion alone does not change the flag.
        ''' </summary>
        Private fechaRecepcionFieldSpecified As Boolean
        
        Private mensajeField As String
        
        Private signatureField As String
        
        ''' <summary>
        ''' Written at Order 5, between signature and uuid. It is the only element here without
        ''' IsNullable, because an Integer cannot be Nothing.
        ''' </summary>
        Private statusField As Integer
        
        ''' <summary>
        ''' Follows the same pairing rule as fechaRecepcionFieldSpecified: status is written only
        ''' while this flag is True.
        ''' </summary>
        Private statusFieldSpecified As Boolean
        
        Private uuidField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=0)>  _
        Public Property certificate() As String
            Get
                Return Me.certificateField
            End Get
            Set
                Me.certificateField = value
                Me.RaisePropertyChanged("certificate")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=1)>  _
        Public Property digest() As String
            Get
                Return Me.digestField
            End Get
            Set
                Me.digestField = value
                Me.RaisePropertyChanged("digest")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=2)>  _
        Public Property fechaRecepcion() As System.Nullable(Of Date)
            Get
                Return Me.fechaRecepcionField
            End Get
            Set
                ' Raises fechaRecepcion only. Listeners that track fechaRecepcionSpecified are
                ' notified separately when that flag is set.
                Me.fechaRecepcionField = value
                Me.RaisePropertyChanged("fechaRecepcion")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property fechaRecepcionSpecified() As Boolean
            Get
                Return Me.fechaRecepcionFieldSpecified
            End Get
            Set
                Me.fechaRecepcionFieldSpecified = value
                Me.RaisePropertyChanged("fechaRecepcionSpecified")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=3)>  _
        Public Property mensaje() As String
            Get
                Return Me.mensajeField
            End Get
            Set
                Me.mensajeField = value
                Me.RaisePropertyChanged("mensaje")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=4)>  _
        Public Property signature() As String
            Get
                Return Me.signatureField
            End Get
            Set
                Me.signatureField = value
                Me.RaisePropertyChanged("signature")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=5)>  _
        Public Property status() As Integer
            Get
                ' Returns 0 both when the element was absent and when it held 0. The matching
                ' statusSpecified flag is the only way to tell the two apart.
                Return Me.statusField
            End Get
            Set
                Me.statusField = value
                Me.RaisePropertyChanged("status")
            End Set
        End Property
        
        '''<remarks/>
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
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=6)>  _
        Public Property uuid() As String
            Get
                ' Read and written as plain text. The serializer does not check its format.
                Return Me.uuidField
            End Get
            Set
                Me.uuidField = value
                Me.RaisePropertyChanged("uuid")
            End Set
        End Property
        
        ''' <summary>
        ''' Each class declares its own event, so a listener must subscribe to each object it wants
        ''' to watch.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com/xsd")>  _
    Partial Public Class DireccionFiscal
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Every field of this class is a String with IsNullable, so a default instance serializes
        ''' as eight nil elements (Order 0 through 7) rather than as an empty parent element.
        ''' </summary>
        Private calleField As String
        
        Private ciudadField As String
        
        Private codigoPostalField As String
        
        Private coloniaField As String
        
        Private estadoField As String
        
        Private noExtField As String
        
        ''' <summary>
        ''' Its neighbour noExt comes before it in the XML (Order 5 and 6), even though both are
        ''' free text that the serializer does not check.
        ''' </summary>
        Private noIntField As String
        
        ''' <summary>
        ''' The last element, at Order 7. Any property added after it needs Order 8 or higher to
        ''' keep the sequence consistent.
        ''' </summary>
        Private paisField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=0)>  _
        Public Property calle() As String
            Get
                Return Me.calleField
            End Get
            Set
                Me.calleField = value
                Me.RaisePropertyChanged("calle")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=1)>  _
        Public Property ciudad() As String
            Get
                Return Me.ciudadField
            End Get
            Set
                ' As in every setter, notification follows the store. Whether this setter runs
                ' during deserialization is decided by the serializer, not by this class.
                Me.ciudadField = value
                Me.RaisePropertyChanged("ciudad")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=2)>  _
        Public Property codigoPostal() As String
            Get
                Return Me.codigoPostalField
            End Get
            Set
                Me.codigoPostalField = value
                Me.RaisePropertyChanged("codigoPostal")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=3)>  _
        Public Property colonia() As String
            Get
                Return Me.coloniaField
            End Get
            Set
                Me.coloniaField = value
                Me.RaisePropertyChanged("colonia")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=4)>  _
        Public Property estado() As String
            Get
                Return Me.estadoField
            End Get
            Set
                Me.estadoField = value
                Me.RaisePropertyChanged("estado")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=5)>  _
        Public Property noExt() As String
            Get
                Return Me.noExtField
            End Get
            Set
                Me.noExtField = value
                Me.RaisePropertyChanged("noExt")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=6)>  _
        Public Property noInt() As String
            Get
                Return Me.noIntField
            End Get
            Set
                Me.noIntField = value
                Me.RaisePropertyChanged("noInt")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=7)>  _
        Public Property pais() As String
            Get
                Return Me.paisField
            End Get
            Set
                Me.paisField = value
                Me.RaisePropertyChanged("pais")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com/xsd")>  _
    Partial Public Class Emisor
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Serialized as a nested element whose children come from DireccionFiscal's own Order
        ''' values. A Nothing value is written as a single nil element.
        ''' </summary>
        Private domicilioFiscalField As DireccionFiscal
        
        ''' <summary>
        ''' Treated as plain text with no format check, like the other String members.
        ''' </summary>
        Private emailField As String
        
        Private nombreComercialField As String
        
        Private razonSocialField As String
        
        Private rfcField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=0)>  _
        Public Property domicilioFiscal() As DireccionFiscal
            Get
                Return Me.domicilioFiscalField
            End Get
            Set
                ' Replacing the whole DireccionFiscal raises domicilioFiscal here. Changing a
                ' field inside the existing DireccionFiscal raises only that object's own event,
                ' not this one.
                Me.domicilioFiscalField = value
                Me.RaisePropertyChanged("domicilioFiscal")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=1)>  _
        Public Property email() As String
            Get
                Return Me.emailField
            End Get
            Set
                Me.emailField = value
                Me.RaisePropertyChanged("email")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=2)>  _
        Public Property nombreComercial() As String
            Get
                Return Me.nombreComercialField
            End Get
            Set
                Me.nombreComercialField = value
                Me.RaisePropertyChanged("nombreComercial")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=3)>  _
        Public Property razonSocial() As String
            Get
                Return Me.razonSocialField
            End Get
            Set
                Me.razonSocialField = value
                Me.RaisePropertyChanged("razonSocial")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=4)>  _
        Public Property rfc() As String
            Get
                Return Me.rfcField
            End Get
            Set
                Me.rfcField = value
                Me.RaisePropertyChanged("rfc")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com/xsd")>  _
    Partial Public Class CFDIResultadoCertificacion
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' The class has fourteen fields. Eleven are elements with Order 0 through 10, and the
        ''' other three are Specified flags that are never written.
        ''' </summary>
        Private cadenaOriginalField As String
        
        Private certificadoSATField As String
        
        ''' <summary>
        ''' Holds raw bytes that the serializer encodes as base64 text, because of DataType
        ''' base64Binary on the property. A Nothing array is written as a nil element.
        ''' </summary>
        Private cfdiTimbradoField() As Byte
        
        ''' <summary>
        ''' Paired with fechaCancelacionFieldSpecified. The element is written only when that flag
        ''' is True, and it is nil if the value is Nothing.
        ''' </summary>
        Private fechaCancelacionField As System.Nullable(Of Date)
        
        Private fechaCancelacionFieldSpecified As Boolean
        
        ''' <summary>
        ''' Follows the same two-part rule as fechaCancelacion: set both the value and
        ''' fechaTimbradoFieldSpecified to send a date.
        ''' </summary>
        Private fechaTimbradoField As System.Nullable(Of Date)
        
        Private fechaTimbradoFieldSpecified As Boolean
        
        Private mensajeField As String
        
        ''' <summary>
        ''' Base64-encoded in the XML like cfdiTimbrado. On reading, the serializer decodes it back
        ''' into the bytes that were sent.
        ''' </summary>
        Private qrCodeField() As Byte
        
        Private selloSATField As String
        
        ''' <summary>
        ''' Written at Order 8, after selloSAT and before uuid. It is dropped unless
        ''' statusFieldSpecified is True.
        ''' </summary>
        Private statusField As Integer
        
        Private statusFieldSpecified As Boolean
        
        Private uuidField As String
        
        Private versionTFDField As String
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=0)>  _
        Public Property cadenaOriginal() As String
            Get
                Return Me.cadenaOriginalField
            End Get
            Set
                Me.cadenaOriginalField = value
                Me.RaisePropertyChanged("cadenaOriginal")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=1)>  _
        Public Property certificadoSAT() As String
            Get
                Return Me.certificadoSATField
            End Get
            Set
                Me.certificadoSATField = value
                Me.RaisePropertyChanged("certificadoSAT")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", IsNullable:=true, Order:=2)>  _
        Public Property cfdiTimbrado() As Byte()
            Get
                ' Returns the stored array itself, not a copy. Changing its bytes changes this
                ' object's contents without raising PropertyChanged.
                Return Me.cfdiTimbradoField
            End Get
            Set
                ' Stores the caller's array reference. Later changes the caller makes to that
                ' array show up here and in any XML written afterwards.
                Me.cfdiTimbradoField = value
                Me.RaisePropertyChanged("cfdiTimbrado")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=3)>  _
        Public Property fechaCancelacion() As System.Nullable(Of Date)
            Get
                Return Me.fechaCancelacionField
            End Get
            Set
                ' Leaves fechaCancelacionSpecified as it was. A caller that clears the date should
                ' also decide whether to keep sending a nil element.
                Me.fechaCancelacionField = value
                Me.RaisePropertyChanged("fechaCancelacion")
            End Set
        End Property
        
        '''<remarks/>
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
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=4)>  _
        Public Property fechaTimbrado() As System.Nullable(Of Date)
            Get
                Return Me.fechaTimbradoField
            End Get
            Set
                ' Assigning a date here while fechaTimbradoSpecified stays False means the date is
                ' kept in memory but left out of the XML.
                Me.fechaTimbradoField = value
                Me.RaisePropertyChanged("fechaTimbrado")
            End Set
        End Property
        
        '''<remarks/>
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
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=5)>  _
        Public Property mensaje() As String
            Get
                Return Me.mensajeField
            End Get
            Set
                Me.mensajeField = value
                Me.RaisePropertyChanged("mensaje")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", IsNullable:=true, Order:=6)>  _
        Public Property qrCode() As Byte()
            Get
                ' Like cfdiTimbrado, returns the stored array by reference.
                Return Me.qrCodeField
            End Get
            Set
                Me.qrCodeField = value
                Me.RaisePropertyChanged("qrCode")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=7)>  _
        Public Property selloSAT() As String
            Get
                Return Me.selloSATField
            End Get
            Set
                Me.selloSATField = value
                Me.RaisePropertyChanged("selloSAT")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=8)>  _
        Public Property status() As Integer
            Get
                Return Me.statusField
            End Get
            Set
                Me.statusField = value
                Me.RaisePropertyChanged("status")
            End Set
        End Property
        
        '''<remarks/>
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
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=9)>  _
        Public Property uuid() As String
            Get
                Return Me.uuidField
            End Get
            Set
                Me.uuidField = value
                Me.RaisePropertyChanged("uuid")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=10)>  _
        Public Property versionTFD() As String
            Get
                Return Me.versionTFDField
            End Get
            Set
                Me.versionTFDField = value
                ' The last element, at Order 10. New elements must use Order values above it or be
                ' renumbered as a block.
                Me.RaisePropertyChanged("versionTFD")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    '''<remarks/>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com/xsd")>  _
    Partial Public Class ResponsePDF
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' One of three XML elements (Order 0 to 2). The fourth field, statusFieldSpecified, is an
        ''' ignored flag.
        ''' </summary>
        Private mensajeField As String
        
        ''' <summary>
        ''' Holds the document bytes, which are sent as base64 text. An empty array gives an empty
        ''' element, while Nothing gives a nil element.
        ''' </summary>
        Private pdfField() As Byte
        
        Private statusField As Integer
        
        Private statusFieldSpecified As Boolean
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=0)>  _
        Public Property mensaje() As String
            Get
                Return Me.mensajeField
            End Get
            Set
                Me.mensajeField = value
                Me.RaisePropertyChanged("mensaje")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", IsNullable:=true, Order:=1)>  _
        Public Property pdf() As Byte()
            Get
                ' Returns the same array instance that was stored. Callers that change the bytes
                ' affect every holder of this response.
                Return Me.pdfField
            End Get
            Set
                Me.pdfField = value
                Me.RaisePropertyChanged("pdf")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
        Public Property status() As Integer
            Get
                Return Me.statusField
            End Get
            Set
                ' Setting status does not set statusSpecified. Both are needed for the status to
                ' appear in outgoing XML.
                Me.statusField = value
                Me.RaisePropertyChanged("status")
            End Set
        End Property
        
        '''<remarks/>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property statusSpecified() As Boolean
            Get
                Return Me.statusFieldSpecified
            End Get
            Set
                ' When this is False, the serializer omits status entirely. A reader then gets 0
                ' from status, so check this flag first.
                Me.statusFieldSpecified = value
                Me.RaisePropertyChanged("statusSpecified")
            End Set
        End Property
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' Works the same as in the other classes: it builds a new PropertyChangedEventArgs for
            ' each call and does nothing when no handler is attached.
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
End Namespace
