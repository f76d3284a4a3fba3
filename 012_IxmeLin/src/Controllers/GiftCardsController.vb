' Serves the gift card endpoints under the giftcards route: list all, query one, create, add
' balance by PUT or PATCH, and delete. Every action follows the same path. It makes a fresh GUID
' session ID, reads the client IP, rejects malformed input with 400, validates the user through
' UserAuthorization and writes an activity log line. It then hands the request data to a
' CalraRen.Pdv_CertRec method that returns a JSON string. That string is deserialized into
' GiftCardsResponse only to pick the HTTP status; wherever a body is sent, it is the raw string
' itself, and both GET actions share GiftcardQueryResponse.
Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports System.Web.Http
Imports System.Web.Http.Description
Imports Newtonsoft.Json
Imports Swagger.Net.Annotations
Imports System.Web

Namespace Controllers
    ''' <summary>
    ''' Controlador de Gift Cards.
    ''' </summary>
    <SwaggerResponse(HttpStatusCode.Unauthorized, "Ha sido negada esta solicitud por falta de autorizacion.")>
    <SwaggerResponse(HttpStatusCode.Forbidden, "No tiene permisos para esta solicitud.")>
    <SwaggerResponse(HttpStatusCode.BadRequest, "Error en solicitud.")>
    <SwaggerResponse(HttpStatusCode.InternalServerError, "Error de aplicacion interno.")>
    <MyAuthorize>
    Public Class GiftCardsController
        Inherits ApiController

        ''' <summary>
        ''' Lista de giftcards y su saldo.
        ''' </summary>
        ''' <returns></returns>
        <Route("giftcards")>
        <ResponseType(GetType(GiftCardsResponse))>
        <HttpGet>
        Public Function GetAll() As IHttpActionResult
            ' No card number is passed, so the helper takes its "All" path.
            Dim _responses As HttpResponseMessage = GiftcardQueryResponse
            Return ResponseMessage(_responses)
        End Function

        ''' <summary>
        ''' Consulta de giftcard por número.
        ''' </summary>
        ''' <param name="cardnumber">Número de giftcard.</param>
        ''' <returns></returns>
        <Route("giftcards/{cardnumber}")>
        <ResponseType(GetType(GiftCardsResponse))>
        <HttpGet>
        Public Function [Get](cardnumber As String) As IHttpActionResult
            ' The route value is checked inside the helper, so a non-numeric card number comes
            ' back as 400 before any user lookup.
            Dim _responses As HttpResponseMessage = GiftcardQueryResponse(cardnumber)
            Return ResponseMessage(_responses)
        End Function

        ''' <summary>
        ''' Alta de nueva giftcard. Solo se puede dar de alta una giftcard como máximo por día con los mismos datos
        ''' en tresparametros: numero giftcard, numero de ticket, numero de caja. Si encontrara un registro
        ''' en estas 24 hr con idénticos datos, no dará de alta la giftcard.
        ''' </summary>
        ''' <param name="value">Datos de la tarjeta.</param>
        ''' <returns></returns>
        <Route("giftcards")>
        <ResponseType(GetType(GiftCardsResponse))>
        <HttpPost>
        Public Function Post(<FromBody()> value As GiftCard_Post) As IHttpActionResult
            ' A new GUID is made on each call and ties the log line below to the backend call for
            ' this request only.
            Dim _sessionID As String = Guid.NewGuid().ToString
            Dim _ip As String = WebApi_GetIPAddress_Owin.GetIpAddress(False)
            ' The bound object is serialized back to JSON here, and this string, not the raw
            ' request text, is what gets logged and sent to PostGiftCards.
            Dim _inputData As String = JsonConvert.SerializeObject(value).ToString

            ' Input checks run before user validation, so a malformed request gets 400 without the
            ' user being looked up. A missing body binds as Nothing; a card number such as "12AB"
            ' fails IsNumeric, while a signed value like "-125" still passes.
            If IsNothing(value) = True Then
                Dim _target As HttpResponseMessage = Request.CreateResponse(HttpStatusCode.BadRequest)
                Return ResponseMessage(_target)
            ElseIf IsNumeric(value.cardNumber) = False Then
                Dim _target As HttpResponseMessage = Request.CreateResponse(HttpStatusCode.BadRequest)
                Return ResponseMessage(_target)
            End If

            Dim _method As String = ActionContext.Request.Method.ToString
            Dim _URL As String = ActionContext.Request.RequestUri.AbsolutePath
            ' ValidateUser yields a status flag, a ready-made error response and the user; on
            ' failure that response is returned unchanged, so the status code comes from the
            ' validator.
            Dim _validation As UserValidation = UserAuthorization.ValidateUser(User, Request, _sessionID, _ip, False)

            If _validation.status = False Then
                Return ResponseMessage(_validation.response)
            End If

            Dim _user As User_Data = _validation.user
            ' Logged at level 1 with session ID, IP, user name and the serialized body.
            WebApi_VarsSubsFunc.WriteActivityLog("SessionID: " & _sessionID & " -- " & _ip & " -- User: " & _user.user & " -- REQUEST POST GiftCards -- " & _inputData, 1)

            'Llamamos a la función a procesar.
            Dim pdv As CalraRen.Pdv_CertRec = New CalraRen.Pdv_CertRec()
            ' The backend gets the serialized body together with the session ID, IP, path, user
            ' ID, user name and HTTP method; its JSON reply alone decides the status chosen below.
            Dim _data As String = pdv.PostGiftCards(_inputData, _sessionID, _ip, _URL, _user.userid, _user.user, _method)
            Dim _responseObject As GiftCardsResponse = JsonConvert.DeserializeObject(Of GiftCardsResponse)(_data)
            Dim _targetOK As HttpResponseMessage

            'Control de errores.
            If _responseObject.count = 0 Then
                ' A record count of zero is mapped to 500; otherwise status True gives 201 Created
                ' and False gives 303 See Other.
                _targetOK = Request.CreateResponse(HttpStatusCode.InternalServerError)
            Else
                If _responseObject.status = True Then
                    _targetOK = Request.CreateResponse(HttpStatusCode.Created)
                    _targetOK.Content = New StringContent(_data, Encoding.UTF8, "application/json")
                Else
                    ' With status False the reply is 303 rather than an error code, so a client
                    ' learns why the card was not created only from the JSON body.
                    _targetOK = Request.CreateResponse(HttpStatusCode.SeeOther)
                End If
            End If

            'Respuesta de operatoria.
            _targetOK.Content = New StringContent(_data, Encoding.UTF8, "application/json")
            ' Content is assigned again just above on every branch, so the 500 and 303 replies
            ' also carry the backend JSON. Location points at the card's own resource: a POST to
            ' .../giftcards with cardNumber 123456 gets .../giftcards/123456.
            _targetOK.Headers.Location = New Uri(Request.RequestUri.ToString() & "/" & value.cardNumber)
            Return ResponseMessage(_targetOK)
        End Function

        ''' <summary>
        ''' Agrega saldo a giftcard.
        ''' </summary>
        ''' <param name="cardnumber">Numero de tarjeta.</param>
        ''' <param name="value">Detalle de recarga.</param>
        ''' <returns></returns>
        <Route("giftcards/{cardnumber}")>
        <ResponseType(GetType(GiftCardsResponse))>
        <HttpPut>
        Public Function Put(cardnumber As String, <FromBody()> value As GiftCard_Put) As IHttpActionResult
            Dim _sessionID As String = Guid.NewGuid().ToString
            Dim _ip As String = WebApi_GetIPAddress_Owin.GetIpAddress(False)
            ' Same serialize-then-send pattern as Post, but here the card number comes from the
            ' route, not from the body.
            Dim _inputData As String = JsonConvert.SerializeObject(value).ToString

            ' Four checks, each answered with 400: missing body, non-numeric route card number,
            ' non-numeric amount, and an amount of exactly 0. A negative numeric amount is not
            ' rejected here.
            If IsNothing(value) = True Then
                Dim _target As HttpResponseMessage = Request.CreateResponse(HttpStatusCode.BadRequest)
                Return ResponseMessage(_target)
            ElseIf IsNumeric(cardnumber) = False Then
                Dim _target As HttpResponseMessage = Request.CreateResponse(HttpStatusCode.BadRequest)
                Return ResponseMessage(_target)
            ElseIf IsNumeric(value.amount) = False Then
                Dim _target As HttpResponseMessage = Request.CreateResponse(HttpStatusCode.BadRequest)
                Return ResponseMessage(_target)
            ElseIf value.amount = 0 Then
                Dim _target As HttpResponseMessage = Request.CreateResponse(HttpStatusCode.BadRequest)
                Return ResponseMessage(_target)
            End If

            Dim _method As String = ActionContext.Request.Method.ToString
            Dim _URL As String = ActionContext.Request.RequestUri.AbsolutePath
            Dim _validation As UserValidation = UserAuthorization.ValidateUser(User, Request, _sessionID, _ip, False)

            If _validation.status = False Then
                Return ResponseMessage(_validation.response)
            End If

            Dim _user As User_Data = _validation.user
            ' Logged the same way as Post but tagged PUT.
            WebApi_VarsSubsFunc.WriteActivityLog("SessionID: " & _sessionID & " -- " & _ip & " -- User: " & _user.user & " -- REQUEST PUT GiftCards -- " & _inputData, 1)

            'Llamamos a la función a procesar.
            Dim pdv As CalraRen.Pdv_CertRec = New CalraRen.Pdv_CertRec()
            ' The route card number and the serialized body reach PutGiftcards as separate
            ' arguments.
            Dim _data As String = pdv.PutGiftcards(cardnumber, _inputData, _sessionID, _ip, _URL, _user.userid, _user.user, _method)
            Dim _responseObject As GiftCardsResponse = JsonConvert.DeserializeObject(Of GiftCardsResponse)(_data)
            Dim _targetOK As HttpResponseMessage

            'Control de errores.
            If _responseObject.count = 0 Then
                ' Unlike Post, a backend status of False also becomes 500 here instead of 303, and
                ' only the 200 reply carries the JSON body.
                _targetOK = Request.CreateResponse(HttpStatusCode.InternalServerError)
            Else
                If _responseObject.status = True Then
                    _targetOK = Request.CreateResponse(HttpStatusCode.OK)
                    _targetOK.Content = New StringContent(_data, Encoding.UTF8, "application/json")
                Else
                    _targetOK = Request.CreateResponse(HttpStatusCode.InternalServerError)
                End If
            End If

            'Respuesta de operatoria.
            _targetOK.Headers.Location = New Uri(Request.RequestUri.ToString())
            ' Location is the request URI itself on every branch, error replies included.
            Return ResponseMessage(_targetOK)
        End Function

        ''' <summary>
        ''' Agrega saldo a giftcard.
        ''' </summary>
        ''' <param name="cardnumber">Numero de tarjeta.</param>
        ''' <param name="value">Detalle de recarga.</param>
        ''' <returns></returns>
        <Route("giftcards/{cardnumber}")>
        <ResponseType(GetType(GiftCardsResponse))>
        <HttpPatch>
        Public Function Patch(cardnumber As String, <FromBody()> value As GiftCard_Put) As IHttpActionResult
            ' Patch repeats Put step for step and calls the same PutGiftcards; only the log tag
            ' differs, and _method carries PATCH instead of PUT to the backend.
            Dim _sessionID As String = Guid.NewGuid().ToString
            Dim _ip As String = WebApi_GetIPAddress_Owin.GetIpAddress(False)
            Dim _inputData As String = JsonConvert.SerializeObject(value).ToString

            ' Same four 400 checks as Put, in the same order.
            If IsNothing(value) = True Then
                Dim _target As HttpResponseMessage = Request.CreateResponse(HttpStatusCode.BadRequest)
                Return ResponseMessage(_target)
            ElseIf IsNumeric(cardnumber) = False Then
                Dim _target As HttpResponseMessage = Request.CreateResponse(HttpStatusCode.BadRequest)
                Return ResponseMessage(_target)
            ElseIf IsNumeric(value.amount) = False Then
                Dim _target As HttpResponseMessage = Request.CreateResponse(HttpStatusCode.BadRequest)
                Return ResponseMessage(_target)
            ElseIf value.amount = 0 Then
                Dim _target As HttpResponseMessage = Request.CreateResponse(HttpStatusCode.BadRequest)
                Return ResponseMessage(_target)
            End If

            Dim _method As String = ActionContext.Request.Method.ToString
            Dim _URL As String = ActionContext.Request.RequestUri.AbsolutePath
            Dim _validation As UserValidation = UserAuthorization.ValidateUser(User, Request, _sessionID, _ip, False)

            If _validation.status = False Then
                Return ResponseMessage(_validation.response)
            End If

            Dim _user As User_Data = _validation.user
            WebApi_VarsSubsFunc.WriteActivityLog("SessionID: " & _sessionID & " -- " & _ip & " -- User: " & _user.user & " -- REQUEST PATCH GiftCards -- " & _inputData, 1)

            'Llamamos a la función a procesar.
            Dim pdv As CalraRen.Pdv_CertRec = New CalraRen.Pdv_CertRec()
            ' Same backend call as Put, with the route card number and serialized body passed
            ' separately.
            Dim _data As String = pdv.PutGiftcards(cardnumber, _inputData, _sessionID, _ip, _URL, _user.userid, _user.user, _method)
            Dim _responseObject As GiftCardsResponse = JsonConvert.DeserializeObject(Of GiftCardsResponse)(_data)
            Dim _targetOK As HttpResponseMessage

            'Control de errores.
            If _responseObject.count = 0 Then
                _targetOK = Request.CreateResponse(HttpStatusCode.InternalServerError)
            Else
                If _responseObject.status = True Then
                    _targetOK = Request.CreateResponse(HttpStatusCode.OK)
                    _targetOK.Content = New StringContent(_data, Encoding.UTF8, "application/json")
                Else
                    ' A False status from the backend becomes 500 with no body, as in Put.
                    _targetOK = Request.CreateResponse(HttpStatusCode.InternalServerError)
                End If
            End If

            'Respuesta de operatoria.
            _targetOK.Headers.Location = New Uri(Request.RequestUri.ToString())
            Return ResponseMessage(_targetOK)
        End Function

        ''' <summary>
        ''' Elimina tarjeta de regalo.
        ''' </summary>
        ''' <param name="cardnumber">Numero de tarjeta a dar de baja.</param>
        ''' <returns></returns>
        <Route("giftcards/{cardnumber}")>
        <ResponseType(GetType(GiftCardsResponse))>
        <HttpDelete>
        Public Function Delete(cardnumber As String) As IHttpActionResult
            Dim _sessionID As String = Guid.NewGuid().ToString
            Dim _ip As String = WebApi_GetIPAddress_Owin.GetIpAddress(False)
            ' Delete binds no body, so the route card number is the only input checked, logged and
            ' sent on.
            If IsNumeric(cardnumber) = False Then
                Dim _target As HttpResponseMessage = Request.CreateResponse(HttpStatusCode.BadRequest)
                Return ResponseMessage(_target)
            End If

            Dim _method As String = ActionContext.Request.Method.ToString
            Dim _URL As String = ActionContext.Request.RequestUri.AbsolutePath
            Dim _validation As UserValidation = UserAuthorization.ValidateUser(User, Request, _sessionID, _ip, False)

            If _validation.status = False Then
                Return ResponseMessage(_validation.response)
            End If

            Dim _user As User_Data = _validation.user
            WebApi_VarsSubsFunc.WriteActivityLog("SessionID: " & _sessionID & " -- " & _ip & " -- User: " & _user.user & " -- REQUEST DELETE GiftCards -- " & cardnumber, 1)

            'Llamamos a la función a procesar.
            Dim pdv As CalraRen.Pdv_CertRec = New CalraRen.Pdv_CertRec()
            ' DeleteGiftcards receives no input JSON, only the card number and the request context
            ' values.
            Dim _data As String = pdv.DeleteGiftcards(cardnumber, _sessionID, _ip, _URL, _user.userid, _user.user, _method)
            Dim _responseObject As GiftCardsResponse = JsonConvert.DeserializeObject(Of GiftCardsResponse)(_data)
            Dim _targetOK As HttpResponseMessage

            'Control de errores.
            If _responseObject.count = 0 Then
                _targetOK = Request.CreateResponse(HttpStatusCode.InternalServerError)
            Else
                If _responseObject.status = True Then
                    _targetOK = Request.CreateResponse(HttpStatusCode.OK)
                    _targetOK.Content = New StringContent(_data, Encoding.UTF8, "application/json")
                Else
                    ' Status mapping matches Put; unlike the other write actions, no Location
                    ' header is set on any branch.
                    _targetOK = Request.CreateResponse(HttpStatusCode.InternalServerError)
                End If
            End If

            'Respuesta de operatoria.
            Return ResponseMessage(_targetOK)
        End Function

