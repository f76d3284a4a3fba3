' Exposes async entry points for the branch list, single reports, batch report data, statistics
' and the list of available reports. GetSucList and GetReports first write request context into
' the shared Vars fields. They then call a local or cloud generator, depending on whether a client
' is given, and log the call afterwards. That logging reads Vars.mDllStatus and Vars.mDllMsg as
' the generators leave them, so the order of set, generate, then log matters. GetAllReportsCmd and
' GetStatsData return typed data instead of JSON, and GenerateReportsList builds a DataSet from
' the loaded configuration. Option Compare Text makes string comparisons here case-insensitive.
Option Compare Text

Imports System.Web
Imports System.Web.HttpUtility
Imports Newtonsoft.Json
Imports System.Threading.Tasks
Imports System.Net.Http
Imports System.Data.SQLite

Partial Public Class Pdv_Reports

#Region "FUNCIONES DE SUCURSALES"

    '26-05-2019
    Public Async Function GetSucList(ByVal GUID As String, ByVal ip As String, ByVal uri As String, ByVal userid As String, ByVal username As String, ByVal method As String, Optional ByVal cliente As String = "", Optional ByVal appuserid As String = "", Optional ByVal appdeviceid As String = "") As Task(Of String)
        'declaración de variables y objetos 
        Vars.mIp = ip
        ' Label stored in shared state for this request and read by code outside this method.
        Vars.mGC = "Sucursales List"
        Vars.mStrGUID = GUID

        Dim rtrnObj As New ListsResponse()
        Dim ThisStep As Stopwatch
        ThisStep = New Stopwatch()
        ' An empty cliente selects local generation. Any other value goes to the cloud generator
        ' and also records the user's last access.
        If cliente = "" Then
            rtrnObj = Await GenerateSucList(appuserid)
        Else
            ThisStep.Start()
            rtrnObj = Await GenerateSucListCloud(cliente, appuserid)
            SaveUserLastAccess(appuserid)
            ThisStep.Stop()
        End If

        ' The status and message logged here are whatever the generator left in Vars, not values
        ' computed in this method.
        SubsFunc.AddToCardex(uri, method, Vars.mDllStatus, Vars.mDllMsg, userid, username, "Suc List, userId: " & appuserid & " deviceId: " & appdeviceid)
        Return JsonConvert.SerializeObject(rtrnObj, Formatting.Indented).ToString 'serializar a json
    End Function


#End Region

