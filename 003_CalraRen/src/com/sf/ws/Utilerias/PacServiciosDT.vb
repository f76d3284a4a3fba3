' Defines the message shapes a WCF client uses to call a SOAP service's utility operations: one
' class for each request, plus getFechaResponse as the only reply. Each class is a wrapped message
' contract. It is sent as a single wrapper element named after the operation, in the service
' namespace, with its public fields as child elements in ascending Order. A caller fills a request
' either through the parameterized constructor or through the empty constructor and field
' assignments, then hands it to the proxy. Every request has usuario at Order 0 and password at
' Order 1, and the operation-specific members follow. The XmlElement settings take effect when the
' operation is serialized with XmlSerializer.
Imports System
Imports System.ServiceModel
Imports System.ServiceModel.Description

Namespace com.sf.ws.Utilerias
    
    ''' <summary>
    ''' DebuggerStepThrough makes the debugger step over these constructors, and EditorBrowsable
    ''' Advanced hides the type from default IntelliSense lists. WrapperName must match the
    ''' operation's element name exactly, because the server dispatches on that wrapper.
    ''' IsWrapped:=true puts the fields inside that element instead of directly in the SOAP body.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="getTimbres", WrapperNamespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=true)>  _
    Public Class getTimbresRequest
        
        ''' <summary>
        ''' Order fixes this element's position inside the wrapper. Renumbering or changing the
        ''' namespace produces an element the server will not match to this parameter.
        ''' IsNullable:=true means a Nothing value is sent as an xsi:nil element instead of being
        ''' left out.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public usuario As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public password As String
        
        ''' <summary>
        ''' Sent as plain text, exactly as assigned; the class does not check its format.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public rfcEmisor As String
        
        ''' <summary>
        ''' The empty constructor lets the object be created with every field at its default
        ''' (Nothing for strings) and filled in one field at a time.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Copies each argument into the field of the same name, without validation. A Nothing
        ''' argument is sent later as a nil element.
        ''' </summary>
        Public Sub New(ByVal usuario As String, ByVal password As String, ByVal rfcEmisor As String)
            MyBase.New
            Me.usuario = usuario
            Me.password = password
            Me.rfcEmisor = rfcEmisor
        End Sub
    End Class
    
    ''' <summary>
    ''' Wrapped in a buscar element; its third member is a structured object rather than a scalar.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="buscar", WrapperNamespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=true)>  _
    Public Class buscarRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public usuario As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public password As String
        
        ''' <summary>
        ''' ParametrosBuscar is serialized as a nested element whose children come from that type's
        ''' own members. Nothing here builds or checks them.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public parametros As ParametrosBuscar
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The parametros reference is stored as given, so changes the caller makes to that object
        ''' before sending are what go on the wire.
        ''' </summary>
        Public Sub New(ByVal usuario As String, ByVal password As String, ByVal parametros As ParametrosBuscar)
            MyBase.New
            Me.usuario = usuario
            Me.password = password
            Me.parametros = parametros
        End Sub
    End Class
    
    ''' <summary>
    ''' Same shape as getTimbresRequest, with a numeric count added as the fourth member.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="agregarContrato", WrapperNamespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=true)>  _
    Public Class agregarContratoRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public usuario As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public password As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public rfcEmisor As String
        
        ''' <summary>
        ''' Long is a value type with no IsNullable setting, so this element is always written. If
        ''' the empty constructor is used and the field is never set, 0 is sent.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=3)>  _
        Public timbres As Long
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal usuario As String, ByVal password As String, ByVal rfcEmisor As String, ByVal timbres As Long)
            MyBase.New
            Me.usuario = usuario
            Me.password = password
            Me.rfcEmisor = rfcEmisor
            Me.timbres = timbres
        End Sub
    End Class
    
    ''' <summary>
    ''' Adds a fifth member, tipoContrato, to the agregarContrato shape. The count here is named
    ''' folios instead of timbres, so the two wrappers are not interchangeable.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="agregarContratoTipo", WrapperNamespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=true)>  _
    Public Class agregarContratoTipoRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public usuario As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public password As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public rfcEmisor As String
        
        ''' <summary>
        ''' Always written. It defaults to 0 when not assigned.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=3)>  _
        Public folios As Long
        
        ''' <summary>
        ''' Integer value type, always present in the message. Its allowed values are defined by the
        ''' service, not by this class.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=4)>  _
        Public tipoContrato As Integer
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal usuario As String, ByVal password As String, ByVal rfcEmisor As String, ByVal folios As Long, ByVal tipoContrato As Integer)
            MyBase.New
            Me.usuario = usuario
            Me.password = password
            Me.rfcEmisor = rfcEmisor
            Me.folios = folios
            Me.tipoContrato = tipoContrato
        End Sub
    End Class
    
    ''' <summary>
    ''' Identifies a document by uuid and sends an optional list of custom fields with a Boolean
    ''' switch.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="generarPDF", WrapperNamespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=true)>  _
    Public Class generarPDFRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public usuario As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public password As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public uuid As String
        
        ''' <summary>
        ''' An array marked with XmlElement is written as repeated sibling elements, each named
        ''' camposPersonalizados, with no enclosing array element. For example, two items give two
        ''' camposPersonalizados elements at this position, and an empty array gives none.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=3),  _
         System.Xml.Serialization.XmlElementAttribute("camposPersonalizados", IsNullable:=true)>  _
        Public camposPersonalizados() As CampoPersonalizado
        
        ''' <summary>
        ''' Boolean value type, so it is always sent. It is False unless set.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=4)>  _
        Public usarDisenoPersonalizado As Boolean
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' The array is stored by reference, not copied. Editing its items after construction
        ''' changes what is sent.
        ''' </summary>
        Public Sub New(ByVal usuario As String, ByVal password As String, ByVal uuid As String, ByVal camposPersonalizados() As CampoPersonalizado, ByVal usarDisenoPersonalizado As Boolean)
            MyBase.New
            Me.usuario = usuario
            Me.password = password
            Me.uuid = uuid
            Me.camposPersonalizados = camposPersonalizados
            Me.usarDisenoPersonalizado = usarDisenoPersonalizado
        End Sub
    End Class
    
    ''' <summary>
    ''' Same as generarPDFRequest except the last member, which is a numeric idDiseno instead of a
    ''' Boolean.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="obtenerPDF", WrapperNamespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=true)>  _
    Public Class obtenerPDFRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public usuario As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public password As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public uuid As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=3),  _
         System.Xml.Serialization.XmlElementAttribute("camposPersonalizados", IsNullable:=true)>  _
        Public camposPersonalizados() As CampoPersonalizado
        
        ''' <summary>
        ''' Always written as a number. It is 0 when the empty constructor is used and the field is
        ''' left unset.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=4)>  _
        Public idDiseno As Long
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal usuario As String, ByVal password As String, ByVal uuid As String, ByVal camposPersonalizados() As CampoPersonalizado, ByVal idDiseno As Long)
            MyBase.New
            Me.usuario = usuario
            Me.password = password
            Me.uuid = uuid
            Me.camposPersonalizados = camposPersonalizados
            Me.idDiseno = idDiseno
        End Sub
    End Class
    
    ''' <summary>
    ''' Carries a single text payload after the credentials.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="getEstatusCFDIBase64", WrapperNamespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=true)>  _
    Public Class getEstatusCFDIBase64Request
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public usuario As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public password As String
        
        ''' <summary>
        ''' The caller must supply text that is already Base64-encoded. This class passes the string
        ''' through without encoding or checking it.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public cfdiBase64 As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal usuario As String, ByVal password As String, ByVal cfdiBase64 As String)
            MyBase.New
            Me.usuario = usuario
            Me.password = password
            Me.cfdiBase64 = cfdiBase64
        End Sub
    End Class
    
    ''' <summary>
    ''' Carries the emisor details together with a file supplied as raw bytes.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="agregarEmisor", WrapperNamespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=true)>  _
    Public Class agregarEmisorRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public usuario As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public password As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public rfc As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=3),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public razonSocial As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=4),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public nombreComercial As String
        
        ''' <summary>
        ''' DataType base64Binary makes the serializer turn these bytes into Base64 text on the
        ''' wire. Callers therefore pass raw file bytes, unlike agregarEmisorBase64Request, which
        ''' takes text that is already encoded.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=5),  _
         System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", IsNullable:=true)>  _
        Public manifiesto() As Byte
        
        ''' <summary>
        ''' Sent as a separate string beside the file content. The class does not tie it to the
        ''' bytes or check it against them.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=6),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public extensionManifiesto As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' All seven values are stored as given, in the same order as their Order numbers.
        ''' </summary>
        Public Sub New(ByVal usuario As String, ByVal password As String, ByVal rfc As String, ByVal razonSocial As String, ByVal nombreComercial As String, ByVal manifiesto() As Byte, ByVal extensionManifiesto As String)
            MyBase.New
            Me.usuario = usuario
            Me.password = password
            Me.rfc = rfc
            Me.razonSocial = razonSocial
            Me.nombreComercial = nombreComercial
            Me.manifiesto = manifiesto
            Me.extensionManifiesto = extensionManifiesto
        End Sub
    End Class
    
    ''' <summary>
    ''' The one reply contract here. WCF fills it from the getFechaResponse wrapper element when the
    ''' reply is read.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="getFechaResponse", WrapperNamespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=true)>  _
    Public Class getFechaResponse
        
        ''' <summary>
        ''' Brackets let the reserved word return be used as the field name, so the element is still
        ''' named return. Date? together with IsNullable means a nil element arrives as Nothing.
        ''' Callers must check HasValue before reading Value, or an InvalidOperationException is
        ''' thrown.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public [return] As Date?
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Lets a response be built directly with a value, or with Nothing to represent an empty
        ''' date.
        ''' </summary>
        Public Sub New(ByVal [return] As Date?)
            MyBase.New
            Me.[return] = [return]
        End Sub
    End Class
    
    ''' <summary>
    ''' Same members as agregarEmisorRequest, except the file content is a string the caller has
    ''' already Base64-encoded. The serializer writes it unchanged.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="agregarEmisorBase64", WrapperNamespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=true)>  _
    Public Class agregarEmisorBase64Request
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public usuario As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public password As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public rfc As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=3),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public razonSocial As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=4),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public nombreComercial As String
        
        ''' <summary>
        ''' A plain string, so no byte-to-Base64 conversion happens here. Passing raw file text
        ''' instead of encoded text would send the wrong content.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=5),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public manifiestoBase64 As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=6),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public extensionManifiesto As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal usuario As String, ByVal password As String, ByVal rfc As String, ByVal razonSocial As String, ByVal nombreComercial As String, ByVal manifiestoBase64 As String, ByVal extensionManifiesto As String)
            MyBase.New
            Me.usuario = usuario
            Me.password = password
            Me.rfc = rfc
            Me.razonSocial = razonSocial
            Me.nombreComercial = nombreComercial
            Me.manifiestoBase64 = manifiestoBase64
            Me.extensionManifiesto = extensionManifiesto
        End Sub
    End Class
    
    ''' <summary>
    ''' Sends all emisor data as one nested object instead of separate fields.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="generarManifiesto", WrapperNamespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=true)>  _
    Public Class generarManifiestoRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public usuario As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public password As String
        
        ''' <summary>
        ''' Serialized as a nested element built from the Emisor type's members. The reference is
        ''' sent as stored.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public emisor As Emisor
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal usuario As String, ByVal password As String, ByVal emisor As Emisor)
            MyBase.New
            Me.usuario = usuario
            Me.password = password
            Me.emisor = emisor
        End Sub
    End Class
    
    ''' <summary>
    ''' Takes only the credentials and an Integer, with no RFC member.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="getFoliosImplementacion", WrapperNamespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=true)>  _
    Public Class getFoliosImplementacionRequest
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public usuario As String
        
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public password As String
        
        ''' <summary>
        ''' Integer value type, always written. It is 0 when left unassigned.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute(Namespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=2)>  _
        Public tipoContrato As Integer
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' Copies the three arguments. tipoContrato cannot be Nothing, so the server always
        ''' receives a number.
        ''' </summary>
        Public Sub New(ByVal usuario As String, ByVal password As String, ByVal tipoContrato As Integer)
            MyBase.New
            Me.usuario = usuario
            Me.password = password
            Me.tipoContrato = tipoContrato
        End Sub
    End Class
    
End Namespace
