' Exposes a rewards resource keyed by card number through Web API routes for listing, single
' lookup, details, create, update and delete. Each action follows the same order: check any route
' or body input, create a GUID session id and read the caller IP, validate the user, write an
' activity log line, and call the backend, which returns a JSON string. The string's status and
' count fields are read to choose the HTTP status code. Where a body is sent, it is the backend
' JSON as received, not re-serialized. The two list and lookup GET actions share
' RewardQueryResponse, which runs the whole flow and returns a ready HttpResponseMessage that the
' actions only wrap.
Imports System.Net
Imports System.Net.Http
Imports System.Web.Http
Imports System.Web.Http.Description
Imports System.Text
Imports System.Net.Http.Formatting
Imports Newtonsoft.Json
Imports Swagger.Net.Annotations

Namespace Controllers
    ''' <summary>
    ''' These Swagger attributes only describe possible error responses in the generated API docs
    ''' and do not change behaviour; the class-level MyAuthorize attribute applies to every action
    ''' below.
    ''' </summary>
    <SwaggerResponse(HttpStatusCode.Unauthorized, "Ha sido negada esta solicitud por falta de autorizacion.")>
    <SwaggerResponse(HttpStatusCode.Forbidden, "No tiene permisos para esta solicitud.")>
    <SwaggerResponse(HttpStatusCode.BadRequest, "Error en solicitud.")>
    <SwaggerResponse(HttpStatusCode.InternalServerError, "Error de aplicacion interno.")>
    <MyAuthorize>
    Public Class RewardsController
        Inherits ApiController

#Region "Consultas"
        ''' <summary>
        ''' Obtiene lista de Rewards
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>Obtiene lista de Rewards.</remarks>
        <HttpGet, Route("rewards")>
        <ResponseType(GetType(RewardsResponse))>
        Public Async Function GetAll() As Task(Of IHttpActionResult)
            ' GET rewards passes no card number to the shared helper, so all validation and status
            ' mapping for this route lives there.
            Dim msg1 As HttpResponseMessage = Await RewardQueryResponse()

            ' ResponseMessage wraps the already built message, so its status, body and Location
            ' header reach the client unchanged, including a failed user validation response.
            Return ResponseMessage(msg1)
        End Function


        ''' <summary>
        ''' Obtiene Informacion de Rewards
        ''' </summary>
        ''' <param name="cardnumber">"Numero de Tarjeta o All para todos los registros"</param>
        ''' <returns></returns>
        ''' <remarks>Obtiene Lista de Rewards 
        ''' </remarks>
        <HttpGet, Route("rewards/{cardnumber}")>
        <ResponseType(GetType(RewardsResponse))>
        Public Async Function [Get](cardnumber As String) As Task(Of IHttpActionResult)
            ' The route value is checked inside the helper: a numeric string or exactly "All" goes
            ' on, and anything else gets an empty 400.
            Dim msg1 As HttpResponseMessage = Await RewardQueryResponse(cardnumber)

            Return ResponseMessage(msg1)
        End Function

        ''' <summary>
        ''' Obtiene lista de Reward details
        ''' </summary>
        ''' <returns></returns>
        ''' <remarks>Obtiene lista de Reward details.</remarks>
        <HttpGet, Route("rewards/details")>
        <ResponseType(GetType(RewardsDetails))>
        Public Async Function GetTypes() As Task(Of IHttpActionResult)

            ' A new GUID per request is the session id that ties this request's log line to the
            ' backend call.
            Dim strsessionid As String = System.Guid.NewGuid().ToString()
            Dim strip As String = WebApi_GetIpAddress.GetIpAddress()

            ' The HTTP method and the path with query string are forwarded to the backend together
            ' with the user id and name.
            Dim strmetodo As String = ActionContext.Request.Method.ToString()
            Dim straccion As String = ActionContext.Request.RequestUri.PathAndQuery
            ' User validation runs before any logging or backend work; on failure its prepared
            ' response is returned as is.
            Dim respval As UserValidation = Await UserAuthorization.ValidateUser(Me.User, Me.Request, strsessionid, strip)

            If respval.status = False Then
                Return ResponseMessage(respval.response)
            Else
                Dim objResponse1 As HttpResponseMessage
                Dim currentuser As User_Data = respval.user

                WriteActivityLog("SessionID: " & strsessionid & " -- " & strip & " -- User: " & currentuser.user & " -- REQUEST GET Rewards Details", 1)

                ' The backend answers with a JSON string, and that same string later becomes the
                ' response body, so the client sees exactly what the backend produced.
                Dim strresultado As String = Await (New CalraRen.Pdv_CertRec().GetRewardsDetails(strsessionid, strip, straccion, CStr(currentuser.userid), currentuser.user, strmetodo))

                Dim strresultadojson As String = strresultado

                ' Parsing into an Object variable makes the status and count reads below
                ' late-bound, resolved at run time on the RewardsResponse instance; the decimal
                ' settings affect only this parse, not the body sent back.
                Dim objresultado As Object = JsonConvert.DeserializeObject(Of RewardsResponse)(strresultadojson, WebApi_VarsSubsFunc.WebApi_JSONDecimalSettings)

                ' Only the status flag decides the code here: true gives 200 and false gives 500,
                ' and the JSON body is attached in both cases.
                If CBool(objresultado.status) Then
                    objResponse1 = Request.CreateResponse(HttpStatusCode.OK)
                Else
                    objResponse1 = Request.CreateResponse(HttpStatusCode.InternalServerError)
                End If

                objResponse1.Content = New StringContent(strresultadojson, Encoding.UTF8, "application/json")
                objResponse1.Headers.Location = New Uri(Request.RequestUri.ToString)

                Return ResponseMessage(objResponse1)
            End If
        End Function
#End Region

#Region "Metodos POST"
        ''' <summary>
        ''' Nueva Reward
        ''' </summary>
        ''' <param name="value">objeto tipo Reward_Post.</param>
        ''' <returns></returns>
        ''' <remarks>Agrega Nuevo Registro de Reward al sistema</remarks>
        <HttpPost, Route("rewards")>
        <ResponseType(GetType(RewardsResponse))>
        Public Async Function Post(<FromBody()> value As Reward_Post) As Task(Of IHttpActionResult)
            ' objresp only carries the message returned for a non-numeric card number.
            Dim objresp As New RewardsResponse

            Dim strsessionid As String = System.Guid.NewGuid().ToString()
            Dim strip As String = WebApi_GetIpAddress.GetIpAddress()
            ' This serialized text, not the raw request body, is what gets logged and forwarded to
            ' the backend.
            Dim strjsonin As String = JsonConvert.SerializeObject(value).ToString

            ' A missing body binds as Nothing and gets a 400 with no content.
            If IsNothing(value) Then
                Dim st1 = Request.CreateResponse(HttpStatusCode.BadRequest)

                Return ResponseMessage(st1)
            End If

            ' IsNumeric accepts any string VB can convert to a number, so values like "-5" or
            ' "1.5" pass; this check is the only one in the controller that returns a message
            ' body.
            If Not IsNumeric(value.cardNumber) Then
                Dim st1 = Request.CreateResponse(HttpStatusCode.BadRequest)
                objresp.msg = "cardnumber = Valor Incorrecto!"
                Dim msj11 As String = JsonConvert.SerializeObject(objresp)
                st1.Content = New StringContent(msj11, Encoding.UTF8, "application/json")

                Return ResponseMessage(st1)
            End If

            Dim metodo As String = ActionContext.Request.Method.ToString()
            Dim accion As String = ActionContext.Request.RequestUri.PathAndQuery

            Dim respval As UserValidation = Await UserAuthorization.ValidateUser(Me.User, Me.Request, strsessionid, strip)

            If respval.status = False Then

                Return ResponseMessage(respval.response)
            Else
                Dim objResponse1 As HttpResponseMessage

                Dim currentuser As User_Data = respval.user

                WriteActivityLog("SessionID: " & strsessionid & " -- " & strip & " -- User: " & currentuser.user & " -- REQUEST POST Rewards -- " & strjsonin, 1)

                ' PostRewards receives the serialized body rather than the typed object.
                Dim strresultado As String = Await (New CalraRen.Pdv_CertRec().PostRewards(strjsonin, strsessionid, strip, accion, CStr(currentuser.userid), currentuser.user, metodo))

                Dim strresultadojson As String = strresultado
                Dim objresultado As Object = JsonConvert.DeserializeObject(Of RewardsResponse)(strresultadojson, WebApi_VarsSubsFunc.WebApi_JSONDecimalSettings)

                ' The outcome is mapped by count, then status: count 0 with status true gives 500
                ' with no body; count 0 with status false gives 400 with the backend JSON; a
                ' nonzero count with status true gives 201 with the JSON; and a nonzero count with
                ' status false gives 303 with no body.
                If objresultado.count = 0 Then
                    If CBool(objresultado.status) Then
                        objResponse1 = Request.CreateResponse(HttpStatusCode.InternalServerError)
                    Else
                        objResponse1 = Request.CreateResponse(HttpStatusCode.BadRequest)

                        objResponse1.Content = New StringContent(strresultado, Encoding.UTF8, "application/json")
                    End If
                ElseIf CBool(objresultado.status) Then
                    objResponse1 = Request.CreateResponse(HttpStatusCode.Created)
                    objResponse1.Content = New StringContent(strresultado, Encoding.UTF8, "application/json")
                Else
                    objResponse1 = Request.CreateResponse(HttpStatusCode.SeeOther)
                End If

                ' Location points at the card's resource and is set on every outcome, errors
                ' included. For example, a POST to .../rewards with cardNumber 1234 yields
                ' .../rewards/1234.
                objResponse1.Headers.Location = New Uri(Request.RequestUri.ToString & "/" & value.cardNumber)

                Return ResponseMessage(objResponse1)
            End If
        End Function

#End Region

#Region "Metodos PUT"
        ''' <summary>
        ''' Actualiza Reward
        ''' </summary>
        ''' <param name="cardnumber">String con Numero del Reward.</param>
        ''' <param name="value">objeto tipo Reward_Put.</param>
        ''' <returns></returns>
        ''' <remarks>Actualiza Estatus de Reward</remarks>
        <HttpPut, Route("rewards/{cardnumber}")>
        <ResponseType(GetType(RewardsResponse))>
        <ApiExplorerSettings(IgnoreApi:=True)>
        Public Async Function Put(cardnumber As String, <FromBody()> value As Reward_Put) As Task(Of IHttpActionResult)

            ' This action is hidden from the generated API docs but is still routed; it follows
            ' the shared flow with stricter input checks.
            Dim strsessionid As String = System.Guid.NewGuid().ToString()
            Dim strip As String = WebApi_GetIpAddress.GetIpAddress()
            Dim strjsonin As String = JsonConvert.SerializeObject(value).ToString

            If IsNothing(value) Then
                Dim st1 = Request.CreateResponse(HttpStatusCode.BadRequest)

                Return ResponseMessage(st1)
            End If

            ' The checks run in this order: body, card number, amount, zero amount. Each failure
            ' returns an empty 400, so the first failing check decides, and no failure is logged
            ' or sent to the backend.
            If Not IsNumeric(cardnumber) Then
                Dim st1 = Request.CreateResponse(HttpStatusCode.BadRequest)

                Return ResponseMessage(st1)
            End If

            If Not IsNumeric(value.amount) Then
                Dim st1 = Request.CreateResponse(HttpStatusCode.BadRequest)

                Return ResponseMessage(st1)
            End If

            ' A zero amount is rejected even though it is numeric; negative amounts pass these
            ' checks.
            If value.amount = 0 Then
                Dim st1 = Request.CreateResponse(HttpStatusCode.BadRequest)

                Return ResponseMessage(st1)
            End If

            Dim metodo As String = ActionContext.Request.Method.ToString()
            Dim accion As String = ActionContext.Request.RequestUri.PathAndQuery

            Dim respval As UserValidation = Await UserAuthorization.ValidateUser(Me.User, Me.Request, strsessionid, strip)

            If respval.status = False Then

                Return ResponseMessage(respval.response)
            Else

                Dim objResponse As HttpResponseMessage

                Dim currentuser As User_Data = respval.user

                WriteActivityLog("SessionID: " & strsessionid & " -- " & strip & " -- User: " & currentuser.user & " -- REQUEST PUT Rewards -- " & strjsonin, 1)

                ' The card number comes from the route, not the body, and the two reach the
                ' backend as separate arguments.
                Dim strresultado As String = Await (New CalraRen.Pdv_CertRec().PutRewards(cardnumber, strjsonin, strsessionid, strip, accion, CStr(currentuser.userid), currentuser.user, metodo))

                Dim strresultadojson As String = strresultado

                Dim objresultado As Object = JsonConvert.DeserializeObject(Of RewardsResponse)(strresultadojson, WebApi_VarsSubsFunc.WebApi_JSONDecimalSettings)

                ' Unlike POST, a zero count always gives 500 whatever the status. Only a nonzero
                ' count with status true gives 200 with the backend JSON, and no error response
                ' carries a body.
                If objresultado.count = 0 Then
                    objResponse = Request.CreateResponse(HttpStatusCode.InternalServerError)
                ElseIf CBool(objresultado.status) Then
                    objResponse = Request.CreateResponse(HttpStatusCode.OK)

                    objResponse.Content = New StringContent(strresultadojson, Encoding.UTF8, "application/json")
                Else
                    objResponse = Request.CreateResponse(HttpStatusCode.InternalServerError)
                End If

                ' Location repeats the request URI, which already contains the card number.
                objResponse.Headers.Location = New Uri(Request.RequestUri.ToString)

                Return ResponseMessage(objResponse)
            End If
        End Function

