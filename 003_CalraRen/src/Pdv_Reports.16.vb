' Builds point-of-sale reports for one branch, either a single report chosen by number or every
' report enabled in a shared flag string, and returns the outcome as a ReportsResponse.
' GenerateReports loads configuration and normalises the branch number into the class field
' strSucNumber. It then prepares either the Argus data source or the branch database, server and
' data tables, and dispatches to the ReportNN methods of the same class. State moves through the
' shared Vars module, so the report methods see the servers, status and message values this method
' leaves there. With Option Compare Text, = comparisons between strings, such as the status checks
' against "200", use text comparison rather than binary.
Option Compare Text

Imports System.IO
Imports System.Threading
Imports System.Net.Mail
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports log4net
Imports System.Runtime.InteropServices
Imports System.Net.Sockets


Partial Public Class Pdv_Reports
    ''' <summary>
    ''' strRpt selects the report, allReports replaces that choice with a loop over the enabled
    ''' reports, and argus switches the whole flow to the Argus data source and the ...Argus report
    ''' variants. pdf is forwarded to the report methods, and realtime reaches only Report98.
    ''' </summary>
    Public Async Function GenerateReports(strRpt As Integer, suc As String, pdf As String, realtime As String, username As String,
                                          Optional argus As Boolean = False, Optional allReports As Boolean = False,
                                          Optional genRepsFileName As String = "",
                                          Optional grupo As String = "",
                                          Optional loc As String = "%",
                                          Optional locName As String = "",
                                          Optional salesDate As String = "") As Task(Of ReportsResponse)

        ' Starts empty. A single report's result overwrites it, and in all-reports mode a summary
        ' replaces it after the loop.
        Dim tResponse As New ReportsResponse
        ' Configuration has to load first because the servers, credentials, paths and report flags
        ' read below come from Vars. On failure the returned message is whatever Vars.mDllMsg
        ' holds after the read attempt.
        If (Not Await SubsFunc_Generic.ReadCFGJSONFile(False, genRepsFileName, argus)) Then
            Vars.mDllStatus = "5000"
            SubsFunc_Generic.WriteErrorLog(Vars.mDllStatus & " - " & Vars.mDllMsg, False, Nothing)
            tResponse.status = Vars.mDllStatus
            tResponse.msg = Vars.mDllMsg
            tResponse.sucess = False

            Return tResponse
        End If

        Try
            ' CInt rejects non-numeric text, which leads to the 401 branch. A valid number is
            ' left-padded to three digits, so "7" becomes "007", while "1234" stays "1234" because
            ' PadLeft never truncates. This padded text is the key for the branch index lookups
            ' below.
            strSucNumber = CInt(suc).ToString.PadLeft(3, "0")
        Catch ex As Exception
            Vars.mDllMsg = "Error en numero de sucursal."
            Vars.mDllStatus = "401"
            SubsFunc_Generic.WriteErrorLog(Vars.mDllStatus & " - " & Vars.mDllMsg, False, Nothing)

            tResponse.status = Vars.mDllStatus
            tResponse.msg = Vars.mDllMsg
            tResponse.sucess = False

            Return tResponse
        End Try

        ' In Argus mode, mIntSucSis 0 routes the final dispatch to the Argus report methods, and
        ' the fiscal name serves as the branch name.
        If argus Then
            Vars.mIntSucSis = 0
            strSucName = Vars.mStrNombreFiscal

            ' Loads the order queue for the current date, formatted MMddyyyy with no separators. A
            ' false result ends with 500 and the message left in Vars.mDllMsg.
            Dim vRes As Boolean = Vars_Argus.LoadOrderQue(0, "", True, False, Date.Now.ToString("MMddyyyy"), True, True)
            If Not vRes Then
                Vars.mDllStatus = "500"
                SubsFunc_Generic.WriteErrorLog(Vars.mDllStatus & " - " & Vars.mDllMsg, False, Nothing)

                tResponse.status = Vars.mDllStatus
                tResponse.msg = Vars.mDllMsg
                tResponse.sucess = False

                Return tResponse
            End If
            ' Set again after the load so the dispatch below takes the Argus branch.
            Vars.mIntSucSis = 0
        Else
            Vars.mIntSucSis = 1

            ' The report server starts as the point-of-sale server. The BDPdv connection string is
            ' built from it here, before any branch-specific override below, so this connection
            ' targets the server configured before the lookup.
            Vars.mStrRepSvrSQL = Vars.mStrPdvSvrSQL
            Vars.mStrBDRepConn = "Server=" & Vars.mStrRepSvrSQL & ";uid=" & Vars.uid & ";pwd=" & Vars.pwd & ";database=BDPdv;" &
                "Connection Timeout=" & CStr(Vars.mIntSQLTimeOut)

            ' When all-reports mode is configured, the branch lookup is skipped and the fiscal
            ' name is used as the branch name.
            If Vars.mBolAllReports = 1 Then
                strSucName = Vars.mStrNombreFiscal
            Else
                ' When mIntReportsSucBdPdv is "1", the branch table is re-read from PdvSuc on
                ' every call. Otherwise the index already held in Vars.idxSucursales is reused as
                ' it is.
                If Vars.mIntReportsSucBdPdv = "1" Then
                    ' Recupera el RowSet de la tabla sucursales
                    Vars.dtSucursales = New DataTable()
                    Vars.strSQLQuery = "SELECT * FROM PdvSuc"
                    Try
                        Using sqlConexion As New SqlConnection(Vars.mStrBDRepConn)
                            Using sqlComando As New SqlCommand(Vars.strSQLQuery, sqlConexion)
                                sqlComando.CommandType = CommandType.Text
                                Using sqlDat As New SqlDataAdapter(sqlComando)
                                    ' Fill is synchronous, so it runs on the thread pool and is
                                    ' awaited instead of blocking the caller.
                                    Await Task.Run(Function() sqlDat.Fill(Vars.dtSucursales))
                                End Using
                            End Using
                        End Using

                        Vars.dtSucursales = SubsFunc_Generic.Trim_Datatable(Vars.dtSucursales)
                    Catch exc As Exception
                        ' A failed query is only logged. dtSucursales then stays empty, the
                        ' row-count check below is skipped, and the method carries on with the
                        ' current server settings.
                        SubsFunc_Generic.WriteErrorLog("dtSucursales SELECT PdvSuc - " & exc.Message, False, Nothing)
                    End Try

                    ' Build Sucursales indexes (for faster access, instead of sequential search)
                    If (Vars.dtSucursales.Rows.Count() > 0) Then
                        ' The index is rebuilt from column 0 whenever the table is reloaded,
                        ' replacing any index left by an earlier call.
                        Vars.idxSucursales = SubsFunc_Generic.BuildIndex(Vars.dtSucursales, 0)
                        If Vars.idxSucursales.TryGetValue(strSucNumber, rwPlu) Then
                            ' Column 2 holds the branch's SQL server. A blank value falls back to
                            ' the report server captured above, which is the original
                            ' point-of-sale server.
                            Vars.mStrPdvSvrSQL = rwPlu(2).ToString().Trim()
                            If Vars.mStrPdvSvrSQL = "" Then
                                Vars.mStrPdvSvrSQL = Vars.mStrRepSvrSQL
                            End If
                        Else
                            ' An unknown branch stops with 401. The message records every input
                            ' plus the table and index sizes, so the log shows why the key was not
                            ' found.
                            Vars.mDllMsg = "Error, 1. sucursal no existe!, strRpt:" & CStr(strRpt) & ", suc:" & suc & ", pdf:" & pdf & ", realtime:" & realtime & ", allreports:" & allReports & ", genRepsFileName:" & genRepsFileName & ", strSucNumber:" & strSucNumber & ", dtSucursales.Rows.Count:" & Vars.dtSucursales.Rows.Count & ", idxSucursales.Count: " & Vars.idxSucursales.Count
                            Vars.mDllStatus = "401"
                            SubsFunc_Generic.WriteErrorLog(Vars.mDllStatus & " - " & Vars.mDllMsg, False, Nothing)

                            tResponse.status = Vars.mDllStatus
                            tResponse.msg = Vars.mDllMsg
                            tResponse.sucess = False

                            Return tResponse
                        End If
                    End If
                Else
                    ' This path needs idxSucursales to exist already. Column 3 supplies the Web
                    ' API server and column 5 a value for mIntSucSis.
                    If Vars.idxSucursales.TryGetValue(strSucNumber, rwPlu) Then
                        Vars.mStrWebApiSvr = rwPlu(3).ToString().Trim()
                        Vars.mIntSucSis = rwPlu(5)
                    Else
                        Vars.mDllMsg = "Error, 2. sucursal no existe!, strRpt:" & CStr(strRpt) & ", suc:" & suc & ", pdf:" & pdf & ", realtime:" & realtime & ", allreports:" & allReports & ", genRepsFileName:" & genRepsFileName & ", strSucNumber:" & strSucNumber & ", dtSucursales.Rows.Count:" & Vars.dtSucursales.Rows.Count & ", idxSucursales.Count: " & Vars.idxSucursales.Count
                        Vars.mDllStatus = "401"
                        SubsFunc_Generic.WriteErrorLog(Vars.mDllStatus & " - " & Vars.mDllMsg, False, Nothing)

                        tResponse.status = Vars.mDllStatus
                        tResponse.msg = Vars.mDllMsg
                        tResponse.sucess = False

                        Return tResponse
                    End If
                End If
            End If

            ' CreateDirectory does nothing when the folder already exists. This ensures the
            ' branch's PDF folder on every call, for example Reps\Pdf\007 under mPathDocsPdv.
            IO.Directory.CreateDirectory(Vars.mPathDocsPdv & "Reps\Pdf\" & Me.strSucNumber)

            ' The report number is padded to two digits, so 1 becomes "01" and 99 stays "99". A
            ' false result ends with 500 and the message left in Vars.mDllMsg.
            If Not Await PdvDataTablesAsync(strRpt.ToString.PadLeft(2, "0"), argus, "%", loc, salesDate, False, "") Then
                Vars.mDllStatus = "500"
                SubsFunc_Generic.WriteErrorLog(Vars.mDllStatus & " - " & Vars.mDllMsg, False, Nothing)

                tResponse.status = Vars.mDllStatus
                tResponse.msg = Vars.mDllMsg
                tResponse.sucess = False

                Return tResponse
            End If

            ' When both location flags are on, the branch identity is replaced by a location
            ' identity only after the folder and data tables above were set up with the padded
            ' branch number.
            If Vars.mBolLocReports = 1 And Vars.mBolShowLocReports = 1 Then
                Dim locationStr As String = loc
                If locationStr = "%" Then
                    locationStr = "0"
                End If

                ' "%" maps to location 0 and the number is offset by 1000, so loc "5" gives "1005"
                ' and "%" gives "1000". A non-numeric loc makes CInt throw here, outside any Try,
                ' and the exception leaves the method.
                Me.strSucNumber = CStr(1000 + CInt(locationStr))
                Me.strSucName = locName
            End If

            ' Set to 1 unconditionally, so any value read from column 5 does not reach the
            ' dispatch and the standard report methods run.
            Vars.mIntSucSis = 1
        End If

        If Vars.mIntSucSis = 1 Then
            If (allReports) Then
                Dim vRet As Boolean
                Dim vowelRowResponse As New AllReportsData

                Dim dic As New Dictionary(Of Integer, String())
                ' Loops over a copy of the shared dictionary, so changes to
                ' Vars.mDicGeneratedReportsInt while reports run cannot break this enumeration.
                ' Only the keys are used.
                dic = Vars.mDicGeneratedReportsInt.Select(Function(x) x).ToDictionary(Function(p) p.Key, Function(p) p.Value)
                ' AllRepsLst holds the real output of this mode. It is cleared first so results
                ' from an earlier call do not mix in.
                Me.AllRepsLst.Clear()
                Try
                    For Each item In dic
                        tResponse = New ReportsResponse
                        vowelRowResponse = New AllReportsData
                        Try
                            Select Case item.Key
                                Case 1
                                    ' A report runs only when the character of
                                    ' mStrGeneratedReportsVector at the zero-based index equal to
                                    ' its key is "1". Key 10 reads the eleventh character, and key
                                    ' 99 needs at least 100 characters, otherwise Substring throws
                                    ' and the inner Catch logs it. An unset flag leaves the fresh
                                    ' response with its default status, so it is not listed.
                                    If Vars.mStrGeneratedReportsVector.Substring(item.Key, 1) = "1" Then tResponse = Me.Report01(pdf)
                                Case 10
                                    If Vars.mStrGeneratedReportsVector.Substring(item.Key, 1) = "1" Then tResponse = Me.Report10(pdf, "%")
                                Case 16
                                    If Vars.mStrGeneratedReportsVector.Substring(item.Key, 1) = "1" Then tResponse = Me.Report16(pdf)
                                Case 17
                                    If Vars.mStrGeneratedReportsVector.Substring(item.Key, 1) = "1" Then tResponse = Me.Report17(pdf)
                                Case 26
                                    If Vars.mStrGeneratedReportsVector.Substring(item.Key, 1) = "1" Then tResponse = Me.Report26(pdf)
                                Case 14
                                    If Vars.mStrGeneratedReportsVector.Substring(item.Key, 1) = "1" Then tResponse = Me.Report14(pdf)
                                Case 27
                                    If Vars.mStrGeneratedReportsVector.Substring(item.Key, 1) = "1" Then tResponse = Me.Report27(pdf, "%")
                                Case 4
                                    If Vars.mStrGeneratedReportsVector.Substring(item.Key, 1) = "1" Then tResponse = Me.Report04(pdf)
                                Case 5
                                    If Vars.mStrGeneratedReportsVector.Substring(item.Key, 1) = "1" Then tResponse = Me.Report05(pdf)
                                Case 98
                                    ' In this loop report 98 calls Report98Cloud, while the
                                    ' single-report path calls Report98 with pdf and realtime.
                                    If Vars.mStrGeneratedReportsVector.Substring(item.Key, 1) = "1" Then tResponse = Me.Report98Cloud()
                                Case 99
                                    If Vars.mStrGeneratedReportsVector.Substring(item.Key, 1) = "1" Then tResponse = Await Me.Report99(pdf, False)

                                ' A key with no report method sets the shared 400 status and
                                ' message, which stay in Vars after the loop. That entry is not
                                ' added to the list.
                                Case Else
                                    Vars.mDllStatus = "400"
                                    Vars.mDllMsg = "Reporte no disponible."

                                    tResponse.status = Vars.mDllStatus
                                    tResponse.msg = Vars.mDllMsg
                                    tResponse.sucess = False
                            End Select

                            vowelRowResponse.reportdata = tResponse
                            vowelRowResponse.reportid = item.Key
                            vowelRowResponse.reportdate = Vars.mStrSaleDate
                            ' Only responses with status "200" reach AllRepsLst, so skipped,
                            ' unavailable and failed reports are simply absent from it.
                            If tResponse.status = "200" Then
                                Me.AllRepsLst.Add(vowelRowResponse)
                            End If
                        Catch ex As Exception
                            SubsFunc_Generic.WriteErrorLog("Generate AllReports, Report " & CStr(item.Key) & " -- " & ex.Message, False, Nothing)
                            vRet = False
                        End Try
                    Next
                    ' Setting vRet to True here replaces any False set by a failing report. The
                    ' summary therefore shows success unless the loop itself throws, and
                    ' individual failures appear only in the log.
                    vRet = True
                Catch ex As Exception
                    SubsFunc_Generic.WriteErrorLog("Generate AllReports " & ex.Message, False, Nothing)
                    vRet = False
                End Try

                ' The summary carries no file, PDF or data of its own. Callers read the per-report
                ' results from AllRepsLst.
                tResponse = New ReportsResponse
                If vRet Then
                    tResponse.msg = "Reports generated"
                Else
                    tResponse.msg = "Error Generating reports."
                End If

                If vRet Then
                    tResponse.status = "200"
                Else
                    tResponse.status = "500"
                End If

                tResponse.sucess = vRet
                tResponse.fileName = Nothing
                tResponse.pdfFile64 = Nothing
                tResponse.data = New DataSet()
            Else
                ' strRpt picks one report directly, without checking the flag string. Numbers not
                ' listed return 400.
                Select Case strRpt
                    Case 1
                        tResponse = Me.Report01(pdf)
                    Case 10
                        tResponse = Me.Report10(pdf, "%")
                    Case 16
                        tResponse = Me.Report16(pdf)
                    Case 17
                        tResponse = Me.Report17(pdf)
                    Case 26
                        tResponse = Me.Report26(pdf)
                    Case 14
                        tResponse = Me.Report14(pdf)
                    Case 27
                        tResponse = Me.Report27(pdf, "%")
                    Case 99
                        tResponse = Await Me.Report99(pdf, False)
                    Case 98
                        ' Report 98 is the only report here that receives realtime, and its call
                        ' is awaited.
                        tResponse = Await Me.Report98(pdf, realtime)
                    Case 4
                        tResponse = Me.Report04(pdf)
                    Case 5
                        tResponse = Me.Report05(pdf)
                    Case Else
                        Vars.mDllStatus = "400"
                        Vars.mDllMsg = "Reporte no disponible."

                        tResponse.status = Vars.mDllStatus
                        tResponse.msg = Vars.mDllMsg
                        tResponse.sucess = False
                End Select
            End If
        ElseIf Vars.mIntSucSis = 0 Then '  Proceso Argus
            If (allReports) Then
                Dim vRet As Boolean
                Dim vowelRowResponse As New AllReportsData

                Dim dic As New Dictionary(Of Integer, String())
                dic = Vars.mDicGeneratedReportsInt.Select(Function(x) x).ToDictionary(Function(p) p.Key, Function(p) p.Value)
                Me.AllRepsLst.Clear()
                Try
                    For Each item In dic
                        tResponse = New ReportsResponse
                        vowelRowResponse = New AllReportsData
                        Try
                            Select Case item.Key
                                Case 1
                                    If Vars.mStrGeneratedReportsVector.Substring(item.Key, 1) = "1" Then tResponse = Me.Report01Argus(pdf)
                                Case 10
                                    ' Report10Argus takes no location argument, unlike Report10,
                                    ' which is passed "%".
                                    If Vars.mStrGeneratedReportsVector.Substring(item.Key, 1) = "1" Then tResponse = Me.Report10Argus(pdf)
                                Case 16
                                    If Vars.mStrGeneratedReportsVector.Substring(item.Key, 1) = "1" Then tResponse = Me.Report16Argus(pdf)
                                Case 17
                                    If Vars.mStrGeneratedReportsVector.Substring(item.Key, 1) = "1" Then tResponse = Me.Report17Argus(pdf)
                                Case 26
                                    If Vars.mStrGeneratedReportsVector.Substring(item.Key, 1) = "1" Then tResponse = Me.Report26Argus(pdf)
                                Case 14
                                    If Vars.mStrGeneratedReportsVector.Substring(item.Key, 1) = "1" Then tResponse = Me.Report14Argus(pdf)
                                Case 27
                                    If Vars.mStrGeneratedReportsVector.Substring(item.Key, 1) = "1" Then tResponse = Me.Report27Argus(pdf, "%")
                                Case 4
                                    If Vars.mStrGeneratedReportsVector.Substring(item.Key, 1) = "1" Then tResponse = Me.Report04Argus(pdf)
                                Case 5
                                    If Vars.mStrGeneratedReportsVector.Substring(item.Key, 1) = "1" Then tResponse = Me.Report05Argus(pdf)
                                Case 98
                                    If Vars.mStrGeneratedReportsVector.Substring(item.Key, 1) = "1" Then tResponse = Me.Report98CloudArgus()
                                Case 99
                                    If Vars.mStrGeneratedReportsVector.Substring(item.Key, 1) = "1" Then tResponse = Await Me.Report99(pdf, argus)

                                Case Else
                                    Vars.mDllStatus = "400"
                                    Vars.mDllMsg = "Reporte no disponible."

                                    tResponse.status = Vars.mDllStatus
                                    tResponse.msg = Vars.mDllMsg
                                    tResponse.sucess = False
                            End Select

                            vowelRowResponse.reportdata = tResponse
                            vowelRowResponse.reportid = item.Key
                            vowelRowResponse.reportdate = Vars.mStrSaleDate
                            If tResponse.status = "200" Then
                                Me.AllRepsLst.Add(vowelRowResponse)
                            End If
                        Catch ex As Exception
                            SubsFunc_Generic.WriteErrorLog("Generate AllReports, Report " & CStr(item.Key) & " -- " & ex.Message, False, Nothing)
                        End Try
                    Next
                    ' As above, vRet becomes True after the loop whatever the individual reports
                    ' did. In this branch the inner Catch does not set vRet to False at all.
                    vRet = True
                Catch ex As Exception
                    SubsFunc_Generic.WriteErrorLog("Generate AllReports " & ex.Message, False, Nothing)
                    vRet = False
                End Try

                tResponse = New ReportsResponse
                If vRet Then
                    tResponse.msg = "Reports generated"
                Else
                    tResponse.msg = "Error Generating reports."
                End If

                If vRet Then
                    tResponse.status = "200"
                Else
                    tResponse.status = "500"
                End If

                tResponse.sucess = vRet
                tResponse.fileName = Nothing
                tResponse.pdfFile64 = Nothing
                tResponse.data = New DataSet()
            Else
                ' Selects a single Argus report by number. Report 98 goes to Report98CloudArgus,
                ' which takes neither pdf nor realtime.
                Select Case strRpt
                    Case 1
                        tResponse = Me.Report01Argus(pdf)
                    Case 10
                        tResponse = Me.Report10Argus(pdf)
                    Case 16
                        tResponse = Me.Report16Argus(pdf)
                    Case 17
                        tResponse = Me.Report17Argus(pdf)
                    Case 26
                        tResponse = Me.Report26Argus(pdf)
                    Case 14
                        tResponse = Me.Report14Argus(pdf)
                    Case 27
                        tResponse = Me.Report27Argus(pdf, "%")
                    Case 99
                        tResponse = Await Me.Report99(pdf, argus)
                    Case 98
                        tResponse = Me.Report98CloudArgus()
                    Case 4
                        tResponse = Me.Report04Argus(pdf)
                    Case 5
                        tResponse = Me.Report05Argus(pdf)
                    Case Else
                        Vars.mDllStatus = "400"
                        Vars.mDllMsg = "Reporte no disponible."

                        tResponse.status = Vars.mDllStatus
                        tResponse.msg = Vars.mDllMsg
                        tResponse.sucess = False
                End Select
            End If
        End If
        ' In single-report mode this is the chosen report method's own response. In all-reports
        ' mode it is the summary built after the loop.
        Return tResponse

    End Function


End Class
