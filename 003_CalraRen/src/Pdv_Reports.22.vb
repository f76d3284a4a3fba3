' Loads the point-of-sale dataset that the reports read, either through Pdv_Data or from a web
' API, and returns one report as JSON. PdvDataTablesAsync chooses the source from
' Vars.mIntReportsSucBdPdv and binds shared DataTable fields to tables of dsDataT by name. It then
' builds key indexes and derives the sale date, closing hour and branch name from those tables.
' Report "99" binds only the parameter and branch tables plus a full copy in dsStats; other
' reports bind the per-report tables. Callers must get True from it before reading those fields;
' on failure it sets mDllMsg and mDllStatus to "500".
Option Compare Text

Imports System.Data
Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Net.Http.Headers
Imports System.Resources
Imports System.IO
Imports Newtonsoft
Imports Newtonsoft.Json
Imports System.Drawing.Printing
Imports CalraRen.Pdv_Data
Imports System.Net.Http
Imports System.Net
Imports CalraRen.SubsFunc_Generic
Imports CalraRen.Pdv_VB
Imports CalraRen.Peru_Taxes
Imports System.ServiceModel.Channels

Partial Public Class Pdv_Reports

    ''' <summary>
    ''' Vars_Argus.bolNoDebug is True while GetReport98 runs and is set back to False before the
    ''' indented JSON is returned.
    ''' </summary>
    Public Async Function GetReport98JSON(ByVal pdf As String, ByVal realtime As String) As Task(Of String)
        'Recibe: pdf,realtime; Regresa: ReportsResponse en JSON
        Vars_Argus.bolNoDebug = True
        Dim repApi As ReportsResponse
        Dim jsonString As String
            repApi = Await GetReport98(pdf, realtime)
            jsonString = JsonConvert.SerializeObject(repApi, Formatting.Indented).ToString
        Vars_Argus.bolNoDebug = False
        Return jsonString
    End Function

    ''' <summary>
    ''' Only repNum, argus, loc, salesDate, filespath and stats are passed to GetDSPdv; the API path
    ''' uses repNum alone. Returns True only after the tables, indexes, dates and branch name are
    ''' set.
    ''' </summary>
    Public Async Function PdvDataTablesAsync(Optional ByVal repNum As String = "00", Optional ByVal argus As Boolean = False, Optional ByVal strMsrNum As String = "%", Optional ByVal loc As String = "%", Optional ByVal salesDate As String = "now", Optional ByVal stats As Boolean = False, Optional ByVal filespath As String = "") As Task(Of Boolean)
        Const logModule As String = "PdvDataTablesAsync "

        Try
            ' The setting is compared with the string "1"; any other value takes the web API path.
            If Vars.mIntReportsSucBdPdv = "1" Then
                Dim pdv As New Pdv_Data
                Dim bolRes As Boolean
                bolRes = Await pdv.GetDSPdv(repNum, argus, loc, salesDate, filespath, stats)
                If bolRes Then
                    ' DataSet.Copy copies schema and rows, so later changes to Vars.mDsBdPdvData
                    ' do not reach the report tables.
                    dsDataT = Vars.mDsBdPdvData.Copy
                    dtPdvPrm = New DataTable
                    ' The empty DataTable above is replaced at once. A name that is not in the
                    ' dataset yields Nothing, so a missing table leaves its field Nothing rather
                    ' than empty.
                    dtPdvPrm = dsDataT.Tables("PdvPrm")
                    dtPdvSuc = New DataTable
                    dtPdvSuc = dsDataT.Tables("PdvSuc")
                    ' Statistics report "99" reads the whole dataset through dsStats, so the
                    ' per-report tables and their indexes are not rebound for it.
                    If repNum = "99" Then
                        dsStats = New DataSet
                        dsStats = dsDataT.Copy
                    Else
                        dtPdvCta = New DataTable
                        dtPdvCdx = New DataTable
                        dtPdvPag = New DataTable
                        dtPdvPlu = New DataTable
                        dtPdvEmp = New DataTable
                        dtPdvPos = New DataTable
                        dtPdvMca = New DataTable
                        dtRep026 = New DataTable
                        dtRep027 = New DataTable
                        dtRep010 = New DataTable
                        dtPdvTip = New DataTable
                        dtPdvIva = New DataTable
                        dtPdvLoc = New DataTable
                        dtPdvDat = New DataTable
                        dtPdvSku = New DataTable
                        dtPdvTbt = New DataTable
                        dtPdvTbc = New DataTable
                        dtPluMonExt = New DataTable
                        dtSuperCat = New DataTable
                        dtCat = New DataTable
                        dtSubCat = New DataTable
                        dtPdvCta = dsDataT.Tables("PdvCta")
                        dtPdvCdx = dsDataT.Tables("PdvCdx")
                        dtPdvPag = dsDataT.Tables("PdvPag")
                        dtPdvPlu = dsDataT.Tables("PdvPlu")
                        dtPdvEmp = dsDataT.Tables("PdvEmp")
                        dtPdvPos = dsDataT.Tables("PdvPos")
                        dtPdvMca = dsDataT.Tables("PdvMca")
                        dtRep026 = dsDataT.Tables("Rep026")
                        dtRep027 = dsDataT.Tables("Rep027")
                        dtRep010 = dsDataT.Tables("Rep010")
                        dtPdvTip = dsDataT.Tables("PdvTip")
                        dtPdvIva = dsDataT.Tables("PdvIva")
                        dtPdvLoc = dsDataT.Tables("PdvLoc")
                        dtPdvDat = dsDataT.Tables("PdvDat")
                        dtPdvSku = dsDataT.Tables("PdvSku")
                        dtPdvTbc = dsDataT.Tables("PdvTbc")
                        dtPdvTbt = dsDataT.Tables("PdvTbt")
                        dtPluMonExt = dsDataT.Tables("PluMonExt")
                        dtSuperCat = dsDataT.Tables("salesbysupercategory")
                        dtCat = dsDataT.Tables("salesbycategory")
                        dtSubCat = dsDataT.Tables("salesbysubcategory")
                        dtVtaPos = dsDataT.Tables("salesbypos")
                    End If
                Else
                    WriteErrorLog("PdvDataTablesAsync GetDsPdv", False, Nothing)
                    mDllMsg = "Error en DsPdv"
                    mDllStatus = "500"
                    Return False
                End If
            Else
                ' GetDatasetPdv fills the same shared fields itself. It returns False on token
                ' failure, on a non-success HTTP status or on a caught WebException.
                If Not Await GetDatasetPdv(repNum) Then
                    mDllMsg = "Error en DsPdv"
                    mDllStatus = "500"
                    Return False
                End If
            End If
            ' Both indexes are keyed on column 0. PdvPrm must be present here on both paths.
            idxRepPrm = BuildIndex(dtPdvPrm, 0)
            idxRepSuc = BuildIndex(dtPdvSuc, 0)
            Try
                ' Parameter row "0001" holds sale date, closing hour and closing date. If that key
                ' is absent, no fallback runs and the three fields keep their earlier values.
                If idxRepPrm.TryGetValue("0001", rwPlu) Then
                    mStrSaleDate = CDate(rwPlu.Item("PdvPrm_FecVta"))
                    mStrHoraCie = rwPlu.Item("PdvPrm_HorCie")
                    mDtSaleCloseDate = rwPlu.Item("PdvPrm_FecCie")
                End If
            Catch ex As Exception
                mStrSaleDate = Date.Now
                mStrHoraCie = "06:00"
                mDtSaleCloseDate = mStrSaleDate.AddDays(1)
            End Try
            ' Converts the sale date to UTC, keeps only its calendar day and pins it to 23:59:59
            ' with Kind Utc. The day can shift: 20:00 local at UTC-6 becomes 02:00 UTC on the next
            ' day, so the result is the end of that next day.
            mStrSaleDateUtc = DateTime.SpecifyKind(DateTime.ParseExact(mStrSaleDate.ToUniversalTime.ToString("yyyy-MM-dd") & "T23:59:59", "yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture), DateTimeKind.Utc)
            ' Product, employee, account, payment, position and tip indexes exist only for
            ' non-"99" reports. Code that reads them for report "99" sees whatever an earlier call
            ' left.
            If repNum <> "99" Then
                idxRepPlu = BuildIndex(dtPdvPlu, 0)
                idxRepEmp = BuildIndex(dtPdvEmp, 0)
                idxRepCta = BuildIndex(dtPdvCta, 0)
                idxRepCdx = BuildIndex(dtPdvCdx, 0)
                idxRepPag = BuildIndex(dtPdvPag, 0)
                idxRepPos = BuildIndex(dtPdvPos, 0)
                idxPdvTip = BuildIndex(dtPdvTip, 0)
            End If
            ' With mIntReportsSucName = 0 the name is looked up; otherwise the fiscal name is
            ' used. mBolAllReports = 1 forces the fiscal name in either case.
            If mIntReportsSucName = 0 Then
                strSucName = GetSucName()
            Else
                strSucName = mStrNombreFiscal
            End If
            If mBolAllReports = 1 Then
                strSucName = mStrNombreFiscal
            End If
            Return True
        Catch ex As Exception
            ' The log entry includes the PDV SQL server name to show which source failed.
            WriteErrorLog(logModule & mStrPdvSvrSQL & " - " & ex.Message, False, Nothing)
            mDllMsg = "Error en BDPdv"
            mDllStatus = "500"
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Gets a read token for "reports", then fetches /pdvdata/{repNum}. Token or HTTP failures are
    ''' logged, leave the tables unchanged and return False.
    ''' </summary>
    Private Async Function GetDatasetPdv(ByVal repNum As String) As Task(Of Boolean)
        Try
            Dim dataToken As New TokenResponse
            ' A new token for user "reports" is requested on every call. The token, expiry,
            ' refresh token and raw response are stored in shared fields.
            dataToken = Tokens.GetNewToken(mStrWebApiSvr & "/authenticate", "reports", mStrReportsPasswordRead, False, 0, "")
            If dataToken.Status <> "200" Then
                WriteErrorLog("Error al generar token p/DatasetPdv: " & dataToken.Status & " // " & dataToken.Message, False, Nothing)
                ' Exit Function in this Async function completes the task with the Boolean
                ' default, False, and leaves the tables untouched.
                Exit Function
            End If
            mStrToken = dataToken.Token
            mStrTokenExpire = dataToken.Expire
            mStrRefresh_Token = dataToken.Refresh_Token
            mStrTokenJSONResponse = dataToken.JSONResponse
            ' BaseAddress is the full endpoint, so GetAsync("") below requests /pdvdata/{repNum}
            ' itself. The timeout is 160 seconds.
            Dim client = New HttpClient() With {
                    .BaseAddress = New Uri(mStrWebApiSvr & "/pdvdata/" & repNum)
                }
            client.DefaultRequestHeaders.Accept.Clear()
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
            client.Timeout = New TimeSpan(0, 0, 160)
            client.DefaultRequestHeaders.Add("Authorization", "Bearer " + mStrToken)
            Dim msgGetDs = Await client.GetAsync("")
            If msgGetDs.IsSuccessStatusCode Then
                Dim datas = Await msgGetDs.Content.ReadAsStringAsync
                Dim dta As dataGetResponse = JsonConvert.DeserializeObject(Of dataGetResponse)(datas, JSONDecimalSettings)
                ' The datasetPdv field is Base64 text. Its bytes go to DecompressString, whose
                ' string result is JSON for a whole DataSet, read with the same decimal settings
                ' as the envelope.
                Dim strDs As String = DecompressString(Convert.FromBase64String(dta.datasetPdv))
                ' dsDataT is replaced only after a successful download and decode. A failure
                ' before this line keeps the previous dataset.
                dsDataT = JsonConvert.DeserializeObject(Of DataSet)(strDs, JSONDecimalSettings)
                dtPdvPrm = New DataTable
                dtPdvPrm = dsDataT.Tables("PdvPrm")
                dtPdvSuc = New DataTable
                dtPdvSuc = dsDataT.Tables("PdvSuc")
                ' Tables are bound by the same names and "99" rule as the Pdv_Data path in
                ' PdvDataTablesAsync.
                If repNum = "99" Then
                    dsStats = New DataSet
                    dsStats = dsDataT.Copy
                Else
                    dtPdvCta = New DataTable
                    dtPdvCdx = New DataTable
                    dtPdvPag = New DataTable
                    dtPdvPlu = New DataTable
                    dtPdvEmp = New DataTable
                    dtPdvPos = New DataTable
                    dtPdvMca = New DataTable
                    dtRep026 = New DataTable
                    dtRep027 = New DataTable
                    dtRep010 = New DataTable
                    dtPdvCta = dsDataT.Tables("PdvCta")
                    dtPdvCdx = dsDataT.Tables("PdvCdx")
                    dtPdvPag = dsDataT.Tables("PdvPag")
                    dtPdvPlu = dsDataT.Tables("PdvPlu")
                    dtPdvEmp = dsDataT.Tables("PdvEmp")
                    dtPdvPos = dsDataT.Tables("PdvPos")
                    dtPdvMca = dsDataT.Tables("PdvMca")
                    dtRep026 = dsDataT.Tables("Rep026")
                    dtRep027 = dsDataT.Tables("Rep027")
                    dtRep010 = dsDataT.Tables("Rep010")
                    dtPdvTip = dsDataT.Tables("PdvTip")
                    dtPdvIva = dsDataT.Tables("PdvIva")
                    dtPdvLoc = dsDataT.Tables("PdvLoc")
                    dtPdvDat = dsDataT.Tables("PdvDat")
                    dtPdvSku = dsDataT.Tables("PdvSku")
                    dtPdvTbc = dsDataT.Tables("PdvTbc")
                    dtPdvTbt = dsDataT.Tables("PdvTbt")
                    dtPluMonExt = dsDataT.Tables("PluMonExt")
                    dtSuperCat = dsDataT.Tables("salesbysupercategory")
                    dtCat = dsDataT.Tables("salesbycategory")
                    dtSubCat = dsDataT.Tables("salesbysubcategory")
                    dtVtaPos = dsDataT.Tables("salesbypos")
                End If
                Return True
            Else
                ' Non-success statuses are logged with numeric code and name. Execution then falls
                ' through, and the function returns False.
                WriteErrorLog("Error al leer DatasetPdv: " & CInt(msgGetDs.StatusCode) & " // " & msgGetDs.StatusCode.ToString, False, Nothing)
            End If
        Catch ex As WebException
            If Not ex.Response Is Nothing Then
                ' ContentLength is -1 when the length is unknown, so that case is still read. Only
                ' an explicit zero skips the body.
                If ex.Response.ContentLength <> 0 Then
                    Using respStream As Stream = ex.Response.GetResponseStream()
                        Using reader As StreamReader = New StreamReader(respStream)
                            WriteErrorLog("GetDatasetPdv - " & ex.Message & " // " & ex.Status & " // " & reader.ReadToEnd, False, Nothing)
                        End Using
                    End Using
                End If
            End If
        End Try
    End Function

    ''' <summary>
    ''' Reads the whole configuration file asynchronously when it exists; the text is not kept or
    ''' returned.
    ''' </summary>
    Public Shared Async Function foo() As Task
        If File.Exists(mPathCfgFile) Then
            Using sr As New StreamReader(mPathCfgFile)
                Dim s = Await sr.ReadToEndAsync()
            End Using
        End If
    End Function

End Class