#End Region

#Region "Metodos DELETE"

        ''' <summary>
        ''' Elimina Reward
        ''' </summary>
        ''' <param name="cardnumber">Numero de Tarjeta de la Reward</param>
        ''' <returns></returns>
        ''' <remarks>Elimina 1 registro de una Reward</remarks>
        <HttpDelete, Route("rewards/{cardnumber}")>
        <ResponseType(GetType(RewardsResponse))>
        Public Async Function Delete(cardnumber As String) As Task(Of IHttpActionResult)

            Dim strsessionid As String = System.Guid.NewGuid().ToString()
            Dim strip As String = WebApi_GetIpAddress.GetIpAddress()

            ' Delete has no body, so the route card number is the only input checked.
            If Not IsNumeric(cardnumber) Then
                Dim st1 = Request.CreateResponse(HttpStatusCode.BadRequest)

                Return ResponseMessage(st1)
            End If

            Dim metodo As String = ActionContext.Request.Method.ToString()
            Dim accion As String = ActionContext.Request.RequestUri.PathAndQuery

            Dim respval As UserValidation = Await UserAuthorization.ValidateUser(Me.User, Me.Request, strsessionid, strip)

            If respval.status = False Then

                Return ResponseMessage(respval.response)
            Else

                Dim objResponse As HttpResponseMessage

                Dim currentuser As User_Data = respval.user

                WriteActivityLog("SessionID: " & strsessionid & " -- " & strip & " -- User: " & currentuser.user & " -- REQUEST DELETE Rewards -- " & cardnumber, 1)


                Dim strresultado As String = Await (New CalraRen.Pdv_CertRec().DeleteRewards(cardnumber, strsessionid, strip, accion, CStr(currentuser.userid), currentuser.user, metodo))

                Dim strresultadojson As String = strresultado
                Dim objresultado As Object = JsonConvert.DeserializeObject(Of RewardsResponse)(strresultadojson, WebApi_VarsSubsFunc.WebApi_JSONDecimalSettings)

                ' The mapping matches PUT: a nonzero count with status true gives 200 with the
                ' JSON, and every other combination gives an empty 500. No Location header is set
                ' here.
                If objresultado.count = 0 Then
                    objResponse = Request.CreateResponse(HttpStatusCode.InternalServerError)
                ElseIf CBool(objresultado.status) Then
                    objResponse = Request.CreateResponse(HttpStatusCode.OK)

                    objResponse.Content = New StringContent(strresultadojson, Encoding.UTF8, "application/json")
                Else
                    objResponse = Request.CreateResponse(HttpStatusCode.InternalServerError)
                End If

                Return ResponseMessage(objResponse)
            End If

        End Function

