' Serves read-only HTTP GET endpoints that return a report catalogue, a branch list and single
' report results, each in a plain route and in a per-client route that starts with a client code.
' The public actions only check and normalize route values, then hand off to three private
' workers. Each worker follows the same sequence: start a stopwatch, create a session GUID, run
' UserAuthorization.ValidateUser and then ValidateUserMSSQL, log the request, get a JSON string
' from CalraRen.Pdv_Reports, wrap it in a response, and write activity and response logs. An empty
' cliente string is what tells every worker to take the non-client path.
Imports System.Net.Http.Formatting
Imports System.Text
Imports System.Web.Http
Imports System.Web.Http.Description
Imports System.Net
Imports System.Net.Http
Imports Newtonsoft.Json
Imports System.Web.Http.Cors
Imports Swagger.Net.Annotations

Namespace Controllers
    ' OJO CON EL ORDEN EN QUE SE DEFINEN LAS RUTAS, SI QUEREMOS QUE LA PRIMER OPCION SEA GENERAL Y LA SEGUNDA PARTICULAR NO FUNCIONA PARA RUTAS DE APPS
    ' LAS RUTAS ESPECIFICAS SON SOLO PARA TRUNK NO FUNCIONA EN RETAIL
    <MyAuthorize(Roles:="admins,reports")>
    <SwaggerResponse(HttpStatusCode.Unauthorized, "Ha sido negada esta solicitud por falta de autorizacion.")>
    <SwaggerResponse(HttpStatusCode.Forbidden, "No tiene permisos para esta solicitud.")>
    <SwaggerResponse(HttpStatusCode.BadRequest, "Error en solicitud.")>
    <SwaggerResponse(HttpStatusCode.InternalServerError, "Error de aplicacion interno.")>
    Public Class ReportesController
        Inherits ApiController

        ''' <summary>
        ''' Devuelve el listado de reportes disponibles
        ''' </summary>
        ''' <returns>Devuelve un array JSON con los reportes y demas informacion relevante</returns>
        ''' <remarks></remarks>
        <Route("reports")>
        <HttpGet()>
        <SwaggerProduces("application/json")>
        <ResponseType(GetType(ListsResponse))>
        Public Async Function GetReportsList(Optional ByVal userid As String = "", Optional ByVal deviceid As String = "") As Task(Of IHttpActionResult)
            ' An empty cliente makes the worker take its plain branch, both in the log wording and
            ' in the value handed to Pdv_Reports.
            Dim evento As HttpResponseMessage = Await GetReportsListResponse("", userid, deviceid)
            ' ResponseMessage sends the already built HttpResponseMessage as it is, so the status,
            ' headers and content set by the worker reach the caller unchanged.
            Return ResponseMessage(evento)
        End Function

        ''' <summary>
        ''' Devuelve el listado de sucursales disponibles
        ''' </summary>
        ''' <returns>Devuelve un array JSON con las sucursales</returns>
        ''' <remarks></remarks>
        <Route("sucursales")>
        <HttpGet()>
        <SwaggerProduces("application/json")>
        <ResponseType(GetType(ListsResponse))>
        Public Async Function GetSuc(Optional ByVal userid As String = "", Optional ByVal deviceid As String = "") As Task(Of IHttpActionResult)
            ' This follows the same empty-cliente rule as the report list, but the worker asks
            ' Pdv_Reports for branches instead of reports.
            Dim evento As HttpResponseMessage = Await GetReportsSuc("", userid, deviceid)
            Return ResponseMessage(evento)
        End Function

        ''' <summary>
        ''' Devuelve la informacion solicitada del reporte indicado 
        ''' </summary>
        ''' <returns>Devuelve la información del reporte requerido o,
        ''' Devuelve un PDF con el reporte solicitado o,
        ''' Envía por mail en formato PDF el reporte solicitado y niega la llamada
        ''' </returns>
        ''' <remarks></remarks>
        <Route("reports/{reporte}/{sucursal}")>
        <HttpGet()>
        <SwaggerProduces("application/json")>
        <ResponseType(GetType(ReportsResponse))>
        Public Async Function GetReport(ByVal reporte As String, ByVal sucursal As String, Optional ByVal userid As String = "", Optional ByVal deviceid As String = "", Optional ByVal pdf As String = "0", Optional ByVal realtime As String = "0", Optional group As String = "") As Task(Of IHttpActionResult)
            ' The empty string sits in the cliente position and selects the plain path. When the
            ' query omits pdf and realtime they stay "0", and these values and group are passed on
            ' without any check here.
            Dim evento As HttpResponseMessage = Await GetReportResponse(reporte, sucursal, userid, deviceid, pdf, realtime, "", group)
            Return ResponseMessage(evento)
        End Function
        ''' <summary>
        ''' Devuelve el listado de reportes disponibles para cloud
        ''' </summary>
        ''' <param name="cliente">Codigo del comercio</param>
        ''' <returns>Devuelve un array JSON con los reportes y demas informacion relevante</returns>
        ''' <remarks></remarks>
        <Route("{cliente}/reports")>
        <HttpGet()>
        <SwaggerProduces("application/json")>
        <ResponseType(GetType(ListsResponse))>
        Public Async Function GetReportsListCloud(ByVal cliente As String, Optional ByVal userid As String = "", Optional ByVal deviceid As String = "") As Task(Of IHttpActionResult)
            ' This holds the integer form of the client code. Only the padded string built from it
            ' continues down the pipeline.
            Dim clientenum As Integer
            ' IsNumeric accepts the text and CInt converts it, so leading zeros and rounding
            ' disappear before padding. For example, "42" and "0042" both become 42 and then
            ' "000042". A fractional value such as "12.6" rounds to 13, giving "000013".
            If IsNumeric(cliente) Then
                clientenum = CInt(cliente)
                ' The code is left-padded to six characters. A number that already has six or more
                ' digits passes through unchanged, for example 1234567 stays "1234567".
                cliente = clientenum.ToString.PadLeft(6, "0"c)
            Else
                ' A non-numeric client code gets a 400 with no body. This happens before any
                ' authorization or logging runs, so such a request leaves no activity-log entry.
                Dim eventB As HttpResponseMessage = Request.CreateResponse(HttpStatusCode.BadRequest)
                eventB.Headers.Location = New Uri(Request.RequestUri.ToString)
                Return ResponseMessage(eventB)
            End If
            ' A non-empty, six-digit cliente makes the worker log and query on its client branch.
            Dim evento As HttpResponseMessage = Await GetReportsListResponse(cliente, userid, deviceid)
            Return ResponseMessage(evento)
        End Function

        ''' <summary>
        ''' Devuelve el listado de sucursales disponibles para cloud
        ''' </summary>
        ''' <param name="cliente">Codigo del comercio</param>
        ''' <returns>Devuelve un array JSON con las sucursales</returns>
        ''' <remarks></remarks>
        <Route("{cliente}/sucursales")>
        <HttpGet()>
        <SwaggerProduces("application/json")>
        <ResponseType(GetType(ListsResponse))>
        Public Async Function GetSucCloud(ByVal cliente As String, Optional ByVal userid As String = "", Optional ByVal deviceid As String = "") As Task(Of IHttpActionResult)
            ' This normalizes the client code in the same way as the report list, so "7" reaches
            ' the branch worker as "000007".
            Dim clientenum As Integer
            If IsNumeric(cliente) Then
                clientenum = CInt(cliente)
                cliente = clientenum.ToString.PadLeft(6, "0"c)
            Else
                ' A non-numeric client code is refused with 400 before authorization. The Location
                ' header just repeats the request URI.
                Dim eventB As HttpResponseMessage = Request.CreateResponse(HttpStatusCode.BadRequest)
                eventB.Headers.Location = New Uri(Request.RequestUri.ToString)
                Return ResponseMessage(eventB)
            End If
            ' The padded cliente is the only thing that separates this call from the plain branch
            ' list.
            Dim evento As HttpResponseMessage = Await GetReportsSuc(cliente, userid, deviceid)
            Return ResponseMessage(evento)
        End Function


        ''' <summary>
        ''' This is the per-client form of GetReport. The client code is the first route segment and
        ''' is padded to six digits before the shared report worker runs.
        ''' </summary>
        <Route("{cliente}/reports/{reporte}/{sucursal}")>
        <HttpGet()>
        <SwaggerProduces("application/json")>
        <ResponseType(GetType(ReportsResponse))>
        Public Async Function GetReportCloud(ByVal cliente As String, ByVal reporte As String, ByVal sucursal As String, Optional ByVal userid As String = "", Optional ByVal deviceid As String = "", Optional ByVal pdf As String = "0", Optional ByVal realtime As String = "0", Optional group As String = "") As Task(Of IHttpActionResult)
            Dim clientenum As Integer
            ' The check here is the same IsNumeric, CInt and pad sequence used by the other client
            ' routes, so all three agree on the client-code format.
            If IsNumeric(cliente) Then
                clientenum = CInt(cliente)
                cliente = clientenum.ToString.PadLeft(6, "0"c)
            Else
                Dim eventB As HttpResponseMessage = Request.CreateResponse(HttpStatusCode.BadRequest)
                eventB.Headers.Location = New Uri(Request.RequestUri.ToString)
                Return ResponseMessage(eventB)
            End If

            ' The padded cliente goes in the seventh argument. Here reporte and sucursal are still
            ' raw text, because the worker validates and pads them.
            Dim evento As HttpResponseMessage = Await GetReportResponse(reporte, sucursal, userid, deviceid, pdf, realtime, cliente, group)
            Return ResponseMessage(evento)
        End Function


        ''' <summary>
        ''' This worker handles the report catalogue for both the plain and the client routes. It
        ''' returns a ready HttpResponseMessage, and the caller only wraps it.
        ''' </summary>
        Private Async Function GetReportsListResponse(Optional ByVal cliente As String = "", Optional ByVal userid As String = "", Optional ByVal deviceid As String = "") As Task(Of HttpResponseMessage)
            'Inicio variable reloj para controlar el tiempo que dura el proceso
            Dim ReloadCounter As Stopwatch = New Stopwatch()
            ' The stopwatch covers both validations and the Pdv_Reports call, so the logged time
            ' is the total handling time up to the moment the response is built.
            ReloadCounter.Start()

            ' A new GUID per request links the activity-log lines with the three response-log
            ' lines. It is also passed to both validations and to Pdv_Reports.
            Dim sessionId As String = Guid.NewGuid.ToString
            Dim ipaddress As String = GetIpAddress()
            Dim Metodo As String = Me.ActionContext.Request.Method.ToString
            Dim RequestPath As String = Me.ActionContext.Request.RequestUri.PathAndQuery

            ' The first check uses the request principal. On failure, its prepared response is
            ' returned as it is, and this worker writes nothing to the logs.
            Dim uservalidation As UserValidation = Await UserAuthorization.ValidateUser(Me.User, Me.Request, sessionId, ipaddress, False)
            If Not uservalidation.status Then
                Return uservalidation.response
            End If
            Dim UserData As User_Data = uservalidation.user
            ' The second check uses the userid query value instead of the principal. When the
            ' query omits userid, the empty default is passed unchanged, and the result of the
            ' check decides whether the request continues.
            Dim uservalidationMsSQL As UserValidation = Await UserAuthorization.ValidateUserMSSQL(userid, Me.Request, sessionId, ipaddress, False)
            If Not uservalidationMsSQL.status Then
                Return uservalidationMsSQL.response
            End If
            ' The branch on cliente only changes the log text. The plain form leaves out userid
            ' and deviceid.
            If String.IsNullOrEmpty(cliente) Then
                WebApi_VarsSubsFunc.WriteActivityLog("SessionID: " & sessionId & " -- " & ipaddress & " -- User: " & UserData.user & " -- REQUEST GET ReportsList.", 1, Nothing)
            Else
                WebApi_VarsSubsFunc.WriteActivityLog("SessionID: " & sessionId & " -- " & ipaddress & " -- User: " & UserData.user & " -- REQUEST GET CloudReportsList, cliente: " & cliente & ", userId: " & userid & ", deviceId: " & deviceid & ".", 1, Nothing)
            End If

            ' Pdv_Reports returns the response body as a string. This worker does not parse it, so
            ' once the call returns the status is always 200, whatever the string says.
            Dim response As String = Await New CalraRen.Pdv_Reports().GetReportsList(sessionId, ipaddress, RequestPath, UserData.userid, UserData.user, Metodo, cliente, userid, deviceid)


            Dim eventA As HttpResponseMessage = Request.CreateResponse(HttpStatusCode.OK)
            eventA.Content = New StringContent(response, Encoding.UTF8, "application/json")
            ' Location echoes the request URI, and Connection: close asks that the connection not
            ' be reused after this response.
            eventA.Headers.Location = New Uri(Request.RequestUri.ToString)
            eventA.Headers.Add("Connection", "close")
            ' The timer stops after the response is built but before the logs are written, so the
            ' time spent logging is not included in the reported figures.
            ReloadCounter.Stop()
            If String.IsNullOrEmpty(cliente) Then
                ' In this worker both time figures read the same stopwatch. Only the single-report
                ' worker keeps a separate authorization timer.
                WebApi_VarsSubsFunc.WriteActivityLog("IP ADDR: " & ipaddress & " -- Controller GET Reports: LIST Time Elapsed: " & ReloadCounter.ElapsedMilliseconds.ToString.PadLeft(8, "0"c) & " ms User: " & UserData.user & ", Time Users elapsed: " & ReloadCounter.ElapsedMilliseconds.ToString.PadLeft(8, "0"c) & " ms", 3, Nothing)
            Else
                WebApi_VarsSubsFunc.WriteActivityLog("IP ADDR: " & ipaddress & " -- Controller GET Cloud Reports: LIST Time Elapsed: " & ReloadCounter.ElapsedMilliseconds.ToString.PadLeft(8, "0"c) & " ms User: " & UserData.user & ", cliente: " & cliente & ", Time Users elapsed: " & ReloadCounter.ElapsedMilliseconds.ToString.PadLeft(8, "0"c) & " ms", 3, Nothing)
            End If
            ' The value -1 stays in place if counting throws, for example when response is
            ' Nothing. ASCII encoding counts one byte per character, so "ñandú" counts 5 even
            ' though its UTF-8 body is 7 bytes.
            Dim resplength As Integer = -1
            Try
                Dim EncodASCII As System.Text.Encoding = System.Text.Encoding.ASCII
                resplength = EncodASCII.GetByteCount(response)
            Catch ex As Exception
            End Try
            ' Three response-log lines are written, all keyed by sessionId: the request line, then
            ' the caller identifiers, then the status, timing, size and full body.
            WebApi_VarsSubsFunc.WriteReportsResponsesLog("SessionID " & sessionId & " | " & ipaddress & " | REQUEST " & Metodo & " | " & RequestPath, 1, Nothing)
            WebApi_VarsSubsFunc.WriteReportsResponsesLog("SessionID " & sessionId & " | " & userid & " | " & deviceid & " | cln " & cliente, 1, Nothing)
            ' The "N0" format adds culture group separators and then pads to width 7. For example,
            ' 12345 becomes " 12,345" under an English culture, and -1 becomes "     -1".
            WebApi_VarsSubsFunc.WriteReportsResponsesLog("SessionID " & sessionId & " | " & eventA.StatusCode & " | time elapsed " & ReloadCounter.ElapsedMilliseconds.ToString.PadLeft(8, "0"c) & " ms | size " & resplength.ToString("N0").PadLeft(7, " "c) & " bytes | Response =>" & vbCrLf & response, 1, Nothing)
            Return eventA
        End Function

        ''' <summary>
        ''' This worker builds the branch list and mirrors GetReportsListResponse step by step. Only
        ''' the Pdv_Reports method and the log texts differ.
        ''' </summary>
        Private Async Function GetReportsSuc(Optional ByVal cliente As String = "", Optional ByVal userid As String = "", Optional ByVal deviceid As String = "") As Task(Of HttpResponseMessage)
            'Inicio variable reloj para controlar el tiempo que dura el proceso
            Dim ReloadCounter As Stopwatch = New Stopwatch()
            ReloadCounter.Start()

            Dim sessionId As String = Guid.NewGuid.ToString
            Dim ipaddress As String = GetIpAddress()
            Dim Metodo As String = Me.ActionContext.Request.Method.ToString
            Dim RequestPath As String = Me.ActionContext.Request.RequestUri.PathAndQuery

            ' The principal is checked first, and its failure response goes back untouched before
            ' any activity is logged.
            Dim uservalidation As UserValidation = Await UserAuthorization.ValidateUser(Me.User, Me.Request, sessionId, ipaddress, False)
            If Not uservalidation.status Then
                Return uservalidation.response
            End If
            Dim UserData As User_Data = uservalidation.user


            ' The userid from the query is checked separately from the principal and can reject
            ' the request on its own.
            Dim uservalidationMsSQL As UserValidation = Await UserAuthorization.ValidateUserMSSQL(userid, Me.Request, sessionId, ipaddress, False)
            If Not uservalidationMsSQL.status Then
                Return uservalidationMsSQL.response
            End If
            If String.IsNullOrEmpty(cliente) Then
                WebApi_VarsSubsFunc.WriteActivityLog("SessionID: " & sessionId & " -- " & ipaddress & " -- User: " & UserData.user & " -- REQUEST GET SucList.", 1, Nothing)
            Else
                WebApi_VarsSubsFunc.WriteActivityLog("SessionID: " & sessionId & " -- " & ipaddress & " -- User: " & UserData.user & " -- REQUEST GET CloudSucList, cliente: " & cliente & ", userId: " & userid & ", deviceId: " & deviceid & ".", 1, Nothing)
            End If

            ' The branch list comes back as a JSON string and is sent unparsed with status 200.
            Dim response As String = Await New CalraRen.Pdv_Reports().GetSucList(sessionId, ipaddress, RequestPath, UserData.userid, UserData.user, Metodo, cliente, userid, deviceid)


            Dim eventA As HttpResponseMessage = Request.CreateResponse(HttpStatusCode.OK)
            eventA.Content = New StringContent(response, Encoding.UTF8, "application/json")
            eventA.Headers.Location = New Uri(Request.RequestUri.ToString)
            eventA.Headers.Add("Connection", "close")
            ' The timer stops before logging, so the logged elapsed time covers validation, the
            ' data call and building the response.
            ReloadCounter.Stop()
            If String.IsNullOrEmpty(cliente) Then
                WebApi_VarsSubsFunc.WriteActivityLog("IP ADDR: " & ipaddress & " -- Controller GET Sucursales Time Elapsed: " & ReloadCounter.ElapsedMilliseconds.ToString.PadLeft(8, "0"c) & " ms User: " & UserData.user & ", Time Users elapsed: " & ReloadCounter.ElapsedMilliseconds.ToString.PadLeft(8, "0"c) & " ms", 3, Nothing)
            Else
                WebApi_VarsSubsFunc.WriteActivityLog("IP ADDR: " & ipaddress & " -- Controller GET Cloud Sucursales Time Elapsed: " & ReloadCounter.ElapsedMilliseconds.ToString.PadLeft(8, "0"c) & " ms User: " & UserData.user & ", cliente: " & cliente & ", userId: " & userid & ", deviceId: " & deviceid & ", Time Users elapsed: " & ReloadCounter.ElapsedMilliseconds.ToString.PadLeft(8, "0"c) & " ms", 3, Nothing)
            End If
            ' The ASCII byte count stands in for the response size and falls back to -1 if
            ' counting throws.
            Dim resplength As Integer = -1
            Try
                Dim EncodASCII As System.Text.Encoding = System.Text.Encoding.ASCII
                resplength = EncodASCII.GetByteCount(response)
            Catch ex As Exception
            End Try
            WebApi_VarsSubsFunc.WriteReportsResponsesLog("SessionID " & sessionId & " | " & ipaddress & " | REQUEST " & Metodo & " | " & RequestPath, 1, Nothing)
            WebApi_VarsSubsFunc.WriteReportsResponsesLog("SessionID " & sessionId & " | " & userid & " | " & deviceid & " | cln " & cliente, 1, Nothing)
            ' The whole response body is written after the status and size line, so the response
            ' log grows with the size of each reply.
            WebApi_VarsSubsFunc.WriteReportsResponsesLog("SessionID " & sessionId & " | " & eventA.StatusCode & " | time elapsed " & ReloadCounter.ElapsedMilliseconds.ToString.PadLeft(8, "0"c) & " ms | size " & resplength.ToString("N0").PadLeft(7, " "c) & " bytes | Response =>" & vbCrLf & response, 1, Nothing)
            Return eventA
        End Function

        ''' <summary>
        ''' This worker handles one report for both route forms. It is the only worker that checks
        ''' its route values and that picks the HTTP status from the returned JSON.
        ''' </summary>
        Private Async Function GetReportResponse(reporte As String, sucursal As String, userid As String, deviceid As String, Optional pdf As String = "0", Optional realtime As String = "0", Optional cliente As String = "", Optional group As String = "") As Task(Of HttpResponseMessage)
            'Inicio variable reloj para controlar el tiempo que dura el proceso
            Dim ReloadCounter As Stopwatch = New Stopwatch()
            ' This timer measures only the two authorization calls. It feeds the "Time Users
            ' elapsed" figure in this worker's timing log.
            Dim reloadauth As Stopwatch = New Stopwatch()
            ReloadCounter.Start()
            Dim b_reporte As Integer
            ' The value is rounded as a Double and range-checked before CInt, so an out-of-range
            ' number gives a 400 instead of an overflow. For example, "9999999999" gives 400 and
            ' "2.5" becomes 2 (banker's rounding).
            If IsNumeric(reporte) AndAlso Math.Round(CDbl(reporte)) >= Integer.MinValue AndAlso Math.Round(CDbl(reporte)) <= Integer.MaxValue Then
                b_reporte = CInt(reporte)
            Else
                Dim eventB As HttpResponseMessage = Request.CreateResponse(HttpStatusCode.BadRequest)
                eventB.Headers.Location = New Uri(Request.RequestUri.ToString)
                ' This returns the response itself rather than an action result, because the
                ' public action does the wrapping.
                Return eventB
            End If
            Dim sessionId As String = Guid.NewGuid.ToString
            Dim ipaddress As String = GetIpAddress()
            reporte = reporte.PadLeft(2, "0"c)
            ' The branch code is padded to three characters, for example "7" becomes "007", while
            ' longer values stay as they are. It is not checked for being numeric.
            sucursal = sucursal.PadLeft(3, "0"c)
            Dim Metodo As String = Me.ActionContext.Request.Method.ToString
            Dim RequestPath As String = Me.ActionContext.Request.RequestUri.PathAndQuery

            ' The authorization timer starts only after the input checks, so a rejected reporte
            ' never reaches it.
            reloadauth.Start()
            Dim uservalidation As UserValidation = Await UserAuthorization.ValidateUser(Me.User, Me.Request, sessionId, ipaddress, False)
            If Not uservalidation.status Then
                Return uservalidation.response
            End If
            Dim UserData As User_Data = uservalidation.user

            Dim uservalidationMsSQL As UserValidation = Await UserAuthorization.ValidateUserMSSQL(userid, Me.Request, sessionId, ipaddress, False)
            If Not uservalidationMsSQL.status Then
                Return uservalidationMsSQL.response
            End If

            ' The timer stops only on the success path. Early authorization failures return before
            ' any timing or logging happens.
            reloadauth.Stop()
            If String.IsNullOrEmpty(cliente) Then
                ' The report number is padded again from its integer form, so "003" logs as "03".
                WebApi_VarsSubsFunc.WriteActivityLog("SessionID: " & sessionId & " -- " & ipaddress & " -- User: " & UserData.user & " -- " & "REQUEST GET Report: " & b_reporte.ToString.PadLeft(2, "0"c) & " sucursal: " & sucursal.ToString.PadLeft(3, "0"c) & " userid: " & userid & " deviceid: " & deviceid & " pdf: " & pdf & " realtime: " & realtime & " group: " & group & ".", 1, Nothing)
            Else
                WebApi_VarsSubsFunc.WriteActivityLog("SessionID: " & sessionId & " -- " & ipaddress & " -- User: " & UserData.user & " -- " & "REQUEST GET CloudReport: " & b_reporte.ToString.PadLeft(2, "0"c) & " cliente: " & cliente & " sucursal: " & sucursal.ToString.PadLeft(3, "0"c) & " userid: " & userid & " deviceid: " & deviceid & " pdf: " & pdf & " realtime: " & realtime & " group: " & group & ".", 1, Nothing)
            End If

            ' Pdv_Reports receives the parsed report integer and the padded branch code, while
            ' pdf, realtime and group are passed through as raw query text.
            Dim response As String = Await New CalraRen.Pdv_Reports().GetReports(b_reporte, sucursal, sessionId, ipaddress, RequestPath, UserData.userid, UserData.user, Metodo, userid, deviceid, pdf, realtime, cliente, group)


            Dim evento As HttpResponseMessage
            ' The JSON is parsed only to read its status field, and the body that is sent is still
            ' the original string. A string that cannot be parsed throws here, before any response
            ' is built.
            Dim resp As Object = JsonConvert.DeserializeObject(Of ReportsResponse)(response, WebApi_VarsSubsFunc.WebApi_JSONDecimalSettings)
            ' A status of exactly "200" maps to HTTP 200, and any other value, including a missing
            ' status, maps to 400 with the same body.
            If resp.status = "200" Then
                evento = Request.CreateResponse(HttpStatusCode.OK)
            Else
                evento = Request.CreateResponse(HttpStatusCode.BadRequest)
            End If
            evento.Content = New StringContent(response, Encoding.UTF8, "application/json")

            evento.Headers.Location = New Uri(Request.RequestUri.ToString)
            evento.Headers.Add("Connection", "close")
            ReloadCounter.Stop()
            If String.IsNullOrEmpty(cliente) Then
                ' Here "Time Users elapsed" uses the separate authorization timer, unlike the two
                ' list workers.
                WebApi_VarsSubsFunc.WriteActivityLog("IP ADDR: " & ipaddress & " -- Controller GET Report: " & b_reporte & ", sucursal: " & sucursal & " Time Elapsed: " & ReloadCounter.ElapsedMilliseconds.ToString.PadLeft(8, "0"c) & " ms, Time Users elapsed: " & reloadauth.ElapsedMilliseconds.ToString.PadLeft(8, "0"c) & " ms", 3, Nothing)
            Else
                WebApi_VarsSubsFunc.WriteActivityLog("IP ADDR: " & ipaddress & " -- Controller GET Cloud Report: " & b_reporte & ", cliente: " & cliente & ", sucursal: " & sucursal & " Time Elapsed: " & ReloadCounter.ElapsedMilliseconds.ToString.PadLeft(8, "0"c) & " ms, Time Users elapsed: " & reloadauth.ElapsedMilliseconds.ToString.PadLeft(8, "0"c) & " ms", 3, Nothing)
            End If
            ' The size is computed as in the other workers, and -1 marks a count that failed.
            Dim resplength As Integer = -1
            Try
                Dim EncodASCII As System.Text.Encoding = System.Text.Encoding.ASCII
                resplength = EncodASCII.GetByteCount(response)
            Catch ex As Exception
            End Try
            WebApi_VarsSubsFunc.WriteReportsResponsesLog("SessionID " & sessionId & " | " & ipaddress & " | REQUEST " & Metodo & " | " & RequestPath, 1, Nothing)
            ' The second log line adds the branch, group and report number, so a logged response
            ' can be matched to its exact query.
            WebApi_VarsSubsFunc.WriteReportsResponsesLog("SessionID " & sessionId & " | " & userid & " | " & deviceid & " | cln " & cliente & " | suc " & sucursal & " | grp " & group & " | rep " & b_reporte, 1, Nothing)
            WebApi_VarsSubsFunc.WriteReportsResponsesLog("SessionID " & sessionId & " | " & evento.StatusCode & " | time elapsed " & ReloadCounter.ElapsedMilliseconds.ToString.PadLeft(8, "0"c) & " ms | size " & resplength.ToString("N0").PadLeft(7, " "c) & " bytes | Response =>" & vbCrLf & response, 1, Nothing)
            ' The status chosen from the JSON stays with the response message, and the public
            ' action sends it without changes.
            Return evento
        End Function

    End Class

End Namespace
