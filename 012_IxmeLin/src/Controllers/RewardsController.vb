' Exposes reward-card operations over HTTP: list all rewards, read one by card number, create,
' update and delete. Each action follows the same sequence: make a per-request GUID and read the
' client IP, validate input and answer 400 early, authorize the caller through
' UserAuthorization.ValidateUser, write an activity log line, then pass a JSON payload to a new
' Pdv_CertRec. The JSON string that comes back is deserialized into RewardsResponse, whose count
' and status fields choose the HTTP status. On success the raw string is returned as the body, and
' both GET routes share RewardQueryResponse.
Imports System.Data.SqlClient
Imports System.Net
Imports System.Net.Http
Imports Newtonsoft.Json
Imports CalraRen
Imports Swagger.Net.Annotations
Imports System.Web.Http
Imports System.Web.Http.Description


Namespace Controllers

    ''' <summary>
    ''' The Swagger attributes only document the error statuses; MyAuthorize applies to every action
    ''' in the class, and each action still calls ValidateUser itself to get the user record used
    ''' for logging and the backend call.
    ''' </summary>
    <SwaggerResponse(HttpStatusCode.Unauthorized, "Ha sido negada esta solicitud por falta de autorizacion.")>
    <SwaggerResponse(HttpStatusCode.Forbidden, "No tiene permisos para esta solicitud.")>
    <SwaggerResponse(HttpStatusCode.BadRequest, "Error en solicitud.")>
    <SwaggerResponse(HttpStatusCode.InternalServerError, "Error de aplicacion interno.")>
    <MyAuthorize>
    Public Class RewardsController
        Inherits ApiController

        ' GET: api/rewards
        <Route("rewards")>
        <ResponseType(GetType(RewardsResponse))>
        <HttpGet>
        Public Function GetAll() As IHttpActionResult
            ' Called without a card number, the helper uses "All" for validation and logging and
            ' forwards Nothing to GetRewards.
            Dim response As HttpResponseMessage = RewardQueryResponse()
            Return (ResponseMessage(response))

        End Function

        ' GET: api/rewards/{cardnumber}
        <Route("rewards/{cardnumber}")>
        <ResponseType(GetType(RewardsResponse))>
        <HttpGet()>
        Public Function [Get](ByVal cardnumber As String) As IHttpActionResult
            ' The route value is validated inside the helper, where non-numeric text yields an
            ' empty 400.
            Dim response As HttpResponseMessage = RewardQueryResponse(cardnumber)
            Return (ResponseMessage(response))

        End Function

        ' POST: api/rewards
        <Route("rewards")>
        <ResponseType(GetType(RewardsResponse))>
        <HttpPost()>
        Public Function Post(<FromBody()> ByVal value As Reward_Post) As IHttpActionResult

            ' Used only to carry the message for a non-numeric card number; a successful reply's
            ' body is the backend string itself.
            Dim RwdResp As New RewardsResponse

            ' Recuperar los cabeceros del cuerpo de la peticion.
            Dim sGuid = System.Guid.NewGuid.ToString()
            ' The GUID and IP are taken before validation, so the same values tag the log entry
            ' and the backend call.
            Dim sIPAddress = WebApi_GetIPAddress_Owin.GetIpAddress(False)
            ' This serialized copy, not the raw request text, is both logged and sent to
            ' PostRewards; it is produced before the null check below.
            Dim cardObject = JsonConvert.SerializeObject(value).ToString

            ' Validar estructura de la peticion.
            If IsNothing(value) Then
                ' A missing body arrives as Nothing and gets a 400 with no content.
                Dim errResponse = Request.CreateResponse(HttpStatusCode.BadRequest)
                Return (ResponseMessage(errResponse))

            ElseIf Not IsNumeric(value.cardNumber) Then
                ' IsNumeric accepts any text convertible to a number, so signs, decimals or
                ' surrounding spaces pass; other text gets a 400 with a JSON message body.
                Dim errResponse = Request.CreateResponse(HttpStatusCode.BadRequest)
                RwdResp.msg = "cardnumber = Valor Incorrecto!"
                Dim sErrResult = JsonConvert.SerializeObject(RwdResp)
                errResponse.Content = New StringContent(sErrResult, Text.Encoding.UTF8, "application/json")
                Return (ResponseMessage(errResponse))

            End If

            ' Recuperar los datos de la peticion.
            Dim sMethod = ActionContext.Request.Method.ToString()
            ' Only the path is kept, without host or query string, and it goes to the backend with
            ' the method name.
            Dim sUri = ActionContext.Request.RequestUri.AbsolutePath

            ' Validacion del usuario para el acceso al API
            Dim ValidateUser = UserAuthorization.ValidateUser(User, Request, sGuid, sIPAddress, False)
            ' Validation runs first, so a malformed request gets 400 even from an unauthorized
            ' caller; on failure the response built by ValidateUser is returned unchanged.
            If Not ValidateUser.status Then Return (ResponseMessage(ValidateUser.response))
            Dim userData = ValidateUser.user

            ' Escribir registro de actividad de la petición al API para el usuario autenticado.
            WriteActivityLog("SessionID: " & sGuid & " -- " & sIPAddress & " -- " &
            "User: " & userData.user & " -- REQUEST POST Rewards -- " & cardObject, 1)

            ' The GUID, IP, path, user id as text, user name and method travel with the payload so
            ' the backend can tie its work to this request.
            Dim sResult = New Pdv_CertRec().PostRewards(cardObject, sGuid, sIPAddress, sUri, CStr(userData.userid), userData.user, sMethod)
            Dim rewardObject = JsonConvert.DeserializeObject(Of RewardsResponse)(sResult)

            Dim response As HttpResponseMessage
            ' Count 0 with status True gives 500, count 0 with status False gives 400 with the
            ' backend body, a nonzero count with status True gives 201 with the body, and a
            ' nonzero count with status False gives 303 with no body; for example count 1 and
            ' status True yields 201 Created.
            If rewardObject.count = 0 Then
                If rewardObject.status Then
                    response = Request.CreateResponse(HttpStatusCode.InternalServerError)
                Else
                    response = Request.CreateResponse(HttpStatusCode.BadRequest)
                    response.Content = New StringContent(sResult, Text.Encoding.UTF8, "application/json")
                End If
            Else
                If rewardObject.status Then
                    response = Request.CreateResponse(HttpStatusCode.Created)
                    response.Content = New StringContent(sResult, Text.Encoding.UTF8, "application/json")
                Else
                    response = Request.CreateResponse(HttpStatusCode.SeeOther)
                End If
            End If
            ' Location is set on every outcome, errors included: a request to .../rewards with
            ' cardNumber "1234" gets .../rewards/1234.
            response.Headers.Location = New Uri(Request.RequestUri.ToString & "/" & value.cardNumber)
            Return (ResponseMessage(response))

        End Function

        ' PUT: api/rewards/{cardnumber}
        <Route("rewards/{cardnumber}")>
        <ResponseType(GetType(RewardsResponse))>
        <HttpPut()>
        Public Function Put(ByVal cardnumber As String, <FromBody()> ByVal value As Reward_Put) As IHttpActionResult

            Dim sGuid = System.Guid.NewGuid.ToString()
            Dim sIPAddress = WebApi_GetIPAddress_Owin.GetIpAddress(False)
            ' The serialized body is both logged and passed to PutRewards; it is produced before
            ' the null check.
            Dim rewardObject = JsonConvert.SerializeObject(value).ToString()

            ' Validar estructura de la peticion.
            If IsNothing(value) Then
                Dim errResponse = Request.CreateResponse(HttpStatusCode.BadRequest)
                Return (ResponseMessage(errResponse))

            ElseIf Not IsNumeric(cardnumber) Then
                Dim errResponse = Request.CreateResponse(HttpStatusCode.BadRequest)
                Return (ResponseMessage(errResponse))

            ElseIf Not IsNumeric(value.amount) Then
                ' The amount must be numeric and nonzero; every failed check here returns an empty
                ' 400 with no message.
                Dim errResponse = Request.CreateResponse(HttpStatusCode.BadRequest)
                Return (ResponseMessage(errResponse))

            ElseIf value.amount = 0 Then
                Dim errResponse = Request.CreateResponse(HttpStatusCode.BadRequest)
                Return (ResponseMessage(errResponse))

            End If

            ' Recuperar los datos de la peticion.
            Dim sMethod = ActionContext.Request.Method.ToString()
            Dim sUri = ActionContext.Request.RequestUri.AbsolutePath

            ' Validacion del usuario para el acceso al API
            Dim ValidateUser = UserAuthorization.ValidateUser(User, Request, sGuid, sIPAddress, False)
            If Not ValidateUser.status Then Return (ResponseMessage(ValidateUser.response))
            Dim userData = ValidateUser.user

            ' Escribir registro de actividad de la petición al API para el usuario autenticado.
            WriteActivityLog("SessionID: " & sGuid & " -- " & sIPAddress & " -- " &
                "User: " & userData.user & " -- REQUEST PUT Rewards -- " & rewardObject, 1)

            ' The route card number and the JSON body reach the backend as separate arguments.
            Dim sResult = New Pdv_CertRec().PutRewards(cardnumber, rewardObject, sGuid, sIPAddress, sUri, CStr(userData.userid), userData.user, sMethod)
            Dim rwdObject = JsonConvert.DeserializeObject(Of RewardsResponse)(sResult)

            Dim response As HttpResponseMessage
            ' Unlike Post, a zero count always maps to 500; a nonzero count gives 200 with the
            ' backend body when status is True and 500 otherwise.
            If rwdObject.count = 0 Then
                response = Request.CreateResponse(HttpStatusCode.InternalServerError)
            Else
                If rwdObject.status Then
                    response = Request.CreateResponse(HttpStatusCode.OK)
                    response.Content = New StringContent(sResult, Text.Encoding.UTF8, "application/json")
                Else
                    response = Request.CreateResponse(HttpStatusCode.InternalServerError)
                End If
            End If
            ' Location repeats the request URI, which already holds the card number.
            response.Headers.Location = New Uri(Request.RequestUri.ToString)
            Return (ResponseMessage(response))

        End Function

        ' DELETE: api/rewards/{cardnumber}
        <Route("rewards/{cardnumber}")>
        <ResponseType(GetType(RewardsResponse))>
        <HttpDelete()>
        Public Function Delete(ByVal cardnumber As String) As IHttpActionResult

            Dim sGuid = System.Guid.NewGuid.ToString()
            Dim sIPAddress = WebApi_GetIPAddress_Owin.GetIpAddress(False)

            ' Validar estructura de la peticion.
            If Not IsNumeric(cardnumber) Then
                Dim errResponse = Request.CreateResponse(HttpStatusCode.BadRequest)
                Return (ResponseMessage(errResponse))

            End If

            ' Recuperar los datos de la peticion.
            Dim sMethod = ActionContext.Request.Method.ToString()
            Dim sUri = ActionContext.Request.RequestUri.AbsolutePath

            ' Validacion del usuario para el acceso al API
            Dim ValidateUser = UserAuthorization.ValidateUser(User, Request, sGuid, sIPAddress, False)
            If Not ValidateUser.status Then Return (ResponseMessage(ValidateUser.response))
            Dim userData = ValidateUser.user

            ' Escribir registro de actividad de la petición al API para el usuario autenticado.
            WriteActivityLog("SessionID: " & sGuid & " -- " & sIPAddress & " -- " &
                "User: " & userData.user & " -- REQUEST DELETE Rewards -- " & cardnumber, 1)

            ' Realizar eliminacion de cliente a partir de la tarjeta.
            Dim sResult = New Pdv_CertRec().DeleteRewards(cardnumber, sGuid, sIPAddress, sUri, CStr(userData.userid), userData.user, sMethod)
            Dim rwdObject = JsonConvert.DeserializeObject(Of RewardsResponse)(sResult)

            Dim response As HttpResponseMessage
            ' Same mapping as Put: 200 with the body only for a nonzero count with status True,
            ' otherwise 500; no Location header is set.
            If rwdObject.count = 0 Then
                response = Request.CreateResponse(HttpStatusCode.InternalServerError)
            Else
                If rwdObject.status Then
                    response = Request.CreateResponse(HttpStatusCode.OK)
                    response.Content = New StringContent(sResult, Text.Encoding.UTF8, "application/json")
                Else
                    response = Request.CreateResponse(HttpStatusCode.InternalServerError)
                End If
            End If
            Return (ResponseMessage(response))

        End Function

        '------------------ Procedimientos Locales ----------------------'

        ' Query de Rewards.
        Private Function RewardQueryResponse(Optional ByVal cardnumber As String = Nothing) As HttpResponseMessage

            ' Recuperar los cabeceros del cuerpo de la peticion.
            Dim sGuid = System.Guid.NewGuid.ToString()
            ' In Visual Basic a String compared with = Nothing is also True for an empty string,
            ' so both Nothing and "" become "All", a marker used only for validation and logging.
            Dim cardnum = If(cardnumber = Nothing, "All", cardnumber)
            Dim sIPAddress = WebApi_GetIPAddress_Owin.GetIpAddress(False)

            ' Validar estructura de datos de la peticion
            If Not IsNumeric(cardnum) AndAlso cardnum <> "All" Then
                Return Request.CreateResponse(HttpStatusCode.BadRequest)

            End If

            ' Recuperar los datos de la peticion.
            Dim sMethod = ActionContext.Request.Method.ToString()
            Dim sUri = ActionContext.Request.RequestUri.AbsolutePath

            ' Validacion del usuario para el acceso al API
            Dim ValidateUser = UserAuthorization.ValidateUser(User, Request, sGuid, sIPAddress, False)
            ' The helper returns an HttpResponseMessage, so the authorization response goes back
            ' directly and the calling action wraps it.
            If Not ValidateUser.status Then Return (ValidateUser.response)
            Dim userData = ValidateUser.user

            ' Escribir registro de actividad de la petición al API para el usuario autenticado.
            WriteActivityLog("SessionID: " & sGuid & " -- " & sIPAddress & " -- " &
                "User: " & userData.user & " -- REQUEST GET Reward -- " & cardnum, 1)

            ' The original argument is forwarded, so for the list route GetRewards receives
            ' Nothing or "" rather than "All".
            Dim sResult = New Pdv_CertRec().GetRewards(cardnumber, sGuid, sIPAddress, sUri, CStr(userData.userid), userData.user, sMethod)
            Dim rewardObject = JsonConvert.DeserializeObject(Of RewardsResponse)(sResult)

            ' The reply is 200 with the backend string as body, whatever count or status it
            ' carries.
            Dim response = Request.CreateResponse(HttpStatusCode.OK)
            response.Content = New StringContent(sResult, Text.Encoding.UTF8, "application/json")
            response.Headers.Location = New Uri(Request.RequestUri.ToString)
            Return response

        End Function

    End Class

End Namespace
