Option Strict On
Option Explicit On


Namespace com.sf.ws.Timbrado
    
    ''' <summary>
    ''' Service contract of the stamping port: timbrar sends the signed CFDI and answers with one
    ''' CFDICertificacion. SOAP action "urn:timbrar"; body read and written with XmlSerializer in
    ''' the timbrado namespace.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute([Namespace]:="http://timbrado.ws.cfdi.solucionfactible.com", ConfigurationName:="com.sf.ws.Timbrado.TimbradoPortType")>  _
    Public Interface TimbradoPortType
        
        ''' <summary>
        ''' The Action string is sent as the SOAP action header and ReplyAction is the one expected
        ''' back. XmlSerializerFormat makes WCF read and write the body with XmlSerializer instead
        ''' of DataContractSerializer, and SupportFaults:=true applies the same serializer to fault
        ''' details.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:timbrar", ReplyAction:="urn:timbrarResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function timbrar(ByVal request As CalraRen.com.sf.ws.Timbrado.timbrarRequest) As CalraRen.com.sf.ws.Timbrado.timbrarResponse
    End Interface
    
    ''' <summary>
    ''' Request for timbrar: credentials, the CFDI bytes (sent as base64 text) and whether those
    ''' bytes are a zip.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="timbrar", WrapperNamespace:="http://timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=true)>  _
    Public Class timbrarRequest
        
        ''' <summary>
        ''' Order 0 to 3 fixes the element sequence inside the timbrar wrapper, so renumbering
        ''' changes the XML sent. IsNullable:=true writes a Nothing usuario as an xsi:nil element
        ''' instead of leaving it out.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://timbrado.ws.cfdi.solucionfactible.com", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public usuario As String
        
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://timbrado.ws.cfdi.solucionfactible.com", Order:=1),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public password As String
        
        ''' <summary>
        ''' DataType base64Binary makes XmlSerializer write the byte array as base64 text, so the
        ''' caller passes raw bytes and not an already encoded string.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://timbrado.ws.cfdi.solucionfactible.com", Order:=2),  _
         System.Xml.Serialization.XmlElementAttribute(DataType:="base64Binary", IsNullable:=true)>  _
        Public cfdi() As Byte
        
        ''' <summary>
        ''' zip is a value type without IsNullable, so it is written on every call and is False when
        ''' it was never set.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://timbrado.ws.cfdi.solucionfactible.com", Order:=3)>  _
        Public zip As Boolean
        
        ''' <summary>
        ''' Leaves usuario, password and cfdi at Nothing and zip at False. The four-value timbrar
        ''' overload starts from this constructor and sets each field afterwards.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal usuario As String, ByVal password As String, ByVal cfdi() As Byte, ByVal zip As Boolean)
            MyBase.New
            Me.usuario = usuario
            Me.password = password
            Me.cfdi = cfdi
            Me.zip = zip
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply of timbrar: its one body member is the element named return.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="timbrarResponse", WrapperNamespace:="http://timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=true)>  _
    Public Class timbrarResponse
        
        ''' <summary>
        ''' return is bracketed because it is a VB keyword, but the XML element is still named
        ''' return. A nil or absent element leaves it Nothing.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://timbrado.ws.cfdi.solucionfactible.com", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public [return] As CalraRen.com.sf.ws.Timbrado.CFDICertificacion
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal [return] As CalraRen.com.sf.ws.Timbrado.CFDICertificacion)
            MyBase.New
            Me.[return] = [return]
        End Sub
    End Class
    
    ''' <summary>
    ''' WCF client for TimbradoPortType. endpointConfigurationName names a client endpoint of the
    ''' program's configuration (TimbradoEndpoint_TESTING or TimbradoEndpoint_PRODUCCION).
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class TimbradoPortTypeClient
        Inherits System.ServiceModel.ClientBase(Of CalraRen.com.sf.ws.Timbrado.TimbradoPortType)
        Implements CalraRen.com.sf.ws.Timbrado.TimbradoPortType
        
        ''' <summary>
        ''' ClientBase takes the binding and address from the client endpoint of this name in the
        ''' configuration. No address is set in code, so the name alone picks the test or production
        ''' service.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub
        
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function timbrar(ByVal request As CalraRen.com.sf.ws.Timbrado.timbrarRequest) As CalraRen.com.sf.ws.Timbrado.timbrarResponse Implements CalraRen.com.sf.ws.Timbrado.TimbradoPortType.timbrar
            ' Channel is the proxy that ClientBase creates from the endpoint. The call blocks
            ' until the reply arrives or the binding's timeout ends it.
            Return MyBase.Channel.timbrar(request)
        End Function
        
        ''' <summary>
        ''' The convenience overload packs the four values into a timbrarRequest, sends it through
        ''' the interface method, and unwraps the reply so the caller gets the CFDICertificacion
        ''' directly.
        ''' </summary>
        Public Function timbrar(ByVal usuario As String, ByVal password As String, ByVal cfdi() As Byte, ByVal zip As Boolean) As CalraRen.com.sf.ws.Timbrado.CFDICertificacion
            Dim inValue As CalraRen.com.sf.ws.Timbrado.timbrarRequest = New CalraRen.com.sf.ws.Timbrado.timbrarRequest()
            inValue.usuario = usuario
            inValue.password = password
            inValue.cfdi = cfdi
            inValue.zip = zip
            ' The cast sends the call to the explicit interface implementation and not back into
            ' this overload. If the reply's return element is nil, the result is Nothing.
            Return CType(Me,CalraRen.com.sf.ws.Timbrado.TimbradoPortType).timbrar(inValue).[return]
        End Function
    End Class
End Namespace
