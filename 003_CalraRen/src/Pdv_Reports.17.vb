' Builds two report responses from shared class state. GenerateStats reads the configuration,
' validates the branch number, then loads data either through the Argus order queue or through
' PdvDataTablesAsync, and returns StatsData output only on the non-Argus path when app stats are
' on. GenerateReportsListCloud reads one client's enabled-report vector from reportsData and turns
' it into a sorted DataSet of report numbers and names. Both methods write mDllStatus, mDllMsg and
' strSucName, and they read configuration before touching data, so these shared values reflect the
' last call made.
Option Compare Text

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.SqlClient
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports Newtonsoft.Json
Imports System.Security.Cryptography
Imports ZXing
Imports System.Threading
Imports System.ServiceModel
Imports System.Xml.Serialization
Imports System.Web.Script.Serialization

Partial Public Class Pdv_Reports

    Public Async Function GenerateStats(strRpt As Integer, suc As String, Optional argus As Boolean = False, Optional allReports As Boolean = False, Optional genRepsFileName As String = "", Optional grupo As String = "", Optional loc As String = "%", Optional locName As String = "", Optional salesDate As String = "", Optional filespath As String = "", Optional smallJson As Boolean = False) As Task(Of StatsResponse)

        Dim statsResp As New StatsResponse

        ' Configuration is loaded before any other step; on failure the response carries status
        ' 5000 with whatever message mDllMsg holds at that point.
        Dim res_conf = Await SubsFunc_Generic.ReadCFGJSONFile(False, genRepsFileName, argus)

        If res_conf = False Then
            mDllStatus = "5000"
            SubsFunc_Generic.WriteErrorLog(mDllStatus & " - " & mDllMsg)
            statsResp.status = mDllStatus
            statsResp.msg = mDllMsg
            statsResp.sucess = 0
            Return statsResp
        End If

        Try
            ' Normalizes the branch to three digits, e.g. "7" gives "007" and "3.6" rounds to
            ' "004"; non-numeric text makes CInt throw, which returns status 401.
            strSucNumber = CInt(suc).ToString.PadLeft(3, "0")
        Catch ex As Exception
            mDllMsg = "Error en numero de sucursal."
            mDllStatus = "401"
            SubsFunc_Generic.WriteErrorLog(mDllStatus & " - " & mDllMsg)
            statsResp.status = mDllStatus
            statsResp.msg = mDllMsg
            statsResp.sucess = 0
            Return statsResp
        End Try


        If argus Then
            mIntSucSis = 0
            strSucName = mStrNombreFiscal

            ' The Argus queue is loaded for today's date as MMddyyyy; a False result returns
            ' status 500 with the current mDllMsg.
            If Not Vars_Argus.LoadOrderQue(0, "", True, False, Now.ToString("MMddyyyy"), True, True) Then
                mDllStatus = "500"
                SubsFunc_Generic.WriteErrorLog(mDllStatus & " - " & mDllMsg)
                statsResp.status = mDllStatus
                statsResp.msg = mDllMsg
                statsResp.sucess = 0
                Return statsResp
            End If
            ' Keeping mIntSucSis at 0 skips StatsData below, so the Argus path returns the
            ' initially created, unpopulated response.
            mIntSucSis = 0
        Else
            mIntSucSis = 1
            mStrRepSvrSQL = mStrPdvSvrSQL
            ' Points report queries at the BDPdv database on the PDV server, using the configured
            ' credentials and timeout.
            mStrBDRepConn = "Server=" & mStrRepSvrSQL & ";uid=" & uid & ";pwd=" & pwd & ";database=BDPdv;Connection Timeout=" & mIntSQLTimeOut
            strSucName = mStrNombreFiscal

            ' The report number is padded to two digits (5 becomes "05"), and "%" is passed as the
            ' wildcard filter.
            If Not Await Me.PdvDataTablesAsync(strRpt.ToString.PadLeft(2, "0"), argus, "%", loc, salesDate, True, filespath) Then
                mDllStatus = "500"
                SubsFunc_Generic.WriteErrorLog(mDllStatus & " - " & mDllMsg)
                statsResp.status = mDllStatus
                statsResp.msg = mDllMsg
                statsResp.sucess = 0
                Return statsResp
            End If
            mIntSucSis = 1
        End If

        If mIntSucSis = 1 Then
            ' Starts from a fresh response; if mBolAppStats is not 1, that empty response is
            ' returned.
            statsResp = New StatsResponse()
            If (mBolAppStats = 1) Then
                statsResp = Me.StatsData(grupo, suc, smallJson)
            End If
        End If
        Return statsResp
    End Function

    Public Async Function GenerateReportsListCloud(cliente As String) As Task(Of ListsResponse)

        Dim listReportsResp As New ListsResponse

        Dim reportData As New DataTable
        ' 256 zeros mean no report is enabled when the client has no row in reportsData.
        Dim activeRepos As String = StrDup(256, "0")

        Try
            Dim res_conf = Await SubsFunc_Generic.ReadCFGJSONFile(True)

            If res_conf = False Then
                mDllStatus = "5000"
                SubsFunc_Generic.WriteErrorLog(mDllStatus & " - " & mDllMsg)
                listReportsResp.status = mDllStatus
                listReportsResp.msg = mDllMsg
                listReportsResp.sucess = False
                Return listReportsResp
            End If

            Dim strSql As String
            strSql = "SELECT cliente, sucursal, descripcion, reportesVector FROM reportsData where cliente = @cliente ORDER BY sucursal"

            Using conn As New SqlConnection(mStrBDDatConn)
                Using adapterDEF As New SqlDataAdapter(strSql, conn)

                    With adapterDEF.SelectCommand
                        .CommandText = strSql
                        ' A non-numeric client makes CInt throw; the Catch below turns that into
                        ' status 400.
                        .Parameters.AddWithValue("@cliente", CInt(cliente))
                    End With

                    ' Fill runs on the thread pool, and the Using blocks dispose the adapter and
                    ' connection only after it finishes.
                    Await Task.Run(Function() adapterDEF.Fill(reportData))

                End Using
            End Using

            If reportData.Rows.Count > 0 Then
                ' Only the first row is read, which is the lowest sucursal because of the ORDER
                ' BY.
                activeRepos = reportData(0).Item("reportesVector")
                strSucName = reportData(0).Item("descripcion")
            Else
                strSucName = mStrNombreFiscal
            End If

            Dim repData As New DataTable With {.TableName = "data"}

            repData.Columns.Add("id", GetType(Integer))
            repData.Columns.Add("numero", GetType(String))
            repData.Columns.Add("nombre", GetType(String))

            For Each reporte In mDicReportsInt
                ' Each key is a zero-based character index into the vector, so key 14 reads the
                ' fifteenth character; a vector shorter than key + 1 makes Substring throw, which
                ' is reported as status 400.
                If reporte.Key <= 90 Then


                    ' Keys 1, 10, 14, 16, 17, 26, 27, 4 and 5 get sort ids 0 through 8 in that
                    ' order; every other key keeps 0 and sorts alongside key 1.
                    Dim orderNo As Integer = 0
                    If reporte.key = 1 Then
                        orderNo = 0
                    End If

                    If reporte.key = 10 Then
                        orderNo = 1
                    End If

                    If reporte.key = 14 Then
                        orderNo = 2
                    End If

                    If reporte.key = 16 Then
                        orderNo = 3
                    End If

                    If reporte.key = 17 Then
                        orderNo = 4
                    End If

                    If reporte.key = 26 Then
                        orderNo = 5
                    End If

                    If reporte.key = 27 Then
                        orderNo = 6
                    End If

                    If reporte.key = 4 Then
                        orderNo = 7
                    End If

                    If reporte.key = 5 Then
                        orderNo = 8
                    End If
                    If activeRepos.Substring(reporte.Key, 1) = "1" Then
                        ' Key 10 with a "1" in the vector yields the row (1, "10", name), where
                        ' the name is the second element of the dictionary value.
                        repData.Rows.Add(orderNo, reporte.Key.ToString.PadLeft(2, "0"), reporte.Value(1))
                    End If
                End If
            Next

            repData.DefaultView.Sort = "id ASC"
            ' ToTable materializes the view's sort order, since sorting the DefaultView alone
            ' leaves the table's row order unchanged.
            repData = repData.DefaultView.ToTable()

            Dim repVars As New DataTable With {.TableName = "variables"}

            repVars.Columns.Add("Sucursal", GetType(String))
            repVars.Columns.Add("Titulo", GetType(String))
            repVars.Columns.Add("Reporte", GetType(String))
            repVars.Columns.Add("NumeroDeReportes", GetType(Integer))
            ' The "variables" table always holds one row, with the count of enabled reports taken
            ' after filtering.
            repVars.Rows.Add(strSucName, "Listado de Reportes Cloud.", "Listado", repData.Rows.Count)

            Dim dts As New DataSet
            dts.Tables.Add(repVars)
            dts.Tables.Add(repData)
            listReportsResp.data = dts

            mDllStatus = "200"
            mDllMsg = "Listado de Reportes Cloud."

            listReportsResp.status = mDllStatus
            listReportsResp.msg = mDllMsg
            listReportsResp.sucess = True

        Catch ex As Exception
            ' Any failure in this method, including a bad vector or a database error, returns
            ' status 400 and sucess False.
            mDllMsg = "ReportList - " & ex.Message
            mDllStatus = "400"
            SubsFunc_Generic.WriteErrorLog(mDllMsg)
            listReportsResp.status = mDllStatus
            listReportsResp.msg = mDllMsg
            listReportsResp.sucess = False
        End Try

        Return listReportsResp
    End Function

End Class