#End Region

#Region "QueryResponse"

        ''' <summary>
        ''' The helper returns an HttpResponseMessage rather than an action result, so both GET
        ''' actions just wrap what it builds, including a 400 or an authorization failure.
        ''' </summary>
        Private Async Function RewardQueryResponse(Optional cardnumber As String = Nothing) As Task(Of HttpResponseMessage)
            Dim strsessionid As String = System.Guid.NewGuid().ToString()
            Dim strcardnumber As String
            ' In VB a string compares equal to Nothing when it is Nothing or empty, so either case
            ' becomes the "All" sentinel.
            If cardnumber = Nothing Then
                strcardnumber = "All"
            Else
                strcardnumber = cardnumber
            End If

            Dim strip As String = WebApi_GetIpAddress.GetIpAddress()

            ' For example, "abc" returns an empty 400 before user validation, while "All" and "42"
            ' go on.
            If Not IsNumeric(strcardnumber) Then
                If Not strcardnumber = "All" Then
                    Return Request.CreateResponse(HttpStatusCode.BadRequest)
                End If
            End If

            Dim metodo As String = ActionContext.Request.Method.ToString()
            Dim accion As String = ActionContext.Request.RequestUri.PathAndQuery
            Dim respval As UserValidation = Await UserAuthorization.ValidateUser(Me.User, Me.Request, strsessionid, strip)

            If respval.status = False Then

                Return respval.response
            Else
                Dim objResponse1 As HttpResponseMessage
                Dim currentuser As User_Data = respval.user

                WriteActivityLog("SessionID: " & strsessionid & " -- " & strip & " -- User: " & currentuser.user & " -- REQUEST GET Reward -- " & strcardnumber, 1)

                ' The original argument is forwarded rather than strcardnumber, so for GET rewards
                ' the backend receives Nothing while the log line shows All.
                Dim strresultado As String = Await (New CalraRen.Pdv_CertRec().GetRewards(cardnumber, strsessionid, strip, accion, CStr(currentuser.userid), currentuser.user, metodo))

                Dim strresultadojson As String = strresultado

                Dim objresultado As Object = JsonConvert.DeserializeObject(Of RewardsResponse)(strresultadojson, WebApi_VarsSubsFunc.WebApi_JSONDecimalSettings)

                ' Both branches produce 200 with the backend JSON, so an empty result is reported
                ' as success.
                If objresultado.count = 0 Then
                    objResponse1 = Request.CreateResponse(HttpStatusCode.OK)

                    objResponse1.Content = New StringContent(strresultadojson, Encoding.UTF8, "application/json")
                Else
                    objResponse1 = Request.CreateResponse(HttpStatusCode.OK)

                    objResponse1.Content = New StringContent(strresultadojson, Encoding.UTF8, "application/json")
                End If

                ' Location echoes the request URI, so GET rewards/42 points back at
                ' .../rewards/42.
                objResponse1.Headers.Location = New Uri(Request.RequestUri.ToString)

                Return objResponse1
            End If

        End Function

#End Region

    End Class
End Namespace
