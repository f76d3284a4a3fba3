' Builds the sales-by-branch data for report 98 from point-of-sale databases. GetSalesSuc reads
' the PdvPrm and PdvSuc tables from the central database, then queries each branch's own server
' for summed quantities and sales with tax. It puts one detail row per branch and a one-row header
' into the shared dsSuc dataset. GetReport98 loads configuration, fixes the branch number to "000"
' and resolves the web API server and system flag, falling back to the configured PDV server. It
' then builds the report connection string, ensures the PDF folder exists and hands off to
' Report98. The methods share state through class-level fields, so GetSalesSuc's header takes
' whatever strSucNumber holds when it runs.
Imports System.Data
Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.IO
Imports System.Net.Http
Imports System.Security.Cryptography
Imports System.Net.Http.Headers
Imports Newtonsoft.Json
Imports zxing
Imports System.Threading

Partial Public Class Pdv_Reports


#Region "Ventas"
    ''' <summary>
    ''' Returns True once dsSuc has been rebuilt. It returns False if configuration fails to load or
    ''' if any step throws; a thrown exception's message goes into mDllMsg and the error log.
    ''' </summary>
    Private Async Function GetSalesSuc(pdf As String) As Task(Of Boolean)
        'CFG JSON
        Dim jsonloaded = Await SubsFunc_Generic.ReadCFGJSONFile(True, "", False)
        If jsonloaded = False Then
            ' Status "500" marks a configuration load failure; the logged line joins it with the
            ' current message.
            Vars.mDllStatus = "500"
            'ERROR LOG
            SubsFunc_Generic.WriteErrorLog(Vars.mDllStatus & " - " & Vars.mDllMsg, False, Nothing)
            Return False
        End If
        'CFG JSON

        Try
            Dim idx = 0

            'REGRESO PARA SUCURSAL
            'Creating table for report
            Dim dtReporte100 = New DataTable
            dtReporte100.TableName = "data"
            ' Detail table with one row per branch whose database was found; the letters give the
            ' column order A to F.
            dtReporte100.Columns.Add("id", GetType(Integer))                ' A
            dtReporte100.Columns.Add("Sucursal", GetType(String))           ' B
            dtReporte100.Columns.Add("Descripcion", GetType(String))       ' C
            dtReporte100.Columns.Add("Plus", GetType(Decimal))              ' D
            dtReporte100.Columns.Add("Venta", GetType(Decimal))             ' E
            dtReporte100.Columns.Add("Porcentaje", GetType(Decimal))        ' F

            ' Header table; it receives exactly one row of totals and labels.
            Dim sdata98 As New DataTable
            sdata98.TableName = "variables"
            sdata98.Columns.Add("Sucursal", GetType(String))
            sdata98.Columns.Add("SucursalNombre", GetType(String))
            sdata98.Columns.Add("Titulo", GetType(String))
            sdata98.Columns.Add("Reporte", GetType(String))
            sdata98.Columns.Add("NumeroSucursales", GetType(Integer))
            sdata98.Columns.Add("VentaTotal", GetType(Decimal))
            sdata98.Columns.Add("NumeroDePlus", GetType(Integer))
            sdata98.Columns.Add("Generado", GetType(DateTime))

            'START CFG BDPDV
            dtPdvPrm = New DataTable
            strSQLQuery = "SELECT * FROM PdvPrm"
            Using conn As New SqlConnection(mStrBDPdvConn)
                Using cmd As New SqlCommand(strSQLQuery, conn)
                    cmd.CommandType = CommandType.Text
                    Using da As New SqlDataAdapter(cmd)
                        ' Fill opens and closes the connection itself; Task.Run keeps the blocking
                        ' fill off the calling thread.
                        Await Task.Run(Function() da.Fill(dtPdvPrm))
                    End Using
                End Using
            End Using
            dtPdvPrm = SubsFunc_Generic.Trim_Datatable(dtPdvPrm)
            ' Builds an index over the first column of the trimmed table and stores it in a class
            ' field.
            idxRepPrm = SubsFunc_Generic.BuildIndex(dtPdvPrm, 0)

            dtPdvSuc = New DataTable
            strSQLQuery = "SELECT * FROM PdvSuc"
            Using conn As New SqlConnection(mStrBDPdvConn)
                Using cmd As New SqlCommand(strSQLQuery, conn)
                    cmd.CommandType = CommandType.Text
                    Using da As New SqlDataAdapter(cmd)
                        Await Task.Run(Function() da.Fill(dtPdvSuc))
                    End Using
                End Using
            End Using
            dtPdvSuc = SubsFunc_Generic.Trim_Datatable(dtPdvSuc)
            idxRepSuc = SubsFunc_Generic.BuildIndex(dtPdvSuc, 0)
            'END CFG BDPDV

            If mBolAllReports <> 1 Then
                'Getting sucursal name
                If mIntReportsSucName = 0 Then
                    ' When mBolAllReports is 1, strSucName is not touched here and keeps its
                    ' earlier value.
                    strSucName = GetSucName()
                Else
                    strSucName = mStrNombreFiscal
                End If
            End If

            'executing records
            Dim total As Decimal = 0
            Dim totalplu As Decimal = 0
            idx = 0
            Dim sucnum As String
            Dim sucnom As String
            Dim sucVtaReal As Decimal
            Dim sucVtaCan As Decimal
            Dim sucVtaPorc As Decimal
            ' The three values are reset for each branch, so a branch that yields no row adds
            ' zeros rather than the previous branch's figures.
            For Each row As Object In dtPdvSuc.Rows
                sucVtaReal = 0R
                sucVtaCan = 0R
                sucVtaPorc = 0R
                sucnum = row("PdvSuc_Cve") : sucnom = row("PdvSuc_Des")
                Dim pServer As String = row("PdvSuc_Url")
                ' Uses the branch's PdvSuc_Url as the server with shared credentials; the database
                ' is always BDPdv.
                Dim strBDPdvConn As String = "Server=" & pServer & ";uid=" & uid & ";pwd=" & pwd & ";database=BDPdv;Connection Timeout=" & mIntSQLTimeOut
                ' A branch whose server lacks BDPdv is skipped entirely: it gets no detail row, is
                ' not counted in idx and adds nothing to the totals.
                Dim checkBD As Boolean = SubsFunc_Generic.CheckDatabaseExists(pServer, "BDPdv")
                'Getting data from Server2 BDPdvs
                If checkBD = True Then
                    'Simple For 
                    strSQLQuery = "
