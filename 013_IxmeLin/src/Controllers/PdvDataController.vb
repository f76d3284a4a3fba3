' Serves four Web API endpoints over point-of-sale data: fetch a report, upload report data for a
' client and branch, fetch one day of data for a client and branch, and query a version. Most
' actions follow the same path: start a stopwatch, validate and zero-pad the route identifiers,
' check credentials with UserAuthorization.ValidateUser, and then call a repository class that
' returns JSON text. That JSON is deserialized only to read its status field. The status is mapped
' to an HTTP code, and the original text is sent back unchanged as the body. Each request gets a
' GUID session id that links its log lines and is passed to the repository.
Imports System.Net
Imports System.Net.Http
Imports System.Security.Claims
Imports System.Text
Imports System.Threading.Tasks
Imports System.Web.Http
Imports System.Web.UI
Imports Newtonsoft.Json
Imports Swagger.Net.Annotations
Imports CalraRen
Imports IxmeLin.UserAuthorization
Imports System.Web.Http.Description

Namespace Controllers
''' <summary>
''' These class-level attributes apply to every action. MyAuthorize limits callers to the admins or
''' reports roles, except where an action overrides authorization.
''' </summary>
<SwaggerResponse(HttpStatusCode.Unauthorized, "Ha sido negada esta solicitud por falta de autorizacion.")>
<SwaggerResponse(HttpStatusCode.Forbidden, "No tiene permisos para esta solicitud.")>
<SwaggerResponse(HttpStatusCode.BadRequest, "Error en solicitud.")>
<SwaggerResponse(HttpStatusCode.InternalServerError, "Error de aplicacion interno.")>
<MyAuthorize(Roles:="admins,reports")>
Public Class PdvDataController
    Inherits System.Web.Http.ApiController

    ' GET pdvdata/{reporte}
    <ResponseType(GetType(dataResponse))>
    <SwaggerProduces("application/json")>
    <HttpGet>
    <Route("pdvdata/{reporte}")>
    Public Async Function [Get](reporte As String) As Task(Of IHttpActionResult)    'Completos
        ' Here the stopwatch only feeds the debug log line at the end.
        Dim swTimer As New Stopwatch
        swTimer.Start
        ' A null report identifier becomes "00" before it is sent to Pdv_Data.
        If IsNothing(reporte) Then
            reporte = "00"
        End If

        ' The body returned to the caller is this exact string. The deserialized object is used
        ' only to choose the status code.
        Dim jsonTicket As String = Await New Pdv_Data().GetData(reporte)     'con parametro
        Dim oTicket = JsonConvert.DeserializeObject(Of dataGetResponse)(jsonTicket, WebApi_JSONDecimalSettings)     'Procesa datos e pone nuevamente en json opcion 
        Dim response As HttpResponseMessage
        ' Only status "200" gives OK. Any other value gives 500, but the body still carries the
        ' repository's JSON so the caller can see the details.
        If oTicket.status = "200" Then
            response = Request.CreateResponse(HttpStatusCode.OK)
        Else
            response = Request.CreateResponse(HttpStatusCode.InternalServerError) 'InternalServerError, para desarrollo mensajes completos
        End If
        response.Content = New StringContent(jsonTicket, Encoding.UTF8, "application/json")
        ' The Location header echoes the request URI, as in every action here.
        response.Headers.Location = New Uri(Request.RequestUri.ToString())
        swTimer.Stop()
        ' Elapsed milliseconds are zero-padded to eight characters, so 42 ms is logged as
        ' "00000042".
        If mBolDebugLog Then
            WriteActivityLog("Controller GET PdvData, reporte: " & reporte & " Time Elapsed: " & swTimer.ElapsedMilliseconds.ToString.PadLeft(8, "0") & " ms", 3, Nothing)
        End If
        Return ResponseMessage(response)
    End Function

    ' POST:
    <ResponseType(GetType(UploadDataResponse))>
    <SwaggerProduces("application/json")>
    <HttpPost>
    <Route("uploadreports/{cliente}/{sucursal}")>
    Public Async Function PostReportsData(<FromBody> value As ReportsSendData, cliente As String, sucursal As String) As Task(Of IHttpActionResult)
        ' This GUID is fresh for each request. It appears in every log line for the request and is
        ' handed to the repository.
        Dim sessionId As String = Guid.NewGuid().ToString
        Dim ipAddress As String
        Dim swTimer As New Stopwatch
        swTimer.Start
        ipAddress = WebApi_GetIpAddress.GetIpAddress()
        Dim numCliente As Integer
        ' The client id must parse as an Integer and is normalized to six digits, so "42" becomes
        ' "000042". A value that already has six or more characters keeps its length.
        If IsNumeric(cliente) AndAlso Integer.TryParse(cliente, numCliente) Then
            cliente = numCliente.ToString().PadLeft(6, "0")
        Else
            ' A bad identifier is logged with its raw value and rejected with a bodyless 400,
            ' before any credential check.
            WriteUploadActivityLog("SessionID: " & sessionId & " -- " & ipAddress & " -- " & "ERROR REQUEST POST uploadData --> client: " & cliente & " sucursal: " & sucursal & ".", 1)
            Dim responseError As HttpResponseMessage = Request.CreateResponse(HttpStatusCode.BadRequest)
            responseError.Headers.Location = New Uri(Request.RequestUri.ToString())
            Return ResponseMessage(responseError)
        End If

        Dim numSucursal As Integer
        ' The branch id must also be non-negative. It is padded to three digits, so "7" becomes
        ' "007".
        If IsNumeric(sucursal) AndAlso Integer.TryParse(sucursal, numSucursal) AndAlso numSucursal >= 0 Then
            sucursal = numSucursal.ToString().PadLeft(3, "0")
        Else
            WriteUploadActivityLog("SessionID: " & sessionId & " -- " & ipAddress & " -- " & "ERROR REQUEST POST uploadData --> sucursal: " & sucursal & " cliente: " & cliente & ".", 1)
            Dim responseError As HttpResponseMessage = Request.CreateResponse(HttpStatusCode.BadRequest)
            responseError.Headers.Location = New Uri(Request.RequestUri.ToString())
            Return ResponseMessage(responseError)
        End If

        ' The HTTP method name and the path with query string go to the repository together with
        ' the user's identity.
        Dim oControl As String = ActionContext.Request.Method.ToString()
        Dim oURI As String = ActionContext.Request.RequestUri.PathAndQuery
        ' Validation runs only after both identifiers pass, so malformed routes never reach the
        ' credential check.
        Dim resUser As UserValidation = Await UserAuthorization.ValidateUser(User, Request, sessionId, ipAddress, False)     'Valida User por BasicAuthentication
        If resUser.status = False Then
            ' The failure response prepared by the validator is returned as is.
            Return ResponseMessage(resUser.response)    '400, 511, 401
        End If

        Dim currentUser As User_Data = resUser.user
        ' The bound body is serialized back to JSON. That string is what gets uploaded and what
        ' the size in the log measures.
        Dim reportsJsonString As String = JsonConvert.SerializeObject(value).ToString()

        Dim jsonTicket As String = Await New Pdv_UploadRep().UploadData(reportsJsonString, cliente, sucursal, sessionId, ipAddress, oURI, currentUser.userid, currentUser.user, oControl)

        Dim oTicket = JsonConvert.DeserializeObject(Of UploadDataResponse)(jsonTicket, WebApi_JSONDecimalSettings)     'Procesa datos e pone nuevamente en json opcion 
        Dim response As HttpResponseMessage

        ' oStatus is a String but is assigned integers through implicit conversion. It is used
        ' only in the log line.
        Dim oStatus As String
        ' Status "200" maps to OK and "403" to Forbidden. Anything else becomes 500.
        If oTicket.status = "200" Then
            response = Request.CreateResponse(HttpStatusCode.OK)
            oStatus = 200
        ElseIf oTicket.status = "403" Then
            response = Request.CreateResponse(HttpStatusCode.Forbidden)
            oStatus = 403
        Else
            response = Request.CreateResponse(HttpStatusCode.InternalServerError) 'InternalServerError, para desarrollo mensajes completos
            oStatus = 500
        End If

        response.Content = New StringContent(jsonTicket, Encoding.UTF8, "application/json")
        response.Headers.Location = New Uri(Request.RequestUri.ToString())

        swTimer.Stop()
        Dim nSize As Integer
        ' The ASCII byte count is one byte per character, so it equals the string length. Any
        ' exception makes the logged size 0 instead of failing the request.
        Try
            nSize = Encoding.ASCII.GetByteCount(reportsJsonString)
        Catch ex As Exception
            nSize = 0
        End Try
        ' This line is written for every upload that reaches the repository, whatever its status.
        ' The size is formatted with the current culture's group separators and right-aligned to
        ' ten characters.
        WriteUploadActivityLog("SessionID: " & sessionId & " -- " & ipAddress & " -- " & "User: " & currentUser.user & " -- " & "REQUEST POST " & "uploadData, client: " & cliente & " sucursal: " & sucursal & ", status: " & oStatus.ToString & " Time Elapsed: " & swTimer.ElapsedMilliseconds.ToString.PadLeft(8, "0") & " ms" & " size: " & nSize.ToString("N0").PadLeft(10, " ") & " bytes.", 1)
        Return ResponseMessage(response)
    End Function

    '   Se trae la data del cliente y sucursal dados por día entero, según la fecha (ej. 20200316).

    ' GET: data/{cliente}/{sucursal}?fecha=
    <ResponseType(GetType(AllDataResponseSwaggerUI))>
    <SwaggerProduces("application/json")>
    <HttpGet>
    <Route("data/{cliente}/{sucursal}")>
    Public Async Function GetData(cliente As String, sucursal As String, Optional fecha As String = "now") As Task(Of IHttpActionResult)

        Dim sessionId As String = Guid.NewGuid().ToString
        Dim ipAddress As String
        Dim swTimer As New Stopwatch
        swTimer.Start
        ipAddress = WebApi_GetIpAddress.GetIpAddress()
        Dim oControl As String = ActionContext.Request.Method.ToString()
        Dim oURI As String = ActionContext.Request.RequestUri.PathAndQuery

        ' The default "now" is replaced by today's local date. For example, 16 March 2020 becomes
        ' "20200316".
        If fecha = "now" Then
            fecha = Date.Now.ToString("yyyyMMdd")
        End If
        ' Only the output of GetDigits is validated and sent to the repository. The raw fecha
        ' appears only in log lines.
        Dim fechaDigits As String = GetDigits(fecha)
        ' The date is checked before the client and branch. Each rejection path logs all three raw
        ' values with the same message.
        If Not IsNumeric(fechaDigits) Then
            WriteUploadActivityLog("SessionID: " & sessionId & " -- " & ipAddress & " -- " & "ERROR REQUEST GET Data ==> client: " & cliente & " sucursal: " & sucursal & " fecha: " & fecha & ".", 1)
            Dim responseError As HttpResponseMessage = Request.CreateResponse(HttpStatusCode.BadRequest)
            responseError.Headers.Location = New Uri(Request.RequestUri.ToString())
            Return ResponseMessage(responseError)
        End If

        Dim numCliente As Integer
        If IsNumeric(cliente) AndAlso Integer.TryParse(cliente, numCliente) Then
            cliente = numCliente.ToString().PadLeft(6, "0")
        Else
            WriteUploadActivityLog("SessionID: " & sessionId & " -- " & ipAddress & " -- " & "ERROR REQUEST GET Data ==> client: " & cliente & " sucursal: " & sucursal & " fecha: " & fecha & ".", 1)
            Dim responseError As HttpResponseMessage = Request.CreateResponse(HttpStatusCode.BadRequest)
            responseError.Headers.Location = New Uri(Request.RequestUri.ToString())
            Return ResponseMessage(responseError)
        End If

        Dim numSucursal As Integer
        ' These are the same branch rules as the upload action: non-negative, padded to three
        ' digits.
        If IsNumeric(sucursal) AndAlso Integer.TryParse(sucursal, numSucursal) AndAlso numSucursal >= 0 Then
            sucursal = numSucursal.ToString().PadLeft(3, "0")
        Else
            WriteUploadActivityLog("SessionID: " & sessionId & " -- " & ipAddress & " -- " & "ERROR REQUEST GET Data ==> client: " & cliente & " sucursal: " & sucursal & " fecha: " & fecha & ".", 1)
            Dim responseError As HttpResponseMessage = Request.CreateResponse(HttpStatusCode.BadRequest)
            responseError.Headers.Location = New Uri(Request.RequestUri.ToString())
            Return ResponseMessage(responseError)
        End If

        ' Credentials are checked only after all three inputs are accepted.
        Dim resUser As UserValidation = Await UserAuthorization.ValidateUser(User, Request, sessionId, ipAddress, False)     'Valida User por BasicAuthentication
        If resUser.status = False Then
            Return ResponseMessage(resUser.response)    '400, 511, 401
        End If

        Dim currentUser As User_Data = resUser.user

        ' The repository receives the padded identifiers, the digit-only date and the caller's
        ' identity.
        Dim ticketData As String = Await New PdvDataRep().GetData(cliente, sucursal, fechaDigits, sessionId, ipAddress, oURI, currentUser.userid, currentUser.user, oControl)

        Dim oData = JsonConvert.DeserializeObject(Of AllDataResponse)(ticketData, WebApi_JSONDecimalSettings)     'Procesa datos e pone nuevamente en json opcion 
        Dim response As HttpResponseMessage
        Dim oStatus As String
        ' The mapping has four outcomes: "200" to OK, "404" to NotFound, "500" to
        ' InternalServerError, and any other status to NotImplemented (501).
        If oData.status = "200" Then
            response = Request.CreateResponse(HttpStatusCode.OK)
            oStatus = 200
        ElseIf oData.status = "404" Then
            response = Request.CreateResponse(HttpStatusCode.NotFound)
            oStatus = 404
        ElseIf oData.status = "500" Then
            response = Request.CreateResponse(HttpStatusCode.InternalServerError)  'InternalServerError, para desarrollo mensajes completos
            oStatus = 500
        Else
            response = Request.CreateResponse(HttpStatusCode.NotImplemented)
            oStatus = 501
        End If

        response.Content = New StringContent(ticketData, Encoding.UTF8, "application/json")
        response.Headers.Location = New Uri(Request.RequestUri.ToString())
        swTimer.Stop()
        Dim nSize As Integer
        Try
            ' The size logged here is the outgoing response JSON, counted in UTF-8 bytes.
            nSize = Encoding.UTF8.GetByteCount(ticketData)
        Catch ex As Exception
            nSize = 0
        End Try
        ' The log line records the status code sent, not the repository's raw status string.
        WriteUploadActivityLog("SessionID: " & sessionId & " -- " & ipAddress & " -- " & "User: " & currentUser.user & " -- " & "REQUEST GET GetData, client: " & cliente & " sucursal: " & sucursal & ", status: " & oStatus.ToString & " Time Elapsed: " & swTimer.ElapsedMilliseconds.ToString.PadLeft(8, "0") & " ms" & " size: " & nSize.ToString("N0").PadLeft(10, " ") & " bytes.", 1)
        Return ResponseMessage(response)
    End Function

    ''' <summary>
    ''' OverrideAuthorization makes this action ignore the class-level role filter. ValidateUser
    ''' below still requires valid credentials.
    ''' </summary>
    <ResponseType(GetType(VersionResponse))>
    <OverrideAuthorization>
    <SwaggerProduces("application/json")>
    <HttpGet>
    <Route("version/{sys}")>
    Public Async Function GetVersion(sys As String) As Task(Of IHttpActionResult)

        Dim sessionId As String = Guid.NewGuid().ToString
        Dim ipAddress As String
        Dim swTimer As New Stopwatch
        swTimer.Start
        ipAddress = WebApi_GetIpAddress.GetIpAddress()
        Dim oControl As String = ActionContext.Request.Method.ToString()
        Dim oURI As String = ActionContext.Request.RequestUri.PathAndQuery
        ' There is no check on sys; it goes straight to Sft_Version after the user is validated.
        Dim resUser As UserValidation = Await UserAuthorization.ValidateUser(User, Request, sessionId, ipAddress, False)     'Valida User por BasicAuthentication
        If resUser.status = False Then
            Return ResponseMessage(resUser.response)
        End If
        Dim currentUser As User_Data = resUser.user
        Dim versionData As String = Await New Sft_Version().VersionData(sys, sessionId, ipAddress, oURI, currentUser.userid, currentUser.user, oControl)
        Dim oVersion = JsonConvert.DeserializeObject(Of VersionResponse)(versionData, WebApi_JSONDecimalSettings)     'Procesa datos e pone nuevamente en json opcion 
        Dim response As HttpResponseMessage
        ' Both "200" and "202" produce OK. Any other status produces 500, with the repository JSON
        ' still sent as the body.
        If oVersion.status = "200" Or oVersion.status = "202" Then
            response = Request.CreateResponse(HttpStatusCode.OK)
        Else
            response = Request.CreateResponse(HttpStatusCode.InternalServerError) 'InternalServerError, para desarrollo mensajes completos
        End If
        response.Content = New StringContent(versionData, Encoding.UTF8, "application/json")
        response.Headers.Location = New Uri(Request.RequestUri.ToString())
        swTimer.Stop()
        Return ResponseMessage(response)
    End Function

End Class
End Namespace
