Imports System.Web.Http
Imports IxmeLin.MyAuthorizeAttribute
Imports Swagger.Net.Annotations
Imports System.Net
Imports System.Net.Http
Imports System.Web
Imports Newtonsoft.Json

Namespace Controllers
    ''' <summary>
    ''' Exposes three test Web API endpoints that each echo a value back as a JSON message. The two
    ''' POST routes override the class-level MyAuthorize filter and echo the apikey taken from the
    ''' URL path. The GET route keeps that filter and also calls UserAuthorization.ValidateUser,
    ''' then echoes the validated user's name. Every success path serializes a
    ''' JSON_Token_ResponseTest with Newtonsoft, returns it as UTF-8 application/json with status
    ''' 200, and sets the Location header to the request URI.
    ''' </summary>
    <SwaggerResponse(HttpStatusCode.Unauthorized, "Ha sido negada esta solicitud por falta de autorizacion.")>
    <SwaggerResponse(HttpStatusCode.Forbidden, "No tiene permisos para esta solicitud.")>
    <SwaggerResponse(HttpStatusCode.BadRequest, "Error en solicitud.")>
    <SwaggerResponse(HttpStatusCode.InternalServerError, "Error de aplicacion interno.")>
    <MyAuthorize>
    Public Class TestController
        Inherits System.Web.Http.ApiController

        ''' <summary>
        ''' The api key arrives as a route segment, not a header. OverrideAuthorization drops the
        ''' controller-level MyAuthorize filter for this action, so it never reaches user
        ''' validation.
        ''' </summary>
        <Route("captura_compras/X-API-KEY/{apikey}")>
        <HttpPost()>
        <SwaggerProduces("application/json")>
        <System.Web.Http.OverrideAuthorization>
        Public Function PostData(<FromBody()> ByVal value As String, apikey As String) As System.Web.Http.IHttpActionResult
            Dim metodo As String = Me.ActionContext.Request.Method.ToString()
            Dim path As String = Me.ActionContext.Request.RequestUri.PathAndQuery()


            Dim json_response As String = ""
            Dim resp As JSON_Token_ResponseTest
            ' The key is echoed verbatim, so a request to captura_compras/X-API-KEY/abc gets data
            ' "API-KEY: abc".
            resp = New JSON_Token_ResponseTest With {.msg = "Test POST Response.",
                                                     .data = "API-KEY: " & apikey}

            json_response = JsonConvert.SerializeObject(resp)
            Dim response_ As HttpResponseMessage
            response_ = Request.CreateResponse(HttpStatusCode.OK)
            response_.Content = New StringContent(json_response, System.Text.Encoding.UTF8, "application/json")
            ' Location repeats the full request URI, including any query string.
            response_.Headers.Location = New Uri(Request.RequestUri.ToString())
            Return Me.ResponseMessage(response_)
        End Function

        ''' <summary>
        ''' Same behaviour as PostData, reachable under the captura_tickets route.
        ''' </summary>
        <Route("captura_tickets/X-API-KEY/{apikey}")>
        <HttpPost()>
        <SwaggerProduces("application/json")>
        <System.Web.Http.OverrideAuthorization>
        Public Function PostDataTickets(<FromBody()> ByVal value As String, apikey As String) As System.Web.Http.IHttpActionResult
            Dim metodo As String = Me.ActionContext.Request.Method.ToString()
            Dim path As String = Me.ActionContext.Request.RequestUri.PathAndQuery()


            Dim json_response As String = ""
            Dim resp As JSON_Token_ResponseTest
            resp = New JSON_Token_ResponseTest With {.msg = "Test POST Response.",
                                                     .data = "API-KEY: " & apikey}

            json_response = JsonConvert.SerializeObject(resp)
            Dim response_ As HttpResponseMessage
            response_ = Request.CreateResponse(HttpStatusCode.OK)
            response_.Content = New StringContent(json_response, System.Text.Encoding.UTF8, "application/json")
            response_.Headers.Location = New Uri(Request.RequestUri.ToString())
            Return Me.ResponseMessage(response_)
        End Function

        ''' <summary>
        ''' Unlike the POST actions, this route keeps the class-level MyAuthorize filter and then
        ''' validates the user in code.
        ''' </summary>
        <HttpGet()>
        <Route("testget")>
        <SwaggerProduces("application/json")>
        Public Async Function GetAll() As System.Threading.Tasks.Task(Of System.Web.Http.IHttpActionResult)
            Dim metodo As String = Me.ActionContext.Request.Method.ToString()
            Dim path As String = Me.ActionContext.Request.RequestUri.PathAndQuery()

            ' A fresh GUID per request is passed to ValidateUser as the reference, along with an
            ' empty original string.
            Dim guid As Guid = Guid.NewGuid()
            Dim reference As String = guid.ToString()
            Dim original As String = String.Empty
            Dim valid_ext As String = ""
            Dim valid As UserValidation = Await UserAuthorization.ValidateUser(Me.User, Me.Request, reference, original, False)
            ' On failed validation, the response built by ValidateUser is returned unchanged, and
            ' nothing below runs.
            If Not valid.status Then
                Return Me.ResponseMessage(valid.response)
            End If
            ' usuario is read only after status is true, so the user data comes from a successful
            ' validation.
            Dim usuario As User_Data = valid.user

            Dim json_response As String = ""
            Dim resp As JSON_Token_ResponseTest
            resp = New JSON_Token_ResponseTest With {.msg = "Test Response.",
                                                     .data = "USER: " & usuario.user}

            json_response = JsonConvert.SerializeObject(resp)
            Dim response_ As HttpResponseMessage
            response_ = Request.CreateResponse(HttpStatusCode.OK)
            response_.Content = New StringContent(json_response, System.Text.Encoding.UTF8, "application/json")
            response_.Headers.Location = New Uri(Request.RequestUri.ToString())
            Return Me.ResponseMessage(response_)
        End Function

    End Class
End Namespace
