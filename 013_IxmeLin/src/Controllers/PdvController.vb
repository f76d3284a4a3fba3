' Exposes point-of-sale operations over Web API: placing an order, and reading the VAT table, the
' sale types and the price list, either whole or by one code. Each action follows the same path.
' It creates a GUID session id, reads the client IP, validates the user synchronously and writes
' an activity log line. It then calls a CalraRen backend class, passing the user, IP, session id,
' URI path and HTTP verb. The backend answers with a JSON string, which most actions parse only to
' read its status and choose an HTTP code, then send back unchanged as the body.
Imports System.Web.Http
Imports System.Web.Http.Description
Imports System.Text

Imports System.Web
Imports System.Net.Http

Imports Newtonsoft.Json
Imports Swagger.Net.Annotations

Imports CalraRen.Pdv_TpoVta
Imports CalraRen.Pdv_Plus
Imports CalraRen.Pdv_Iva
Imports CalraRen.Pdv_Ordenar
Imports CalraRen
Imports CalraRen.DataBase

Namespace Controllers

    ''' <summary>
    ''' The Swagger attributes only describe error codes for the generated API documentation.
    ''' MyAuthorize applies to every action in the class, yet each action still calls
    ''' UserAuthorization.ValidateUser itself, because that call yields the user data each action
    ''' logs and forwards.
    ''' </summary>
    <SwaggerResponse(System.Net.HttpStatusCode.Unauthorized, "Ha sido negada esta solicitud por falta de autorizacion.")>
    <SwaggerResponse(System.Net.HttpStatusCode.Forbidden, "No tiene permisos para esta solicitud.")>
    <SwaggerResponse(System.Net.HttpStatusCode.BadRequest, "Error en solicitud.")>
    <SwaggerResponse(System.Net.HttpStatusCode.InternalServerError, "Error interno de aplicacion.")>
    <MyAuthorize()>
    Public Class PdvController
        Inherits System.Web.Http.ApiController

        ''' <summary>
        ''' Envia una orden
        ''' </summary>
        ''' <remarks>Requiere autenticacion JWT</remarks>
        <ResponseType(GetType(OrdenarResponse))>
        <HttpPost>
        Function PostOrdenar(<FromBody> value As OrdenarNota) As IHttpActionResult

            Dim base_path As String = System.Web.Hosting.HostingEnvironment.MapPath("~/")

            ' INICIO DEL API
            ' ##############

            ' Asignar valor a sessionid
            Dim sessionid As String = Guid.NewGuid.ToString

            ' Serializar la solicitud JSON
            Dim jsonString = JsonConvert.SerializeObject(value).ToString

            ' Conseguir ip
            Dim ip As String = GetIpAddress()

            ' Autenticar
            Dim validation As UserValidation = UserAuthorization.ValidateUser(User, Request, sessionid, ip, False).Result
            ' Validation runs synchronously through .Result. When it fails, the validator's own
            ' prepared HttpResponseMessage goes back untouched, so no activity is logged and the
            ' backend is never called.
            If validation.status = False Then
                Return ResponseMessage(validation.response)
            End If
            ' userdata supplies the user name used in the log line and the numeric userid, which
            ' is converted with CStr before it is passed to the backend.
            Dim userdata As User_Data = validation.user

            ' Registrar actividad
            WriteActivityLog("SessionID: " + sessionid + " -- " + ip + " -- " + "User: " + userdata.user + " -- " + "REQUEST POST Ordenar -- " + jsonString, 1)

            ' Conseguir informacion del HttpContext
            Dim path As String = ActionContext.Request.RequestUri.AbsolutePath
            ' AbsolutePath carries no query string, and the verb is turned into text such as
            ' "POST". Neither value steers anything in this controller; both only travel to the
            ' backend with the session id and IP.
            Dim pathmethod As String = ActionContext.Request.Method.ToString

            ' Obtenemos respuesta
            Dim string_response As Object = New CalraRen.Pdv_Ordenar().PostOrder(jsonString, sessionid, ip, path,
                                                                              CStr(userdata.userid), userdata.user, pathmethod)

            ' Deserialzara objeto
            Dim Response As Object = JsonConvert.DeserializeObject(string_response, GetType(OrdenarResponse),
                                                                   WebApi_JSONDecimalSettings)

            ' Conseguir el estatus de respuesta
            Dim result As HttpResponseMessage
            ' Response is declared as Object, so .status and later .folio are resolved by late
            ' binding at run time on the OrdenarResponse instance. Status text maps as follows:
            ' "200" gives 200, "404" and "5000" give 500, and any other value, including a missing
            ' status, gives 400.
            If Response.status = "200" Then
                result = Request.CreateResponse(Net.HttpStatusCode.OK)
            ElseIf Response.status = "404" Then

                ' 404
                result = Request.CreateResponse(Net.HttpStatusCode.InternalServerError)

            ElseIf Response.status = "5000" Then
                result = Request.CreateResponse(Net.HttpStatusCode.InternalServerError)
            Else
                result = Request.CreateResponse(Net.HttpStatusCode.BadRequest)
            End If

            ' Add the headers we need
            result.Headers.Location = New Uri(Request.RequestUri.ToString + "/" & Response.folio)

            ' Anexar contenido
            result.Content = New StringContent(string_response, Encoding.UTF8, "application/json")
            ' The Location header is the request URI plus "/" and the folio, so a folio of 1520
            ' turns ".../Pdv" into ".../Pdv/1520". When folio is Nothing, the & operator adds
            ' nothing and the URI simply ends in "/". The body is the backend string itself, not a
            ' reserialization of Response.
            Return ResponseMessage(result)

        End Function

        ''' <summary>
        ''' Obtiene todas las tablas de iva.
        ''' </summary>
        ''' <returns>Tabla de iva</returns>
        ''' <remarks>Requiere autenticacion JWT</remarks>
        <Route("gettabiva")>
        <ResponseType(GetType(TablaIvaResponse))>
        <HttpGet>
        Public Function GetTabIva() As IHttpActionResult

            ' INICIO DEL API
            ' ##############

            ' Asignar valor a sessionid
            Dim sessionid As String = Guid.NewGuid.ToString

            ' Conseguir ip
            Dim ip As String = GetIpAddress()

            ' Autenticar
            Dim validation As UserValidation = UserAuthorization.ValidateUser(User, Request, sessionid, ip, False).Result
            ' A failed check returns here before any logging, the same as in PostOrdenar.
            If validation.status = False Then
                Return ResponseMessage(validation.response)
            End If
            Dim userdata As User_Data = validation.user
            ' This catalogue takes no request data, so the log line carries a fixed "X" where
            ' PostOrdenar logs the serialized request body.
            WriteActivityLog("SessionID: " + sessionid + " -- " + ip + " -- " + "User: " + userdata.user + " -- " + "REQUEST GET PdvIvaCat -- X", 1)

            ' Conseguir informacion del HttpContext
            Dim path As String = ActionContext.Request.RequestUri.AbsolutePath
            ' The GetIva call below blocks the request thread through .Result. An exception thrown
            ' inside that task reaches this action wrapped in an AggregateException.
            Dim pathmethod As String = ActionContext.Request.Method.ToString

            ' Obtenemos repsuesta
            Dim string_response As Object = New CalraRen.Pdv_Iva().GetIva(ip, sessionid, path,
                                                                       CStr(userdata.userid), userdata.user, pathmethod).Result
            ' Deserialzara objeto
            Dim Response As Object = JsonConvert.DeserializeObject(string_response, GetType(TablaIvaResponse),
                                                                   WebApi_JSONDecimalSettings)

            ' Conseguir el estatus de respuesta
            Dim result As HttpResponseMessage
            ' The status checks are nested here: "200" gives 200, "404" and "500" give 500, and
            ' anything else gives 400. With no folio involved, Location is just the request URI.
            If Response.status = "200" Then
                result = Request.CreateResponse(Net.HttpStatusCode.OK)
            Else
                If Response.status = "404" Then

                    ' 404
                    result = Request.CreateResponse(Net.HttpStatusCode.InternalServerError)
                Else
                    If Response.status = "500" Then
                        result = Request.CreateResponse(Net.HttpStatusCode.InternalServerError)
                    Else
                        result = Request.CreateResponse(Net.HttpStatusCode.BadRequest)
                    End If
                End If
            End If

            ' Add the headers we need
            result.Headers.Location = New Uri(Request.RequestUri.ToString)

            ' Anexar contenido
            result.Content = New StringContent(string_response, Encoding.UTF8, "application/json")
            ' The backend JSON goes out as UTF-8 application/json whatever status was chosen. A
            ' client reading a 500 or 400 therefore still gets the backend's full body.
            Return ResponseMessage(result)

        End Function

        ''' <summary>
        ''' Obtiene todos los tipos de venta.
        ''' </summary>
        ''' <returns>Tabla de tipos de venta</returns>
        ''' <remarks>Requiere autenticacion JWT</remarks>
        <Route("gettpovta")>
        <ResponseType(GetType(TiposVentaResponse))>
        <HttpGet>
        Public Function GetTpoVta() As IHttpActionResult

            ' INICIO DEL API
            ' ##############

            ' Asignar valor a sessionid
            Dim sessionid As String = Guid.NewGuid.ToString

            ' Conseguir ip
            Dim ip As String = GetIpAddress()

            ' Autenticar
            Dim validation As UserValidation = UserAuthorization.ValidateUser(User, Request, sessionid, ip, False).Result
            ' Authentication failure short-circuits exactly as in the other actions, returning the
            ' validator's response.
            If validation.status = False Then
                Return ResponseMessage(validation.response)
            End If
            Dim userdata As User_Data = validation.user
            ' The fixed "X" marker again stands in for request data, because this action takes no
            ' parameters.
            WriteActivityLog("SessionID: " + sessionid + " -- " + ip + " -- " + "User: " + userdata.user + " -- " + "REQUEST GET PdvTpoVtaCat -- X", 1)

            ' Conseguir informacion del HttpContext
            Dim path As String = ActionContext.Request.RequestUri.AbsolutePath
            Dim pathmethod As String = ActionContext.Request.Method.ToString

            ' Obtenemos repsuesta
            Dim string_response As Object = New CalraRen.Pdv_TpoVta().GetTpoVta(ip, sessionid, path,
                                                                             CStr(userdata.userid), userdata.user, pathmethod).Result

            ' Deserialzara objeto
            Dim Response As Object = JsonConvert.DeserializeObject(string_response, GetType(TiposVentaResponse),
                                                                   WebApi_JSONDecimalSettings)

            ' Conseguir el estatus de respuesta
            Dim result As HttpResponseMessage
            ' The mapping matches GetTabIva, with the string parsed into TiposVentaResponse only
            ' to reach status. A backend string that is not valid JSON makes DeserializeObject
            ' throw before any response is built.
            If Response.status = "200" Then
                result = Request.CreateResponse(Net.HttpStatusCode.OK)
            Else
                If Response.status = "404" Then

                    ' 404
                    result = Request.CreateResponse(Net.HttpStatusCode.InternalServerError)
                Else
                    If Response.status = "500" Then
                        result = Request.CreateResponse(Net.HttpStatusCode.InternalServerError)
                    Else
                        result = Request.CreateResponse(Net.HttpStatusCode.BadRequest)
                    End If
                End If
            End If

            ' Add the headers we need
            result.Headers.Location = New Uri(Request.RequestUri.ToString)

            ' Anexar contenido
            result.Content = New StringContent(string_response, Encoding.UTF8, "application/json")
            ' The same backend string that was parsed for status is returned as the content.
            Return ResponseMessage(result)

        End Function

        ''' <summary>
        ''' Obtiene todos los precios
        ''' </summary>
        ''' <returns>Tabla de precios</returns>
        ''' <remarks>Requiere autenticacion JWT</remarks>
        <Route("getplus")>
        <ResponseType(GetType(PlusResponse))>
        <HttpGet>
        Function GetAll(Optional cat As String = "0", Optional noNull As String = "0") As IHttpActionResult

            ' INICIO DEL API
            ' ##############

            ' Asignar valor a sessionid
            Dim sessionid As String = Guid.NewGuid.ToString

            ' Conseguir ip
            Dim ip As String = GetIpAddress()

            ' Autenticar
            Dim validation As UserValidation = UserAuthorization.ValidateUser(User, Request, sessionid, ip, False).Result
            ' Validation must come first, since userdata is needed for both the log and the
            ' backend arguments.
            If validation.status = False Then
                Return ResponseMessage(validation.response)
            End If
            Dim userdata As User_Data = validation.user
            ' The log shows "%" because the call below passes that literal in the code slot of
            ' GetPlus. The cat and noNull values are forwarded exactly as received, and both are
            ' "0" when absent from the query string.
            WriteActivityLog("SessionID: " + sessionid + " -- " + ip + " -- " + "User: " + userdata.user + " -- " + "REQUEST GET PdvPlusCat -- %", 1)

            ' Conseguir informacion del HttpContext
            Dim path As String = ActionContext.Request.RequestUri.AbsolutePath
            Dim pathmethod As String = ActionContext.Request.Method.ToString

            ' Obtenemos repsuesta
            Dim string_response As Object = New CalraRen.Pdv_Plus().GetPlus("%", ip, sessionid, path,
                                                                         CStr(userdata.userid), userdata.user, cat, noNull, pathmethod).Result

            ' Deserialzara objeto
            Dim Response As Object = JsonConvert.DeserializeObject(string_response, GetType(PlusResponse),
                                                                   WebApi_JSONDecimalSettings)

            ' Conseguir el estatus de respuesta
            Dim result As HttpResponseMessage
            ' For example, a backend body whose status is "404" produces HTTP 500 that carries
            ' that same body, while a status such as "401" falls through to 400.
            If Response.status = "200" Then
                result = Request.CreateResponse(Net.HttpStatusCode.OK)
            Else
                If Response.status = "404" Then

                    ' 404
                    result = Request.CreateResponse(Net.HttpStatusCode.InternalServerError)
                Else
                    If Response.status = "500" Then
                        result = Request.CreateResponse(Net.HttpStatusCode.InternalServerError)
                    Else
                        result = Request.CreateResponse(Net.HttpStatusCode.BadRequest)
                    End If
                End If
            End If

            ' Add the headers we need
            result.Headers.Location = New Uri(Request.RequestUri.ToString)

            ' Anexar contenido
            result.Content = New StringContent(string_response, Encoding.UTF8, "application/json")
            ' Location equals the request URI, query string included, because the whole RequestUri
            ' is used here, not AbsolutePath.
            Return ResponseMessage(result)

        End Function

        ''' <summary>
        ''' Obtiene un precio.
        ''' </summary>
        ''' <returns>Precio</returns>
        ''' <remarks>Requiere autenticacion JWT</remarks>
        <Route("getplus/{plu}")>
        <ResponseType(GetType(PlusResponse))>
        <HttpGet>
        Public Function [Get](plu As String, Optional cat As String = "0", Optional NoNull As String = "0") As IHttpActionResult

            ' INICIO DEL API
            ' ##############

            ' Asignar valor a sessionid
            Dim sessionid As String = Guid.NewGuid.ToString

            ' Conseguir ip
            Dim ip As String = GetIpAddress()

            ' Autenticar
            Dim validation As UserValidation = UserAuthorization.ValidateUser(User, Request, sessionid, ip, False).Result
            ' A rejected user gets the validator's response, and GetPlus is never reached.
            If validation.status = False Then
                Return ResponseMessage(validation.response)
            End If
            Dim userdata As User_Data = validation.user
            ' The route value plu appears in the log unmodified and also fills the first GetPlus
            ' argument, the same slot GetAll fills with "%". Both actions therefore share one
            ' backend path that differs only in that value.
            WriteActivityLog("SessionID: " + sessionid + " -- " + ip + " -- " + "User: " + userdata.user + " -- " + "REQUEST GET PdvPlusCat -- " + plu, 1)

            ' Conseguir informacion del HttpContext
            Dim path As String = ActionContext.Request.RequestUri.AbsolutePath
            ' cat and NoNull default to "0" here as in GetAll and go on to GetPlus in the same
            ' argument positions.
            Dim pathmethod As String = ActionContext.Request.Method.ToString

            ' Obtenemos repsuesta
            Dim string_response As Object = New CalraRen.Pdv_Plus().GetPlus(plu, ip, sessionid, path,
                                                                         CStr(userdata.userid), userdata.user, cat, NoNull, pathmethod).Result
            ' This action never deserializes the backend string, so its status field is not read,
            ' and the reply is always 200 with the backend JSON as the body.
            Dim result As HttpResponseMessage = Request.CreateResponse(Net.HttpStatusCode.OK)

            ' Add the headers we need
            result.Headers.Location = New Uri(Request.RequestUri.ToString)

            ' Anexar contenido
            result.Content = New StringContent(string_response, Encoding.UTF8, "application/json")
            ' Location and content are set the same way as in GetAll.
            Return ResponseMessage(result)

        End Function

    End Class

End Namespace
