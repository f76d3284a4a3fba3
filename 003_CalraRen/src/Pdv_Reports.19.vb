' Builds a ReportsResponse for report number rpt by reading an encrypted, compressed JSON report
' stored in reportsData for one client or group and one branch, and attaches a base64 PDF when
' asked. After the config file loads, the branch row is fetched. Report 98 either returns the
' stored reportesDatos98 payload or, when a grupo is given and the user has branch rows, rebuilds
' a cross-branch sales table from each matching branch's reportesDatos, with a header row,
' subtotal row and percentage shares per group. Other report numbers take the matching entry out
' of reportesDatos or reportesDatosTemp. Status and message are mirrored into the shared
' Vars.mDllStatus and Vars.mDllMsg: 5000 when the config fails, 400 when no data is found, 5010 on
' any exception and 200 for a rebuilt report 98.
Option Compare Text

Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports System.Globalization
Imports CalraRen.srCloud.VarStructs
Imports CalraRen.srCloud.CFG_json
Imports System.Net.Http.HttpClient
Imports System.Net.Http
Imports Newtonsoft.Json.Serialization

Partial Public Class Pdv_Reports

    Public Async Function GenerateReportsCloud(rpt As Integer, cliente As String, suc As String, pdf As String, realtime As String, userid As String, grupo As String) As Task(Of ReportsResponse)

        Await foo()

        Dim strQuery As String = ""
        Dim QueryCliente As String = ""
        Dim dataOK As Boolean = False
        Dim ReportsResponse As New ReportsResponse

        ' The "5010" response sends the message last set by this call: this "Obteniendo Reporte"
        ' text unless the 98 path changes it. "5000" sends the config reader's message.
        Dim sDllMsg As String = "Obteniendo Reporte " & rpt
        ' The message is stored in the shared Vars.mDllMsg before the config read, so callers that
        ' inspect Vars see which report was being fetched even if a later step fails.
        Vars.mDllMsg = sDllMsg

        ' The config must load before any query, because the connection strings in Vars used below
        ' are read after this point.
        Dim StrConfigFile As Boolean = Await SubsFunc_Generic.ReadCFGJSONFile(True, "", False)

        If Not StrConfigFile Then
            sDllMsg = Vars.mDllMsg
            Vars.mDllStatus = "5000"
            SubsFunc_Generic.WriteErrorLog("5000" & " - " & sDllMsg, False, Nothing)
            ReportsResponse.status = "5000"
            ReportsResponse.msg = sDllMsg
            ReportsResponse.sucess = False
            Return ReportsResponse
        End If

        Dim dtReportsData As New DataTable()

        Try

            ' A non-empty grupo replaces the client number in the lookup, so the branch row is
            ' searched under the group number instead.
            If Not String.IsNullOrEmpty(grupo) Then
                QueryCliente = grupo
            Else
                QueryCliente = cliente
            End If

            Dim sSqlQueryMstr As String = "SELECT cliente, sucursal, descripcion, horaCreacion, ultimaActualizacion, reportesDatos, reportesDatosTemp, reportesDatos98 FROM reportsData where cliente = @cliente and sucursal = @sucursal"
            Using sqlCnn As New SqlConnection(Vars.mStrBDDatConn)
                Using sqlDAdapter = New SqlClient.SqlDataAdapter(sSqlQueryMstr, sqlCnn)
                    With sqlDAdapter.SelectCommand
                        .CommandText = sSqlQueryMstr
                        ' Both keys are cast to Integer here; a non-numeric cliente, grupo or suc
                        ' raises a cast error that lands in the 5010 handler at the end.
                        .Parameters.AddWithValue("@cliente", CType(QueryCliente, Integer))
                        .Parameters.AddWithValue("@sucursal", CType(suc, Integer))
                        Await Task.Run(Function() sqlDAdapter.Fill(dtReportsData))
                    End With
                End Using
            End Using

            Dim sDgUdtt As String
            ' With no matching branch row nothing below runs, dataOK stays False and the caller
            ' gets the 400 response.
            If dtReportsData.Rows.Count > 0 Then

                ' pdf is a String compared with a number, so VB converts it to Double first: "0",
                ' "00" and "0.0" all select the Temp column, and a non-numeric value, including an
                ' empty string, raises a cast error that ends in 5010.
                If pdf = 0 Then
                    sDgUdtt = "Temp"
                    'True = Temp, False = Alw
                Else
                    sDgUdtt = ""
                End If

                ' A DBNull horaCreacion makes CDate throw, which also ends in the 5010 response.
                Dim dtGeneratedDate = CDate(dtReportsData(0)("horaCreacion"))

                If rpt = 98 Then

                    ' The rebuild of report 98 runs only when a grupo was passed; without one the
                    ' stored, precomputed reportesDatos98 payload is returned as is.
                    If String.IsNullOrEmpty(grupo) Then

                        Dim strReport As String = dtReportsData(0)("reportesDatos98").ToString()

                        If String.IsNullOrEmpty(strReport) Then

                            dataOK = False

                        Else

                            ' Decoding runs in the reverse of how the payload is stored: AES-CBC
                            ' decrypt to base64 text, base64 to bytes, decompress to JSON, then
                            ' deserialize with the shared decimal settings.
                            Dim strDecompReport As String = SubsFunc_Generic.DecompressString(Convert.FromBase64String(Vars.AesEncryption.Decrypt_CBC(strReport)))
                            ReportsResponse = JsonConvert.DeserializeObject(Of ReportsResponse)(strDecompReport, Vars.JSONDecimalSettings)

                            Dim dsRepDat As New DataSet
                            Dim dtRepDat As New DataTable
                            Dim genFalloDate As New DateTime

                            ' horaCreacion is the fallback if the payload carries no readable
                            ' Generado value in its first table.
                            genFalloDate = dtGeneratedDate
                            Try
                                genFalloDate = CDate(ReportsResponse.data.Tables(0)(0)("Generado"))
                            Catch ex As Exception
                                SubsFunc_Generic.WriteErrorLog("4009 - Error en conversion de fecha.  - " & ex.Message, False, Nothing)
                            End Try

                            'si pdf es uno y no tiene base64, entonces genera el pdf.
                            If pdf = "1" Then
                                If String.IsNullOrEmpty(ReportsResponse.pdfFile64) Then
                                    StrPdfFileName = "Rep98.pdf"
                                    ReportsResponse.fileName = StrPdfFileName
                                    ' The PDF is rendered with the date and time taken from the
                                    ' payload, before Generado is overwritten below, so the PDF
                                    ' and the returned data may show different times.
                                    ReportsResponse.pdfFile64 = GetPdvBase64String(ReportsResponse, StrPdfFileName, "", True, dtReportsData(0)("descripcion").ToString, suc, "", "", genFalloDate.ToString("dd/MM/yyyy"), genFalloDate.ToString("HH:mm"))
                                End If
                            End If

                            Try
                                ' The returned data reports the row's last update time; if that
                                ' assignment fails, the current UTC time is used instead.
                                ReportsResponse.data.Tables(0).Rows(0)("Generado") = dtReportsData(0)("ultimaActualizacion")
                            Catch exL As Exception
                                SubsFunc_Generic.WriteErrorLog("40091 - Error en asignacion de fecha/hora UTC. - " & exL.Message, False, Nothing)
                                ReportsResponse.data.Tables(0).Rows(0)("Generado") = DateTime.UtcNow
                            End Try

                            dataOK = True

                        End If

                    Else

                        Dim dtData As New DataTable
                        Dim dtSucs As New DataTable
                        Dim dsAllData As New DataSet

                        Const StrDelim As String = ","
                        Dim NombreSucursal As String = String.Empty
                        Dim StrTitRep As String = String.Empty
                        Dim StrTotVem As Decimal
                        Dim StrTotPlus As Decimal
                        Dim SubTVenta As Decimal
                        Dim SubTPlus As Decimal

                        Dim sJetRest As String = String.Empty
                        Dim rowNum As Integer = -1
                        Dim cont_SquenceSutot As Integer
                        Dim i_contador As Integer = 0
                        Dim UsarRangoMinutos As Boolean = True
                        Dim NumeroDeReportes98 As Integer
                        Dim NumeroGrupo98 As Integer

                        Dim SoloDatosHoy As Integer
                        Dim UsarRangoMinutosRd As Integer
                        Dim RangoMinutos As Integer
                        Dim isgroup As Boolean = False

                        Dim genDate98 As New DateTime
                        Dim genDateMax98 As New DateTime
                        Dim genDateMaxHora As New DateTime
                        Dim genDateMax As New DateTime

                        Dim user_id As Integer = 0

                        Dim dsAll98 As New DataSet
                        ' The TableName "data" set here carries into dtTmp through Clone, and
                        ' dtTmp is what the final table is copied from.
                        Dim dtReps98 As New DataTable With {.TableName = "data"}

                        dtReps98.Columns.Add("id", GetType(System.Int32))
                        dtReps98.Columns.Add("Grupo", GetType(System.Int32))
                        dtReps98.Columns.Add("Sucursal", GetType(System.String))
                        dtReps98.Columns.Add("Descripcion", GetType(System.String))
                        dtReps98.Columns.Add("Plus", GetType(System.Decimal))
                        dtReps98.Columns.Add("Venta", GetType(System.Decimal))
                        dtReps98.Columns.Add("Porcentaje", GetType(System.Decimal))

                        Dim dtVars As New DataTable With {.TableName = "variables"}
                        dtVars.Columns.Add("Sucursal", GetType(System.String))
                        dtVars.Columns.Add("SucursalNombre", GetType(System.String))
                        dtVars.Columns.Add("Titulo", GetType(System.String))
                        dtVars.Columns.Add("Reporte", GetType(System.String))
                        dtVars.Columns.Add("NumeroSucursales", GetType(System.Int32))
                        dtVars.Columns.Add("VentaTotal", GetType(System.Decimal))
                        dtVars.Columns.Add("NumeroDePlus", GetType(System.Int32))
                        dtVars.Columns.Add("Generado", GetType(System.DateTime))

                        ' dtTmp gathers every group's header, branch and subtotal rows in output
                        ' order; the per-group tables built below are only staging.
                        Dim dtTmp As DataTable = dtReps98.Clone


                        ' Each row is one group the user may see; the SU and grupo columns drive
                        ' the filter built below.
                        Dim sSqlQueryUsrSucs As String = "SELECT * FROM UsuariosSucursales where usuario = @usuario ORDER BY descripcion ASC, grupo"
                        Using sqlCnn As New SqlConnection(Vars.mStrBDSvcConn)
                            Using sqlDAdapter = New SqlClient.SqlDataAdapter(sSqlQueryUsrSucs, sqlCnn)
                                With sqlDAdapter.SelectCommand
                                    .CommandText = sSqlQueryUsrSucs
                                    .Parameters.AddWithValue("@usuario", userid)
                                    Await Task.Run(Function() sqlDAdapter.Fill(dtSucs))
                                End With
                            End Using
                        End Using

                        dtSucs = SubsFunc_Generic.Trim_Datatable(dtSucs)
                        ' Entries are looked up later by the group number padded to five digits,
                        ' so group 12 is found under "00012".
                        Dim dtAlmacena_Index = SubsFunc_Generic.BuildIndex(dtSucs, 3)

                        Dim SentenciaSQL_1 As String = String.Empty
                        Dim SentenciaSQL_2 As String = String.Empty

                        Try
                            ' These three per-user settings decide how recent a branch row must be
                            ' to take part in the rebuild.
                            Dim sSqlQueryUsrSucsRanges As String = "SELECT soloDatosHoy, usarRangoMinutos, rangoMinutos FROM Usuarios where usuario = @usuario"
                            Using sqlCnn As New SqlConnection(Vars.mStrBDSvcConn)
                                Using sqlCmd As New SqlCommand(sSqlQueryUsrSucsRanges, sqlCnn)
                                    With sqlCmd
                                        .CommandType = CommandType.Text
                                        .Parameters.AddWithValue("@usuario", userid)
                                        Await sqlCnn.OpenAsync
                                        Using reader = Await sqlCmd.ExecuteReaderAsync()
                                            ' If several rows match, the last one read wins; with
                                            ' no rows all three stay zero, which turns the date
                                            ' filter off.
                                            If reader.HasRows Then
                                                While Await reader.ReadAsync()
                                                    SoloDatosHoy = Convert.ToInt32(reader.ReadDecimalOrZero(0, Decimal.Zero))
                                                    UsarRangoMinutosRd = Convert.ToInt32(reader.ReadDecimalOrZero(1, Decimal.Zero))
                                                    RangoMinutos = Convert.ToInt32(reader.ReadDecimalOrZero(2, Decimal.Zero))
                                                End While
                                            End If
                                        End Using
                                        sqlCnn.Close()
                                    End With
                                End Using
                            End Using
                        Catch exU As Exception
                            SubsFunc_Generic.WriteErrorLog("40093 - Error reading user ranges data - 1a - " & exU.Message, False, Nothing)
                            ' When the settings can't be read, the defaults restrict the rebuild
                            ' to rows updated on the current UTC date.
                            SoloDatosHoy = 1
                            UsarRangoMinutosRd = 0
                            RangoMinutos = 60
                        End Try

                        ' SentenciaSQL_1 starts with AND because it follows the group filter,
                        ' while SentenciaSQL_2 starts with WHERE for the query that has no other
                        ' filter.
                        If SoloDatosHoy = 1 Then
                            If UsarRangoMinutosRd = 0 Then
                                SentenciaSQL_1 = "AND ( CAST(ultimaActualizacion AS DATE) = CAST(GETUTCDATE() AS DATE) ) "
                                SentenciaSQL_2 = "WHERE CAST(ultimaActualizacion AS DATE) = CAST(GETUTCDATE() AS DATE) "
                            Else
                                ' With RangoMinutos = 60 a row counts if it was updated between 60
                                ' minutes before and 120 minutes after the current UTC time.
                                SentenciaSQL_1 = "AND ( ultimaActualizacion BETWEEN DATEADD(MINUTE, -" & RangoMinutos & ", GETUTCDATE()) AND DATEADD(MINUTE, 120, GETUTCDATE()) ) "
                                SentenciaSQL_2 = "WHERE ultimaActualizacion BETWEEN DATEADD(MINUTE, -" & RangoMinutos & ", GETUTCDATE()) AND DATEADD(MINUTE, 120, GETUTCDATE()) "
                            End If
                        Else
                            SentenciaSQL_1 = String.Empty
                            SentenciaSQL_2 = String.Empty
                        End If

                        Dim xCrCount As Integer

                        ' user_id keeps the SU value of the last row read, and that single value
                        ' later decides whether the all-clients query is used.
                        For Each row In dtSucs.Rows
                            Try
                                user_id = row("SU")
                                cont_SquenceSutot = row("grupo")
                                ' cont_SquenceSutot is an Integer, so its string form is never
                                ' empty and each row whose SU and grupo convert adds a clause; a
                                ' DBNull in either column throws and the row is only logged.
                                If Not String.IsNullOrEmpty(cont_SquenceSutot) Then
                                    Integer.TryParse(cont_SquenceSutot, xCrCount)
                                    sJetRest &= "cliente = '" & xCrCount & "' OR "
                                    isgroup = True
                                End If
                            Catch ex As Exception
                                SubsFunc_Generic.WriteErrorLog("40092 - Error dtSucs.Rows - " & ex.Message, False, Nothing)
                            End Try
                        Next

                        If isgroup Then
                            ' Removing the last three characters drops the trailing "OR ": groups
                            ' 12 and 15 give "cliente = '12' OR cliente = '15' ".
                            sJetRest = sJetRest.Remove(sJetRest.Length - 3)
                        Else
                            ' With no usable group rows, the filter falls back to the single
                            ' client passed in; a non-numeric cliente throws and ends in 5010.
                            sJetRest &= "cliente = '" & CInt(cliente) & "'"
                        End If

                        dtData = New DataTable

                        strQuery = "SELECT cliente AS grupo, sucursal, descripcion, reportesDatos, ultimaActualizacion, horaCreacion FROM reportsData WHERE (" & sJetRest & ") " & SentenciaSQL_1 & "ORDER BY cliente ASC, sucursal ASC"
                        ' For user 1 the group filter is dropped and every reportsData row passing
                        ' the date filter is read.
                        If user_id = 1 Then
                            strQuery = "SELECT cliente AS grupo, sucursal, descripcion, reportesDatos, ultimaActualizacion, horaCreacion FROM reportsData " & SentenciaSQL_2 & "ORDER BY cliente ASC, sucursal ASC"
                        End If

                        Using sqlCnn As New SqlConnection(Vars.mStrBDDatConn)
                            Using sqlDAdapter = New SqlClient.SqlDataAdapter(strQuery, sqlCnn)
                                With sqlDAdapter.SelectCommand
                                    .CommandText = strQuery
                                    Await Task.Run(Function() sqlDAdapter.Fill(dtData))
                                End With
                            End Using
                        End Using

                        ' User 1's group list is rebuilt from every client in reportsData, so the
                        ' per-group loop below covers all clients rather than the user's
                        ' assignments.
                        If user_id = 1 Then

                            dtSucs = New DataTable
                            ' In this list grupo sits at position 3 and vectorSucursales at
                            ' position 7 and is empty, so for user 1 every branch of every client
                            ' passes the branch filter.
                            strQuery = "SELECT 0 AS id, 0 AS usuarioid, '' AS usuario, cliente AS grupo, nombreComercial AS descripcion, '' AS cliente, COUNT(sucursal) AS sucursales, '' AS vectorSucursales, 0 AS tipoSeleccion, NULL AS grupo2, 1 AS su FROM reportsData GROUP BY cliente, nombreComercial ORDER BY nombreComercial ASC, cliente ASC"
                            Using sqlCnn As New SqlConnection(Vars.mStrBDDatConn)
                                Using sqlDAdapter = New SqlClient.SqlDataAdapter(strQuery, sqlCnn)
                                    With sqlDAdapter.SelectCommand
                                        .CommandText = strQuery
                                        .Parameters.AddWithValue("@usuario", userid)
                                        Await Task.Run(Function() sqlDAdapter.Fill(dtSucs))
                                    End With
                                End Using
                            End Using

                            dtSucs = SubsFunc_Generic.Trim_Datatable(dtSucs)
                            dtAlmacena_Index = SubsFunc_Generic.BuildIndex(dtSucs, 3)

                        End If

                        ' With no group rows the code falls back to the stored reportesDatos98
                        ' payload, as the path without a grupo does.
                        If dtSucs.Rows.Count > 0 Then

                            For Each sdat In dtSucs.Rows

                                ' Groups without a number are skipped, since the filter and the
                                ' header row both need it.
                                If IsDBNull(sdat("grupo")) Then Continue For

                                Dim strGroup As String = CStr(sdat("grupo"))
                                Dim dtyDt As New DataTable

                                ' The group number goes into the DataTable filter as a quoted
                                ' string, e.g. grupo = '12'.
                                Dim dtFilter = dtData.Select("grupo = '" & CInt(sdat("grupo")) & "'", Nothing)

                                If dtFilter.Count > 0 Then

                                    ' When nothing matches, dtyDt stays an empty table with no
                                    ' columns, its clone dtTotals stays empty too, and the group
                                    ' is skipped with no header or subtotal.
                                    dtyDt = dtFilter.CopyToDataTable

                                End If

                                ' A fresh staging table per group keeps one group's branch rows
                                ' and totals from mixing with the next.
                                dtReps98 = New DataTable

                                dtReps98.Columns.Add("id", GetType(System.Int32))
                                dtReps98.Columns.Add("Grupo", GetType(System.Int32))
                                dtReps98.Columns.Add("Sucursal", GetType(System.String))
                                dtReps98.Columns.Add("Descripcion", GetType(System.String))
                                dtReps98.Columns.Add("Plus", GetType(System.Decimal))
                                dtReps98.Columns.Add("Venta", GetType(System.Decimal))
                                dtReps98.Columns.Add("Porcentaje", GetType(System.Decimal))

                                SubTVenta = 0
                                SubTPlus = 0

                                Dim sTot As Decimal = 0
                                Dim PorenTotTot As Decimal = 0

                                Dim dtTotals = dtyDt.Clone

                                Dim descripcionGrupo As String = sdat("Descripcion").ToString.Trim

                                ' This flag makes the header row get added only once, and only
                                ' when at least one branch of the group is included.
                                Dim cntCanSuc As Boolean = True

                                'recorremos las sucursales
                                For Each dRw In dtyDt.Rows
                                    Try
                                        xCrCount = dRw("grupo")
                                        Dim xSucursal As Integer = dRw("sucursal")

                                        Dim i98rows As Integer() = {}
                                        Dim Values_As_String As String = String.Empty
                                        ' Position 7 of the indexed row lists the branches allowed
                                        ' for this group: "3,7,9" gives {3, 7, 9}, so branch 7 is
                                        ' kept and branch 5 dropped; a non-numeric entry makes
                                        ' Integer.Parse throw and the row is only logged.
                                        If dtAlmacena_Index.TryGetValue(xCrCount.ToString.PadLeft(5, CType("0", Char)), rwPlu) Then
                                            Values_As_String = rwPlu(7).ToString.Trim
                                            If (Values_As_String.Contains(StrDelim)) Then
                                                Dim Values_As_Array As String() = Values_As_String.Split(CType(StrDelim, Char))
                                                i98rows = CType(Values_As_Array.Select(Function(n) Integer.Parse(n)).ToArray(), Integer())
                                            ElseIf Values_As_String <> String.Empty Then
                                                i98rows = {CInt(Values_As_String)}
                                            End If
                                        End If

                                        ' An empty list means no restriction, so every branch of
                                        ' the group is kept.
                                        If i98rows.Contains(xSucursal) Or i98rows.Count = 0 Then
                                            If cntCanSuc Then
                                                ' Sucursal 999998 marks the group header row, and
                                                ' the totals computed later leave it out.
                                                dtTmp.Rows.Add(0, CInt(sdat("grupo")), 999998, descripcionGrupo, 0, 0, 0)
                                                cntCanSuc = False
                                            End If
                                            dtTotals.ImportRow(dRw)
                                        End If

                                    Catch ex4 As Exception
                                        SubsFunc_Generic.WriteErrorLog("40093 - Error en dtTotals loop.  - " & ex4.Message, False, Nothing)
                                    End Try
                                Next

                                If dtTotals.Rows.Count = 0 Then
                                Else

                                    Dim GenDateMaxYMinim As Object

                                    ' DataTable.Compute returns DBNull when the column holds no
                                    ' values, which falls back to the local current time.
                                    GenDateMaxYMinim = dtTotals.Compute("MAX(horaCreacion)", Nothing)
                                    If IsDBNull(GenDateMaxYMinim) Then
                                        genDate98 = DateTime.Now
                                    Else
                                        genDate98 = CType(GenDateMaxYMinim, DateTime)
                                    End If
                                    GenDateMaxYMinim = dtTotals.Compute("MAX(ultimaActualizacion)", Nothing)
                                    If IsDBNull(GenDateMaxYMinim) Then
                                        genDateMax98 = DateTime.Now
                                    Else
                                        genDateMax98 = CType(GenDateMaxYMinim, DateTime)
                                    End If

                                    ' genDateMaxHora and genDateMax start at DateTime.MinValue and
                                    ' keep the latest creation and update times seen across all
                                    ' groups.
                                    If genDate98 > genDateMaxHora Then
                                        genDateMaxHora = genDate98
                                    End If

                                    If genDateMax98 > genDateMax Then
                                        genDateMax = genDateMax98
                                    End If

                                    If dtTotals.Rows.Count > 0 Then
                                        cont_SquenceSutot = CInt(dtTotals.Rows(0)("grupo"))
                                    End If

                                    '*************************************************************************
                                    For Each row In dtTotals.Rows

                                        xCrCount = row("grupo")

                                        ' Within one group every row has the same grupo, so in
                                        ' practice the reset fires only on the first row of the
                                        ' whole call, when the flag is still True.
                                        If cont_SquenceSutot <> xCrCount Or UsarRangoMinutos Then
                                            UsarRangoMinutos = False
                                            SubTVenta = 0
                                            SubTPlus = 0
                                        End If

                                        Dim strCats As String = row("reportesDatos").ToString

                                        Dim strDecompCats As String
                                        Dim AllReportsResponse = New AllReportsResponse()

                                        Dim resultsReportsData = New List(Of AllReportsData)

                                        ' Each branch row holds all of its reports in one payload,
                                        ' decoded the same way as above; only the entry with
                                        ' reportid 98 is used.
                                        strDecompCats = SubsFunc_Generic.DecompressString(Convert.FromBase64String(Vars.AesEncryption.Decrypt_CBC(strCats)))
                                        AllReportsResponse = JsonConvert.DeserializeObject(Of AllReportsResponse)(strDecompCats, Vars.JSONDecimalSettings)

                                        ' TryParse leaves NumeroGrupo98 at 0 when the payload's
                                        ' cliente is not a number.
                                        Integer.TryParse(AllReportsResponse.cliente, NumeroGrupo98)

                                        resultsReportsData = AllReportsResponse.allReportsData

                                        For Each rptdatos As AllReportsData In resultsReportsData

                                            If rptdatos.reportid = 98 Then

                                                ' ReportsResponse is overwritten with each embedded
                                                ' report 98, so after the loop it holds the last one
                                                ' read, and its status fields are reset further
                                                ' down.
                                                ReportsResponse = rptdatos.reportdata

                                                Dim ds98datos As New DataSet
                                                Dim dtdatos As New DataTable

                                                dtdatos = ReportsResponse.data.Tables("data")

                                                For Each srow As DataRow In dtdatos.Rows

                                                    NombreSucursal = srow("Sucursal")
                                                    StrTitRep = srow("Descripcion")

                                                    ' Lowering first makes ToTitleCase act on all-caps
                                                    ' text: "TIENDA CENTRO" becomes "Tienda Centro".
                                                    StrTitRep = CultureInfo.CurrentCulture.TextInfo.ToTitleCase(StrTitRep.ToLower)

                                                    StrTotPlus = srow("Plus")
                                                    StrTotVem = srow("Venta")
                                                    SubTPlus += StrTotPlus
                                                    SubTVenta += StrTotVem

                                                    dtReps98.Rows.Add(0, NumeroGrupo98, NombreSucursal, StrTitRep, StrTotPlus, StrTotVem, 0)

                                                    NumeroDeReportes98 += 1

                                                Next

                                                ' Only the first report 98 in each payload is used.
                                                Exit For

                                            End If

                                        Next

                                    Next

                                    'ordenamos la tabla
                                    dtReps98.DefaultView.Sort = "Grupo ASC, Sucursal ASC, Descripcion ASC"
                                    ' Sucursal is a string column, so branches sort as text: "10"
                                    ' comes before "9".
                                    dtReps98 = dtReps98.DefaultView.ToTable

                                    Dim kk As Integer = 0

                                    For Each row In dtReps98.Rows
                                        Dim TmpPor As Decimal = 0
                                        Try
                                            ' Each branch's share of the group's sales: Venta 250
                                            ' with SubTVenta 1000 gives Porcentaje 25; a zero
                                            ' total gives 0 for every row.
                                            If SubTVenta <> 0 Then
                                                TmpPor = row("Venta") / SubTVenta * 100
                                            Else
                                                TmpPor = 0
                                            End If
                                        Catch exSubt As Exception
                                            TmpPor = 0
                                        End Try
                                        row("Porcentaje") = TmpPor
                                        ' id numbers rows within the group here, and the whole
                                        ' output is renumbered after all groups are done.
                                        row("id") = kk
                                        kk += 1

                                        sTot += TmpPor
                                        dtTmp.ImportRow(row)
                                    Next

                                    ' Sucursal 999999 marks the subtotal row; its Porcentaje is
                                    ' the sum of the branch shares, about 100 when sales are
                                    ' positive.
                                    dtTmp.Rows.Add(0, NumeroGrupo98, 999999, "SubTotal      ", SubTPlus, SubTVenta, sTot)
                                    i_contador += 1

                                End If

                            Next

                            ' Se obtiene el número de secuencia u orden.
                            Dim i_seq As Integer = 0

                            ' Renumbering runs across all groups so ids are unique and follow
                            ' output order from 0.
                            For Each drV98 In dtTmp.Rows
                                drV98("id") = i_seq
                                i_seq += 1
                            Next

                            dtReps98 = New DataTable()
                            dtReps98 = dtTmp.Copy()

                            ' The marker rows are left out so the counts and sums cover real
                            ' branches only; when Compute yields DBNull the running values from
                            ' the loop are kept.
                            Dim nTmp98 As Object = dtReps98.Compute("COUNT(id)", "Sucursal not like '999998' AND Sucursal NOT LIKE '999999'")
                            If IsDBNull(nTmp98) Then
                                NumeroDeReportes98 = NumeroDeReportes98
                            Else
                                NumeroDeReportes98 = CInt(nTmp98)
                            End If
                            nTmp98 = dtReps98.Compute("SUM(Venta)", "Sucursal not like '999998' AND Sucursal NOT LIKE '999999'")
                            If IsDBNull(nTmp98) Then
                                SubTVenta = SubTVenta
                            Else
                                SubTVenta = CDec(nTmp98)
                            End If
                            nTmp98 = dtReps98.Compute("SUM(Plus)", "Sucursal not like '999998' AND Sucursal NOT LIKE '999999'")
                            If IsDBNull(nTmp98) Then
                                SubTPlus = SubTPlus
                            Else
                                SubTPlus = CDec(nTmp98)
                            End If

                            ' When a column by this name is found it is removed, so the returned
                            ' rows carry no group number.
                            If dtReps98.Columns.Contains("grupo") Then
                                dtReps98.Columns.Remove("grupo")
                            End If

                            ' Sucursal is padded to three digits, so "7" becomes "007". NumeroDePlus
                            ' is an Int32 column, so the decimal plus total is rounded when stored:
                            ' 1234.56 becomes 1235.
                            dtVars.Rows.Add(suc.ToString.PadLeft(3, CType("0", Char)), StrTitRep, "VENTAS POR SUCURSAL", "98", NumeroDeReportes98, SubTVenta, SubTPlus, genDateMaxHora)

                            Dim ds As New DataSet()

                            ds.Tables.Add(dtVars)
                            ds.Tables.Add(dtReps98)

                            Vars.mDllStatus = "200"
                            sDllMsg = "Reporte 98 Generado."
                            Vars.mDllMsg = sDllMsg
                            ReportsResponse.status = "200"
                            ReportsResponse.msg = sDllMsg
                            ReportsResponse.sucess = True
                            ReportsResponse.data = ds
                            ' The file name and PDF are cleared because ReportsResponse still
                            ' holds the last embedded report 98, whose PDF would not match the
                            ' rebuilt data.
                            ReportsResponse.fileName = Nothing
                            ReportsResponse.pdfFile64 = Nothing

                            Dim genFalloDate As New DateTime

                            Try
                                ' Tables(0) is the variables table, so the date comes from its
                                ' Generado value; for user 1 the PDF shows the local current time.
                                genFalloDate = CDate(ReportsResponse.data.Tables(0)(0)("Generado"))
                                If user_id = 1 Then
                                    genFalloDate = DateTime.Now
                                End If
                            Catch ex As Exception
                                SubsFunc_Generic.WriteErrorLog("40094 - Error en conversion de fecha.  - " & ex.Message, False, Nothing)
                            End Try

                            'si pdf es uno y no tiene base64, entonces genera el pdf.
                            If pdf = "1" Then
                                If String.IsNullOrEmpty(ReportsResponse.pdfFile64) Then
                                    StrPdfFileName = "Rep98.pdf"
                                    ReportsResponse.fileName = StrPdfFileName
                                    ReportsResponse.pdfFile64 = GetPdvBase64String(ReportsResponse, StrPdfFileName, "", True, dtReportsData(0)("descripcion").ToString, suc, "", "", genFalloDate.ToString("dd/MM/yyyy"), genFalloDate.ToString("HH:mm"))
                                End If
                            End If

                            Try
                                ReportsResponse.data.Tables(0).Rows(0)("Generado") = dtReportsData(0)("ultimaActualizacion")
                                ' The returned Generado ends up as the latest update time across
                                ' all groups, or UTC now for user 1.
                                ReportsResponse.data.Tables(0).Rows(0)("Generado") = genDateMax
                                If user_id = 1 Then
                                    ReportsResponse.data.Tables(0).Rows(0)("Generado") = DateTime.UtcNow
                                End If
                            Catch exL As Exception
                                SubsFunc_Generic.WriteErrorLog("40091 - Error en asignacion de fecha/hora UTC. - " & exL.Message, False, Nothing)
                                ReportsResponse.data.Tables(0).Rows(0)("Generado") = DateTime.UtcNow
                            End Try

                            dataOK = True

                        Else

                            ' This fallback repeats the stored-payload path used when no grupo is
                            ' given.
                            Dim dtGenerated98 = CDate(dtReportsData(0)("horaCreacion"))

                            Dim strReport As String = dtReportsData(0)("reportesDatos98").ToString()

                            If String.IsNullOrEmpty(strReport) Then

                                dataOK = False

                            Else

                                Dim strDecompReport As String = SubsFunc_Generic.DecompressString(Convert.FromBase64String(Vars.AesEncryption.Decrypt_CBC(strReport)))
                                ReportsResponse = JsonConvert.DeserializeObject(Of ReportsResponse)(strDecompReport, Vars.JSONDecimalSettings)

                                Dim dsRepDat As New DataSet
                                Dim dtRepDat As New DataTable
                                Dim genFalloDate As New DateTime

                                genFalloDate = dtGenerated98
                                Try
                                    genFalloDate = CDate(ReportsResponse.data.Tables(0)(0)("Generado"))
                                Catch ex As Exception
                                    SubsFunc_Generic.WriteErrorLog("4009 - Error en conversion de fecha.  - " & ex.Message, False, Nothing)
                                End Try

                                'si pdf es uno y no tiene base64, entonces genera el pdf.
                                If pdf = "1" Then
                                    If String.IsNullOrEmpty(ReportsResponse.pdfFile64) Then
                                        StrPdfFileName = "Rep98.pdf"
                                        ReportsResponse.fileName = StrPdfFileName
                                        ReportsResponse.pdfFile64 = GetPdvBase64String(ReportsResponse, StrPdfFileName, "", True, dtReportsData(0)("descripcion").ToString, suc, "", "", genFalloDate.ToString("dd/MM/yyyy"), genFalloDate.ToString("HH:mm"))
                                    End If
                                End If

                                Try
                                    ReportsResponse.data.Tables(0).Rows(0)("Generado") = dtReportsData(0)("ultimaActualizacion")
                                Catch exL As Exception
                                    SubsFunc_Generic.WriteErrorLog("40091 - Error en asignacion de fecha/hora UTC. - " & exL.Message, False, Nothing)
                                    ReportsResponse.data.Tables(0).Rows(0)("Generado") = DateTime.UtcNow
                                End Try

                                dataOK = True

                            End If

                        End If

                    End If

                Else

                    ' The column name is built from the flag set above: "reportesDatos" or
                    ' "reportesDatosTemp".
                    Dim strReport As String = dtReportsData(0)("reportesDatos" & sDgUdtt).ToString()

                    If String.IsNullOrEmpty(strReport) Then

                        dataOK = False

                    Else

                        Dim strDecompReport As String = SubsFunc_Generic.DecompressString(Convert.FromBase64String(Vars.AesEncryption.Decrypt_CBC(strReport)))
                        Dim AllReportsResponse = New AllReportsResponse()

                        Dim resultsReportsData = New List(Of AllReportsData)

                        AllReportsResponse = JsonConvert.DeserializeObject(Of AllReportsResponse)(strDecompReport, Vars.JSONDecimalSettings)
                        resultsReportsData = AllReportsResponse.allReportsData

                        For Each rptdatos As AllReportsData In resultsReportsData

                            ' Only the first entry whose reportid equals rpt is used; if none
                            ' matches, dataOK stays False and the 400 response follows.
                            If rptdatos.reportid = rpt Then

                                ReportsResponse = rptdatos.reportdata

                                ' Report 99 is returned as stored and never gets a PDF generated.
                                If rpt = 99 Then
                                    dataOK = True
                                    Exit For
                                End If

                                'si pdf es uno y no tiene base64, entonces genera el pdf.
                                If pdf = "1" Then
                                    If String.IsNullOrEmpty(ReportsResponse.pdfFile64) Then
                                        ' The number is padded to two digits, so report 5 gives
                                        ' "Rep05.pdf".
                                        StrPdfFileName = "Rep" & rpt.ToString("00") & ".pdf"
                                        ReportsResponse.fileName = StrPdfFileName
                                        ReportsResponse.pdfFile64 = GetPdvBase64String(ReportsResponse, StrPdfFileName, "", True, dtReportsData(0)("descripcion").ToString, suc, "", "", dtGeneratedDate.ToString("dd/MM/yyyy"), dtGeneratedDate.ToString("HH:mm"))
                                    End If
                                End If

                                dataOK = True
                                Exit For

                            End If

                        Next

                    End If

                End If

            End If

            ' On success outside the rebuild path, status, msg and sucess are whatever the stored
            ' report carried; only failure overwrites them here.
            If dataOK = False Then
                Vars.mDllStatus = "400"
                sDllMsg = "Reporte no disponible."
                Vars.mDllMsg = sDllMsg
                ReportsResponse.status = "400"
                ReportsResponse.msg = sDllMsg
                ReportsResponse.sucess = False
                ' An empty DataSet replaces any data a partial match may have left, so a failed
                ' response never carries stale tables.
                ReportsResponse.data = New DataSet
            End If

        Catch exSel As Exception
            ' Any exception inside the main block, including cast, decryption and deserialization
            ' failures, returns here at once with the 5010 status.
            Vars.mDllStatus = "5010"
            SubsFunc_Generic.WriteErrorLog("5010" & " - " & sDllMsg & " - " & exSel.Message, False, Nothing)
            ReportsResponse.status = "5010"
            ReportsResponse.msg = sDllMsg
            ReportsResponse.sucess = False
            Return ReportsResponse
        End Try

        Return ReportsResponse

    End Function

End Class