SELECT TOP (100) PERCENT SUM(dbo.PdvCdx.PdvCdx_Can) AS aCan, SUM(dbo.PdvCdx.PdvCdx_Sub + dbo.PdvCdx.PdvCdx_Iva) AS aSub, 0.00 AS aPor
FROM dbo.PdvCdx INNER JOIN dbo.PdvPlu ON dbo.PdvCdx.PdvCdx_Plu = dbo.PdvPlu.PdvPlu_Cve
WHERE (NOT (SUBSTRING(dbo.PdvCdx.PdvCdx_Plu, 1, 2) >= '88')) AND (NOT (dbo.PdvCdx.PdvCdx_Vod = 'V')) AND (NOT (dbo.PdvCdx.PdvCdx_Fwd = 'f'))"

                    ' The query skips PLU codes whose first two characters sort at or above '88'
                    ' (string order, so '90' is excluded too), lines voided with 'V' and lines
                    ' with Fwd 'f'. Sales are subtotal plus IVA, and aPor is a constant zero that
                    ' is replaced later.
                    Using conn As New SqlConnection(strBDPdvConn)
                        Using cmd As New SqlCommand(strSQLQuery, conn)
                            cmd.CommandType = CommandType.Text
                            Await conn.OpenAsync()
                            Using dr = Await cmd.ExecuteReaderAsync()
                                If dr.HasRows Then
                                    ' SUM without GROUP BY returns one row (NULL sums when nothing
                                    ' matches), so the loop runs once.
                                    While Await dr.ReadAsync
                                        sucVtaCan = dr.ReadDecimalOrZero(0, 0D)
                                        sucVtaReal = dr.ReadDecimalOrZero(1, 0D)
                                        sucVtaPorc = dr.ReadDecimalOrZero(2, 0D)
                                    End While
                                End If
                            End Using
                            conn.Close()
                        End Using
                    End Using
                    'Getting data from Server2 BDPdvs
                    total += sucVtaReal
                    totalplu += sucVtaCan
                    dtReporte100.Rows.Add(idx, sucnum, sucnom, sucVtaCan, sucVtaReal, sucVtaPorc)
                    idx += 1
                End If
            Next

            ' Adds a zero placeholder row so the report always has at least one detail row; idx is
            ' 0 in that case.
            If dtReporte100.Rows.Count = 0 Then
                dtReporte100.Rows.Add(idx, "", "", 0, 0, 0)
            End If
            For Each rw As Object In dtReporte100.Rows
                Dim PorCalc As Decimal = 0.0
                Try
                    ' Share of the grand total, for example Venta 250 with total 1000 gives 25.
                    ' When total is 0, Decimal division throws, and the catch sets 0.
                    PorCalc = rw("Venta") / total * 100
                Catch
                    PorCalc = 0
                End Try
                rw("Porcentaje") = PorCalc
            Next
            ' NumeroSucursales is idx, the count of queried branches; NumeroDePlus receives the
            ' summed quantity; the timestamp is UTC.
            sdata98.Rows.Add(strSucNumber, strSucName, "VENTAS POR SUCURSAL", "98", idx, total, totalplu, Date.UtcNow())

            ' dsSuc is replaced on every successful call, holding the header table first and the
            ' detail table second.
            dsSuc = New DataSet()
            dsSuc.Tables.Add(sdata98)
            dsSuc.Tables.Add(dtReporte100)
            Return True
        Catch ex As Exception
            mDllMsg = "GetSalesSuc - " & ex.Message
            'ERROR LOG
            SubsFunc_Generic.WriteErrorLog(Vars.mDllMsg, False, Nothing)
            Return False
        End Try
    End Function


    ''' <summary>
    ''' Returns the response produced by Report98, or a failed response carrying status and message
    ''' if configuration cannot be loaded.
    ''' </summary>
    Public Async Function GetReport98(pdf As String, realtime As String) As Task(Of ReportsResponse)
        Dim rep As New ReportsResponse
        'CFG JSON
        Dim jsonloaded = Await SubsFunc_Generic.ReadCFGJSONFile(False, "", False)
        If jsonloaded = False Then
            ' Status "5000" is written to both the error log and the sales-by-branch log before
            ' the failed response is returned.
            mDllStatus = "5000"
            'ERROR LOG
            SubsFunc_Generic.WriteErrorLog(mDllStatus & " - " & mDllMsg, False, Nothing)
            SubsFunc_Generic.WriteVtaXSucLog(mDllStatus & " - " & mDllMsg)
            rep.status = mDllStatus : rep.msg = mDllMsg : rep.sucess = False
            Return rep
        End If
        'CFG JSON

        'START CFG BDPDV
        Try
            ' Always yields "000": CInt("000") is 0, which becomes "0" and is padded back to three
            ' digits. The 401 branch runs only if this conversion throws.
            strSucNumber = CInt("000").ToString.PadLeft(3, "0"c)
        Catch ex As Exception
            mDllMsg = "Error en numero de sucursal."
            mDllStatus = "401"
            'ERROR LOG
            SubsFunc_Generic.WriteErrorLog(mDllStatus & " - " & mDllMsg, False, Nothing)
            SubsFunc_Generic.WriteVtaXSucLog(mDllStatus & " - " & mDllMsg)
            rep.status = mDllStatus : rep.msg = mDllMsg : rep.sucess = False
            Return rep
        End Try
        Try
            If Not IsNothing(idxSucursales) Then
                ' For a matching branch, column 3 of the indexed row gives the web API server and
                ' column 5 gives the system flag.
                If idxSucursales.TryGetValue(strSucNumber, rwPlu) Then
                    mStrWebApiSvr = rwPlu(3).ToString.Trim
                    mIntSucSis = rwPlu(5)
                Else
                    mStrWebApiSvr = mStrPdvSvrSQL : mIntSucSis = 1
                End If
            Else
                mStrWebApiSvr = mStrPdvSvrSQL : mIntSucSis = 1
            End If
        Catch ex As Exception
            SubsFunc_Generic.WriteVtaXSucLog("idxSucursales Error: - " & ex.Message)
            ' Any lookup failure falls back to the PDV server with flag 1, so the report still
            ' proceeds.
            mStrWebApiSvr = mStrPdvSvrSQL : mIntSucSis = 1
        End Try
        ' The report connection always targets the PDV SQL server, whatever the lookup found.
        mStrRepSvrSQL = mStrPdvSvrSQL
        mStrBDRepConn = "Server=" & mStrRepSvrSQL & ";uid=" & uid & ";pwd=" & pwd & ";database=BDPdv;Connection Timeout=" & mIntSQLTimeOut
        'END CFG BDPDV

        'START PATH TO PDFS
        IO.Directory.CreateDirectory(mPathDocsPdv & "Reps\Pdf\" & strSucNumber)
        'END CFG PATH TO PDFS

        Dim res = Await Report98(pdf, realtime)
        ' Report98's response replaces the one built here, which is used only for the early
        ' failure returns.
        rep = res
        Return rep

    End Function

#End Region

End Class
