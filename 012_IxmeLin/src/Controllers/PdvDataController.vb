' Returns report data for one report key by calling Pdv_Data.GetData and relaying its JSON string
' as the body. A status of "200" inside that string gives HTTP 200, and any other status gives
' 500. Unlike the sibling controllers, this action creates no session id, does not call
' UserAuthorization.ValidateUser and writes no request log. Its only gate is the class attribute,
' which lists the roles admins and reports. A stopwatch times the whole call, and the elapsed time
' is logged only when mBolDebugLog is set.
Imports System.IdentityModel.Tokens.Jwt
Imports System.Web.Http
Imports System.Net
Imports System.Net.Http
Imports CalraRen
Imports System.Web.Http.Description
Imports System.Diagnostics
Imports Newtonsoft.Json
Imports IxmeLin.IxmeLin
Imports Swagger.Net.Annotations


Namespace Controllers
    <MyAuthorize(Roles:="admins,reports"), SwaggerResponse(HttpStatusCode.Unauthorized, "Ha sido negada esta solicitud por falta de autorizacion."), SwaggerResponse(HttpStatusCode.Forbidden, "No tiene permisos para esta solicitud."), SwaggerResponse(HttpStatusCode.BadRequest, "Error en solicitud."), SwaggerResponse(HttpStatusCode.InternalServerError, "Error de aplicacion interno.")>
    Public Class PdvDataController
        Inherits ApiController

        ' GET: pdvdata
        <Route("pdvdata/{report}"), HttpGet(), ResponseType(GetType(dataResponse)), SwaggerProduces("application/json")>
        Public Function [Get](report As String) As IHttpActionResult

            Dim stopWatch As Stopwatch = New Stopwatch()
            stopWatch.Start()

            ' A missing report value falls back to "00" before reaching GetData.
            If IsNothing(report) Then report = "00"

            Dim data As String = (New Pdv_Data).GetData(report)

            ' The result is parsed only for status. A non-JSON result makes the deserializer
            ' throw.
            Dim datares As dataGetResponse = JsonConvert.DeserializeObject(Of dataGetResponse)(data)
            Dim _resp As HttpResponseMessage

            If datares.status = "200" Then
                _resp = Request.CreateResponse(HttpStatusCode.OK)
            Else
                _resp = Request.CreateResponse(HttpStatusCode.InternalServerError)
            End If
            _resp.Content = New StringContent(data, System.Text.Encoding.UTF8, "application/json")
            _resp.Headers.Location = New Uri(Request.RequestUri.ToString())

            stopWatch.Stop()
            ' Elapsed milliseconds are zero-padded to eight digits, so 42 ms is logged as
            ' "00000042".
            If mBolDebugLog Then
                WriteActivityLog("Controller GET PdvData: " & report & ", Time elapsed: " & stopWatch.ElapsedMilliseconds.ToString().PadLeft(8, "0") & " ms", 3)
            End If
            Return ResponseMessage(_resp)

        End Function

    End Class
End Namespace
