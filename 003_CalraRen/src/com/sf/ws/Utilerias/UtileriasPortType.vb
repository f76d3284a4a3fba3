Option Strict Off
Option Explicit On

Namespace com.sf.ws.Utilerias
    
    ''' <summary>
    ''' Service contract of the utilities port. Every operation is a SOAP 1.1 call whose action is
    ''' "urn:" and the operation name; bodies are the wrapped request and response messages in
    ''' the utilerias namespace, read and written with XmlSerializer.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ServiceModel.ServiceContractAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", ConfigurationName:="com.sf.ws.Utilerias.UtileriasPortType")>  _
    Public Interface UtileriasPortType
        
        ''' <summary>
        ''' getTimbres takes a getTimbresRequest and answers with a getTimbresResponse whose return
        ''' is typed ResponseTimbres. That is the same reply type used by getTimbresImplementacion,
        ''' getFoliosImplementacion and getFoliosEmisor.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:getTimbres", ReplyAction:="urn:getTimbresResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function getTimbres(ByVal request As CalraRen.com.sf.ws.Utilerias.getTimbresRequest) As CalraRen.com.sf.ws.Utilerias.getTimbresResponse
        
        ''' <summary>
        ''' This Task version uses the same action as getTimbres. WCF joins a method and its
        ''' Async-named Task twin into one operation, so this version shares the message layout and
        ''' serializer setting of the synchronous one.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:getTimbres", ReplyAction:="urn:getTimbresResponse")>  _
        Function getTimbresAsync(ByVal request As CalraRen.com.sf.ws.Utilerias.getTimbresRequest) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.getTimbresResponse)
        
        ''' <summary>
        ''' buscar answers with a buscarResponse whose return is typed ResponseBuscar. That is the
        ''' only reply in this contract to use that type.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:buscar", ReplyAction:="urn:buscarResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function buscar(ByVal request As CalraRen.com.sf.ws.Utilerias.buscarRequest) As CalraRen.com.sf.ws.Utilerias.buscarResponse
        
        ''' <summary>
        ''' This is the awaitable form of buscar. The Task completes when the buscarResponse has
        ''' been read, so the calling thread is not held while the reply is pending.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:buscar", ReplyAction:="urn:buscarResponse")>  _
        Function buscarAsync(ByVal request As CalraRen.com.sf.ws.Utilerias.buscarRequest) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.buscarResponse)
        
        ''' <summary>
        ''' The reply of agregarContrato declares its return as the base Response. A derived class
        ''' arrives only when the reply names it with xsi:type and it is one of the XmlInclude types
        ''' on Response.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:agregarContrato", ReplyAction:="urn:agregarContratoResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function agregarContrato(ByVal request As CalraRen.com.sf.ws.Utilerias.agregarContratoRequest) As CalraRen.com.sf.ws.Utilerias.agregarContratoResponse
        
        ''' <summary>
        ''' This is the Task form of agregarContrato. A fault from the service surfaces when the
        ''' Task is awaited, not when the method is called.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:agregarContrato", ReplyAction:="urn:agregarContratoResponse")>  _
        Function agregarContratoAsync(ByVal request As CalraRen.com.sf.ws.Utilerias.agregarContratoRequest) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.agregarContratoResponse)
        
        ''' <summary>
        ''' Like agregarContrato, agregarContratoTipo replies with a plain Response, so callers
        ''' normally read only mensaje and status.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:agregarContratoTipo", ReplyAction:="urn:agregarContratoTipoResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function agregarContratoTipo(ByVal request As CalraRen.com.sf.ws.Utilerias.agregarContratoTipoRequest) As CalraRen.com.sf.ws.Utilerias.agregarContratoTipoResponse
        
        ''' <summary>
        ''' This is the Task form of agregarContratoTipo, paired with it through the shared action
        ''' string.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:agregarContratoTipo", ReplyAction:="urn:agregarContratoTipoResponse")>  _
        Function agregarContratoTipoAsync(ByVal request As CalraRen.com.sf.ws.Utilerias.agregarContratoTipoRequest) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.agregarContratoTipoResponse)
        
        ''' <summary>
        ''' generarPDF and obtenerPDF both answer with return typed ResponsePDF, so one routine can
        ''' read either reply.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:generarPDF", ReplyAction:="urn:generarPDFResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function generarPDF(ByVal request As CalraRen.com.sf.ws.Utilerias.generarPDFRequest) As CalraRen.com.sf.ws.Utilerias.generarPDFResponse
        
        ''' <summary>
        ''' This is the Task form of generarPDF, returning the generarPDFResponse wrapper and not
        ''' the ResponsePDF inside it.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:generarPDF", ReplyAction:="urn:generarPDFResponse")>  _
        Function generarPDFAsync(ByVal request As CalraRen.com.sf.ws.Utilerias.generarPDFRequest) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.generarPDFResponse)
        
        ''' <summary>
        ''' obtenerPDF has its own action and wrapper names but carries the same ResponsePDF payload
        ''' as generarPDF.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:obtenerPDF", ReplyAction:="urn:obtenerPDFResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function obtenerPDF(ByVal request As CalraRen.com.sf.ws.Utilerias.obtenerPDFRequest) As CalraRen.com.sf.ws.Utilerias.obtenerPDFResponse
        
        ''' <summary>
        ''' This is the Task form of obtenerPDF. The caller still has to take return from the
        ''' completed wrapper.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:obtenerPDF", ReplyAction:="urn:obtenerPDFResponse")>  _
        Function obtenerPDFAsync(ByVal request As CalraRen.com.sf.ws.Utilerias.obtenerPDFRequest) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.obtenerPDFResponse)
        
        ''' <summary>
        ''' getEstatusCFDIBase64 and getEstatusCFDI both reply with return typed
        ''' CFDIResultadoCertificacion, so status handling can be shared between the two.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:getEstatusCFDIBase64", ReplyAction:="urn:getEstatusCFDIBase64Response"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function getEstatusCFDIBase64(ByVal request As CalraRen.com.sf.ws.Utilerias.getEstatusCFDIBase64Request) As CalraRen.com.sf.ws.Utilerias.getEstatusCFDIBase64Response
        
        ''' <summary>
        ''' This is the Task form of getEstatusCFDIBase64, matched to it by the same
        ''' urn:getEstatusCFDIBase64 action.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:getEstatusCFDIBase64", ReplyAction:="urn:getEstatusCFDIBase64Response")>  _
        Function getEstatusCFDIBase64Async(ByVal request As CalraRen.com.sf.ws.Utilerias.getEstatusCFDIBase64Request) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.getEstatusCFDIBase64Response)
        
        ''' <summary>
        ''' agregarEmisor answers with return declared as the base Response, so only mensaje and
        ''' status are typed at compile time.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:agregarEmisor", ReplyAction:="urn:agregarEmisorResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function agregarEmisor(ByVal request As CalraRen.com.sf.ws.Utilerias.agregarEmisorRequest) As CalraRen.com.sf.ws.Utilerias.agregarEmisorResponse
        
        ''' <summary>
        ''' This is the Task form of agregarEmisor.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:agregarEmisor", ReplyAction:="urn:agregarEmisorResponse")>  _
        Function agregarEmisorAsync(ByVal request As CalraRen.com.sf.ws.Utilerias.agregarEmisorRequest) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.agregarEmisorResponse)
        
        ''' <summary>
        ''' getFecha sends getFechaRequest, which has no members, so the body is only the empty
        ''' getFecha wrapper element.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:getFecha", ReplyAction:="urn:getFechaResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function getFecha(ByVal request As CalraRen.com.sf.ws.Utilerias.getFechaRequest) As CalraRen.com.sf.ws.Utilerias.getFechaResponse
        
        ''' <summary>
        ''' This is the Task form of getFecha, sharing the urn:getFecha action with the synchronous
        ''' method.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:getFecha", ReplyAction:="urn:getFechaResponse")>  _
        Function getFechaAsync(ByVal request As CalraRen.com.sf.ws.Utilerias.getFechaRequest) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.getFechaResponse)
        
        ''' <summary>
        ''' agregarEmisorBase64 answers with a plain Response, the same reply type as agregarEmisor.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:agregarEmisorBase64", ReplyAction:="urn:agregarEmisorBase64Response"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function agregarEmisorBase64(ByVal request As CalraRen.com.sf.ws.Utilerias.agregarEmisorBase64Request) As CalraRen.com.sf.ws.Utilerias.agregarEmisorBase64Response
        
        ''' <summary>
        ''' This is the Task form of agregarEmisorBase64.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:agregarEmisorBase64", ReplyAction:="urn:agregarEmisorBase64Response")>  _
        Function agregarEmisorBase64Async(ByVal request As CalraRen.com.sf.ws.Utilerias.agregarEmisorBase64Request) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.agregarEmisorBase64Response)
        
        ''' <summary>
        ''' generarManifiesto answers with return typed ResponseManifiesto. That class is also in
        ''' Response's XmlInclude list, so an xsi:type naming it is read correctly wherever a
        ''' Response is declared.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:generarManifiesto", ReplyAction:="urn:generarManifiestoResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function generarManifiesto(ByVal request As CalraRen.com.sf.ws.Utilerias.generarManifiestoRequest) As CalraRen.com.sf.ws.Utilerias.generarManifiestoResponse
        
        ''' <summary>
        ''' This is the Task form of generarManifiesto.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:generarManifiesto", ReplyAction:="urn:generarManifiestoResponse")>  _
        Function generarManifiestoAsync(ByVal request As CalraRen.com.sf.ws.Utilerias.generarManifiestoRequest) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.generarManifiestoResponse)
        
        ''' <summary>
        ''' getFoliosImplementacion answers with return typed ResponseTimbres. That class adds no
        ''' members, so only the base mensaje and status are read.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:getFoliosImplementacion", ReplyAction:="urn:getFoliosImplementacionResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function getFoliosImplementacion(ByVal request As CalraRen.com.sf.ws.Utilerias.getFoliosImplementacionRequest) As CalraRen.com.sf.ws.Utilerias.getFoliosImplementacionResponse
        
        ''' <summary>
        ''' This is the Task form of getFoliosImplementacion.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:getFoliosImplementacion", ReplyAction:="urn:getFoliosImplementacionResponse")>  _
        Function getFoliosImplementacionAsync(ByVal request As CalraRen.com.sf.ws.Utilerias.getFoliosImplementacionRequest) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.getFoliosImplementacionResponse)
        
        ''' <summary>
        ''' registraFirmaManifiesto answers with a plain Response, unlike generarManifiesto, whose
        ''' reply is a ResponseManifiesto.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:registraFirmaManifiesto", ReplyAction:="urn:registraFirmaManifiestoResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function registraFirmaManifiesto(ByVal request As CalraRen.com.sf.ws.Utilerias.registraFirmaManifiestoRequest) As CalraRen.com.sf.ws.Utilerias.registraFirmaManifiestoResponse
        
        ''' <summary>
        ''' This is the Task form of registraFirmaManifiesto.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:registraFirmaManifiesto", ReplyAction:="urn:registraFirmaManifiestoResponse")>  _
        Function registraFirmaManifiestoAsync(ByVal request As CalraRen.com.sf.ws.Utilerias.registraFirmaManifiestoRequest) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.registraFirmaManifiestoResponse)
        
        ''' <summary>
        ''' getFechaCorte answers with return typed ResponseFecha, which is one of the types listed
        ''' by XmlInclude on Response.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:getFechaCorte", ReplyAction:="urn:getFechaCorteResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function getFechaCorte(ByVal request As CalraRen.com.sf.ws.Utilerias.getFechaCorteRequest) As CalraRen.com.sf.ws.Utilerias.getFechaCorteResponse
        
        ''' <summary>
        ''' This is the Task form of getFechaCorte.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:getFechaCorte", ReplyAction:="urn:getFechaCorteResponse")>  _
        Function getFechaCorteAsync(ByVal request As CalraRen.com.sf.ws.Utilerias.getFechaCorteRequest) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.getFechaCorteResponse)
        
        ''' <summary>
        ''' ping sends only the text q with no credentials and gets a plain string back in return.
        ''' It exercises the endpoint and binding without touching any account data in the request.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:ping", ReplyAction:="urn:pingResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function ping(ByVal request As CalraRen.com.sf.ws.Utilerias.pingRequest) As CalraRen.com.sf.ws.Utilerias.pingResponse
        
        ''' <summary>
        ''' This is the Task form of ping. Because the reply's return is a String, a nil return
        ''' element gives Nothing.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:ping", ReplyAction:="urn:pingResponse")>  _
        Function pingAsync(ByVal request As CalraRen.com.sf.ws.Utilerias.pingRequest) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.pingResponse)
        
        ''' <summary>
        ''' consultaAcuseRecepcion answers with return typed AcuseRecepcion, the only operation here
        ''' with that reply type.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:consultaAcuseRecepcion", ReplyAction:="urn:consultaAcuseRecepcionResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function consultaAcuseRecepcion(ByVal request As CalraRen.com.sf.ws.Utilerias.consultaAcuseRecepcionRequest) As CalraRen.com.sf.ws.Utilerias.consultaAcuseRecepcionResponse
        
        ''' <summary>
        ''' This is the Task form of consultaAcuseRecepcion.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:consultaAcuseRecepcion", ReplyAction:="urn:consultaAcuseRecepcionResponse")>  _
        Function consultaAcuseRecepcionAsync(ByVal request As CalraRen.com.sf.ws.Utilerias.consultaAcuseRecepcionRequest) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.consultaAcuseRecepcionResponse)
        
        ''' <summary>
        ''' eliminaContratosEmisor answers with return typed ResponseContratosEmisores, which
        ''' Response lists by XmlInclude.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:eliminaContratosEmisor", ReplyAction:="urn:eliminaContratosEmisorResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function eliminaContratosEmisor(ByVal request As CalraRen.com.sf.ws.Utilerias.eliminaContratosEmisorRequest) As CalraRen.com.sf.ws.Utilerias.eliminaContratosEmisorResponse
        
        ''' <summary>
        ''' This is the Task form of eliminaContratosEmisor.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:eliminaContratosEmisor", ReplyAction:="urn:eliminaContratosEmisorResponse")>  _
        Function eliminaContratosEmisorAsync(ByVal request As CalraRen.com.sf.ws.Utilerias.eliminaContratosEmisorRequest) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.eliminaContratosEmisorResponse)
        
        ''' <summary>
        ''' getTimbresImplementacion replies like getTimbres, with return typed ResponseTimbres.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:getTimbresImplementacion", ReplyAction:="urn:getTimbresImplementacionResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function getTimbresImplementacion(ByVal request As CalraRen.com.sf.ws.Utilerias.getTimbresImplementacionRequest) As CalraRen.com.sf.ws.Utilerias.getTimbresImplementacionResponse
        
        ''' <summary>
        ''' This is the Task form of getTimbresImplementacion.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:getTimbresImplementacion", ReplyAction:="urn:getTimbresImplementacionResponse")>  _
        Function getTimbresImplementacionAsync(ByVal request As CalraRen.com.sf.ws.Utilerias.getTimbresImplementacionRequest) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.getTimbresImplementacionResponse)
        
        ''' <summary>
        ''' getEstatusCFDI shares its reply type, CFDIResultadoCertificacion, with
        ''' getEstatusCFDIBase64. Only the request and the action differ.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:getEstatusCFDI", ReplyAction:="urn:getEstatusCFDIResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function getEstatusCFDI(ByVal request As CalraRen.com.sf.ws.Utilerias.getEstatusCFDIRequest) As CalraRen.com.sf.ws.Utilerias.getEstatusCFDIResponse
        
        ''' <summary>
        ''' This is the Task form of getEstatusCFDI.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:getEstatusCFDI", ReplyAction:="urn:getEstatusCFDIResponse")>  _
        Function getEstatusCFDIAsync(ByVal request As CalraRen.com.sf.ws.Utilerias.getEstatusCFDIRequest) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.getEstatusCFDIResponse)
        
        ''' <summary>
        ''' enviar answers with return typed ResponseEnvio, the only use of that type in this
        ''' contract.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:enviar", ReplyAction:="urn:enviarResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function enviar(ByVal request As CalraRen.com.sf.ws.Utilerias.enviarRequest) As CalraRen.com.sf.ws.Utilerias.enviarResponse
        
        ''' <summary>
        ''' This is the Task form of enviar.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:enviar", ReplyAction:="urn:enviarResponse")>  _
        Function enviarAsync(ByVal request As CalraRen.com.sf.ws.Utilerias.enviarRequest) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.enviarResponse)
        
        ''' <summary>
        ''' agregarUsuario answers with a plain Response, read as mensaje and status.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:agregarUsuario", ReplyAction:="urn:agregarUsuarioResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function agregarUsuario(ByVal request As CalraRen.com.sf.ws.Utilerias.agregarUsuarioRequest) As CalraRen.com.sf.ws.Utilerias.agregarUsuarioResponse
        
        ''' <summary>
        ''' This is the Task form of agregarUsuario.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:agregarUsuario", ReplyAction:="urn:agregarUsuarioResponse")>  _
        Function agregarUsuarioAsync(ByVal request As CalraRen.com.sf.ws.Utilerias.agregarUsuarioRequest) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.agregarUsuarioResponse)
        
        ''' <summary>
        ''' getFoliosEmisor answers with return typed ResponseTimbres, like the other three stamp
        ''' and folio queries.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:getFoliosEmisor", ReplyAction:="urn:getFoliosEmisorResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function getFoliosEmisor(ByVal request As CalraRen.com.sf.ws.Utilerias.getFoliosEmisorRequest) As CalraRen.com.sf.ws.Utilerias.getFoliosEmisorResponse
        
        ''' <summary>
        ''' This is the Task form of getFoliosEmisor.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:getFoliosEmisor", ReplyAction:="urn:getFoliosEmisorResponse")>  _
        Function getFoliosEmisorAsync(ByVal request As CalraRen.com.sf.ws.Utilerias.getFoliosEmisorRequest) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.getFoliosEmisorResponse)
        
        ''' <summary>
        ''' agregarEmisorFirmaFiel answers with a plain Response, like agregarEmisor and
        ''' agregarEmisorBase64.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:agregarEmisorFirmaFiel", ReplyAction:="urn:agregarEmisorFirmaFielResponse"),  _
         System.ServiceModel.XmlSerializerFormatAttribute(SupportFaults:=true)>  _
        Function agregarEmisorFirmaFiel(ByVal request As CalraRen.com.sf.ws.Utilerias.agregarEmisorFirmaFielRequest) As CalraRen.com.sf.ws.Utilerias.agregarEmisorFirmaFielResponse
        
        ''' <summary>
        ''' This is the Task form of agregarEmisorFirmaFiel and the last operation of the contract.
        ''' </summary>
        <System.ServiceModel.OperationContractAttribute(Action:="urn:agregarEmisorFirmaFiel", ReplyAction:="urn:agregarEmisorFirmaFielResponse")>  _
        Function agregarEmisorFirmaFielAsync(ByVal request As CalraRen.com.sf.ws.Utilerias.agregarEmisorFirmaFielRequest) As System.Threading.Tasks.Task(Of CalraRen.com.sf.ws.Utilerias.agregarEmisorFirmaFielResponse)
    End Interface
    
    ''' <summary>
    ''' Base of the service's replies: a message and a status code. The replies that carry more
    ''' (manifest, contracts, date, stamps) derive from it and are listed with XmlInclude so that
    ''' an xsi:type in the reply is read as the derived class.
    ''' </summary>
    <System.Xml.Serialization.XmlIncludeAttribute(GetType(ResponseTimbres)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(ResponseFecha)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(ResponseContratosEmisores)),  _
     System.Xml.Serialization.XmlIncludeAttribute(GetType(ResponseManifiesto)),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com/xsd")>  _
    Public Class Response
        Inherits Object
        Implements System.ComponentModel.INotifyPropertyChanged
        
        ''' <summary>
        ''' This is the backing store for mensaje. Setting it through the property raises
        ''' PropertyChanged, but writing the field directly does not.
        ''' </summary>
        Private mensajeField As String
        
        ''' <summary>
        ''' Because status is an Integer, it holds 0 both when the reply sent 0 and when it sent no
        ''' status at all. statusFieldSpecified tells the two apart.
        ''' </summary>
        Private statusField As Integer
        
        ''' <summary>
        ''' This stays False until the serializer reads a status element or code sets
        ''' statusSpecified.
        ''' </summary>
        Private statusFieldSpecified As Boolean
        
        ''' <summary>
        ''' mensaje is the first child element (Order 0). IsNullable:=true writes Nothing as an
        ''' xsi:nil element, and a nil element reads back as Nothing.
        ''' </summary>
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
        ''' status follows mensaje (Order 1) and cannot be nil. Whether it is written or was present
        ''' in the reply is recorded in statusSpecified.
        ''' </summary>
        <System.Xml.Serialization.XmlElementAttribute(Order:=1)>  _
        Public Property status() As Integer
            Get
                Return Me.statusField
            End Get
            Set
                ' The field is stored before the event is raised, so a handler that reads status
                ' sees the new value.
                Me.statusField = value
                Me.RaisePropertyChanged("status")
            End Set
        End Property
        
        ''' <summary>
        ''' XmlIgnore keeps this flag out of the XML, and XmlSerializer pairs it with status by the
        ''' name-plus-Specified convention. For example, a reply holding only mensaje leaves status
        ''' 0 with this False, while one carrying status 0 leaves this True.
        ''' </summary>
        <System.Xml.Serialization.XmlIgnoreAttribute()>  _
        Public Property statusSpecified() As Boolean
            Get
                Return Me.statusFieldSpecified
            End Get
            Set
                ' When a Response is built in code, status is written only after this is set to
                ' True. Setting status alone leaves this False.
                Me.statusFieldSpecified = value
                Me.RaisePropertyChanged("statusSpecified")
            End Set
        End Property
        
        ''' <summary>
        ''' Every setter raises this event, even when the new value equals the old one, because none
        ''' of the setters compares values.
        ''' </summary>
        Public Event PropertyChanged As System.ComponentModel.PropertyChangedEventHandler Implements System.ComponentModel.INotifyPropertyChanged.PropertyChanged
        
        ''' <summary>
        ''' This is Protected so derived reply classes can raise the event for their own properties.
        ''' With no handler attached, RaiseEvent does nothing.
        ''' </summary>
        Protected Sub RaisePropertyChanged(ByVal propertyName As String)
            ' The sender is the Response itself, and the argument carries only the property name
            ' as written in the setter, for example "status".
            RaiseEvent PropertyChanged(Me, New System.ComponentModel.PropertyChangedEventArgs(propertyName))
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply of getTimbres, getTimbresImplementacion, getFoliosImplementacion and getFoliosEmisor.
    ''' Nothing here reads more than the base-class message and status.
    ''' </summary>
    <System.CodeDom.Compiler.GeneratedCodeAttribute("System.Xml", "4.8.9032.0"),  _
     System.SerializableAttribute(),  _
     System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.ComponentModel.DesignerCategoryAttribute("code"),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com/xsd")>  _
    Public Class ResponseTimbres
        Inherits Response
    End Class
    
    ''' <summary>
    ''' Request for ping: only the text q, no credentials.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="ping", WrapperNamespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=true)>  _
    Public Class pingRequest
        
        ''' <summary>
        ''' q is the only body member, sent as the single child of the ping wrapper. Nothing goes
        ''' out as an xsi:nil element instead of being dropped.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public q As String
        
        ''' <summary>
        ''' This leaves q at Nothing, which is sent as a nil element if the request goes out
        ''' unchanged.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' This sets the only member in one step, so a ping request needs just its text.
        ''' </summary>
        Public Sub New(ByVal q As String)
            MyBase.New
            Me.q = q
        End Sub
    End Class
    
    ''' <summary>
    ''' Request for getFecha: an empty wrapper element.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="getFecha", WrapperNamespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=true)>  _
    Public Class getFechaRequest
        
        ''' <summary>
        ''' The class has no fields, so the serialized body is only the getFecha wrapper element in
        ''' the utilerias namespace.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply of getTimbres: its one body member is the element named return.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="getTimbresResponse", WrapperNamespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=true)>  _
    Public Class getTimbresResponse
        
        ''' <summary>
        ''' The return element is in the utilerias namespace, while ResponseTimbres is declared in
        ''' the /xsd namespace by its XmlType attribute. A nil or missing element leaves this
        ''' Nothing, so read status only after checking it.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public [return] As CalraRen.com.sf.ws.Utilerias.ResponseTimbres
        
        ''' <summary>
        ''' This leaves return at Nothing until it is assigned or filled from a reply.
        ''' </summary>
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal [return] As CalraRen.com.sf.ws.Utilerias.ResponseTimbres)
            MyBase.New
            Me.[return] = [return]
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply of buscar: its one body member is the element named return.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="buscarResponse", WrapperNamespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=true)>  _
    Public Class buscarResponse
        
        ''' <summary>
        ''' This is typed ResponseBuscar, not the base Response. A missing or nil return gives
        ''' Nothing, not an empty object.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public [return] As CalraRen.com.sf.ws.Utilerias.ResponseBuscar
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal [return] As CalraRen.com.sf.ws.Utilerias.ResponseBuscar)
            MyBase.New
            Me.[return] = [return]
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply of agregarContrato: its one body member is the element named return.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="agregarContratoResponse", WrapperNamespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=true)>  _
    Public Class agregarContratoResponse
        
        ''' <summary>
        ''' This is declared as the base Response, so a reply carrying xsi:type for a class in the
        ''' XmlInclude list is read as that class. Test its runtime type before casting down.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public [return] As CalraRen.com.sf.ws.Utilerias.Response
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' This accepts any Response, including a derived instance, and stores it as given.
        ''' </summary>
        Public Sub New(ByVal [return] As CalraRen.com.sf.ws.Utilerias.Response)
            MyBase.New
            Me.[return] = [return]
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply of agregarContratoTipo: its one body member is the element named return.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="agregarContratoTipoResponse", WrapperNamespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=true)>  _
    Public Class agregarContratoTipoResponse
        
        ''' <summary>
        ''' This has the same base Response typing as agregarContratoResponse, so the same
        ''' runtime-type check applies before any downcast.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public [return] As CalraRen.com.sf.ws.Utilerias.Response
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal [return] As CalraRen.com.sf.ws.Utilerias.Response)
            MyBase.New
            Me.[return] = [return]
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply of generarPDF: its one body member is the element named return.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="generarPDFResponse", WrapperNamespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=true)>  _
    Public Class generarPDFResponse
        
        ''' <summary>
        ''' This is typed ResponsePDF, the same type as obtenerPDFResponse.return. Nothing means the
        ''' reply had no usable return element.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public [return] As CalraRen.com.sf.ws.Utilerias.ResponsePDF
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' This stores the ResponsePDF as given without inspecting it.
        ''' </summary>
        Public Sub New(ByVal [return] As CalraRen.com.sf.ws.Utilerias.ResponsePDF)
            MyBase.New
            Me.[return] = [return]
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply of obtenerPDF: its one body member is the element named return.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="obtenerPDFResponse", WrapperNamespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=true)>  _
    Public Class obtenerPDFResponse
        
        ''' <summary>
        ''' This is typed ResponsePDF, matching generarPDFResponse, so code that reads one PDF reply
        ''' also fits the other.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public [return] As CalraRen.com.sf.ws.Utilerias.ResponsePDF
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal [return] As CalraRen.com.sf.ws.Utilerias.ResponsePDF)
            MyBase.New
            Me.[return] = [return]
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply of getEstatusCFDIBase64: its one body member is the element named return.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="getEstatusCFDIBase64Response", WrapperNamespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=true)>  _
    Public Class getEstatusCFDIBase64Response
        
        ''' <summary>
        ''' This is typed CFDIResultadoCertificacion, the same as getEstatusCFDIResponse.return.
        ''' Nothing when the element is nil.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public [return] As CalraRen.com.sf.ws.Utilerias.CFDIResultadoCertificacion
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal [return] As CalraRen.com.sf.ws.Utilerias.CFDIResultadoCertificacion)
            MyBase.New
            Me.[return] = [return]
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply of agregarEmisor: its one body member is the element named return.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="agregarEmisorResponse", WrapperNamespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=true)>  _
    Public Class agregarEmisorResponse
        
        ''' <summary>
        ''' This is the base Response. Only mensaje, status and statusSpecified are reachable
        ''' without a cast.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public [return] As CalraRen.com.sf.ws.Utilerias.Response
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal [return] As CalraRen.com.sf.ws.Utilerias.Response)
            MyBase.New
            Me.[return] = [return]
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply of agregarEmisorBase64: its one body member is the element named return.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="agregarEmisorBase64Response", WrapperNamespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=true)>  _
    Public Class agregarEmisorBase64Response
        
        ''' <summary>
        ''' This is the base Response, the same reply shape as agregarEmisor.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public [return] As CalraRen.com.sf.ws.Utilerias.Response
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal [return] As CalraRen.com.sf.ws.Utilerias.Response)
            MyBase.New
            Me.[return] = [return]
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply of generarManifiesto: its one body member is the element named return.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="generarManifiestoResponse", WrapperNamespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=true)>  _
    Public Class generarManifiestoResponse
        
        ''' <summary>
        ''' This is typed ResponseManifiesto, which Response also lists by XmlInclude. The declared
        ''' type here already matches it, so no xsi:type is needed for the read.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public [return] As CalraRen.com.sf.ws.Utilerias.ResponseManifiesto
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal [return] As CalraRen.com.sf.ws.Utilerias.ResponseManifiesto)
            MyBase.New
            Me.[return] = [return]
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply of getFoliosImplementacion: its one body member is the element named return.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="getFoliosImplementacionResponse", WrapperNamespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=true)>  _
    Public Class getFoliosImplementacionResponse
        
        ''' <summary>
        ''' This is typed ResponseTimbres. That class adds nothing to Response, so mensaje and
        ''' status are all it yields.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public [return] As CalraRen.com.sf.ws.Utilerias.ResponseTimbres
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal [return] As CalraRen.com.sf.ws.Utilerias.ResponseTimbres)
            MyBase.New
            Me.[return] = [return]
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply of registraFirmaManifiesto: its one body member is the element named return.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="registraFirmaManifiestoResponse", WrapperNamespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=true)>  _
    Public Class registraFirmaManifiestoResponse
        
        ''' <summary>
        ''' This is the base Response for the signature registration reply. A nil element leaves it
        ''' Nothing.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public [return] As CalraRen.com.sf.ws.Utilerias.Response
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal [return] As CalraRen.com.sf.ws.Utilerias.Response)
            MyBase.New
            Me.[return] = [return]
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply of getFechaCorte: its one body member is the element named return.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="getFechaCorteResponse", WrapperNamespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=true)>  _
    Public Class getFechaCorteResponse
        
        ''' <summary>
        ''' This is typed ResponseFecha, which Response also names by XmlInclude.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public [return] As CalraRen.com.sf.ws.Utilerias.ResponseFecha
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal [return] As CalraRen.com.sf.ws.Utilerias.ResponseFecha)
            MyBase.New
            Me.[return] = [return]
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply of ping: its one body member is the element named return.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="pingResponse", WrapperNamespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=true)>  _
    Public Class pingResponse
        
        ''' <summary>
        ''' This is a plain String, not a Response, so the ping reply carries no status code.
        ''' Nothing when the element is nil.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public [return] As String
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' This sets the reply text directly, with no Response object around it.
        ''' </summary>
        Public Sub New(ByVal [return] As String)
            MyBase.New
            Me.[return] = [return]
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply of consultaAcuseRecepcion: its one body member is the element named return.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="consultaAcuseRecepcionResponse", WrapperNamespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=true)>  _
    Public Class consultaAcuseRecepcionResponse
        
        ''' <summary>
        ''' This is typed AcuseRecepcion, a type that does not come from Response in the XmlInclude
        ''' list.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public [return] As CalraRen.com.sf.ws.Utilerias.AcuseRecepcion
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal [return] As CalraRen.com.sf.ws.Utilerias.AcuseRecepcion)
            MyBase.New
            Me.[return] = [return]
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply of eliminaContratosEmisor: its one body member is the element named return.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="eliminaContratosEmisorResponse", WrapperNamespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=true)>  _
    Public Class eliminaContratosEmisorResponse
        
        ''' <summary>
        ''' This is typed ResponseContratosEmisores, which Response lists by XmlInclude.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public [return] As CalraRen.com.sf.ws.Utilerias.ResponseContratosEmisores
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal [return] As CalraRen.com.sf.ws.Utilerias.ResponseContratosEmisores)
            MyBase.New
            Me.[return] = [return]
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply of getTimbresImplementacion: its one body member is the element named return.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="getTimbresImplementacionResponse", WrapperNamespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=true)>  _
    Public Class getTimbresImplementacionResponse
        
        ''' <summary>
        ''' This is typed ResponseTimbres, the same as getTimbresResponse,
        ''' getFoliosImplementacionResponse and getFoliosEmisorResponse.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public [return] As CalraRen.com.sf.ws.Utilerias.ResponseTimbres
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal [return] As CalraRen.com.sf.ws.Utilerias.ResponseTimbres)
            MyBase.New
            Me.[return] = [return]
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply of getEstatusCFDI: its one body member is the element named return.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="getEstatusCFDIResponse", WrapperNamespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=true)>  _
    Public Class getEstatusCFDIResponse
        
        ''' <summary>
        ''' This is typed CFDIResultadoCertificacion, shared with getEstatusCFDIBase64Response.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public [return] As CalraRen.com.sf.ws.Utilerias.CFDIResultadoCertificacion
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal [return] As CalraRen.com.sf.ws.Utilerias.CFDIResultadoCertificacion)
            MyBase.New
            Me.[return] = [return]
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply of enviar: its one body member is the element named return.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="enviarResponse", WrapperNamespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=true)>  _
    Public Class enviarResponse
        
        ''' <summary>
        ''' This is typed ResponseEnvio. Nothing when the reply's return element is nil or absent.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public [return] As CalraRen.com.sf.ws.Utilerias.ResponseEnvio
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal [return] As CalraRen.com.sf.ws.Utilerias.ResponseEnvio)
            MyBase.New
            Me.[return] = [return]
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply of agregarUsuario: its one body member is the element named return.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="agregarUsuarioResponse", WrapperNamespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=true)>  _
    Public Class agregarUsuarioResponse
        
        ''' <summary>
        ''' This is the base Response, so the outcome is read from mensaje and from status together
        ''' with statusSpecified.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public [return] As CalraRen.com.sf.ws.Utilerias.Response
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal [return] As CalraRen.com.sf.ws.Utilerias.Response)
            MyBase.New
            Me.[return] = [return]
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply of getFoliosEmisor: its one body member is the element named return.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="getFoliosEmisorResponse", WrapperNamespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=true)>  _
    Public Class getFoliosEmisorResponse
        
        ''' <summary>
        ''' This is typed ResponseTimbres, so only the base message and status come back.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public [return] As CalraRen.com.sf.ws.Utilerias.ResponseTimbres
        
        Public Sub New()
            MyBase.New
        End Sub
        
        Public Sub New(ByVal [return] As CalraRen.com.sf.ws.Utilerias.ResponseTimbres)
            MyBase.New
            Me.[return] = [return]
        End Sub
    End Class
    
    ''' <summary>
    ''' Reply of agregarEmisorFirmaFiel: its one body member is the element named return.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThroughAttribute(),  _
     System.CodeDom.Compiler.GeneratedCodeAttribute("System.ServiceModel", "4.0.0.0"),  _
     System.ComponentModel.EditorBrowsableAttribute(System.ComponentModel.EditorBrowsableState.Advanced),  _
     System.ServiceModel.MessageContractAttribute(WrapperName:="agregarEmisorFirmaFielResponse", WrapperNamespace:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", IsWrapped:=true)>  _
    Public Class agregarEmisorFirmaFielResponse
        
        ''' <summary>
        ''' This is the base Response, the same reply shape as the other agregarEmisor operations.
        ''' </summary>
        <System.ServiceModel.MessageBodyMemberAttribute([Namespace]:="http://utilerias.timbrado.ws.cfdi.solucionfactible.com", Order:=0),  _
         System.Xml.Serialization.XmlElementAttribute(IsNullable:=true)>  _
        Public [return] As CalraRen.com.sf.ws.Utilerias.Response
        
        Public Sub New()
            MyBase.New
        End Sub
        
        ''' <summary>
        ''' This stores the given Response, base or derived, without checking it.
        ''' </summary>
        Public Sub New(ByVal [return] As CalraRen.com.sf.ws.Utilerias.Response)
            MyBase.New
            Me.[return] = [return]
        End Sub
    End Class
End Namespace
