' Wraps a remote service contract, UtileriasPortType, in a WCF client so the rest of the program
' can call each of its operations with either a ready-made request object or plain arguments.
' Every operation appears in four forms. Two message-level methods, one synchronous and one
' Task-based, hand the request object straight to ClientBase's Channel. Two public convenience
' methods fill a new request object from their arguments and send it back through the interface.
' The synchronous convenience methods return only the response's return member, while the
' Task-based ones return the whole response for the caller to unwrap. The only state is what
' ClientBase holds: endpoint, binding, credentials and the channel it opens on the first call, so
' all configuration has to be finished before any operation is invoked.
Namespace com.sf.ws.Utilerias

    ''' <summary>
    ''' DebuggerStepThrough makes the debugger step over these thin forwarding members when a caller
    ''' steps into a call, so stepping lands back in calling code rather than in this class.
    ''' Inheriting ClientBase gives the class its channel management, while implementing
    ''' UtileriasPortType lets it be passed anywhere the contract is expected.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0")>  _
    Public Class UtileriasPortTypeClient
        Inherits System.ServiceModel.ClientBase(Of CalraRen.com.sf.ws.Utilerias.UtileriasPortType)
        Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType

        ''' <summary>
        ''' Takes endpoint, binding and address entirely from the application's configuration file;
        ''' ClientBase needs exactly one client endpoint there for this contract, otherwise
        ''' construction throws rather than picking one.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Selects a client endpoint element by its name attribute, which is how to choose among
        ''' several configured endpoints for the same contract; an unknown name makes ClientBase
        ''' throw during construction.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String)
            MyBase.New(endpointConfigurationName)
        End Sub

        ''' <summary>
        ''' Uses the named configuration endpoint for binding and behaviours but replaces its
        ''' address with the given URI string, which must parse as an absolute URI or the base
        ''' constructor throws.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As String)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub

        ''' <summary>
        ''' Same as the string overload, but the address is already an EndpointAddress, so identity
        ''' or headers attached to it travel with the address instead of coming from configuration.
        ''' </summary>
        Public Sub New(ByVal endpointConfigurationName As String, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(endpointConfigurationName, remoteAddress)
        End Sub

        ''' <summary>
        ''' Needs no configuration file at all: binding and address come entirely from code, so
        ''' settings such as timeouts and message size limits must be set on the binding before it
        ''' is passed in.
        ''' </summary>
        Public Sub New(ByVal binding As System.ServiceModel.Channels.Binding, ByVal remoteAddress As System.ServiceModel.EndpointAddress)
            MyBase.New(binding, remoteAddress)
        End Sub

        ''' <summary>
        ''' Message-level form of getTimbres, hidden from IntelliSense by the EditorBrowsable
        ''' Advanced marking but still public, since VB members default to Public. It sends the
        ''' request object unchanged and returns the full response message. The convenience overload
        ''' below reaches this method through the interface cast.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function getTimbres(ByVal request As CalraRen.com.sf.ws.Utilerias.getTimbresRequest) As CalraRen.com.sf.ws.Utilerias.getTimbresResponse Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType.getTimbres
            ' Reading Channel opens the client on first use, and that fixes Endpoint and
            ' ClientCredentials; changing them afterwards throws. Communication errors, timeouts
            ' and SOAP faults raised by the call are not caught here and reach the caller, and
            ' once the client has faulted it must be aborted and a new one built.
            Return MyBase.Channel.getTimbres(request)
        End Function

        ''' <summary>
        ''' Convenience overload that builds a getTimbresRequest from the three arguments and
        ''' returns only the response's return member, a ResponseTimbres. No argument is checked
        ''' here; Nothing or empty strings reach the request unchanged.
        ''' </summary>
        Public Function getTimbres(ByVal usuario As String, ByVal password As String, ByVal rfcEmisor As String) As CalraRen.com.sf.ws.Utilerias.ResponseTimbres
            Dim inValue As CalraRen.com.sf.ws.Utilerias.getTimbresRequest = New CalraRen.com.sf.ws.Utilerias.getTimbresRequest()
            inValue.usuario = usuario
            inValue.password = password
            inValue.rfcEmisor = rfcEmisor
            ' The CType to the interface sends the call to the message-level implementation above.
            ' The brackets around return are needed because Return is a VB keyword; they simply
            ' name the response member. For example, getTimbres("u", "p", "X") fills usuario,
            ' password and rfcEmisor, sends them, and yields response.return.
            Return CType(Me,CalraRen.com.sf.ws.Utilerias.UtileriasPortType).getTimbres(inValue).[return]
        End Function

        ''' <summary>
        ''' Task-based counterpart of the message-level getTimbres. The channel starts the call and
        ''' returns a Task; errors from the exchange surface when that Task is awaited or its Result
        ''' is read.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function getTimbresAsync(ByVal request As CalraRen.com.sf.ws.Utilerias.getTimbresRequest) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.getTimbresResponse) Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType.getTimbresAsync
            Return MyBase.Channel.getTimbresAsync(request)
        End Function

        ''' <summary>
        ''' Task-based convenience overload. It fills the request exactly as the synchronous one
        ''' does, but it does not unwrap: callers must await the Task and then read the return
        ''' member of the getTimbresResponse themselves.
        ''' </summary>
        Public Function getTimbresAsync(ByVal usuario As String, ByVal password As String, ByVal rfcEmisor As String) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.getTimbresResponse)
            Dim inValue As CalraRen.com.sf.ws.Utilerias.getTimbresRequest = New CalraRen.com.sf.ws.Utilerias.getTimbresRequest()
            inValue.usuario = usuario
            inValue.password = password
            inValue.rfcEmisor = rfcEmisor
            ' Returns the channel's Task directly instead of awaiting it, so nothing here runs
            ' after the reply arrives and no return member is extracted.
            Return CType(Me,CalraRen.com.sf.ws.Utilerias.UtileriasPortType).getTimbresAsync(inValue)
        End Function

        ''' <summary>
        ''' Message-level buscar: forwards the buscarRequest unchanged and returns the complete
        ''' buscarResponse message.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function buscar(ByVal request As CalraRen.com.sf.ws.Utilerias.buscarRequest) As CalraRen.com.sf.ws.Utilerias.buscarResponse Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType.buscar
            Return MyBase.Channel.buscar(request)
        End Function

        ''' <summary>
        ''' Wraps credentials and a ParametrosBuscar object in a buscarRequest and returns the
        ''' ResponseBuscar from the response's return member. The parametros object is placed in the
        ''' request as given, with no checking of its contents.
        ''' </summary>
        Public Function buscar(ByVal usuario As String, ByVal password As String, ByVal parametros As CalraRen.com.sf.ws.Utilerias.ParametrosBuscar) As CalraRen.com.sf.ws.Utilerias.ResponseBuscar
            Dim inValue As CalraRen.com.sf.ws.Utilerias.buscarRequest = New CalraRen.com.sf.ws.Utilerias.buscarRequest()
            inValue.usuario = usuario
            inValue.password = password
            inValue.parametros = parametros
            Return CType(Me,CalraRen.com.sf.ws.Utilerias.UtileriasPortType).buscar(inValue).[return]
        End Function

        ''' <summary>
        ''' Task-based message-level buscar, passed straight to the channel; failures show up on the
        ''' returned Task.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function buscarAsync(ByVal request As CalraRen.com.sf.ws.Utilerias.buscarRequest) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.buscarResponse) Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType.buscarAsync
            Return MyBase.Channel.buscarAsync(request)
        End Function

        ''' <summary>
        ''' Builds the same buscarRequest as the synchronous overload and returns the pending
        ''' buscarResponse, whose return member the caller reads after awaiting.
        ''' </summary>
        Public Function buscarAsync(ByVal usuario As String, ByVal password As String, ByVal parametros As CalraRen.com.sf.ws.Utilerias.ParametrosBuscar) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.buscarResponse)
            Dim inValue As CalraRen.com.sf.ws.Utilerias.buscarRequest = New CalraRen.com.sf.ws.Utilerias.buscarRequest()
            inValue.usuario = usuario
            inValue.password = password
            inValue.parametros = parametros
            Return CType(Me,CalraRen.com.sf.ws.Utilerias.UtileriasPortType).buscarAsync(inValue)
        End Function

        ''' <summary>
        ''' Message-level agregarContrato, forwarding the request and returning the whole
        ''' agregarContratoResponse.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function agregarContrato(ByVal request As CalraRen.com.sf.ws.Utilerias.agregarContratoRequest) As CalraRen.com.sf.ws.Utilerias.agregarContratoResponse Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType.agregarContrato
            Return MyBase.Channel.agregarContrato(request)
        End Function

        ''' <summary>
        ''' Sends rfcEmisor and the Long timbres count with the credentials and returns the generic
        ''' Response from the return member. The count goes out as given; zero or negative values
        ''' are not rejected here.
        ''' </summary>
        Public Function agregarContrato(ByVal usuario As String, ByVal password As String, ByVal rfcEmisor As String, ByVal timbres As Long) As CalraRen.com.sf.ws.Utilerias.Response
            Dim inValue As CalraRen.com.sf.ws.Utilerias.agregarContratoRequest = New CalraRen.com.sf.ws.Utilerias.agregarContratoRequest()
            inValue.usuario = usuario
            inValue.password = password
            inValue.rfcEmisor = rfcEmisor
            inValue.timbres = timbres
            Return CType(Me,CalraRen.com.sf.ws.Utilerias.UtileriasPortType).agregarContrato(inValue).[return]
        End Function

        ''' <summary>
        ''' Task-based message-level agregarContrato: the channel's Task is handed back untouched.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function agregarContratoAsync(ByVal request As CalraRen.com.sf.ws.Utilerias.agregarContratoRequest) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.agregarContratoResponse) Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType.agregarContratoAsync
            Return MyBase.Channel.agregarContratoAsync(request)
        End Function

        ''' <summary>
        ''' Task-based convenience form of agregarContrato; the caller awaits the result and reads
        ''' its return member to get the Response.
        ''' </summary>
        Public Function agregarContratoAsync(ByVal usuario As String, ByVal password As String, ByVal rfcEmisor As String, ByVal timbres As Long) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.agregarContratoResponse)
            Dim inValue As CalraRen.com.sf.ws.Utilerias.agregarContratoRequest = New CalraRen.com.sf.ws.Utilerias.agregarContratoRequest()
            inValue.usuario = usuario
            inValue.password = password
            inValue.rfcEmisor = rfcEmisor
            inValue.timbres = timbres
            Return CType(Me,CalraRen.com.sf.ws.Utilerias.UtileriasPortType).agregarContratoAsync(inValue)
        End Function

        ''' <summary>
        ''' Message-level agregarContratoTipo: the request object goes straight to the channel and
        ''' the full response comes back.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function agregarContratoTipo(ByVal request As CalraRen.com.sf.ws.Utilerias.agregarContratoTipoRequest) As CalraRen.com.sf.ws.Utilerias.agregarContratoTipoResponse Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType.agregarContratoTipo
            Return MyBase.Channel.agregarContratoTipo(request)
        End Function

        ''' <summary>
        ''' Like agregarContrato but with a Long folios count and an Integer tipoContrato. Because
        ''' Integer widens silently to Long, swapping these two arguments still compiles, so named
        ''' arguments are the safer way to call this.
        ''' </summary>
        Public Function agregarContratoTipo(ByVal usuario As String, ByVal password As String, ByVal rfcEmisor As String, ByVal folios As Long, ByVal tipoContrato As Integer) As CalraRen.com.sf.ws.Utilerias.Response
            Dim inValue As CalraRen.com.sf.ws.Utilerias.agregarContratoTipoRequest = New CalraRen.com.sf.ws.Utilerias.agregarContratoTipoRequest()
            inValue.usuario = usuario
            inValue.password = password
            inValue.rfcEmisor = rfcEmisor
            inValue.folios = folios
            inValue.tipoContrato = tipoContrato
            ' Only the return member, a Response, is passed back; any other content of
            ' agregarContratoTipoResponse is dropped by this overload.
            Return CType(Me,CalraRen.com.sf.ws.Utilerias.UtileriasPortType).agregarContratoTipo(inValue).[return]
        End Function

        ''' <summary>
        ''' Task-based message-level agregarContratoTipo, forwarded to the channel without change.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function agregarContratoTipoAsync(ByVal request As CalraRen.com.sf.ws.Utilerias.agregarContratoTipoRequest) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.agregarContratoTipoResponse) Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType.agregarContratoTipoAsync
            Return MyBase.Channel.agregarContratoTipoAsync(request)
        End Function

        ''' <summary>
        ''' Task-based convenience agregarContratoTipo; it fills folios and tipoContrato the same
        ''' way and leaves unwrapping of the response to the caller.
        ''' </summary>
        Public Function agregarContratoTipoAsync(ByVal usuario As String, ByVal password As String, ByVal rfcEmisor As String, ByVal folios As Long, ByVal tipoContrato As Integer) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.agregarContratoTipoResponse)
            Dim inValue As CalraRen.com.sf.ws.Utilerias.agregarContratoTipoRequest = New CalraRen.com.sf.ws.Utilerias.agregarContratoTipoRequest()
            inValue.usuario = usuario
            inValue.password = password
            inValue.rfcEmisor = rfcEmisor
            inValue.folios = folios
            inValue.tipoContrato = tipoContrato
            Return CType(Me,CalraRen.com.sf.ws.Utilerias.UtileriasPortType).agregarContratoTipoAsync(inValue)
        End Function

        ''' <summary>
        ''' Message-level generarPDF: forwards the generarPDFRequest and returns the full response
        ''' message.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function generarPDF(ByVal request As CalraRen.com.sf.ws.Utilerias.generarPDFRequest) As CalraRen.com.sf.ws.Utilerias.generarPDFResponse Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType.generarPDF
            Return MyBase.Channel.generarPDF(request)
        End Function

        ''' <summary>
        ''' Sends a uuid, an optional array of CampoPersonalizado and the usarDisenoPersonalizado
        ''' flag, and returns the ResponsePDF from the return member. The array is placed in the
        ''' request as given; an empty array and Nothing are both passed through without any check.
        ''' </summary>
        Public Function generarPDF(ByVal usuario As String, ByVal password As String, ByVal uuid As String, ByVal camposPersonalizados() As CalraRen.com.sf.ws.Utilerias.CampoPersonalizado, ByVal usarDisenoPersonalizado As Boolean) As CalraRen.com.sf.ws.Utilerias.ResponsePDF
            Dim inValue As CalraRen.com.sf.ws.Utilerias.generarPDFRequest = New CalraRen.com.sf.ws.Utilerias.generarPDFRequest()
            inValue.usuario = usuario
            inValue.password = password
            inValue.uuid = uuid
            inValue.camposPersonalizados = camposPersonalizados
            inValue.usarDisenoPersonalizado = usarDisenoPersonalizado
            Return CType(Me,CalraRen.com.sf.ws.Utilerias.UtileriasPortType).generarPDF(inValue).[return]
        End Function

        ''' <summary>
        ''' Task-based message-level generarPDF, handed straight to the channel.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function generarPDFAsync(ByVal request As CalraRen.com.sf.ws.Utilerias.generarPDFRequest) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.generarPDFResponse) Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType.generarPDFAsync
            Return MyBase.Channel.generarPDFAsync(request)
        End Function

        ''' <summary>
        ''' Task-based convenience generarPDF: same five fields as the synchronous form, returning
        ''' the pending generarPDFResponse.
        ''' </summary>
        Public Function generarPDFAsync(ByVal usuario As String, ByVal password As String, ByVal uuid As String, ByVal camposPersonalizados() As CalraRen.com.sf.ws.Utilerias.CampoPersonalizado, ByVal usarDisenoPersonalizado As Boolean) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.generarPDFResponse)
            Dim inValue As CalraRen.com.sf.ws.Utilerias.generarPDFRequest = New CalraRen.com.sf.ws.Utilerias.generarPDFRequest()
            inValue.usuario = usuario
            inValue.password = password
            inValue.uuid = uuid
            inValue.camposPersonalizados = camposPersonalizados
            inValue.usarDisenoPersonalizado = usarDisenoPersonalizado
            Return CType(Me,CalraRen.com.sf.ws.Utilerias.UtileriasPortType).generarPDFAsync(inValue)
        End Function

        ''' <summary>
        ''' Message-level obtenerPDF, forwarding the request object and returning the whole
        ''' obtenerPDFResponse.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function obtenerPDF(ByVal request As CalraRen.com.sf.ws.Utilerias.obtenerPDFRequest) As CalraRen.com.sf.ws.Utilerias.obtenerPDFResponse Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType.obtenerPDF
            Return MyBase.Channel.obtenerPDF(request)
        End Function

        ''' <summary>
        ''' Shares generarPDF's first four parameters but takes a Long idDiseno instead of the
        ''' Boolean flag, and also returns a ResponsePDF. With these two methods so alike, changing
        ''' one does not change the other.
        ''' </summary>
        Public Function obtenerPDF(ByVal usuario As String, ByVal password As String, ByVal uuid As String, ByVal camposPersonalizados() As CalraRen.com.sf.ws.Utilerias.CampoPersonalizado, ByVal idDiseno As Long) As CalraRen.com.sf.ws.Utilerias.ResponsePDF
            Dim inValue As CalraRen.com.sf.ws.Utilerias.obtenerPDFRequest = New CalraRen.com.sf.ws.Utilerias.obtenerPDFRequest()
            inValue.usuario = usuario
            inValue.password = password
            inValue.uuid = uuid
            inValue.camposPersonalizados = camposPersonalizados
            inValue.idDiseno = idDiseno
            Return CType(Me,CalraRen.com.sf.ws.Utilerias.UtileriasPortType).obtenerPDF(inValue).[return]
        End Function

        ''' <summary>
        ''' Task-based message-level obtenerPDF, passed through to the channel.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function obtenerPDFAsync(ByVal request As CalraRen.com.sf.ws.Utilerias.obtenerPDFRequest) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.obtenerPDFResponse) Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType.obtenerPDFAsync
            Return MyBase.Channel.obtenerPDFAsync(request)
        End Function

        ''' <summary>
        ''' Task-based convenience obtenerPDF; the caller awaits it and reads the return member for
        ''' the ResponsePDF.
        ''' </summary>
        Public Function obtenerPDFAsync(ByVal usuario As String, ByVal password As String, ByVal uuid As String, ByVal camposPersonalizados() As CalraRen.com.sf.ws.Utilerias.CampoPersonalizado, ByVal idDiseno As Long) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.obtenerPDFResponse)
            Dim inValue As CalraRen.com.sf.ws.Utilerias.obtenerPDFRequest = New CalraRen.com.sf.ws.Utilerias.obtenerPDFRequest()
            inValue.usuario = usuario
            inValue.password = password
            inValue.uuid = uuid
            inValue.camposPersonalizados = camposPersonalizados
            inValue.idDiseno = idDiseno
            Return CType(Me,CalraRen.com.sf.ws.Utilerias.UtileriasPortType).obtenerPDFAsync(inValue)
        End Function

        ''' <summary>
        ''' Message-level getEstatusCFDIBase64: forwards the request and returns the complete
        ''' response message.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function getEstatusCFDIBase64(ByVal request As CalraRen.com.sf.ws.Utilerias.getEstatusCFDIBase64Request) As CalraRen.com.sf.ws.Utilerias.getEstatusCFDIBase64Response Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType.getEstatusCFDIBase64
            Return MyBase.Channel.getEstatusCFDIBase64(request)
        End Function

        ''' <summary>
        ''' Takes the document as a string in cfdiBase64 and returns a CFDIResultadoCertificacion.
        ''' The string is sent exactly as passed; this method does no encoding, which is what sets
        ''' it apart from getEstatusCFDI, whose byte array the serializer encodes.
        ''' </summary>
        Public Function getEstatusCFDIBase64(ByVal usuario As String, ByVal password As String, ByVal cfdiBase64 As String) As CalraRen.com.sf.ws.Utilerias.CFDIResultadoCertificacion
            Dim inValue As CalraRen.com.sf.ws.Utilerias.getEstatusCFDIBase64Request = New CalraRen.com.sf.ws.Utilerias.getEstatusCFDIBase64Request()
            inValue.usuario = usuario
            inValue.password = password
            inValue.cfdiBase64 = cfdiBase64
            Return CType(Me,CalraRen.com.sf.ws.Utilerias.UtileriasPortType).getEstatusCFDIBase64(inValue).[return]
        End Function

        ''' <summary>
        ''' Task-based message-level getEstatusCFDIBase64, forwarded unchanged.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function getEstatusCFDIBase64Async(ByVal request As CalraRen.com.sf.ws.Utilerias.getEstatusCFDIBase64Request) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.getEstatusCFDIBase64Response) Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType.getEstatusCFDIBase64Async
            Return MyBase.Channel.getEstatusCFDIBase64Async(request)
        End Function

        ''' <summary>
        ''' Task-based convenience getEstatusCFDIBase64, returning the pending response for the
        ''' caller to unwrap.
        ''' </summary>
        Public Function getEstatusCFDIBase64Async(ByVal usuario As String, ByVal password As String, ByVal cfdiBase64 As String) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.getEstatusCFDIBase64Response)
            Dim inValue As CalraRen.com.sf.ws.Utilerias.getEstatusCFDIBase64Request = New CalraRen.com.sf.ws.Utilerias.getEstatusCFDIBase64Request()
            inValue.usuario = usuario
            inValue.password = password
            inValue.cfdiBase64 = cfdiBase64
            Return CType(Me,CalraRen.com.sf.ws.Utilerias.UtileriasPortType).getEstatusCFDIBase64Async(inValue)
        End Function

        ''' <summary>
        ''' Message-level agregarEmisor: sends the agregarEmisorRequest as is and returns the full
        ''' response.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function agregarEmisor(ByVal request As CalraRen.com.sf.ws.Utilerias.agregarEmisorRequest) As CalraRen.com.sf.ws.Utilerias.agregarEmisorResponse Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType.agregarEmisor
            Return MyBase.Channel.agregarEmisor(request)
        End Function

        ''' <summary>
        ''' Three string parameters in a row (rfc, razonSocial, nombreComercial) come before the
        ''' manifiesto bytes and extensionManifiesto. Swapped strings compile and land in the wrong
        ''' request field. The byte array is encoded as base64 text by the XML serializer when the
        ''' message is written.
        ''' </summary>
        Public Function agregarEmisor(ByVal usuario As String, ByVal password As String, ByVal rfc As String, ByVal razonSocial As String, ByVal nombreComercial As String, ByVal manifiesto() As Byte, ByVal extensionManifiesto As String) As CalraRen.com.sf.ws.Utilerias.Response
            Dim inValue As CalraRen.com.sf.ws.Utilerias.agregarEmisorRequest = New CalraRen.com.sf.ws.Utilerias.agregarEmisorRequest()
            inValue.usuario = usuario
            inValue.password = password
            inValue.rfc = rfc
            inValue.razonSocial = razonSocial
            inValue.nombreComercial = nombreComercial
            inValue.manifiesto = manifiesto
            inValue.extensionManifiesto = extensionManifiesto
            Return CType(Me,CalraRen.com.sf.ws.Utilerias.UtileriasPortType).agregarEmisor(inValue).[return]
        End Function

        ''' <summary>
        ''' Task-based message-level agregarEmisor, passed straight to the channel.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function agregarEmisorAsync(ByVal request As CalraRen.com.sf.ws.Utilerias.agregarEmisorRequest) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.agregarEmisorResponse) Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType.agregarEmisorAsync
            Return MyBase.Channel.agregarEmisorAsync(request)
        End Function

        ''' <summary>
        ''' Task-based convenience agregarEmisor: fills the same seven fields and returns the
        ''' pending agregarEmisorResponse.
        ''' </summary>
        Public Function agregarEmisorAsync(ByVal usuario As String, ByVal password As String, ByVal rfc As String, ByVal razonSocial As String, ByVal nombreComercial As String, ByVal manifiesto() As Byte, ByVal extensionManifiesto As String) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.agregarEmisorResponse)
            Dim inValue As CalraRen.com.sf.ws.Utilerias.agregarEmisorRequest = New CalraRen.com.sf.ws.Utilerias.agregarEmisorRequest()
            inValue.usuario = usuario
            inValue.password = password
            inValue.rfc = rfc
            inValue.razonSocial = razonSocial
            inValue.nombreComercial = nombreComercial
            inValue.manifiesto = manifiesto
            inValue.extensionManifiesto = extensionManifiesto
            Return CType(Me,CalraRen.com.sf.ws.Utilerias.UtileriasPortType).agregarEmisorAsync(inValue)
        End Function

        ''' <summary>
        ''' Message-level getFecha: forwards the empty request and returns the whole
        ''' getFechaResponse.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function getFecha(ByVal request As CalraRen.com.sf.ws.Utilerias.getFechaRequest) As CalraRen.com.sf.ws.Utilerias.getFechaResponse Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType.getFecha
            Return MyBase.Channel.getFecha(request)
        End Function

        ''' <summary>
        ''' The only operation here without credentials: the request is sent with no fields set. The
        ''' result is a Nullable Date, so a reply without a value gives an empty Nullable, and
        ''' reading Value without checking HasValue first throws InvalidOperationException.
        ''' </summary>
        Public Function getFecha() As System.Nullable(Of Date)
            Dim inValue As CalraRen.com.sf.ws.Utilerias.getFechaRequest = New CalraRen.com.sf.ws.Utilerias.getFechaRequest()
            Return CType(Me,CalraRen.com.sf.ws.Utilerias.UtileriasPortType).getFecha(inValue).[return]
        End Function

        ''' <summary>
        ''' Task-based message-level getFecha, forwarded unchanged to the channel.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function getFechaAsync(ByVal request As CalraRen.com.sf.ws.Utilerias.getFechaRequest) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.getFechaResponse) Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType.getFechaAsync
            Return MyBase.Channel.getFechaAsync(request)
        End Function

        ''' <summary>
        ''' Task-based convenience getFecha; it takes no arguments and returns the pending response,
        ''' whose return member may hold no date.
        ''' </summary>
        Public Function getFechaAsync() As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.getFechaResponse)
            Dim inValue As CalraRen.com.sf.ws.Utilerias.getFechaRequest = New CalraRen.com.sf.ws.Utilerias.getFechaRequest()
            Return CType(Me,CalraRen.com.sf.ws.Utilerias.UtileriasPortType).getFechaAsync(inValue)
        End Function

        ''' <summary>
        ''' Message-level agregarEmisorBase64: forwards the request object and returns the complete
        ''' response.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function agregarEmisorBase64(ByVal request As CalraRen.com.sf.ws.Utilerias.agregarEmisorBase64Request) As CalraRen.com.sf.ws.Utilerias.agregarEmisorBase64Response Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType.agregarEmisorBase64
            Return MyBase.Channel.agregarEmisorBase64(request)
        End Function

        ''' <summary>
        ''' Same parameters as agregarEmisor except that the manifest is a string, manifiestoBase64,
        ''' which is placed in the request untouched. Any base64 encoding of the file has to be done
        ''' by the caller before this call.
        ''' </summary>
        Public Function agregarEmisorBase64(ByVal usuario As String, ByVal password As String, ByVal rfc As String, ByVal razonSocial As String, ByVal nombreComercial As String, ByVal manifiestoBase64 As String, ByVal extensionManifiesto As String) As CalraRen.com.sf.ws.Utilerias.Response
            Dim inValue As CalraRen.com.sf.ws.Utilerias.agregarEmisorBase64Request = New CalraRen.com.sf.ws.Utilerias.agregarEmisorBase64Request()
            inValue.usuario = usuario
            inValue.password = password
            inValue.rfc = rfc
            inValue.razonSocial = razonSocial
            inValue.nombreComercial = nombreComercial
            inValue.manifiestoBase64 = manifiestoBase64
            inValue.extensionManifiesto = extensionManifiesto
            Return CType(Me,CalraRen.com.sf.ws.Utilerias.UtileriasPortType).agregarEmisorBase64(inValue).[return]
        End Function

        ''' <summary>
        ''' Task-based message-level agregarEmisorBase64, handed straight to the channel.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function agregarEmisorBase64Async(ByVal request As CalraRen.com.sf.ws.Utilerias.agregarEmisorBase64Request) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.agregarEmisorBase64Response) Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType.agregarEmisorBase64Async
            Return MyBase.Channel.agregarEmisorBase64Async(request)
        End Function

        ''' <summary>
        ''' Task-based convenience agregarEmisorBase64, filling the same seven fields and leaving
        ''' the response unwrapped.
        ''' </summary>
        Public Function agregarEmisorBase64Async(ByVal usuario As String, ByVal password As String, ByVal rfc As String, ByVal razonSocial As String, ByVal nombreComercial As String, ByVal manifiestoBase64 As String, ByVal extensionManifiesto As String) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.agregarEmisorBase64Response)
            Dim inValue As CalraRen.com.sf.ws.Utilerias.agregarEmisorBase64Request = New CalraRen.com.sf.ws.Utilerias.agregarEmisorBase64Request()
            inValue.usuario = usuario
            inValue.password = password
            inValue.rfc = rfc
            inValue.razonSocial = razonSocial
            inValue.nombreComercial = nombreComercial
            inValue.manifiestoBase64 = manifiestoBase64
            inValue.extensionManifiesto = extensionManifiesto
            Return CType(Me,CalraRen.com.sf.ws.Utilerias.UtileriasPortType).agregarEmisorBase64Async(inValue)
        End Function

        ''' <summary>
        ''' Message-level generarManifiesto: passes the request through and returns the whole
        ''' generarManifiestoResponse.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function generarManifiesto(ByVal request As CalraRen.com.sf.ws.Utilerias.generarManifiestoRequest) As CalraRen.com.sf.ws.Utilerias.generarManifiestoResponse Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType.generarManifiesto
            Return MyBase.Channel.generarManifiesto(request)
        End Function

        ''' <summary>
        ''' Sends an Emisor object with the credentials and returns the ResponseManifiesto from the
        ''' return member. The Emisor is placed in the request as given.
        ''' </summary>
        Public Function generarManifiesto(ByVal usuario As String, ByVal password As String, ByVal emisor As CalraRen.com.sf.ws.Utilerias.Emisor) As CalraRen.com.sf.ws.Utilerias.ResponseManifiesto
            Dim inValue As CalraRen.com.sf.ws.Utilerias.generarManifiestoRequest = New CalraRen.com.sf.ws.Utilerias.generarManifiestoRequest()
            inValue.usuario = usuario
            inValue.password = password
            inValue.emisor = emisor
            Return CType(Me,CalraRen.com.sf.ws.Utilerias.UtileriasPortType).generarManifiesto(inValue).[return]
        End Function

        ''' <summary>
        ''' Task-based message-level generarManifiesto, forwarded without change.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function generarManifiestoAsync(ByVal request As CalraRen.com.sf.ws.Utilerias.generarManifiestoRequest) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.generarManifiestoResponse) Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType.generarManifiestoAsync
            Return MyBase.Channel.generarManifiestoAsync(request)
        End Function

        ''' <summary>
        ''' Task-based convenience generarManifiesto; the caller awaits it and reads the return
        ''' member itself.
        ''' </summary>
        Public Function generarManifiestoAsync(ByVal usuario As String, ByVal password As String, ByVal emisor As CalraRen.com.sf.ws.Utilerias.Emisor) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.generarManifiestoResponse)
            Dim inValue As CalraRen.com.sf.ws.Utilerias.generarManifiestoRequest = New CalraRen.com.sf.ws.Utilerias.generarManifiestoRequest()
            inValue.usuario = usuario
            inValue.password = password
            inValue.emisor = emisor
            Return CType(Me,CalraRen.com.sf.ws.Utilerias.UtileriasPortType).generarManifiestoAsync(inValue)
        End Function

        ''' <summary>
        ''' Message-level getFoliosImplementacion: forwards the request and returns the full
        ''' response message.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function getFoliosImplementacion(ByVal request As CalraRen.com.sf.ws.Utilerias.getFoliosImplementacionRequest) As CalraRen.com.sf.ws.Utilerias.getFoliosImplementacionResponse Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType.getFoliosImplementacion
            Return MyBase.Channel.getFoliosImplementacion(request)
        End Function

        ''' <summary>
        ''' Takes only credentials and an Integer tipoContrato and, like getTimbres and
        ''' getFoliosEmisor, returns a ResponseTimbres, so callers can handle results from all three
        ''' with the same code.
        ''' </summary>
        Public Function getFoliosImplementacion(ByVal usuario As String, ByVal password As String, ByVal tipoContrato As Integer) As CalraRen.com.sf.ws.Utilerias.ResponseTimbres
            Dim inValue As CalraRen.com.sf.ws.Utilerias.getFoliosImplementacionRequest = New CalraRen.com.sf.ws.Utilerias.getFoliosImplementacionRequest()
            inValue.usuario = usuario
            inValue.password = password
            inValue.tipoContrato = tipoContrato
            Return CType(Me,CalraRen.com.sf.ws.Utilerias.UtileriasPortType).getFoliosImplementacion(inValue).[return]
        End Function

        ''' <summary>
        ''' Task-based message-level getFoliosImplementacion, passed through to the channel.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function getFoliosImplementacionAsync(ByVal request As CalraRen.com.sf.ws.Utilerias.getFoliosImplementacionRequest) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.getFoliosImplementacionResponse) Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType.getFoliosImplementacionAsync
            Return MyBase.Channel.getFoliosImplementacionAsync(request)
        End Function

        ''' <summary>
        ''' Task-based convenience getFoliosImplementacion, returning the pending response rather
        ''' than its ResponseTimbres.
        ''' </summary>
        Public Function getFoliosImplementacionAsync(ByVal usuario As String, ByVal password As String, ByVal tipoContrato As Integer) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.getFoliosImplementacionResponse)
            Dim inValue As CalraRen.com.sf.ws.Utilerias.getFoliosImplementacionRequest = New CalraRen.com.sf.ws.Utilerias.getFoliosImplementacionRequest()
            inValue.usuario = usuario
            inValue.password = password
            inValue.tipoContrato = tipoContrato
            Return CType(Me,CalraRen.com.sf.ws.Utilerias.UtileriasPortType).getFoliosImplementacionAsync(inValue)
        End Function

        ''' <summary>
        ''' Message-level registraFirmaManifiesto: sends the request object unchanged and returns
        ''' the complete response.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function registraFirmaManifiesto(ByVal request As CalraRen.com.sf.ws.Utilerias.registraFirmaManifiestoRequest) As CalraRen.com.sf.ws.Utilerias.registraFirmaManifiestoResponse Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType.registraFirmaManifiesto
            Return MyBase.Channel.registraFirmaManifiesto(request)
        End Function

        ''' <summary>
        ''' Sends an rfc with two byte arrays, certificadoFIEL and firma, and returns the generic
        ''' Response. Both arrays are serialized as base64 text in the message. Nothing here checks
        ''' that either array is non-empty or that they belong together.
        ''' </summary>
        Public Function registraFirmaManifiesto(ByVal usuario As String, ByVal password As String, ByVal rfc As String, ByVal certificadoFIEL() As Byte, ByVal firma() As Byte) As CalraRen.com.sf.ws.Utilerias.Response
            Dim inValue As CalraRen.com.sf.ws.Utilerias.registraFirmaManifiestoRequest = New CalraRen.com.sf.ws.Utilerias.registraFirmaManifiestoRequest()
            inValue.usuario = usuario
            inValue.password = password
            inValue.rfc = rfc
            inValue.certificadoFIEL = certificadoFIEL
            inValue.firma = firma
            Return CType(Me,CalraRen.com.sf.ws.Utilerias.UtileriasPortType).registraFirmaManifiesto(inValue).[return]
        End Function

        ''' <summary>
        ''' Task-based message-level registraFirmaManifiesto, forwarded to the channel.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function registraFirmaManifiestoAsync(ByVal request As CalraRen.com.sf.ws.Utilerias.registraFirmaManifiestoRequest) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.registraFirmaManifiestoResponse) Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType.registraFirmaManifiestoAsync
            Return MyBase.Channel.registraFirmaManifiestoAsync(request)
        End Function

        ''' <summary>
        ''' Task-based convenience registraFirmaManifiesto; it fills the same five fields and leaves
        ''' unwrapping to the caller.
        ''' </summary>
        Public Function registraFirmaManifiestoAsync(ByVal usuario As String, ByVal password As String, ByVal rfc As String, ByVal certificadoFIEL() As Byte, ByVal firma() As Byte) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.registraFirmaManifiestoResponse)
            Dim inValue As CalraRen.com.sf.ws.Utilerias.registraFirmaManifiestoRequest = New CalraRen.com.sf.ws.Utilerias.registraFirmaManifiestoRequest()
            inValue.usuario = usuario
            inValue.password = password
            inValue.rfc = rfc
            inValue.certificadoFIEL = certificadoFIEL
            inValue.firma = firma
            Return CType(Me,CalraRen.com.sf.ws.Utilerias.UtileriasPortType).registraFirmaManifiestoAsync(inValue)
        End Function

        ''' <summary>
        ''' Message-level getFechaCorte: passes the request through and returns the whole
        ''' getFechaCorteResponse.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function getFechaCorte(ByVal request As CalraRen.com.sf.ws.Utilerias.getFechaCorteRequest) As CalraRen.com.sf.ws.Utilerias.getFechaCorteResponse Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType.getFechaCorte
            Return MyBase.Channel.getFechaCorte(request)
        End Function

        ''' <summary>
        ''' Unlike getFecha, this one sends credentials and returns a ResponseFecha object rather
        ''' than a Nullable Date, so the two date calls are not interchangeable.
        ''' </summary>
        Public Function getFechaCorte(ByVal usuario As String, ByVal password As String) As CalraRen.com.sf.ws.Utilerias.ResponseFecha
            Dim inValue As CalraRen.com.sf.ws.Utilerias.getFechaCorteRequest = New CalraRen.com.sf.ws.Utilerias.getFechaCorteRequest()
            inValue.usuario = usuario
            inValue.password = password
            Return CType(Me, CalraRen.com.sf.ws.Utilerias.UtileriasPortType).getFechaCorte(inValue).[return]
        End Function

        ''' <summary>
        ''' Task-based message-level getFechaCorte, forwarded unchanged.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>
        Function getFechaCorteAsync(ByVal request As CalraRen.com.sf.ws.Utilerias.getFechaCorteRequest) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.getFechaCorteResponse) Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType.getFechaCorteAsync
            Return MyBase.Channel.getFechaCorteAsync(request)
        End Function

        ''' <summary>
        ''' Task-based convenience getFechaCorte, returning the pending response for the caller to
        ''' unwrap.
        ''' </summary>
        Public Function getFechaCorteAsync(ByVal usuario As String, ByVal password As String) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.getFechaCorteResponse)
            Dim inValue As CalraRen.com.sf.ws.Utilerias.getFechaCorteRequest = New CalraRen.com.sf.ws.Utilerias.getFechaCorteRequest()
            inValue.usuario = usuario
            inValue.password = password
            Return CType(Me, CalraRen.com.sf.ws.Utilerias.UtileriasPortType).getFechaCorteAsync(inValue)
        End Function

        ''' <summary>
        ''' Implements the interface's ping under a longer, distinct name, so on a variable typed as
        ''' this class the plain name ping refers only to the String overload below. The
        ''' message-level operation is reached through the interface or through this name.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function com_sf_ws_Utilerias_UtileriasPortType_ping(ByVal request As CalraRen.com.sf.ws.Utilerias.pingRequest) As CalraRen.com.sf.ws.Utilerias.pingResponse Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType.ping
            Return MyBase.Channel.ping(request)
        End Function

        ''' <summary>
        ''' Sends a single string q and returns the string in the response's return member. It sends
        ''' no credentials, which makes it the simplest way to check that the endpoint answers.
        ''' </summary>
        Public Function ping(ByVal q As String) As String
            Dim inValue As CalraRen.com.sf.ws.Utilerias.pingRequest = New CalraRen.com.sf.ws.Utilerias.pingRequest()
            inValue.q = q
            ' Here the interface cast is required, not just conventional: the class member that
            ' implements ping has another name, so the cast is the only way this method reaches
            ' it.
            Return CType(Me,CalraRen.com.sf.ws.Utilerias.UtileriasPortType).ping(inValue).[return]
        End Function

        ''' <summary>
        ''' Task-based message-level ping, also given a long name for the same reason as the
        ''' synchronous one and forwarded directly to the channel.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function com_sf_ws_Utilerias_UtileriasPortType_pingAsync(ByVal request As CalraRen.com.sf.ws.Utilerias.pingRequest) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.pingResponse) Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType.pingAsync
            Return MyBase.Channel.pingAsync(request)
        End Function

        ''' <summary>
        ''' Task-based convenience ping; the caller awaits it and reads the return member to get the
        ''' reply string.
        ''' </summary>
        Public Function pingAsync(ByVal q As String) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.pingResponse)
            Dim inValue As CalraRen.com.sf.ws.Utilerias.pingRequest = New CalraRen.com.sf.ws.Utilerias.pingRequest()
            inValue.q = q
            Return CType(Me,CalraRen.com.sf.ws.Utilerias.UtileriasPortType).pingAsync(inValue)
        End Function

        ''' <summary>
        ''' Message-level consultaAcuseRecepcion: forwards the request and returns the full response
        ''' message.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function consultaAcuseRecepcion(ByVal request As CalraRen.com.sf.ws.Utilerias.consultaAcuseRecepcionRequest) As CalraRen.com.sf.ws.Utilerias.consultaAcuseRecepcionResponse Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType.consultaAcuseRecepcion
            Return MyBase.Channel.consultaAcuseRecepcion(request)
        End Function

        ''' <summary>
        ''' Sends a uuid with the credentials and returns the AcuseRecepcion object from the return
        ''' member; the uuid string is passed through without any format check.
        ''' </summary>
        Public Function consultaAcuseRecepcion(ByVal usuario As String, ByVal password As String, ByVal uuid As String) As CalraRen.com.sf.ws.Utilerias.AcuseRecepcion
            Dim inValue As CalraRen.com.sf.ws.Utilerias.consultaAcuseRecepcionRequest = New CalraRen.com.sf.ws.Utilerias.consultaAcuseRecepcionRequest()
            inValue.usuario = usuario
            inValue.password = password
            inValue.uuid = uuid
            Return CType(Me,CalraRen.com.sf.ws.Utilerias.UtileriasPortType).consultaAcuseRecepcion(inValue).[return]
        End Function

        ''' <summary>
        ''' Task-based message-level consultaAcuseRecepcion, passed straight to the channel.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function consultaAcuseRecepcionAsync(ByVal request As CalraRen.com.sf.ws.Utilerias.consultaAcuseRecepcionRequest) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.consultaAcuseRecepcionResponse) Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType.consultaAcuseRecepcionAsync
            Return MyBase.Channel.consultaAcuseRecepcionAsync(request)
        End Function

        ''' <summary>
        ''' Task-based convenience consultaAcuseRecepcion, returning the pending response.
        ''' </summary>
        Public Function consultaAcuseRecepcionAsync(ByVal usuario As String, ByVal password As String, ByVal uuid As String) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.consultaAcuseRecepcionResponse)
            Dim inValue As CalraRen.com.sf.ws.Utilerias.consultaAcuseRecepcionRequest = New CalraRen.com.sf.ws.Utilerias.consultaAcuseRecepcionRequest()
            inValue.usuario = usuario
            inValue.password = password
            inValue.uuid = uuid
            Return CType(Me,CalraRen.com.sf.ws.Utilerias.UtileriasPortType).consultaAcuseRecepcionAsync(inValue)
        End Function

        ''' <summary>
        ''' Message-level eliminaContratosEmisor: sends the request object unchanged and returns the
        ''' whole response.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function eliminaContratosEmisor(ByVal request As CalraRen.com.sf.ws.Utilerias.eliminaContratosEmisorRequest) As CalraRen.com.sf.ws.Utilerias.eliminaContratosEmisorResponse Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType.eliminaContratosEmisor
            Return MyBase.Channel.eliminaContratosEmisor(request)
        End Function

        ''' <summary>
        ''' Wraps a ParametrosEliminarContrato object with the credentials and returns a
        ''' ResponseContratosEmisores. The parametros object is sent as given, so what it selects
        ''' depends entirely on the caller.
        ''' </summary>
        Public Function eliminaContratosEmisor(ByVal usuario As String, ByVal password As String, ByVal parametros As CalraRen.com.sf.ws.Utilerias.ParametrosEliminarContrato) As CalraRen.com.sf.ws.Utilerias.ResponseContratosEmisores
            Dim inValue As CalraRen.com.sf.ws.Utilerias.eliminaContratosEmisorRequest = New CalraRen.com.sf.ws.Utilerias.eliminaContratosEmisorRequest()
            inValue.usuario = usuario
            inValue.password = password
            inValue.parametros = parametros
            Return CType(Me,CalraRen.com.sf.ws.Utilerias.UtileriasPortType).eliminaContratosEmisor(inValue).[return]
        End Function

        ''' <summary>
        ''' Task-based message-level eliminaContratosEmisor, forwarded without change.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function eliminaContratosEmisorAsync(ByVal request As CalraRen.com.sf.ws.Utilerias.eliminaContratosEmisorRequest) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.eliminaContratosEmisorResponse) Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType.eliminaContratosEmisorAsync
            Return MyBase.Channel.eliminaContratosEmisorAsync(request)
        End Function

        ''' <summary>
        ''' Task-based convenience eliminaContratosEmisor; the caller unwraps the return member
        ''' after awaiting.
        ''' </summary>
        Public Function eliminaContratosEmisorAsync(ByVal usuario As String, ByVal password As String, ByVal parametros As CalraRen.com.sf.ws.Utilerias.ParametrosEliminarContrato) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.eliminaContratosEmisorResponse)
            Dim inValue As CalraRen.com.sf.ws.Utilerias.eliminaContratosEmisorRequest = New CalraRen.com.sf.ws.Utilerias.eliminaContratosEmisorRequest()
            inValue.usuario = usuario
            inValue.password = password
            inValue.parametros = parametros
            Return CType(Me,CalraRen.com.sf.ws.Utilerias.UtileriasPortType).eliminaContratosEmisorAsync(inValue)
        End Function

        ''' <summary>
        ''' Message-level getTimbresImplementacion: passes the request through and returns the full
        ''' response.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function getTimbresImplementacion(ByVal request As CalraRen.com.sf.ws.Utilerias.getTimbresImplementacionRequest) As CalraRen.com.sf.ws.Utilerias.getTimbresImplementacionResponse Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType.getTimbresImplementacion
            Return MyBase.Channel.getTimbresImplementacion(request)
        End Function

        ''' <summary>
        ''' Credentials only, no rfc or contract type; returns a ResponseTimbres like getTimbres
        ''' does.
        ''' </summary>
        Public Function getTimbresImplementacion(ByVal usuario As String, ByVal password As String) As CalraRen.com.sf.ws.Utilerias.ResponseTimbres
            Dim inValue As CalraRen.com.sf.ws.Utilerias.getTimbresImplementacionRequest = New CalraRen.com.sf.ws.Utilerias.getTimbresImplementacionRequest()
            inValue.usuario = usuario
            inValue.password = password
            Return CType(Me,CalraRen.com.sf.ws.Utilerias.UtileriasPortType).getTimbresImplementacion(inValue).[return]
        End Function

        ''' <summary>
        ''' Task-based message-level getTimbresImplementacion, handed to the channel.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function getTimbresImplementacionAsync(ByVal request As CalraRen.com.sf.ws.Utilerias.getTimbresImplementacionRequest) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.getTimbresImplementacionResponse) Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType.getTimbresImplementacionAsync
            Return MyBase.Channel.getTimbresImplementacionAsync(request)
        End Function

        ''' <summary>
        ''' Task-based convenience getTimbresImplementacion, returning the pending response
        ''' unwrapped.
        ''' </summary>
        Public Function getTimbresImplementacionAsync(ByVal usuario As String, ByVal password As String) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.getTimbresImplementacionResponse)
            Dim inValue As CalraRen.com.sf.ws.Utilerias.getTimbresImplementacionRequest = New CalraRen.com.sf.ws.Utilerias.getTimbresImplementacionRequest()
            inValue.usuario = usuario
            inValue.password = password
            Return CType(Me,CalraRen.com.sf.ws.Utilerias.UtileriasPortType).getTimbresImplementacionAsync(inValue)
        End Function

        ''' <summary>
        ''' Message-level getEstatusCFDI: forwards the request and returns the complete response
        ''' message.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function getEstatusCFDI(ByVal request As CalraRen.com.sf.ws.Utilerias.getEstatusCFDIRequest) As CalraRen.com.sf.ws.Utilerias.getEstatusCFDIResponse Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType.getEstatusCFDI
            Return MyBase.Channel.getEstatusCFDI(request)
        End Function

        ''' <summary>
        ''' Byte-array form of getEstatusCFDIBase64: the same CFDIResultadoCertificacion comes back,
        ''' but here the serializer writes the cfdi bytes as base64, so the caller must not encode
        ''' them first.
        ''' </summary>
        Public Function getEstatusCFDI(ByVal usuario As String, ByVal password As String, ByVal cfdi() As Byte) As CalraRen.com.sf.ws.Utilerias.CFDIResultadoCertificacion
            Dim inValue As CalraRen.com.sf.ws.Utilerias.getEstatusCFDIRequest = New CalraRen.com.sf.ws.Utilerias.getEstatusCFDIRequest()
            inValue.usuario = usuario
            inValue.password = password
            inValue.cfdi = cfdi
            Return CType(Me,CalraRen.com.sf.ws.Utilerias.UtileriasPortType).getEstatusCFDI(inValue).[return]
        End Function

        ''' <summary>
        ''' Task-based message-level getEstatusCFDI, passed through to the channel.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function getEstatusCFDIAsync(ByVal request As CalraRen.com.sf.ws.Utilerias.getEstatusCFDIRequest) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.getEstatusCFDIResponse) Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType.getEstatusCFDIAsync
            Return MyBase.Channel.getEstatusCFDIAsync(request)
        End Function

        ''' <summary>
        ''' Task-based convenience getEstatusCFDI, filling the same three fields and returning the
        ''' pending response.
        ''' </summary>
        Public Function getEstatusCFDIAsync(ByVal usuario As String, ByVal password As String, ByVal cfdi() As Byte) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.getEstatusCFDIResponse)
            Dim inValue As CalraRen.com.sf.ws.Utilerias.getEstatusCFDIRequest = New CalraRen.com.sf.ws.Utilerias.getEstatusCFDIRequest()
            inValue.usuario = usuario
            inValue.password = password
            inValue.cfdi = cfdi
            Return CType(Me,CalraRen.com.sf.ws.Utilerias.UtileriasPortType).getEstatusCFDIAsync(inValue)
        End Function

        ''' <summary>
        ''' Message-level enviar: sends the request object unchanged and returns the whole
        ''' enviarResponse.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function enviar(ByVal request As CalraRen.com.sf.ws.Utilerias.enviarRequest) As CalraRen.com.sf.ws.Utilerias.enviarResponse Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType.enviar
            Return MyBase.Channel.enviar(request)
        End Function

        ''' <summary>
        ''' Takes the most arguments of any operation here: nine, with asunto, cuerpo and email as
        ''' three strings in a row after the enviarPDF flag. Swapping them still compiles, so named
        ''' arguments are the safer way to call it. It returns the ResponseEnvio from the return
        ''' member.
        ''' </summary>
        Public Function enviar(ByVal usuario As String, ByVal password As String, ByVal uuid As String, ByVal enviarPDF As Boolean, ByVal asunto As String, ByVal cuerpo As String, ByVal email As String, ByVal camposPersonalizados() As CalraRen.com.sf.ws.Utilerias.CampoPersonalizado, ByVal usarDisenoPersonalizado As Boolean) As CalraRen.com.sf.ws.Utilerias.ResponseEnvio
            Dim inValue As CalraRen.com.sf.ws.Utilerias.enviarRequest = New CalraRen.com.sf.ws.Utilerias.enviarRequest()
            inValue.usuario = usuario
            inValue.password = password
            inValue.uuid = uuid
            inValue.enviarPDF = enviarPDF
            inValue.asunto = asunto
            inValue.cuerpo = cuerpo
            inValue.email = email
            inValue.camposPersonalizados = camposPersonalizados
            inValue.usarDisenoPersonalizado = usarDisenoPersonalizado
            Return CType(Me,CalraRen.com.sf.ws.Utilerias.UtileriasPortType).enviar(inValue).[return]
        End Function

        ''' <summary>
        ''' Task-based message-level enviar, forwarded unchanged to the channel.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function enviarAsync(ByVal request As CalraRen.com.sf.ws.Utilerias.enviarRequest) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.enviarResponse) Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType.enviarAsync
            Return MyBase.Channel.enviarAsync(request)
        End Function

        ''' <summary>
        ''' Task-based convenience enviar; it copies all nine arguments into the request in the same
        ''' order as the synchronous form and returns the pending response.
        ''' </summary>
        Public Function enviarAsync(ByVal usuario As String, ByVal password As String, ByVal uuid As String, ByVal enviarPDF As Boolean, ByVal asunto As String, ByVal cuerpo As String, ByVal email As String, ByVal camposPersonalizados() As CalraRen.com.sf.ws.Utilerias.CampoPersonalizado, ByVal usarDisenoPersonalizado As Boolean) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.enviarResponse)
            Dim inValue As CalraRen.com.sf.ws.Utilerias.enviarRequest = New CalraRen.com.sf.ws.Utilerias.enviarRequest()
            inValue.usuario = usuario
            inValue.password = password
            inValue.uuid = uuid
            inValue.enviarPDF = enviarPDF
            inValue.asunto = asunto
            inValue.cuerpo = cuerpo
            inValue.email = email
            inValue.camposPersonalizados = camposPersonalizados
            inValue.usarDisenoPersonalizado = usarDisenoPersonalizado
            Return CType(Me,CalraRen.com.sf.ws.Utilerias.UtileriasPortType).enviarAsync(inValue)
        End Function

        ''' <summary>
        ''' Message-level agregarUsuario: passes the request through and returns the full response.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function agregarUsuario(ByVal request As CalraRen.com.sf.ws.Utilerias.agregarUsuarioRequest) As CalraRen.com.sf.ws.Utilerias.agregarUsuarioResponse Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType.agregarUsuario
            Return MyBase.Channel.agregarUsuario(request)
        End Function

        ''' <summary>
        ''' Carries two credential-like pairs: usuario and password, then emailUsuario and
        ''' passwordUsuario, followed by rfcEmisor and the admin flag. They are separate request
        ''' fields, so mixing up the pairs compiles but fills the wrong fields.
        ''' </summary>
        Public Function agregarUsuario(ByVal usuario As String, ByVal password As String, ByVal rfcEmisor As String, ByVal emailUsuario As String, ByVal passwordUsuario As String, ByVal admin As Boolean) As CalraRen.com.sf.ws.Utilerias.Response
            Dim inValue As CalraRen.com.sf.ws.Utilerias.agregarUsuarioRequest = New CalraRen.com.sf.ws.Utilerias.agregarUsuarioRequest()
            inValue.usuario = usuario
            inValue.password = password
            inValue.rfcEmisor = rfcEmisor
            inValue.emailUsuario = emailUsuario
            inValue.passwordUsuario = passwordUsuario
            inValue.admin = admin
            Return CType(Me,CalraRen.com.sf.ws.Utilerias.UtileriasPortType).agregarUsuario(inValue).[return]
        End Function

        ''' <summary>
        ''' Task-based message-level agregarUsuario, handed straight to the channel.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function agregarUsuarioAsync(ByVal request As CalraRen.com.sf.ws.Utilerias.agregarUsuarioRequest) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.agregarUsuarioResponse) Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType.agregarUsuarioAsync
            Return MyBase.Channel.agregarUsuarioAsync(request)
        End Function

        ''' <summary>
        ''' Task-based convenience agregarUsuario, filling the same six fields and leaving the
        ''' response unwrapped.
        ''' </summary>
        Public Function agregarUsuarioAsync(ByVal usuario As String, ByVal password As String, ByVal rfcEmisor As String, ByVal emailUsuario As String, ByVal passwordUsuario As String, ByVal admin As Boolean) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.agregarUsuarioResponse)
            Dim inValue As CalraRen.com.sf.ws.Utilerias.agregarUsuarioRequest = New CalraRen.com.sf.ws.Utilerias.agregarUsuarioRequest()
            inValue.usuario = usuario
            inValue.password = password
            inValue.rfcEmisor = rfcEmisor
            inValue.emailUsuario = emailUsuario
            inValue.passwordUsuario = passwordUsuario
            inValue.admin = admin
            Return CType(Me,CalraRen.com.sf.ws.Utilerias.UtileriasPortType).agregarUsuarioAsync(inValue)
        End Function

        ''' <summary>
        ''' Message-level getFoliosEmisor: forwards the request and returns the complete response
        ''' message.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function getFoliosEmisor(ByVal request As CalraRen.com.sf.ws.Utilerias.getFoliosEmisorRequest) As CalraRen.com.sf.ws.Utilerias.getFoliosEmisorResponse Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType.getFoliosEmisor
            Return MyBase.Channel.getFoliosEmisor(request)
        End Function

        ''' <summary>
        ''' Combines the rfcEmisor of getTimbres with the tipoContrato of getFoliosImplementacion
        ''' and returns the same ResponseTimbres type as both.
        ''' </summary>
        Public Function getFoliosEmisor(ByVal usuario As String, ByVal password As String, ByVal rfcEmisor As String, ByVal tipoContrato As Integer) As CalraRen.com.sf.ws.Utilerias.ResponseTimbres
            Dim inValue As CalraRen.com.sf.ws.Utilerias.getFoliosEmisorRequest = New CalraRen.com.sf.ws.Utilerias.getFoliosEmisorRequest()
            inValue.usuario = usuario
            inValue.password = password
            inValue.rfcEmisor = rfcEmisor
            inValue.tipoContrato = tipoContrato
            Return CType(Me,CalraRen.com.sf.ws.Utilerias.UtileriasPortType).getFoliosEmisor(inValue).[return]
        End Function

        ''' <summary>
        ''' Task-based message-level getFoliosEmisor, passed through to the channel.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function getFoliosEmisorAsync(ByVal request As CalraRen.com.sf.ws.Utilerias.getFoliosEmisorRequest) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.getFoliosEmisorResponse) Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType.getFoliosEmisorAsync
            Return MyBase.Channel.getFoliosEmisorAsync(request)
        End Function

        ''' <summary>
        ''' Task-based convenience getFoliosEmisor, returning the pending response for the caller to
        ''' unwrap.
        ''' </summary>
        Public Function getFoliosEmisorAsync(ByVal usuario As String, ByVal password As String, ByVal rfcEmisor As String, ByVal tipoContrato As Integer) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.getFoliosEmisorResponse)
            Dim inValue As CalraRen.com.sf.ws.Utilerias.getFoliosEmisorRequest = New CalraRen.com.sf.ws.Utilerias.getFoliosEmisorRequest()
            inValue.usuario = usuario
            inValue.password = password
            inValue.rfcEmisor = rfcEmisor
            inValue.tipoContrato = tipoContrato
            Return CType(Me,CalraRen.com.sf.ws.Utilerias.UtileriasPortType).getFoliosEmisorAsync(inValue)
        End Function

        ''' <summary>
        ''' Message-level agregarEmisorFirmaFiel: sends the request object unchanged and returns the
        ''' whole response.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function agregarEmisorFirmaFiel(ByVal request As CalraRen.com.sf.ws.Utilerias.agregarEmisorFirmaFielRequest) As CalraRen.com.sf.ws.Utilerias.agregarEmisorFirmaFielResponse Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType.agregarEmisorFirmaFiel
            Return MyBase.Channel.agregarEmisorFirmaFiel(request)
        End Function

        ''' <summary>
        ''' Sends an Emisor object, the same type that generarManifiesto takes, and returns the
        ''' generic Response from the return member. The object is placed in the request as given.
        ''' </summary>
        Public Function agregarEmisorFirmaFiel(ByVal usuario As String, ByVal password As String, ByVal emisor As CalraRen.com.sf.ws.Utilerias.Emisor) As CalraRen.com.sf.ws.Utilerias.Response
            Dim inValue As CalraRen.com.sf.ws.Utilerias.agregarEmisorFirmaFielRequest = New CalraRen.com.sf.ws.Utilerias.agregarEmisorFirmaFielRequest()
            inValue.usuario = usuario
            inValue.password = password
            inValue.emisor = emisor
            Return CType(Me,CalraRen.com.sf.ws.Utilerias.UtileriasPortType).agregarEmisorFirmaFiel(inValue).[return]
        End Function

        ''' <summary>
        ''' Task-based message-level agregarEmisorFirmaFiel, forwarded to the channel without
        ''' change.
        ''' </summary>
        <System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced)>  _
        Function agregarEmisorFirmaFielAsync(ByVal request As CalraRen.com.sf.ws.Utilerias.agregarEmisorFirmaFielRequest) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.agregarEmisorFirmaFielResponse) Implements CalraRen.com.sf.ws.Utilerias.UtileriasPortType.agregarEmisorFirmaFielAsync
            Return MyBase.Channel.agregarEmisorFirmaFielAsync(request)
        End Function

        ''' <summary>
        ''' Task-based convenience agregarEmisorFirmaFiel; the caller awaits it and reads the return
        ''' member for the Response.
        ''' </summary>
        Public Function agregarEmisorFirmaFielAsync(ByVal usuario As String, ByVal password As String, ByVal emisor As CalraRen.com.sf.ws.Utilerias.Emisor) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.agregarEmisorFirmaFielResponse)
            Dim inValue As CalraRen.com.sf.ws.Utilerias.agregarEmisorFirmaFielRequest = New CalraRen.com.sf.ws.Utilerias.agregarEmisorFirmaFielRequest()
            inValue.usuario = usuario
            inValue.password = password
            inValue.emisor = emisor
            Return CType(Me,CalraRen.com.sf.ws.Utilerias.UtileriasPortType).agregarEmisorFirmaFielAsync(inValue)
        End Function
    End Class
End Namespace
