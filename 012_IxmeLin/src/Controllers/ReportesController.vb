' Serves the report catalogue, the branch (sucursal) list and individual reports from Pdv_Reports.
' Each action creates a GUID session id, reads the client address, validates the user through
' UserAuthorization.ValidateUser and logs the request at level 1. It then relays the backend's
' JSON string as the body and logs elapsed time at level 3. The two list actions always answer
' 200. GetReport first checks that the report key is numeric, then maps the backend status to 200
' or 400.
Imports System.Net
Imports System.Net.Http
Imports System.Web.Http
Imports System.IdentityModel.Tokens.Jwt
Imports CalraRen
Imports System.Web.Http.Description
Imports IxmeLin.IxmeLin
Imports Newtonsoft.Json
Imports System.Diagnostics
Imports Swagger.Net.Annotations

Namespace Controllers

    <MyAuthorize(Roles:="admins,reports"), SwaggerResponse(HttpStatusCode.Unauthorized, "Ha sido negada esta solicitud por falta de autorizacion."), SwaggerResponse(HttpStatusCode.Forbidden, "No tiene permisos para esta solicitud."), SwaggerResponse(HttpStatusCode.BadRequest, "Error en solicitud."), SwaggerResponse(HttpStatusCode.InternalServerError, "Error de aplicacion interno.")>
    Public Class ReportesController
        Inherits ApiController

        ''' <summary>
        ''' The report list is returned with status 200 whatever the backend string contains. The
        ''' string is never parsed.
        ''' </summary>
        <Route("reports"), HttpGet(), ResponseType(GetType(ListsResponse)), SwaggerProduces("application/json")>
        Public Function [Get]() As IHttpActionResult

            Dim stopWatchSessionTotalTime As Stopwatch = New Stopwatch()
            stopWatchSessionTotalTime.Start()

            Dim mySessionId As String
            Dim Reports As String
            Dim _resp As HttpResponseMessage

            mySessionId = Guid.NewGuid.ToString()
            Dim myUserAddres As String = WebApi_GetIPAddress_Owin.GetIpAddress(False)

            Dim myMethod As String = Me.ActionContext.Request.Method.ToString()
            Dim _LocalPath = Me.ActionContext.Request.RequestUri.AbsolutePath
            ' Token Validation
            Dim validar As UserValidation = UserAuthorization.ValidateUser(Me.User, Me.Request, mySessionId, myUserAddres, False)
            If validar.status = False Then
                Return ResponseMessage(validar.response)
            End If
            ' Token Validation
            Dim validaUser As User_Data = validar.user
            WriteActivityLog("SessionID: " & mySessionId & " -- " & myUserAddres & " -- User: " & validaUser.user & " -- " & "REQUEST GET Reports List.", 1)
            Reports = (New Pdv_Reports).GetReportsList(mySessionId, myUserAddres, _LocalPath, CStr(validaUser.userid), validaUser.user, myMethod)

            _resp = Request.CreateResponse(HttpStatusCode.OK)
            _resp.Content = New StringContent(Reports, System.Text.Encoding.UTF8, "application/json")
            _resp.Headers.Location = New Uri(Request.RequestUri.ToString())

            stopWatchSessionTotalTime.Stop()
            ' Both elapsed figures on this line come from the same stopwatch, so the "Time Users
            ' elapsed" value always equals the total.
            WriteActivityLog("IP ADDR: " & myUserAddres & " -- " & "Controller GET Reports: LIST, Time elapsed: " & stopWatchSessionTotalTime.ElapsedMilliseconds.ToString().PadLeft(8, "0") & " ms, " & "User: " & validaUser.user & ", " & "Time Users elapsed: " & stopWatchSessionTotalTime.ElapsedMilliseconds.ToString().PadLeft(8, "0") & " ms", 3)

            Return ResponseMessage(_resp)
        End Function


        ''' <summary>
        ''' This action follows the same pattern as the report list, but calls GetSucList. It always
        ''' answers 200.
        ''' </summary>
        <Route("sucursales"), HttpGet(), ResponseType(GetType(ListsResponse)), SwaggerProduces("application/json")>
        Public Function GetSuc() As IHttpActionResult

            Dim stopWatchSessionTotalTime As Stopwatch = New Stopwatch()
            stopWatchSessionTotalTime.Start()

            Dim mySessionId As String
            Dim Reports As String
            Dim _resp As HttpResponseMessage

            mySessionId = Guid.NewGuid.ToString()
            Dim myUserAddres As String = WebApi_GetIPAddress_Owin.GetIpAddress(False)

            Dim myMethod As String = Me.ActionContext.Request.Method.ToString()
            Dim _LocalPath = Me.ActionContext.Request.RequestUri.AbsolutePath
            ' Token Validation
            Dim validar As UserValidation = UserAuthorization.ValidateUser(Me.User, Me.Request, mySessionId, myUserAddres, False)
            If validar.status = False Then
                Return ResponseMessage(validar.response)
            End If
            ' Token Validation
            Dim validaUser As User_Data = validar.user
            WriteActivityLog("SessionID: " & mySessionId & " -- " & myUserAddres & " -- User: " & validaUser.user & " -- " & "REQUEST GET Suc List.", 1)
            Reports = (New Pdv_Reports).GetSucList(mySessionId, myUserAddres, _LocalPath, CStr(validaUser.userid), validaUser.user, myMethod)

            _resp = Request.CreateResponse(HttpStatusCode.OK)
            _resp.Content = New StringContent(Reports, System.Text.Encoding.UTF8, "application/json")
            _resp.Headers.Location = New Uri(Request.RequestUri.ToString())

            stopWatchSessionTotalTime.Stop()
            ' As in the report list, both logged times read the same stopwatch.
            WriteActivityLog("IP ADDR: " & myUserAddres & " -- " & "Controller GET Sucursales, Time elapsed: " & stopWatchSessionTotalTime.ElapsedMilliseconds.ToString().PadLeft(8, "0") & " ms, " & "User: " & validaUser.user & ", " & "Time Users elapsed: " & stopWatchSessionTotalTime.ElapsedMilliseconds.ToString().PadLeft(8, "0") & " ms", 3)

            Return ResponseMessage(_resp)
        End Function

        ''' <summary>
        ''' report and sucursal come from the route. userid, deviceid and the optional pdf flag
        ''' (default "0") come from the query string.
        ''' </summary>
        <Route("reports/{report}/{sucursal}"), HttpGet(), ResponseType(GetType(ReportsResponse)), SwaggerProduces("application/json")>
        Public Async Function [GetReport](report As String, sucursal As String, userid As String, deviceid As String, Optional pdf As String = "0") As Task(Of IHttpActionResult)

            Dim stopWatchSessionTotalTime As Stopwatch = New Stopwatch()
            ' This second stopwatch times only the ValidateUser call, which is logged as "Time
            ' Users elapsed".
            Dim stopWatchSessionTotalUsersTime As Stopwatch = New Stopwatch()
            stopWatchSessionTotalTime.Start()

            Dim mySessionId As String = Guid.NewGuid.ToString()
            Dim myUserAddres As String = WebApi_GetIPAddress_Owin.GetIpAddress(False)

            ' PadLeft only lengthens short values. Report "7" becomes "07" and sucursal "12"
            ' becomes "0012", while longer values stay as they are.
            report = report.PadLeft(2, "0")
            sucursal = sucursal.PadLeft(4, "0")
            Dim _report As Integer

            ' A non-numeric report gets a 400 with no body. This happens before token validation
            ' and before any logging. IsNumeric also accepts "1.5", which CInt rounds to 2. A
            ' numeric value outside Integer range also gets the 400.
            If IsNumeric(report) AndAlso Math.Round(CDbl(report)) >= Integer.MinValue AndAlso Math.Round(CDbl(report)) <= Integer.MaxValue Then
                _report = CInt(report)
            Else
                Dim _resperr As HttpResponseMessage = Request.CreateResponse(HttpStatusCode.BadRequest)
                _resperr.Headers.Location = New Uri(Request.RequestUri.ToString())
                Return ResponseMessage(_resperr)
            End If

            Dim myMethod As String = Me.ActionContext.Request.Method.ToString()
            Dim _LocalPath = Me.ActionContext.Request.RequestUri.AbsolutePath

            ' Token Validation
            stopWatchSessionTotalUsersTime.Start()
            Dim validar As UserValidation = UserAuthorization.ValidateUser(Me.User, Me.Request, mySessionId, myUserAddres, False)
            If validar.status = False Then
                Return ResponseMessage(validar.response)
            End If
            ' Token Validation
            Dim validaUser As User_Data = validar.user
            ' The validation stopwatch stops only on success. On a failed validation the method
            ' has already returned.
            stopWatchSessionTotalUsersTime.Stop()

            ' The integer key is padded again for the log: "05" becomes 5 and is logged as "05",
            ' while "1.5" is logged as "02".
            WriteActivityLog("SessionID: " & mySessionId & " -- " & myUserAddres & " -- User: " & validaUser.user & " -- " &
                                 "REQUEST GET Report: " & _report.ToString.PadLeft(2, "0") & " sucursal: " & sucursal.ToString.PadLeft(4, "0") & " userid: " & userid & " deviceid: " & deviceid & " pdf: " & pdf & ".", 1)
            ' The query userid and deviceid are passed separately from the validated user's own id
            ' and name. Await keeps the request thread free while the report is built.
            Dim Reports = Await New Pdv_Reports().GetReports(_report, sucursal, mySessionId, myUserAddres, _LocalPath, CStr(validaUser.userid), validaUser.user, myMethod, userid, deviceid, pdf)

            Dim _resp As HttpResponseMessage

            ' A backend status of "200" gives 200, and every other status gives 400; this action
            ' has no 500 branch. The string is parsed only for this test and throws if it is not
            ' JSON.
            If JsonConvert.DeserializeObject(Of ReportsResponse)(Reports).status = "200" Then
                _resp = Request.CreateResponse(HttpStatusCode.OK)
            Else
                _resp = Request.CreateResponse(HttpStatusCode.BadRequest)
            End If
            _resp.Content = New StringContent(Reports, System.Text.Encoding.UTF8, "application/json")
            _resp.Headers.Location = New Uri(Request.RequestUri.ToString())

            stopWatchSessionTotalTime.Stop()

            ' Here the report key is logged unpadded, so key 5 appears as "5".
            WriteActivityLog("IP ADDR: " & myUserAddres & " -- " & "Controller GET Report: " & _report & ", Sucursal: " & sucursal & ", Time elapsed: " & stopWatchSessionTotalTime.ElapsedMilliseconds.ToString().PadLeft(8, "0") & " ms, " & "Time Users elapsed: " & stopWatchSessionTotalUsersTime.ElapsedMilliseconds.ToString().PadLeft(8, "0") & " ms", 3)

            Return ResponseMessage(_resp)
        End Function

    End Class
End Namespace
