' Request message contracts for a SOAP utility service, with one class per operation and each
' class holding that operation's inputs as public fields. WCF turns an instance into the body of
' the outgoing message: the MessageContract wrapper produces an element named after the operation
' in the service namespace, and the members appear inside it in their Order sequence. Every class
' starts with the same usuario and password pair at Order 0 and 1, followed by the operation's own
' arguments. No class has behavior beyond its constructors, so the attributes alone decide the
' wire format.
Namespace com.sf.ws.Utilerias

    ''' <summary>
    ''' Request for the registraFirmaManifiesto operation, carrying credentials, an RFC and two
    ''' binary payloads. The attribute block is the same on every class here. DebuggerStepThrough
    ''' makes the debugger skip these members, and EditorBrowsable Advanced hides the type from
    ''' default IntelliSense listings. IsWrapped True puts the body members inside a wrapper
    ''' element, and its name and namespace must match what the service expects, so editing
    ''' WrapperName or WrapperNamespace changes which operation the message is read as.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),
     System.ServiceModel.MessageContractAttribute(WrapperName:="registraFirmaManifiesto", WrapperNamespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=True)>
    Public Class registraFirmaManifiestoRequest

        ''' <summary>
        ''' Order values fix the element sequence inside the wrapper, and the service reads the
        ''' elements in that sequence. Renumbering or inserting members changes the XML and can make
        ''' the request unreadable to the service. IsNullable True means a Nothing value is written
        ''' as an explicitly nil element instead of being left out.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=0),
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)>
        Public usuario As String

        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=1),
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)>
        Public password As String

        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=2),
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)>
        Public rfc As String

        ''' <summary>
        ''' Byte arrays marked base64Binary travel as base64 text inside the element. The bytes are
        ''' sent exactly as given, and nothing here checks what they contain.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=3),
         System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", IsNullable:=True)>
        Public certificadoFIEL() As Byte

        ''' <summary>
        ''' Second binary payload, encoded the same way as certificadoFIEL; if left as Nothing it
        ''' goes out as a nil element rather than being omitted.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=4),
         System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", IsNullable:=True)>
        Public firma() As Byte

        ''' <summary>
        ''' The parameterless constructor leaves every field Nothing. The serialization machinery
        ''' relies on it, and callers can use it and then fill the fields one by one.
        ''' </summary>
        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Copies each argument into the same-named field with no validation. The arrays are stored
        ''' by reference, so changing the caller's array before the message is sent changes what is
        ''' sent.
        ''' </summary>
        Public Sub New(ByVal usuario As String, ByVal password As String, ByVal rfc As String, ByVal certificadoFIEL() As Byte, ByVal firma() As Byte)
            MyBase.New()
            Me.usuario = usuario
            Me.password = password
            Me.rfc = rfc
            Me.certificadoFIEL = certificadoFIEL
            Me.firma = firma
        End Sub
    End Class

    ''' <summary>
    ''' Request for getFechaCorte, which needs only the credential pair at Order 0 and 1; its
    ''' constructors follow the same pattern as the other request classes.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),
     System.ServiceModel.MessageContractAttribute(WrapperName:="getFechaCorte", WrapperNamespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=True)>
    Public Class getFechaCorteRequest

        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=0),
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)>
        Public usuario As String

        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=1),
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)>
        Public password As String

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal usuario As String, ByVal password As String)
            MyBase.New()
            Me.usuario = usuario
            Me.password = password
        End Sub
    End Class

    ''' <summary>
    ''' Request for consultaAcuseRecepcion: credentials plus a uuid string at Order 2, passed
    ''' through as plain text with no format check on the client side.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),
     System.ServiceModel.MessageContractAttribute(WrapperName:="consultaAcuseRecepcion", WrapperNamespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=True)>
    Public Class consultaAcuseRecepcionRequest

        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=0),
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)>
        Public usuario As String

        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=1),
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)>
        Public password As String

        ''' <summary>
        ''' A Nothing uuid is still sent, as a nil element, so an omitted identifier reaches the
        ''' service instead of failing locally.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=2),
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)>
        Public uuid As String

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal usuario As String, ByVal password As String, ByVal uuid As String)
            MyBase.New()
            Me.usuario = usuario
            Me.password = password
            Me.uuid = uuid
        End Sub
    End Class

    ''' <summary>
    ''' Request for eliminaContratosEmisor, whose third member is a ParametrosEliminarContrato
    ''' object sent as a nested element rather than as a simple value.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),
     System.ServiceModel.MessageContractAttribute(WrapperName:="eliminaContratosEmisor", WrapperNamespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=True)>
    Public Class eliminaContratosEmisorRequest

        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=0),
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)>
        Public usuario As String

        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=1),
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)>
        Public password As String

        ''' <summary>
        ''' With IsNullable, a Nothing parametros yields a nil parametros element. When it is set,
        ''' the object is serialized as the content of that element, under the same namespace as the
        ''' credentials.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=2),
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)>
        Public parametros As ParametrosEliminarContrato

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal usuario As String, ByVal password As String, ByVal parametros As ParametrosEliminarContrato)
            MyBase.New()
            Me.usuario = usuario
            Me.password = password
            Me.parametros = parametros
        End Sub
    End Class

    ''' <summary>
    ''' Request for getTimbresImplementacion, carrying only the credential pair, so the wrapper
    ''' element holds just usuario followed by password.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),
     System.ServiceModel.MessageContractAttribute(WrapperName:="getTimbresImplementacion", WrapperNamespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=True)>
    Public Class getTimbresImplementacionRequest

        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=0),
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)>
        Public usuario As String

        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=1),
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)>
        Public password As String

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal usuario As String, ByVal password As String)
            MyBase.New()
            Me.usuario = usuario
            Me.password = password
        End Sub
    End Class

    ''' <summary>
    ''' Request for getEstatusCFDI: credentials plus the cfdi document as bytes.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),
     System.ServiceModel.MessageContractAttribute(WrapperName:="getEstatusCFDI", WrapperNamespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=True)>
    Public Class getEstatusCFDIRequest

        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=0),
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)>
        Public usuario As String

        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=1),
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)>
        Public password As String

        ''' <summary>
        ''' Because cfdi is a byte array marked base64Binary, the document is base64-encoded rather
        ''' than embedded as XML markup. This keeps its contents from being parsed or needing
        ''' escapes inside the SOAP body.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=2),
         System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", IsNullable:=True)>
        Public cfdi() As Byte

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal usuario As String, ByVal password As String, ByVal cfdi() As Byte)
            MyBase.New()
            Me.usuario = usuario
            Me.password = password
            Me.cfdi = cfdi
        End Sub
    End Class

    ''' <summary>
    ''' Request for enviar, the largest contract here, with nine members that mix strings, two
    ''' booleans and an array of CampoPersonalizado.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),
     System.ServiceModel.MessageContractAttribute(WrapperName:="enviar", WrapperNamespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=True)>
    Public Class enviarRequest

        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=0),
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)>
        Public usuario As String

        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=1),
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)>
        Public password As String

        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=2),
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)>
        Public uuid As String

        ''' <summary>
        ''' Boolean members carry no IsNullable setting because a value type can never be Nothing.
        ''' If a caller uses the parameterless constructor and never sets enviarPDF, False is sent.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=3)>
        Public enviarPDF As Boolean

        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=4),
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)>
        Public asunto As String

        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=5),
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)>
        Public cuerpo As String

        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=6),
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)>
        Public email As String

        ''' <summary>
        ''' XmlElement on an array makes each CampoPersonalizado appear as its own
        ''' camposPersonalizados element directly inside the wrapper, with no enclosing list
        ''' element. For example, two items yield two sibling camposPersonalizados elements between
        ''' email and usarDisenoPersonalizado.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=7),
         System.Xml.Serialization.XmlElementAttribute("camposPersonalizados", IsNullable:=True)>
        Public camposPersonalizados() As CampoPersonalizado

        ''' <summary>
        ''' Last member at Order 8, so it is written after all custom field elements. Like
        ''' enviarPDF, it defaults to False when left unset.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=8)>
        Public usarDisenoPersonalizado As Boolean

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' The argument order matches Order 0 to 8, so a positional call can be checked against the
        ''' wire layout. The camposPersonalizados array is kept by reference, not copied.
        ''' </summary>
        Public Sub New(ByVal usuario As String, ByVal password As String, ByVal uuid As String, ByVal enviarPDF As Boolean, ByVal asunto As String, ByVal cuerpo As String, ByVal email As String, ByVal camposPersonalizados() As CampoPersonalizado, ByVal usarDisenoPersonalizado As Boolean)
            MyBase.New()
            Me.usuario = usuario
            Me.password = password
            Me.uuid = uuid
            Me.enviarPDF = enviarPDF
            Me.asunto = asunto
            Me.cuerpo = cuerpo
            Me.email = email
            Me.camposPersonalizados = camposPersonalizados
            Me.usarDisenoPersonalizado = usarDisenoPersonalizado
        End Sub
    End Class

    ''' <summary>
    ''' Request for agregarUsuario, carrying two sets of user credentials, an emitter RFC and an
    ''' admin flag.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),
     System.ServiceModel.MessageContractAttribute(WrapperName:="agregarUsuario", WrapperNamespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=True)>
    Public Class agregarUsuarioRequest

        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=0),
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)>
        Public usuario As String

        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=1),
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)>
        Public password As String

        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=2),
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)>
        Public rfcEmisor As String

        ''' <summary>
        ''' emailUsuario and passwordUsuario are separate fields from the caller's usuario and
        ''' password. Swapping them in a positional constructor call still compiles and sends the
        ''' wrong values without any local error.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=3),
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)>
        Public emailUsuario As String

        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=4),
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)>
        Public passwordUsuario As String

        ''' <summary>
        ''' admin is a plain Boolean at Order 5, written after the string fields, and it is sent as
        ''' False unless set.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=5)>
        Public admin As Boolean

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' The parameters follow the Order sequence, with four strings before the Boolean, and each
        ''' one is assigned without any check.
        ''' </summary>
        Public Sub New(ByVal usuario As String, ByVal password As String, ByVal rfcEmisor As String, ByVal emailUsuario As String, ByVal passwordUsuario As String, ByVal admin As Boolean)
            MyBase.New()
            Me.usuario = usuario
            Me.password = password
            Me.rfcEmisor = rfcEmisor
            Me.emailUsuario = emailUsuario
            Me.passwordUsuario = passwordUsuario
            Me.admin = admin
        End Sub
    End Class

    ''' <summary>
    ''' Request for getFoliosEmisor: credentials, an emitter RFC and an integer contract type.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),
     System.ServiceModel.MessageContractAttribute(WrapperName:="getFoliosEmisor", WrapperNamespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=True)>
    Public Class getFoliosEmisorRequest

        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=0),
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)>
        Public usuario As String

        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=1),
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)>
        Public password As String

        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=2),
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)>
        Public rfcEmisor As String

        ''' <summary>
        ''' tipoContrato is a value type with no nil form, so an unset field is sent as 0. Any other
        ''' meaning for the number is decided by the service, not here.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=3)>
        Public tipoContrato As Integer

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal usuario As String, ByVal password As String, ByVal rfcEmisor As String, ByVal tipoContrato As Integer)
            MyBase.New()
            Me.usuario = usuario
            Me.password = password
            Me.rfcEmisor = rfcEmisor
            Me.tipoContrato = tipoContrato
        End Sub
    End Class

    ''' <summary>
    ''' Request for agregarEmisorFirmaFiel: credentials plus an Emisor object that becomes a nested
    ''' emisor element at Order 2.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),
     System.ServiceModel.MessageContractAttribute(WrapperName:="agregarEmisorFirmaFiel", WrapperNamespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=True)>
    Public Class agregarEmisorFirmaFielRequest

        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=0),
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)>
        Public usuario As String

        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=1),
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)>
        Public password As String

        ''' <summary>
        ''' A Nothing emisor is sent as a nil element because of IsNullable. When it is set, the
        ''' Emisor object is serialized as the content of that element.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=2),
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=True)>
        Public emisor As Emisor

        Public Sub New()
            MyBase.New()
        End Sub

        ''' <summary>
        ''' Stores the Emisor instance by reference, so edits made to that object after construction
        ''' but before the call are reflected in the outgoing message.
        ''' </summary>
        Public Sub New(ByVal usuario As String, ByVal password As String, ByVal emisor As Emisor)
            MyBase.New()
            Me.usuario = usuario
            Me.password = password
            Me.emisor = emisor
        End Sub
    End Class

End Namespace
