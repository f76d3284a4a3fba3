' Defines four data types that XmlSerializer maps to and from the XML of a stamping and
' cancellation web service, all in one XML namespace. CFDICertificacion and CFDICancelacion are
' the outer replies. Each carries a mensaje, a status and an array of per-item results, of type
' CFDIResultadoCertificacion or CFDIResultadoCancelacion. Every property setter stores its value
' and then raises PropertyChanged with the property's name, so bound views see each change. The
' status and fechaTimbrado values have a companion Specified flag that decides whether their
' element is written at all.
Option Strict On
Option Explicit On


Namespace com.sf.ws.Timbrado
    
    ''' <summary>
    ''' Holds one stamping result. The XmlType namespace must match the namespace of the incoming
    ''' elements, or the serializer skips them and the properties stay Nothing.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://timbrado.ws.cfdi.solucionfactible.com/xsd")>  _
    Public Class CFDIResultadoCertificacion
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' Backing fields should change only through the property setters. Assigning a field
        ''' directly skips the PropertyChanged notification.
        ''' </summary>
        Private cadenaOriginalField As String
        
        Private certificadoSATField As String
        
        ''' <summary>
        ''' Raw bytes of the stamped document. On the wire they are base64 text, which the
        ''' serializer decodes into this array.
        ''' </summary>
        Private cfdiTimbradoField() As Byte
        
        ''' <summary>
        ''' Holds Nothing when the element is nil or absent from the reply.
        ''' </summary>
        Private fechaTimbradoField As System.Nullable(Of Date)
        
        ''' <summary>
        ''' Linked to fechaTimbrado by the XmlSerializer convention of member name plus Specified.
        ''' When False, the date element is left out of the output; when reading, the serializer
        ''' sets it True if the element appeared.
        ''' </summary>
        Private fechaTimbradoFieldSpecified As Boolean
        
        Private mensajeField As String
        
        Private qrCodeField() As Byte
        
        Private selloSATField As String
        
        ''' <summary>
        ''' An Integer cannot be nil, so its presence is tracked by statusFieldSpecified instead. A
        ''' missing element leaves 0 here.
        ''' </summary>
        Private statusField As Integer
        
        Private statusFieldSpecified As Boolean
        
        Private uuidField As String
        
        Private versionTFDField As String
        
        ''' <summary>
        ''' Once one member uses Order, XmlSerializer requires Order on every element member, so a
        ''' new property needs the next number (10 here) or serialization throws. IsNullable writes
        ''' a Nothing string as an xsi:nil element rather than omitting it.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=0)>  _
        Public Property cadenaOriginal() As String
            Get
                Return Me.cadenaOriginalField
            End Get
            Set
                Me.cadenaOriginalField = value
                ' Raised after the value is stored and on every assignment, even when the new
                ' value equals the old one.
                Me.RaisePropertyChanged("cadenaOriginal")
            End Set
        End Property
        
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
        
        ''' <summary>
        ''' DataType base64Binary makes the serializer encode the array as base64 text, and a
        ''' Nothing array is written as a nil element.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", IsNullable:=true, Order:=2)>  _
        Public Property cfdiTimbrado() As Byte()
            Get
                Return Me.cfdiTimbradoField
            End Get
            Set
                Me.cfdiTimbradoField = value
                Me.RaisePropertyChanged("cfdiTimbrado")
            End Set
        End Property
        
        ''' <summary>
        ''' A nil element gives Nothing. A present value must parse as an xs:dateTime or
        ''' deserialization fails.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=3)>  _
        Public Property fechaTimbrado() As System.Nullable(Of Date)
            Get
                Return Me.fechaTimbradoField
            End Get
            Set
                Me.fechaTimbradoField = value
                Me.RaisePropertyChanged("fechaTimbrado")
            End Set
        End Property
        
        ''' <summary>
        ''' XmlIgnore keeps the flag itself out of the XML; the serializer only reads it. For
        ''' example, a date in fechaTimbrado with this flag False produces no fechaTimbrado element.
        ''' </summary>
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
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=4)>  _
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
        ''' Uses the same base64 handling as cfdiTimbrado. The bytes are stored as received, with no
        ''' image decoding here.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", IsNullable:=true, Order:=5)>  _
        Public Property qrCode() As Byte()
            Get
                Return Me.qrCodeField
            End Get
            Set
                Me.qrCodeField = value
                Me.RaisePropertyChanged("qrCode")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=6)>  _
        Public Property selloSAT() As String
            Get
                Return Me.selloSATField
            End Get
            Set
                Me.selloSATField = value
                Me.RaisePropertyChanged("selloSAT")
            End Set
        End Property
        
        ''' <summary>
        ''' Has no IsNullable because an Integer has no null. For example, status = 7 with
        ''' statusSpecified False writes no status element, and the receiver sees it as absent.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=7)>  _
        Public Property status() As Integer
            Get
                Return Me.statusField
            End Get
            Set
                Me.statusField = value
                Me.RaisePropertyChanged("status")
            End Set
        End Property
        
        ''' <summary>
        ''' Set it to True before serializing, or status is dropped from the output.
        ''' </summary>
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
        ''' Kept as plain text, with no format check on the identifier.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=8)>  _
        Public Property uuid() As String
            Get
                Return Me.uuidField
            End Get
            Set
                Me.uuidField = value
                Me.RaisePropertyChanged("uuid")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=9)>  _
        Public Property versionTFD() As String
            Get
                Return Me.versionTFDField
            End Get
            Set
                Me.versionTFDField = value
                Me.RaisePropertyChanged("versionTFD")
            End Set
        End Property
        
        ''' <summary>
        ''' Satisfies INotifyPropertyChanged. Attached handlers receive one notification per setter
        ''' call.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Receives the literal name passed by each setter, so renaming a property means changing
        ''' its string too. RaiseEvent does nothing when no handler is attached.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' The outer reply of a stamping request. It holds an overall mensaje and status plus zero or
    ''' more CFDIResultadoCertificacion entries.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://timbrado.ws.cfdi.solucionfactible.com/xsd")>  _
    Public Class CFDICertificacion
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        Private mensajeField As String
        
        ''' <summary>
        ''' Stays Nothing until it is assigned or filled by the serializer.
        ''' </summary>
        Private resultadosField() As CFDIResultadoCertificacion
        
        Private statusField As Integer
        
        Private statusFieldSpecified As Boolean
        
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
        
        ''' <summary>
        ''' Giving an element name to an array flattens it, so each item becomes its own sibling
        ''' resultados element with no wrapper. For example, two results serialize as two
        ''' consecutive resultados elements after mensaje. A Nothing item in the array is written as
        ''' a nil resultados element.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("resultados", IsNullable:=true, Order:=1)>  _
        Public Property resultados() As CFDIResultadoCertificacion()
            Get
                Return Me.resultadosField
            End Get
            Set
                Me.resultadosField = value
                Me.RaisePropertyChanged("resultados")
            End Set
        End Property
        
        ''' <summary>
        ''' The overall status of the reply, separate from each entry's own status. It is written
        ''' only when statusSpecified is True.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
        Public Property status() As Integer
            Get
                Return Me.statusField
            End Get
            Set
                Me.statusField = value
                Me.RaisePropertyChanged("status")
            End Set
        End Property
        
        ''' <summary>
        ''' Set it True before serializing, or the overall status is omitted.
        ''' </summary>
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
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' One cancellation result, carried inside CFDICancelacion.resultados. It has its own mensaje
    ''' and status alongside the reply's overall ones.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://timbrado.ws.cfdi.solucionfactible.com/xsd")>  _
    Public Class CFDIResultadoCancelacion
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        Private mensajeField As String
        
        Private statusField As Integer
        
        Private statusFieldSpecified As Boolean
        
        ''' <summary>
        ''' Kept as text, so any code inside it is neither checked nor converted here.
        ''' </summary>
        Private statusUUIDField As String
        
        Private uuidField As String
        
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
        
        ''' <summary>
        ''' status sits between mensaje and statusUUID in the element sequence. Changing these Order
        ''' values changes the sequence that is written and expected.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property status() As Integer
            Get
                Return Me.statusField
            End Get
            Set
                Me.statusField = value
                Me.RaisePropertyChanged("status")
            End Set
        End Property
        
        ''' <summary>
        ''' Like the other Specified flags, it is ignored as XML and controls whether status is
        ''' emitted.
        ''' </summary>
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
        ''' IsNullable writes a Nothing value as an explicit nil element, so the element is still
        ''' present.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=2)>  _
        Public Property statusUUID() As String
            Get
                Return Me.statusUUIDField
            End Get
            Set
                Me.statusUUIDField = value
                Me.RaisePropertyChanged("statusUUID")
            End Set
        End Property
        
        <System.Xml.Serialization.XmlElementAttribute(IsNullable:=true, Order:=3)>  _
        Public Property uuid() As String
            Get
                Return Me.uuidField
            End Get
            Set
                Me.uuidField = value
                Me.RaisePropertyChanged("uuid")
            End Set
        End Property
        
        ''' <summary>
        ''' Notifications come only from this class's setters.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Protected, so a derived class can also raise notifications through it.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' The outer reply of a cancellation request, with the same layout as CFDICertificacion but
    ''' holding CFDIResultadoCancelacion entries. Element names are shared, but the classes are
    ''' separate types, and code expecting one does not accept the other.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.4084.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://timbrado.ws.cfdi.solucionfactible.com/xsd")>  _
    Public Class CFDICancelacion
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        Private mensajeField As String
        
        Private resultadosField() As CFDIResultadoCancelacion
        
        Private statusField As Integer
        
        Private statusFieldSpecified As Boolean
        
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
        
        ''' <summary>
        ''' Flattened the same way as CFDICertificacion.resultados: one sibling resultados element
        ''' per array item.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute("resultados", IsNullable:=true, Order:=1)>  _
        Public Property resultados() As CFDIResultadoCancelacion()
            Get
                Return Me.resultadosField
            End Get
            Set
                Me.resultadosField = value
                Me.RaisePropertyChanged("resultados")
            End Set
        End Property
        
        ''' <summary>
        ''' Defaults to 0 when the element is missing, which reads the same as an explicit 0 unless
        ''' statusSpecified is checked.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=2)>  _
        Public Property status() As Integer
            Get
                Return Me.statusField
            End Get
            Set
                Me.statusField = value
                Me.RaisePropertyChanged("status")
            End Set
        End Property
        
        ''' <summary>
        ''' The serializer sets this True when a status element is read, so checking it tells a real
        ''' 0 apart from a missing element.
        ''' </summary>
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
        
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' Follows the same pattern as the other three classes, with each setter passing its own
        ''' property name.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
End Namespace