#Region "funciones para generar reportes"

    '27-02-2019
    Public Async Function GetReports(ByVal Rpt As Integer, ByVal suc As String, ByVal GUID As String, ByVal ip As String, ByVal uri As String, ByVal userid As String, ByVal username As String, ByVal method As String, ByVal appuserid As String, ByVal appdeviceid As String, ByVal pdf As String, realtime As String, Optional ByVal cliente As String = "", Optional ByVal grupo As String = "") As Task(Of String)
        'declaración de variables y objetos 
        Vars.mIp = ip
        ' Builds a zero-padded label, for example Rpt 5 and suc "7" give "05 -- 007".
        Vars.mGC = Rpt.ToString().PadLeft(2, "0"c) & " -- " & suc.ToString().PadLeft(3, "0")
        Vars.mStrGUID = GUID

        Dim ThisStep As New Stopwatch()
        ThisStep.Start()

        Dim rtrnObject As New ReportsResponse()

        If cliente = "" Then
            ' The local path passes False for both flags, an empty file name and "%" as the
            ' location, which matches the default loc used by GetAllReportsCmd and GetStatsData.
            rtrnObject = Await GenerateReports(Rpt, suc, pdf, realtime, appuserid, False, False, "", grupo, "%", "", "")
        Else
            rtrnObject = Await GenerateReportsCloud(Rpt, cliente, suc, pdf, realtime, appuserid, grupo)
            SaveUserLastAccess(appuserid)
        End If

        ThisStep.Stop()
        ' The timing covers generation and, on the cloud path, SaveUserLastAccess. The
        ' milliseconds are padded to ten digits, so 1234 is logged as "0000001234".
        SubsFunc_Generic.WriteDebugLog("IP ADDR: " & Vars.mIp & " -- Function GetReport: " & Rpt.ToString().PadLeft(2, "0"c) & " PDF: " & pdf & " Time elapsed: " & ThisStep.ElapsedMilliseconds.ToString.PadLeft(10, "0") & " ms")

        SubsFunc.AddToCardex(uri, method, Vars.mDllStatus, Vars.mDllMsg, userid, username, "Reporte: " & Rpt.ToString().PadLeft(2, "0"c) & " Sucursal: " & suc.ToString().PadLeft(3, "0") & " UserID: " & appuserid & " DeviceID: " & appdeviceid & " PDF: " & pdf & " Grupo:" & grupo)
        ' A second, report-specific log entry with the same padded report and branch numbers as
        ' the general one.
        SubsFunc.AddToReportsCardex(uri, method, Vars.mDllStatus, Vars.mDllMsg, userid, username, Rpt.ToString().PadLeft(2, "0"), suc.ToString().PadLeft(3, "0"), appuserid, appdeviceid)

        Return JsonConvert.SerializeObject(rtrnObject, Formatting.Indented).ToString 'serializar a json
    End Function


    '17-06-2019
    Public Async Function GetAllReportsCmd(ByVal suc As String, ByVal bolPdf As String, ByVal argus As Boolean, Optional ByVal genRepsFileName As String = "", Optional ByVal loc As String = "%", Optional ByVal locName As String = "", Optional ByVal salesDate As String = "") As Task(Of List(Of AllReportsData))
        Dim thisReports As New ReportsResponse

        ' Runs the generator in batch mode with report 0 and "allreps" as the user. The rows
        ' themselves are read back from AllRepsLst, which GenerateReports fills, rather than from
        ' thisReports.
        thisReports = Await GenerateReports(0, suc, bolPdf, 0, "allreps", argus, True, genRepsFileName, "", loc, locName, salesDate)

        If thisReports.sucess Then
            Return AllRepsLst
        Else
            ' Callers always get a list, empty on failure, never Nothing.
            Return New List(Of AllReportsData)
        End If
    End Function

    '09-07-2019
    Public Async Function GetStatsData(ByVal suc As String, ByVal bolPdf As String, ByVal argus As Boolean, Optional ByVal genRepsFileName As String = "", Optional ByVal loc As String = "%", Optional ByVal locName As String = "", Optional ByVal salesDate As String = "", Optional ByVal grupo As String = "", Optional ByVal filespath As String = "", Optional ByVal smallJson As Boolean = False) As Task(Of StatsResponse)
        Dim theseStats As New StatsResponse
        theseStats = Await GenerateStats(0, suc, argus, True, genRepsFileName, grupo, loc, locName, salesDate, filespath, smallJson)

        ' On failure a new empty StatsResponse is returned, so the generator's status and message
        ' are not passed to the caller.
        If theseStats.sucess = 1 Then
            Return theseStats
        Else
            Return New StatsResponse
        End If
    End Function

    '24-06-2019
    Public Async Function GenerateReportsList() As Task(Of ListsResponse)

        Dim repts As New ListsResponse

        Try
            'lee el archivo de configuración y lo carga en lascolecciones de datos que se van a utilizar en el programa
            Dim bolReadConfig = Await SubsFunc_Generic.ReadCFGJSONFile(False, "", False)
            ' Status 5000 marks a configuration load failure. The message is left as
            ' ReadCFGJSONFile set it.
            If bolReadConfig = False Then
                Vars.mDllStatus = "5000"
                SubsFunc_Generic.WriteErrorLog(Vars.mDllStatus & " - " & Vars.mDllMsg, False, Nothing)

                repts.status = Vars.mDllStatus
                repts.msg = Vars.mDllMsg
                repts.sucess = False
                Return repts
            End If
            ' Branch fiscal name from the configuration just loaded, used as the Sucursal value in
            ' the variables table.
            strSucName = Vars.mStrNombreFiscal

            'ahora inicializamos el objeto dataset que es donde se va a almacenar el listado
            Dim dtblResults As New DataTable() With {.TableName = "data"}
            dtblResults.Columns.Add("id", GetType(Integer))
            dtblResults.Columns.Add("numero", GetType(String))
            dtblResults.Columns.Add("nombre", GetType(String))
            ' Only report numbers up to 90 are listed. iGrp sets display order for specific
            ' reports, for example 14 gets group 2 and 5 gets group 8. Any unmapped number, such
            ' as 3, stays at 0 and sorts with report 1.
            For Each key In Vars.mDicReportsInt
                If key.Key <= 90 Then
                    Dim iGrp = 0
                    If key.Key = 1 Then iGrp = 0
                    If key.Key = 10 Then iGrp = 1
                    If key.Key = 14 Then iGrp = 2
                    If key.Key = 16 Then iGrp = 3
                    If key.Key = 17 Then iGrp = 4
                    If key.Key = 26 Then iGrp = 5
                    If key.Key = 27 Then iGrp = 6
                    If key.Key = 4 Then iGrp = 7
                    If key.Key = 5 Then iGrp = 8

                    ' mStrReportsVector is indexed by report number, so report 10 is listed only
                    ' if the character at index 10 is "1". A vector shorter than key + 1 makes
                    ' Substring throw, which the Catch reports as status 400.
                    If Vars.mStrReportsVector.Substring(key.Key, 1) = "1" Then
                        ' The second element of the dictionary value supplies the report name.
                        dtblResults.Rows.Add(iGrp, key.Key.ToString().PadLeft(2, "0"), key.Value(1))
                    End If
                End If

            Next

            'sort datatable by group number and assign it to a new data table to hold the data already sorted
            dtblResults.DefaultView.Sort = "id ASC"
            ' ToTable copies the sorted view into a new table so the DataSet holds rows in group
            ' order.
            dtblResults = dtblResults.DefaultView.ToTable()

            'next, create a datatable to store the report general info
            Dim dtblVariables As New DataTable() With {.TableName = "variables"}
            dtblVariables.Columns.Add("Sucursal", GetType(String))
            dtblVariables.Columns.Add("Titulo", GetType(String))
            dtblVariables.Columns.Add("Reporte", GetType(String))
            dtblVariables.Columns.Add("NumeroDeReportes", GetType(Integer))
            ' NumeroDeReportes counts only the reports that passed the vector filter.
            dtblVariables.Rows.Add(strSucName, "Listado de reportes.", "Listado", dtblResults.Rows.Count)

            'given that the data tables are already filled, create the dataset object
            Dim newDs As New DataSet
            newDs.Tables.Add(dtblVariables)
            newDs.Tables.Add(dtblResults)

            'it's time to fill the object and return it
            repts.data = newDs

            'set and return the function result
            Vars.mDllStatus = "200"
            Vars.mDllMsg = "Listado de Reportes."
            repts.status = Vars.mDllStatus
            repts.msg = Vars.mDllMsg
            repts.sucess = True
        Catch ex As Exception
            ' Any exception, including a missing vector position, becomes status 400 with the
            ' message prefixed by "ReportList - ".
            Vars.mDllMsg = "ReportList - " & ex.Message

            Vars.mDllStatus = "400"
            SubsFunc_Generic.WriteErrorLog(Vars.mDllMsg, False, Nothing)

            repts.status = Vars.mDllStatus
            repts.msg = Vars.mDllMsg
            repts.sucess = False
        End Try

        Return repts
    End Function

#End Region
End Class