#Region "Metodos privados"
        ''' <summary>
        ''' Obtiene la respuesta.
        ''' </summary>
        ''' <param name="cardnumber">Datos de la tarjeta.</param>
        ''' <returns></returns>
        Private Function GiftcardQueryResponse(Optional ByVal cardnumber As String = Nothing) As HttpResponseMessage
            ' Shared by both GET actions, and it returns an HttpResponseMessage that the callers
            ' wrap with ResponseMessage.
            Dim _sessionID As String = Guid.NewGuid().ToString
            Dim _cardNumber As String
            ' VB string equality treats Nothing and an empty string alike, so both become "All",
            ' which marks a full listing.
            If cardnumber = Nothing Then
                _cardNumber = "All"
            Else
                _cardNumber = cardnumber
            End If


            Dim _ip As String = WebApi_GetIPAddress_Owin.GetIpAddress(False)

            ' "All" is the only non-numeric value let through; a route value like "abc" returns
            ' 400 before user validation.
            If IsNumeric(_cardNumber) = False AndAlso _cardNumber <> "All" Then
                Return Request.CreateResponse(HttpStatusCode.BadRequest)
            End If

            Dim _method As String = ActionContext.Request.Method.ToString
            Dim _URL As String = ActionContext.Request.RequestUri.AbsolutePath
            Dim _validation As UserValidation = UserAuthorization.ValidateUser(User, Request, _sessionID, _ip, False)

            If _validation.status = False Then
                ' Returns the validator's own error response so that the calling action passes it
                ' through unchanged.
                Return _validation.response
            End If

            Dim _user As User_Data = _validation.user
            WebApi_VarsSubsFunc.WriteActivityLog("SessionID: " & _sessionID & " -- " & _ip & " -- User: " & _user.user & " -- REQUEST GET GiftCards -- " & _cardNumber, 1)

            'Llamamos a la funcion a procesar.
            Dim pdv As CalraRen.Pdv_CertRec = New CalraRen.Pdv_CertRec()
            ' The original parameter is passed, not _cardNumber, so for GetAll the backend
            ' receives Nothing rather than "All"; "All" is used only for the check and the log
            ' line.
            Dim _data As String = pdv.GetGiftCards(cardnumber, _sessionID, _ip, _URL, _user.userid, _user.user, _method)
            Dim _responseObject As GiftCardsResponse = JsonConvert.DeserializeObject(Of GiftCardsResponse)(_data)
            Dim _recordCount As Integer = _responseObject.count
            Dim _targetOK As HttpResponseMessage

            ' The reply is 200 whatever count and status hold, so an empty listing or a failed
            ' lookup still comes back as 200 with the backend JSON.
            _targetOK = Request.CreateResponse(HttpStatusCode.OK)
            _targetOK.Content = New StringContent(_data, Encoding.UTF8, "application/json")

            'Respuesta de operatoria.
            _targetOK.Headers.Location = New Uri(Request.RequestUri.ToString())
            ' Location echoes the request URI, for example .../giftcards/123456 for a single-card
            ' query.
            Return _targetOK
        End Function
#End Region


    End Class

End Namespace
