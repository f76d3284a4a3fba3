' Exposes point-of-sale HTTP endpoints under the "v2" prefix for posting orders, opening and
' closing terminal sessions, releasing concurrency, listing servers, and reading tax tables, sales
' types and PLUs. Every action runs the same pipeline. It builds a fresh GUID and reads the client
' IP, path and method, then pulls terminal data from the bearer token through
' ExtractPdvApiTokenUserData. Next it calls ValidateUser, logs the request, and passes everything
' to a newly created CalraRen object that returns JSON text. That text is turned into an HTTP
' status, either from a deserialized status field or by substring search, and written back as JSON
' content. No state is kept between requests.
Imports System.Net
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Threading.Tasks
Imports System.Web.Http
Imports System.Web.Http.Controllers
Imports System.Web.Http.Description
Imports IxmeLin.MyAuthorizeAttribute
Imports IxmeLin.UserAuthorization
Imports System.Web.Hosting
Imports Newtonsoft.Json
Imports Swagger.Net.Annotations
Imports IxmeLin.WebApi_VarsSubsFunc
Imports IxmeLin.WebApi_GetIpAddress

Namespace Controllers

    ''' <summary>
    ''' These attributes only document the error statuses for Swagger. RoutePrefix puts every route
    ''' below under "v2", so route "order" is served at v2/order and "server/{id}" at v2/server/12.
    ''' </summary>
    <SwaggerResponse(HttpStatusCode.Unauthorized, "Ha sido negada esta solicitud por falta de autorizacion.")>
    <SwaggerResponse(HttpStatusCode.Forbidden, "No tiene permisos para esta solicitud.")>
    <SwaggerResponse(HttpStatusCode.BadRequest, "Error en solicitud.")>
    <SwaggerResponse(HttpStatusCode.InternalServerError, "Error interno de aplicacion.")>
    <SwaggerResponse(HttpStatusCode.NotFound, "No se encontro.")>
    <RoutePrefix("v2")>
    Public Class PdvApiController
        Inherits ApiController

        ''' <summary>
        ''' Reads the terminal and the two name fields from the caller's token. It takes the
        ''' Authorization header, strips the "Bearer " scheme, and lets ExtractTokenData decode the
        ''' rest. The fields are copied into a new PdvApiTokenUserData. Every action calls this
        ''' before ValidateUser, so it runs even for requests that validation later rejects.
        ''' </summary>
        Private Function ExtractPdvApiTokenUserData(actionContextParam As HttpActionContext) As PdvApiTokenUserData
            Dim myTokenUserData As New PdvApiTokenUserData
            ' Stays empty when the request has no Authorization header, and that empty string is
            ' what reaches ExtractTokenData.
            Dim token As String = String.Empty

            Try
                Dim headers As HttpRequestHeaders = actionContextParam.Request.Headers
                If headers.Contains("Authorization") Then
                    ' If the header is repeated, only its first value is used.
                    token = headers.GetValues("Authorization").FirstOrDefault().ToString()
                End If

                ' Turns "Bearer abc.def" into "abc.def". A header without the scheme is passed
                ' through as it is.
                If token.StartsWith("Bearer ") Then token = token.Replace("Bearer ", "")

                ' Any exception from here or from the header read skips the remaining assignments
                ' and lands in the Catch, so status stays False.
                Dim userTokenData As Token_Extracted_Data_PdvApi = ExtractTokenData(token)
                myTokenUserData.terminal = userTokenData.terminal
                myTokenUserData.nombre_largo = userTokenData.nombre_largo
                myTokenUserData.nombre_corto = userTokenData.nombre_corto
                ' Set only after all three fields were copied. It is the sole signal that
                ' extraction succeeded.
                myTokenUserData.status = True

            Catch ex As Exception
                ' The failure is logged at level 2 and not rethrown. The actions below do not
                ' check status; they forward terminal and the names exactly as this object holds
                ' them.
                myTokenUserData.status = False
                WriteActivityLog("PdvApiUserData - " & ex.Message, 2, ex)
            End Try
            Return myTokenUserData
        End Function

        ''' <summary>
        ''' Places an order. The bound body is re-serialized and handed to Pdv_Api.PostOrderV2
        ''' together with the caller and terminal identity. The status field of the reply picks the
        ''' HTTP code, the reply's folio forms the Location header, and the reply text is the body
        ''' in every case but 405.
        ''' </summary>
        <HttpPost>
        <Route("order")>
        <ResponseType(GetType(OrdenarResponse))>
        <MyAuthorize>
        Async Function PostOrdenar(<FromBody()> ByVal value As OrdenarNota) As Task(Of IHttpActionResult)
            Dim ThisProcessSessionGuid As String
            Dim ThisProcessClientIp As String
            Dim CurrentSeverPath As String = If(Web.HttpContext.Current Is Nothing, Nothing, HostingEnvironment.MapPath("~/"))
            Dim PostContentString As String
            Dim RequestUri As String
            Dim RequestMethod As String
            Dim MyTokenUserData As PdvApiTokenUserData

            ' One GUID per request. It appears in the log line and is passed to the backend call,
            ' so both carry the same session id.
            Dim ThisProcessSessionGuidData As Guid = Guid.NewGuid
            ThisProcessSessionGuid = ThisProcessSessionGuidData.ToString
            ' The logged and forwarded text is the bound model's JSON form, not the raw request
            ' bytes.
            PostContentString = JsonConvert.SerializeObject(value).ToString
            ThisProcessClientIp = GetIpAddress()
            RequestUri = Me.ActionContext.Request.RequestUri.PathAndQuery
            RequestMethod = Me.ActionContext.Request.Method.ToString
            MyTokenUserData = Me.ExtractPdvApiTokenUserData(Me.ActionContext)

            ' When validation fails, its prepared response is returned unchanged; nothing is
            ' logged here and the backend is not called.
            Dim usuario_por_token As UserValidation = Await ValidateUser(Me.User, Me.Request, ThisProcessSessionGuid, ThisProcessClientIp, False)
            If Not usuario_por_token.status Then
                Return Me.ResponseMessage(usuario_por_token.response)
            End If

            Dim usuario As User_Data = usuario_por_token.user
            WriteActivityLog("SessionID: " & ThisProcessSessionGuid & " -- " & ThisProcessClientIp & " -- User: " & usuario.user & " -- REQUEST " & RequestMethod & " " & RequestUri & " -- " & PostContentString)
            ' Called without Await: PostOrderV2 returns the JSON text directly. The client IP is
            ' trimmed before being sent, while the logged IP above is the untrimmed value.
            Dim usrStr As String = New CalraRen.Pdv_Api().PostOrderV2(PostContentString, ThisProcessSessionGuid, ThisProcessClientIp.Trim, RequestUri, usuario.userid, usuario.user, RequestMethod, MyTokenUserData.terminal, MyTokenUserData.nombre_largo, MyTokenUserData.nombre_corto)

            ' Deserialized with the shared decimal settings only to read status and folio. The
            ' client still receives usrStr, not this object.
            Dim _post = JsonConvert.DeserializeObject(Of OrdenarResponse)(usrStr, WebApi_JSONDecimalSettings)
            Dim resp As HttpResponseMessage
            ' The status comparisons are string comparisons. "201" gives Created, "404" gives
            ' NotFound, "500" gives InternalServerError, and any other value, including an empty
            ' one, gives BadRequest.
            If _post.status = "201" Then
                resp = Request.CreateResponse(HttpStatusCode.Created)
            ElseIf _post.status = "404" Then
                resp = Request.CreateResponse(HttpStatusCode.NotFound)
            ElseIf _post.status = "405" Then
                ' A backend "405" is sent to the client as 403 Forbidden.
                resp = Request.CreateResponse(HttpStatusCode.Forbidden)
                ' Only this branch replaces the backend text; it is reported as the user having no
                ' open session.
                usrStr = JsonConvert.SerializeObject(New With {.message = "Usuario no tiene sesion abierta."}, Formatting.Indented)
            ElseIf _post.status = "500" Then
                resp = Request.CreateResponse(HttpStatusCode.InternalServerError)
            Else
                resp = Request.CreateResponse(HttpStatusCode.BadRequest)
            End If

            resp.Headers.Location = New Uri(Request.RequestUri.ToString & "/" & _post.folio)
            resp.Content = New StringContent(usrStr, Text.Encoding.UTF8, "application/json")

            Return Me.ResponseMessage(resp)
        End Function

        ''' <summary>
        ''' Opens a terminal session for the validated user through Pdv_Api.PATCHServerLogin. The
        ''' reply is never sent through; it is matched against known codes and replaced by a fixed
        ''' Spanish message with a matching HTTP status.
        ''' </summary>
        <HttpPatch>
        <Route("login")>
        <SwaggerResponse(HttpStatusCode.OK, "Resultado de accion.")>
        <MyAuthorize>
        Async Function ServerLogin() As Task(Of IHttpActionResult)
            Dim ThisProcessSessionGuid As String
            Dim ThisProcessClientIp As String
            Dim RequestUri As String
            Dim RequestMethod As String
            Dim MyTokenUserData As PdvApiTokenUserData

            Dim ThisProcessSessionGuidData As Guid = Guid.NewGuid
            ThisProcessSessionGuid = ThisProcessSessionGuidData.ToString
            ThisProcessClientIp = GetIpAddress()
            RequestUri = Me.ActionContext.Request.RequestUri.PathAndQuery
            RequestMethod = Me.ActionContext.Request.Method.ToString
            MyTokenUserData = Me.ExtractPdvApiTokenUserData(Me.ActionContext)

            Dim usuario_por_token As UserValidation = Await ValidateUser(Me.User, Me.Request, ThisProcessSessionGuid, ThisProcessClientIp, False)

            If Not usuario_por_token.status Then
                Return Me.ResponseMessage(usuario_por_token.response)
            End If

            Dim usuario As User_Data = usuario_por_token.user
            WriteActivityLog("SessionID: " & ThisProcessSessionGuid & " -- " & ThisProcessClientIp & " -- User: " & usuario.user & " -- REQUEST " & RequestMethod & " " & RequestUri)
            ' userid is passed in two argument positions, and usuario.msg is passed where the
            ' order call passes the user name. The client IP goes untrimmed here, unlike the other
            ' actions.
            Dim usrStr As String = Await New CalraRen.Pdv_Api().PATCHServerLogin(usuario.userid, ThisProcessClientIp, ThisProcessSessionGuid, RequestUri, usuario.userid, usuario.msg, RequestMethod, MyTokenUserData.terminal, MyTokenUserData.nombre_largo, MyTokenUserData.nombre_corto)
            Dim resp As HttpResponseMessage

            ' Matching is by substring and the tests run in order, so a reply containing both
            ' "200" and "403" is treated as success. For example {"status":"403"} reaches the
            ' second branch and yields Forbidden with the "session already open" message.
            If usrStr.Contains("200") Then
                resp = Request.CreateResponse(HttpStatusCode.OK)
                usrStr = JsonConvert.SerializeObject(New With {.message = "Inicio de sesión exitoso."}, Formatting.Indented)
            ElseIf usrStr.Contains("403") Then
                resp = Request.CreateResponse(HttpStatusCode.Forbidden)
                usrStr = JsonConvert.SerializeObject(New With {.message = "Usuario ya tiene una sesion abierta."}, Formatting.Indented)
            ElseIf usrStr.Contains("401") Then
                ' A backend "401" is reported as 403 Forbidden, not 401 Unauthorized.
                resp = Request.CreateResponse(HttpStatusCode.Forbidden)
                usrStr = JsonConvert.SerializeObject(New With {.message = "Usuario no se ha dado entrada."}, Formatting.Indented)
            ElseIf usrStr.Contains("404") Then
                resp = Request.CreateResponse(HttpStatusCode.NotFound)
                usrStr = JsonConvert.SerializeObject(New With {.message = "No se encuentra usuario."}, Formatting.Indented)
            ElseIf usrStr.Contains("405") Then
                resp = Request.CreateResponse(HttpStatusCode.Forbidden)
                usrStr = JsonConvert.SerializeObject(New With {.message = "Terminal en Uso."}, Formatting.Indented)
            ElseIf usrStr.Contains("406") Then
                resp = Request.CreateResponse(HttpStatusCode.Forbidden)
                usrStr = JsonConvert.SerializeObject(New With {.message = "Terminal no autorizada."}, Formatting.Indented)
            ElseIf usrStr.Contains("500") Then
                resp = Request.CreateResponse(HttpStatusCode.InternalServerError)
                usrStr = JsonConvert.SerializeObject(New With {.message = "Error Interno."}, Formatting.Indented)
            Else
                ' A reply containing none of the codes becomes NotFound, even though its message
                ' says "OK".
                resp = Request.CreateResponse(HttpStatusCode.NotFound)
                usrStr = JsonConvert.SerializeObject(New With {.message = "OK"}, Formatting.Indented)
            End If

            ' Location is the request URI itself; no id is appended.
            resp.Headers.Location = New Uri(Request.RequestUri.ToString)
            resp.Content = New StringContent(usrStr, Text.Encoding.UTF8, "application/json")
            Return Me.ResponseMessage(resp)
        End Function

        ''' <summary>
        ''' Closes the terminal session through Pdv_Api.PATCHServerLogoff. It uses the same ordered
        ''' substring mapping as ServerLogin, but some codes carry logoff meanings in the messages.
        ''' </summary>
        <HttpPatch>
        <Route("logoff")>
        <SwaggerResponse(HttpStatusCode.OK, "Resultado de accion")>
        <MyAuthorize>
        Async Function ServerLogoff() As Task(Of IHttpActionResult)
            Dim ThisProcessSessionGuid As String
            Dim ThisProcessClientIp As String
            Dim RequestUri As String
            Dim RequestMethod As String
            Dim MyTokenUserData As PdvApiTokenUserData

            Dim ThisProcessSessionGuidData As Guid = Guid.NewGuid
            ThisProcessSessionGuid = ThisProcessSessionGuidData.ToString
            ThisProcessClientIp = GetIpAddress()
            RequestUri = Me.ActionContext.Request.RequestUri.PathAndQuery
            RequestMethod = Me.ActionContext.Request.Method.ToString
            MyTokenUserData = Me.ExtractPdvApiTokenUserData(Me.ActionContext)

            Dim usuario_por_token As UserValidation = Await ValidateUser(Me.User, Me.Request, ThisProcessSessionGuid, ThisProcessClientIp, False)

            If Not usuario_por_token.status Then
                Return Me.ResponseMessage(usuario_por_token.response)
            End If

            Dim usuario As User_Data = usuario_por_token.user
            WriteActivityLog("SessionID: " & ThisProcessSessionGuid & " -- " & ThisProcessClientIp & " -- User: " & usuario.user & " -- REQUEST " & RequestMethod & " " & RequestUri)
            ' Unlike login, the client IP is trimmed before the call.
            Dim usrStr As String = Await New CalraRen.Pdv_Api().PATCHServerLogoff(usuario.userid, ThisProcessClientIp.Trim, ThisProcessSessionGuid, RequestUri, usuario.userid, usuario.msg, RequestMethod, MyTokenUserData.terminal, MyTokenUserData.nombre_largo, MyTokenUserData.nombre_corto)
            Dim resp As HttpResponseMessage

            If usrStr.Contains("200") Then
                resp = Request.CreateResponse(HttpStatusCode.OK)
                usrStr = JsonConvert.SerializeObject(New With {.message = "Se cerro la sesión exitosamente."}, Formatting.Indented)
            ElseIf usrStr.Contains("403") Then
                resp = Request.CreateResponse(HttpStatusCode.Forbidden)
                usrStr = JsonConvert.SerializeObject(New With {.message = "Usuario no tiene sesion abierta."}, Formatting.Indented)
            ElseIf usrStr.Contains("401") Then
                resp = Request.CreateResponse(HttpStatusCode.Forbidden)
                usrStr = JsonConvert.SerializeObject(New With {.message = "Usuario no se ha dado entrada."}, Formatting.Indented)
            ElseIf usrStr.Contains("404") Then
                resp = Request.CreateResponse(HttpStatusCode.NotFound)
                usrStr = JsonConvert.SerializeObject(New With {.message = "No se encuentra usuario."}, Formatting.Indented)
            ElseIf usrStr.Contains("405") Then
                ' "405" here means the terminal is not in use, sent as Forbidden.
                resp = Request.CreateResponse(HttpStatusCode.Forbidden)
                usrStr = JsonConvert.SerializeObject(New With {.message = "Terminal no esta en uso."}, Formatting.Indented)
            ElseIf usrStr.Contains("500") Then
                resp = Request.CreateResponse(HttpStatusCode.InternalServerError)
                usrStr = JsonConvert.SerializeObject(New With {.message = "Error Interno."}, Formatting.Indented)
            Else
                ' As in login, an unmatched reply becomes NotFound with the message "OK".
                resp = Request.CreateResponse(HttpStatusCode.NotFound)
                usrStr = JsonConvert.SerializeObject(New With {.message = "OK"}, Formatting.Indented)
            End If

            resp.Headers.Location = New Uri(Request.RequestUri.ToString)
            resp.Content = New StringContent(usrStr, Text.Encoding.UTF8, "application/json")
            Return Me.ResponseMessage(resp)
        End Function

        ''' <summary>
        ''' Releases concurrency through Pdv_Api.PATCHServerConcurrency. MyAuthorize limits it to
        ''' the roles "admins" and "9". The reply is reduced to a fixed message.
        ''' </summary>
        <HttpPatch>
        <Route("releaseconcurrency")>
        <SwaggerResponse(HttpStatusCode.OK, "Accion realizada correctamente.")>
        <MyAuthorize(Roles:="admins,9")>
        Async Function ReleaseConcurrency() As Task(Of IHttpActionResult)
            Dim ThisProcessSessionGuid As String
            Dim ThisProcessClientIp As String
            Dim RequestUri As String
            Dim RequestMethod As String
            Dim MyTokenUserData As PdvApiTokenUserData

            Dim ThisProcessSessionGuidData As Guid = Guid.NewGuid
            ThisProcessSessionGuid = ThisProcessSessionGuidData.ToString
            ThisProcessClientIp = GetIpAddress()
            RequestUri = Me.ActionContext.Request.RequestUri.PathAndQuery
            RequestMethod = Me.ActionContext.Request.Method.ToString
            MyTokenUserData = Me.ExtractPdvApiTokenUserData(Me.ActionContext)

            Dim usuario_por_token As UserValidation = Await ValidateUser(Me.User, Me.Request, ThisProcessSessionGuid, ThisProcessClientIp, False)

            If Not usuario_por_token.status Then
                Return Me.ResponseMessage(usuario_por_token.response)
            End If

            Dim usuario As User_Data = usuario_por_token.user
            WriteActivityLog("SessionID: " & ThisProcessSessionGuid & " -- " & ThisProcessClientIp & " -- User: " & usuario.user & " -- REQUEST " & RequestMethod & " " & RequestUri)
            ' Unlike login and logoff, no msg field is sent; the user name goes in its place, as
            ' in the other data calls.
            Dim usrStr As String = Await New CalraRen.Pdv_Api().PATCHServerConcurrency(ThisProcessClientIp.Trim(), ThisProcessSessionGuid, RequestUri, usuario.userid, usuario.user, RequestMethod, MyTokenUserData.terminal, MyTokenUserData.nombre_largo, MyTokenUserData.nombre_corto)
            Dim resp As HttpResponseMessage

            ' "500" is tested before "501" and both before "200", so a reply containing "500" is
            ' an internal error even if "200" also appears in it. Both 500 and 501 produce
            ' InternalServerError with the same message.
            If usrStr.Contains("500") Then
                resp = Request.CreateResponse(HttpStatusCode.InternalServerError)
                usrStr = JsonConvert.SerializeObject(New With {.message = "Error Interno."}, Formatting.Indented)
            ElseIf usrStr.Contains("501") Then
                resp = Request.CreateResponse(HttpStatusCode.InternalServerError)
                usrStr = JsonConvert.SerializeObject(New With {.message = "Error Interno."}, Formatting.Indented)
            ElseIf usrStr.Contains("200") Then
                resp = Request.CreateResponse(HttpStatusCode.OK)
                usrStr = JsonConvert.SerializeObject(New With {.message = "Se libera concurrencia exitosamente."}, Formatting.Indented)
            Else
                ' A reply that matches none of the codes is returned as 404, as in login and logoff.
                resp = Request.CreateResponse(HttpStatusCode.NotFound)
                usrStr = JsonConvert.SerializeObject(New With {.message = "..."}, Formatting.Indented)
            End If

            ' Each outcome is sent with the status chosen above, along with its message text.
            resp.Content = New StringContent(usrStr, Text.Encoding.UTF8, "application/json")
            Return Me.ResponseMessage(resp)
        End Function

        ''' <summary>
        ''' Lists servers. It is restricted by MyAuthorize to the roles "admins" and "9". The
        ''' backend JSON is sent as the body, and its row count picks OK or NotFound.
        ''' </summary>
        <HttpGet>
        <Route("server")>
        <ResponseType(GetType(List(Of Server)))>
        <SwaggerResponse(HttpStatusCode.OK, "Lista de usuarios")>
        <MyAuthorize(Roles:="admins,9")>
        Async Function Server() As Task(Of IHttpActionResult)
            Dim ThisProcessSessionGuid As String
            Dim ThisProcessClientIp As String
            Dim RequestUri As String
            Dim RequestMethod As String
            Dim MyTokenUserData As PdvApiTokenUserData

            Dim ThisProcessSessionGuidData As Guid = Guid.NewGuid
            ThisProcessSessionGuid = ThisProcessSessionGuidData.ToString
            ThisProcessClientIp = GetIpAddress()
            RequestUri = Me.ActionContext.Request.RequestUri.PathAndQuery
            RequestMethod = Me.ActionContext.Request.Method.ToString
            MyTokenUserData = Me.ExtractPdvApiTokenUserData(Me.ActionContext)

            Dim usuario_por_token As UserValidation = Await ValidateUser(Me.User, Me.Request, ThisProcessSessionGuid, ThisProcessClientIp, False)

            If Not usuario_por_token.status Then
                Return Me.ResponseMessage(usuario_por_token.response)
            End If

            Dim usuario As User_Data = usuario_por_token.user
            WriteActivityLog("SessionID: " & ThisProcessSessionGuid & " -- " & ThisProcessClientIp & " -- User: " & usuario.user & " -- REQUEST " & RequestMethod & " " & RequestUri)
            ' "%" is sent in the id position that the single-server action fills with the
            ' requested id.
            Dim usrStr As String = New CalraRen.Pdv_Api().GetServers("%", ThisProcessClientIp.Trim(), ThisProcessSessionGuid, RequestUri, usuario.userid, usuario.user, RequestMethod, MyTokenUserData.terminal, MyTokenUserData.nombre_largo, MyTokenUserData.nombre_corto)
            ' Parsed only to count rows. The client receives usrStr exactly as the backend
            ' produced it.
            Dim users = JsonConvert.DeserializeObject(Of List(Of Server))(usrStr, WebApi_JSONDecimalSettings)
            Dim resp As HttpResponseMessage

            ' An empty list gives NotFound, but the body is still the backend text, for example
            ' "[]".
            If users.count > 0 Then
                resp = Request.CreateResponse(HttpStatusCode.OK)
            Else
                resp = Request.CreateResponse(HttpStatusCode.NotFound)
            End If

            resp.Headers.Location = New Uri(Request.RequestUri.ToString)
            resp.Content = New StringContent(usrStr, Text.Encoding.UTF8, "application/json")
            Return Me.ResponseMessage(resp)
        End Function

        ''' <summary>
        ''' Returns one server record. Any authenticated user may call it. A caller without role 9
        ''' can only ask for their own userid, which the permission check below enforces.
        ''' </summary>
        <HttpGet>
        <Route("server/{id}")>
        <ResponseType(GetType(List(Of Server)))>
        <SwaggerResponse(HttpStatusCode.OK, "Datos de usuario")>
        <MyAuthorize()>
        Async Function Server(ByVal id As String) As Task(Of IHttpActionResult)
            Dim ThisProcessSessionGuid As String
            Dim ThisProcessClientIp As String
            Dim RequestUri As String
            Dim RequestMethod As String
            Dim MyTokenUserData As PdvApiTokenUserData

            Dim ThisProcessSessionGuidData As Guid = Guid.NewGuid
            ThisProcessSessionGuid = ThisProcessSessionGuidData.ToString
            ThisProcessClientIp = GetIpAddress()
            RequestUri = Me.ActionContext.Request.RequestUri.PathAndQuery
            RequestMethod = Me.ActionContext.Request.Method.ToString
            MyTokenUserData = Me.ExtractPdvApiTokenUserData(Me.ActionContext)

            Dim usuario_por_token As UserValidation = Await ValidateUser(Me.User, Me.Request, ThisProcessSessionGuid, ThisProcessClientIp, False)

            If Not usuario_por_token.status Then
                Return Me.ResponseMessage(usuario_por_token.response)
            End If

            Dim usuario As User_Data = usuario_por_token.user
            WriteActivityLog("SessionID: " & ThisProcessSessionGuid & " -- " & ThisProcessClientIp & " -- User: " & usuario.user & " -- REQUEST " & RequestMethod & " " & RequestUri)

            ' Runs after the request has been logged. For example "abc" returns 400 with no body,
            ' and "12" goes on to the permission check.
            If Not IsNumeric(id) Then
                Return Me.ResponseMessage(Request.CreateResponse(HttpStatusCode.BadRequest))
            End If

            Dim resp As HttpResponseMessage
            ' A user with roleId 3 and userid 15 may read server/15 but gets 403 for server/16. A
            ' roleId of 9 skips the comparison entirely.
            If usuario_por_token.user.roleId <> 9 AndAlso id <> usuario_por_token.user.userid Then
                resp = Request.CreateResponse(HttpStatusCode.Forbidden)
                resp.Content = New StringContent(JsonConvert.SerializeObject(New With {.message = "Client authenticated but does not have permission to access the requested resource."}), Text.Encoding.UTF8, "application/json")
                Return Me.ResponseMessage(resp)
            End If

            ' Only reached for a numeric id that the caller is allowed to read.
            Dim usrStr As String = New CalraRen.Pdv_Api().GetServers(id, ThisProcessClientIp.Trim(), ThisProcessSessionGuid, RequestUri, usuario.userid, usuario.user, RequestMethod, MyTokenUserData.terminal, MyTokenUserData.nombre_largo, MyTokenUserData.nombre_corto)
            Dim users = JsonConvert.DeserializeObject(Of List(Of Server))(usrStr, WebApi_JSONDecimalSettings)

            ' Same rule as the list action: an empty result is NotFound, with the backend text
            ' still sent as the body.
            If users.count > 0 Then
                resp = Request.CreateResponse(HttpStatusCode.OK)
            Else
                resp = Request.CreateResponse(HttpStatusCode.NotFound)
            End If

            resp.Headers.Location = New Uri(Request.RequestUri.ToString)
            resp.Content = New StringContent(usrStr, Text.Encoding.UTF8, "application/json")
            Return Me.ResponseMessage(resp)
        End Function

        ''' <summary>
        ''' Returns the tax tables from Pdv_Iva.GetIva. The status field of the reply picks the HTTP
        ''' code, and only the iva list is sent back, not the envelope around it.
        ''' </summary>
        <HttpGet>
        <Route("tax")>
        <ResponseType(GetType(List(Of Iva)))>
        <SwaggerResponse(HttpStatusCode.OK, "Lista de tablas de iva")>
        <MyAuthorize()>
        Async Function GetTabIva() As Task(Of IHttpActionResult)
            Dim ThisProcessSessionGuid As String
            Dim ThisProcessClientIp As String
            Dim RequestUri As String
            Dim RequestMethod As String
            Dim MyTokenUserData As PdvApiTokenUserData

            Dim ThisProcessSessionGuidData As Guid = Guid.NewGuid
            ThisProcessSessionGuid = ThisProcessSessionGuidData.ToString
            ThisProcessClientIp = GetIpAddress()
            RequestUri = Me.ActionContext.Request.RequestUri.PathAndQuery
            RequestMethod = Me.ActionContext.Request.Method.ToString
            MyTokenUserData = Me.ExtractPdvApiTokenUserData(Me.ActionContext)

            Dim usuario_por_token As UserValidation = Await ValidateUser(Me.User, Me.Request, ThisProcessSessionGuid, ThisProcessClientIp, False)

            If Not usuario_por_token.status Then
                Return Me.ResponseMessage(usuario_por_token.response)
            End If

            Dim usuario As User_Data = usuario_por_token.user
            WriteActivityLog("SessionID: " & ThisProcessSessionGuid & " -- " & ThisProcessClientIp & " -- User: " & usuario.user & " -- REQUEST " & RequestMethod & " " & RequestUri)

            Dim usrStr As String = Await New CalraRen.Pdv_Iva().GetIva(ThisProcessClientIp.Trim(), ThisProcessSessionGuid, RequestUri, usuario.userid, usuario.user, RequestMethod, MyTokenUserData.terminal, MyTokenUserData.nombre_largo, MyTokenUserData.nombre_corto)
            ' The reply is an envelope. status drives the HTTP code, and iva is the payload that
            ' is re-serialized below.
            Dim _get = JsonConvert.DeserializeObject(Of TablaIvaResponse)(usrStr, WebApi_JSONDecimalSettings)

            Dim resp As HttpResponseMessage

            ' The status values are compared as strings. "200", "404" and "500" map to their HTTP
            ' equivalents, and every other value becomes BadRequest.
            If _get.status = "200" Then
                resp = Request.CreateResponse(HttpStatusCode.OK)
            ElseIf _get.status = "404" Then
                resp = Request.CreateResponse(HttpStatusCode.NotFound)
            ElseIf _get.status = "500" Then
                resp = Request.CreateResponse(HttpStatusCode.InternalServerError)
            Else
                resp = Request.CreateResponse(HttpStatusCode.BadRequest)
            End If

            ' The body is the iva list alone, indented. Whatever status was chosen, the client
            ' never sees the status field.
            Dim usuarioMap As String = JsonConvert.SerializeObject(CType(_get.iva, List(Of Iva)), Formatting.Indented).ToString()
            resp.Headers.Location = New Uri(Request.RequestUri.ToString)
            resp.Content = New StringContent(usuarioMap, Text.Encoding.UTF8, "application/json")
            Return Me.ResponseMessage(resp)
        End Function

        ''' <summary>
        ''' Returns the sales types from Pdv_TpoVta.GetTpoVta. It follows the same
        ''' envelope-to-status mapping as GetTabIva and sends only the tiposVenta list.
        ''' </summary>
        <HttpGet>
        <Route("salestype")>
        <ResponseType(GetType(List(Of TiposDeVenta)))>
        <SwaggerResponse(HttpStatusCode.OK, "Lista de tipos de venta")>
        <MyAuthorize()>
        Async Function GetTpoVta() As Task(Of IHttpActionResult)
            Dim ThisProcessSessionGuid As String
            Dim ThisProcessClientIp As String
            Dim RequestUri As String
            Dim RequestMethod As String
            Dim MyTokenUserData As PdvApiTokenUserData

            Dim ThisProcessSessionGuidData As Guid = Guid.NewGuid
            ThisProcessSessionGuid = ThisProcessSessionGuidData.ToString
            ThisProcessClientIp = GetIpAddress()
            RequestUri = Me.ActionContext.Request.RequestUri.PathAndQuery
            RequestMethod = Me.ActionContext.Request.Method.ToString
            MyTokenUserData = Me.ExtractPdvApiTokenUserData(Me.ActionContext)

            Dim usuario_por_token As UserValidation = Await ValidateUser(Me.User, Me.Request, ThisProcessSessionGuid, ThisProcessClientIp, False)

            If Not usuario_por_token.status Then
                Return Me.ResponseMessage(usuario_por_token.response)
            End If

            Dim usuario As User_Data = usuario_por_token.user
            WriteActivityLog("SessionID: " & ThisProcessSessionGuid & " -- " & ThisProcessClientIp & " -- User: " & usuario.user & " -- REQUEST " & RequestMethod & " " & RequestUri)
            ' Awaited, like GetIva. The IP is trimmed and the same identity and terminal fields
            ' are passed.
            Dim usrStr As String = Await New CalraRen.Pdv_TpoVta().GetTpoVta(ThisProcessClientIp.Trim(), ThisProcessSessionGuid, RequestUri, usuario.userid, usuario.user, RequestMethod, MyTokenUserData.terminal, MyTokenUserData.nombre_largo, MyTokenUserData.nombre_corto)
            Dim _get = JsonConvert.DeserializeObject(Of TiposVentaResponse)(usrStr, WebApi_JSONDecimalSettings)

            Dim resp As HttpResponseMessage

            If _get.status = "200" Then
                resp = Request.CreateResponse(HttpStatusCode.OK)
            ElseIf _get.status = "404" Then
                resp = Request.CreateResponse(HttpStatusCode.NotFound)
            ElseIf _get.status = "500" Then
                resp = Request.CreateResponse(HttpStatusCode.InternalServerError)
            Else
                resp = Request.CreateResponse(HttpStatusCode.BadRequest)
            End If

            ' Only tiposVenta is serialized for the client. The envelope's status is used solely
            ' for the HTTP code above.
            Dim usuarioMap As String = JsonConvert.SerializeObject(CType(_get.tiposVenta, List(Of TiposDeVenta)), Formatting.Indented).ToString()
            resp.Headers.Location = New Uri(Request.RequestUri.ToString)
            resp.Content = New StringContent(usuarioMap, Text.Encoding.UTF8, "application/json")
            Return Me.ResponseMessage(resp)
        End Function

        ''' <summary>
        ''' Lists every PLU through Pdv_Plus.GetPlusV2. cat is optional and defaults to "0" when the
        ''' query string omits it.
        ''' </summary>
        <HttpGet>
        <SwaggerResponse(HttpStatusCode.OK, "Lista de plus")>
        <Route("plu")>
        <ResponseType(GetType(List(Of PluV2)))>
        <MyAuthorize()>
        Async Function GetAll(Optional cat As String = "0") As Task(Of IHttpActionResult)
            Dim ThisProcessSessionGuid As String
            Dim ThisProcessClientIp As String
            Dim RequestUri As String
            Dim RequestMethod As String
            Dim MyTokenUserData As PdvApiTokenUserData

            Dim ThisProcessSessionGuidData As Guid = Guid.NewGuid
            ThisProcessSessionGuid = ThisProcessSessionGuidData.ToString
            ThisProcessClientIp = GetIpAddress()
            RequestUri = Me.ActionContext.Request.RequestUri.PathAndQuery
            RequestMethod = Me.ActionContext.Request.Method.ToString
            MyTokenUserData = Me.ExtractPdvApiTokenUserData(Me.ActionContext)

            Dim usuario_por_token As UserValidation = Await ValidateUser(Me.User, Me.Request, ThisProcessSessionGuid, ThisProcessClientIp, False)

            If Not usuario_por_token.status Then
                Return Me.ResponseMessage(usuario_por_token.response)
            End If

            Dim usuario As User_Data = usuario_por_token.user
            WriteActivityLog("SessionID: " & ThisProcessSessionGuid & " -- " & ThisProcessClientIp & " -- User: " & usuario.user & " -- REQUEST " & RequestMethod & " " & RequestUri)

            ' "%" fills the PLU position that the single-PLU action fills with its route value.
            ' cat is forwarded unchanged.
            Dim usrStr As String = Await New CalraRen.Pdv_Plus().GetPlusV2("%", ThisProcessClientIp.Trim(), ThisProcessSessionGuid, RequestUri, usuario.userid, usuario.user, cat, RequestMethod, MyTokenUserData.terminal, MyTokenUserData.nombre_largo, MyTokenUserData.nombre_corto)
            Dim _get = JsonConvert.DeserializeObject(Of PlusResponseV2)(usrStr, WebApi_JSONDecimalSettings)

            Dim resp As HttpResponseMessage

            ' Same string mapping as the other envelope endpoints: "200", "404" and "500" map
            ' directly, and anything else is BadRequest.
            If _get.status = "200" Then
                resp = Request.CreateResponse(HttpStatusCode.OK)
            ElseIf _get.status = "404" Then
                resp = Request.CreateResponse(HttpStatusCode.NotFound)
            ElseIf _get.status = "500" Then
                resp = Request.CreateResponse(HttpStatusCode.InternalServerError)
            Else
                resp = Request.CreateResponse(HttpStatusCode.BadRequest)
            End If

            ' plus is cast to a DataTable. Newtonsoft writes a DataTable as an array with one
            ' object per row, so the client receives a JSON array of row objects.
            Dim usuarioMap As String = JsonConvert.SerializeObject(CType(_get.plus, DataTable), Formatting.Indented).ToString()
            resp.Headers.Location = New Uri(Request.RequestUri.ToString)
            resp.Content = New StringContent(usuarioMap, Text.Encoding.UTF8, "application/json")
            Return Me.ResponseMessage(resp)
        End Function

        ''' <summary>
        ''' Looks up PLUs by the route value plu, with the same optional cat filter. It shares
        ''' status mapping and DataTable serialization with GetAll.
        ''' </summary>
        <HttpGet>
        <SwaggerResponse(HttpStatusCode.OK, "Lista de Plus")>
        <Route("plu/{plu}")>
        <ResponseType(GetType(List(Of PluV2)))>
        <MyAuthorize()>
        Async Function [Get](ByVal plu As String, Optional cat As String = "0") As Task(Of IHttpActionResult)
            Dim ThisProcessSessionGuid As String
            Dim ThisProcessClientIp As String
            Dim RequestUri As String
            Dim RequestMethod As String
            Dim MyTokenUserData As PdvApiTokenUserData

            Dim ThisProcessSessionGuidData As Guid = Guid.NewGuid
            ThisProcessSessionGuid = ThisProcessSessionGuidData.ToString
            ThisProcessClientIp = GetIpAddress()
            RequestUri = Me.ActionContext.Request.RequestUri.PathAndQuery
            RequestMethod = Me.ActionContext.Request.Method.ToString
            MyTokenUserData = Me.ExtractPdvApiTokenUserData(Me.ActionContext)

            Dim usuario_por_token As UserValidation = Await ValidateUser(Me.User, Me.Request, ThisProcessSessionGuid, ThisProcessClientIp, False)

            If Not usuario_por_token.status Then
                Return Me.ResponseMessage(usuario_por_token.response)
            End If

            Dim usuario As User_Data = usuario_por_token.user
            WriteActivityLog("SessionID: " & ThisProcessSessionGuid & " -- " & ThisProcessClientIp & " -- User: " & usuario.user & " -- REQUEST " & RequestMethod & " " & RequestUri)
            ' The route value goes where GetAll sends "%". The two actions differ only in this
            ' argument.
            Dim usrStr As String = Await New CalraRen.Pdv_Plus().GetPlusV2(plu, ThisProcessClientIp.Trim(), ThisProcessSessionGuid, RequestUri, usuario.userid, usuario.user, cat, RequestMethod, MyTokenUserData.terminal, MyTokenUserData.nombre_largo, MyTokenUserData.nombre_corto)
            Dim _get = JsonConvert.DeserializeObject(Of PlusResponseV2)(usrStr, WebApi_JSONDecimalSettings)

            Dim resp As HttpResponseMessage

            If _get.status = "200" Then
                resp = Request.CreateResponse(HttpStatusCode.OK)
            ElseIf _get.status = "404" Then
                resp = Request.CreateResponse(HttpStatusCode.NotFound)
            ElseIf _get.status = "500" Then
                resp = Request.CreateResponse(HttpStatusCode.InternalServerError)
            Else
                resp = Request.CreateResponse(HttpStatusCode.BadRequest)
            End If

            ' As in GetAll, the rows are sent as a JSON array. On a non-200 status the body is
            ' whatever plus holds in the envelope.
            Dim usuarioMap As String = JsonConvert.SerializeObject(CType(_get.plus, DataTable), Formatting.Indented).ToString()
            resp.Headers.Location = New Uri(Request.RequestUri.ToString)
            resp.Content = New StringContent(usuarioMap, Text.Encoding.UTF8, "application/json")
            Return Me.ResponseMessage(resp)
        End Function

    End Class
End Namespace
