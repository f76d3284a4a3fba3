' Builds the branch ("sucursal") list report as a two-table DataSet: a "variables" table with one
' summary row and a "data" table of branch rows, returned inside a ListsResponse. With no userid
' it lists one client's branches from reportsData. With a userid it reads the user's group
' assignments from the service database, filters reportsData by those groups and by the user's
' date settings, adds a header row before each group, and keeps only allowed branches. Results are
' typed, sorted and copied into the output table. Status and message are written to
' Vars.mDllStatus and Vars.mDllMsg as well as to the response.
Option Compare Text

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Newtonsoft
Imports System.Data.SqlClient
Partial Public Class Pdv_Reports

    ''' <summary>
    ''' Returns status "5000" if the configuration cannot be read, "200" on success, and "400" with
    ''' the exception text for any failure the inner handlers do not catch, including a non-numeric
    ''' cliente in CInt.
    ''' </summary>
    Async Function GenerateSucListCloud(cliente As String, userid As String) As Task(Of ListsResponse)

        Dim resp As ListsResponse = New ListsResponse
        Dim sW As Stopwatch = New Stopwatch

        Dim sucCount As Integer = 0

        Try

            ' Every path needs the configuration loaded before the connection strings in Vars are
            ' used. On failure the response carries whatever message Vars.mDllMsg holds at that
            ' point.
            Dim cfgDat = Await SubsFunc_Generic.ReadCFGJSONFile(True, "", False)
            If cfgDat = False Then
                Vars.mDllStatus = "5000"
                SubsFunc_Generic.WriteErrorLog(Vars.mDllStatus + " - " + Vars.mDllMsg, False, Nothing)
                resp.status = Vars.mDllStatus
                resp.msg = Vars.mDllMsg
                resp.sucess = False
                Return resp
            End If

            Dim dtResp As DataTable = New DataTable
            Dim dtSucs As DataTable = New DataTable

            ' A non-empty userid switches the whole method into group mode. That changes the
            ' queries, adds a "grupo" column to the output, and changes the sort order.
            Dim groupsOn As Boolean = False
            If String.IsNullOrEmpty(userid) = False Then
                groupsOn = True
            Else
                groupsOn = False
            End If

            ' Column positions matter later, because rows are filled by index. In group mode
            ' "grupo" sits at 1, "sucursal" at 2 and "descripcion" at 3. Without groups each of
            ' those shifts down by one. The id column counts up from 0 on its own.
            Dim dtData As DataTable = New DataTable : dtData.TableName = "data"
            Dim cData As DataColumn = New DataColumn() : cData.DataType = System.Type.GetType("System.Int32") : cData.ColumnName = "id" : cData.AutoIncrement = True : cData.AutoIncrementSeed = 0 : cData.AutoIncrementStep = 1
            dtData.Columns.Add(cData)
            If groupsOn = True Then dtData.Columns.Add("grupo", GetType(String))
            dtData.Columns.Add("sucursal", GetType(String))
            dtData.Columns.Add("descripcion", GetType(String))
            dtData.Columns.Add("sistema", GetType(String))
            dtData.Columns("sistema").DefaultValue = "1"

            Dim strSQL As String

            If groupsOn = False Then

                ' No groups, return sucursal data only

                strSQL = "SELECT cliente as grupo, sucursal, descripcion FROM reportsData where cliente = @cliente ORDER BY sucursal ASC"

                Using SQLConn As New SqlConnection(Vars.mStrBDDatConn)
                    Using SQLDa As New SqlClient.SqlDataAdapter(strSQL, SQLConn)
                        Dim scmData = SQLDa.SelectCommand
                        scmData.CommandText = strSQL
                        ' CInt throws on a non-numeric cliente, which ends in the outer handler
                        ' with status "400".
                        scmData.Parameters.AddWithValue("@cliente", CInt(cliente))
                        Dim rowsAffected = Await Task.Run(Function()
                                                              Return SQLDa.Fill(dtResp)
                                                          End Function)
                    End Using
                End Using

            Else

                ' Groups

                sW.Start()

                ' Stays 0 unless the last assignment row read below has SU = 1, which switches to
                ' loading every client from reportsData.
                Dim InitLoadSucs As Integer = 0  ' SQL 1 | SVC JSON 0

                ' This is a supervisor or regular user.
                ' Get groups and sucursales for an specific user.
                '
                Dim dtSucGroups As DataTable = New DataTable

                ' Sorting by grupo, will improve search later on next loop

                strSQL = "SELECT * FROM UsuariosSucursales where usuario = @usuario ORDER BY grupo"

                Using SQLConn As New SqlConnection(Vars.mStrBDSvcConn)
                    Using SQLDa As New SqlClient.SqlDataAdapter(strSQL, SQLConn)
                        Dim scmData = SQLDa.SelectCommand
                        scmData.CommandText = strSQL
                        scmData.Parameters.AddWithValue("@usuario", userid)
                        Dim rowsAffected = Await Task.Run(Function()
                                                              Return SQLDa.Fill(dtSucGroups)
                                                          End Function)
                    End Using
                End Using

                dtSucGroups = SubsFunc_Generic.Trim_Datatable(dtSucGroups)
                ' The index is built over column 3 of the assignment rows. Later lookups use the
                ' group id padded to five characters, so group 12 is found under "00012".
                Dim DicSucGroups As Dictionary(Of String, DataRow) = SubsFunc_Generic.BuildIndex(dtSucGroups, 3)

                ' Build a sucursal list and fetch suc data

                Dim strSucList As String = String.Empty
                Dim hasRows As Boolean = False
                For Each row In dtSucGroups.Rows
                    ' Assigned on every iteration, so only the SU value of the last row (highest
                    ' grupo after the ORDER BY) decides the load mode.
                    InitLoadSucs = CInt(row("SU"))
                    ' validate grupo not null, has sucursales
                    Try
                        Dim tempg As String = row("grupo")

                        If String.IsNullOrEmpty(tempg) = False Then Else Continue For

                        Dim tempgInt As Integer
                        Integer.TryParse(tempg, tempgInt)
                        ' TryParse leaves 0 for a non-numeric grupo, so that row adds "cliente =
                        ' '0'". Groups 5 and 12 give "cliente = '5' OR cliente = '12' OR ".
                        strSucList = strSucList & "cliente = '" & tempgInt & "' OR "
                        hasRows = True
                    Catch ex As Exception
                        WriteErrorLog("Error dtSucs.Rows - " & ex.Message, False, Nothing)
                    End Try
                Next

                If hasRows = True Then
                    ' Drops the trailing "OR " so the list can be wrapped in parentheses in the
                    ' WHERE clause.
                    strSucList = strSucList.Remove(strSucList.Length - 3)
                Else
                    ' A user with no usable group rows falls back to the cliente passed in.
                    strSucList = strSucList & "cliente = '" & CInt(cliente) & "'"
                End If

                ' Build the sql query for a super user
                ' Build the sql query for a regular user

                '
                ' ************************************************************************************************************************************************

                If InitLoadSucs = 1 Then ' SQL

                    ' Replaces the user's assignments with one synthetic row per client. The
                    ' columns are shaped like UsuariosSucursales, so index 3 holds the client id,
                    ' index 4 the trade name, and index 7 an empty branch list that lets every
                    ' branch through below.
                    Dim swGroup As Stopwatch = New Stopwatch
                    swGroup.Start()
                    dtSucGroups = New DataTable
                    strSQL = "SELECT 0 AS id, 0 AS usuarioid, '' AS usuario, cliente AS grupo, nombreComercial AS descripcion, '' AS cliente, COUNT(sucursal) AS sucursales, '' AS vectorSucursales, 0 AS tipoSeleccion, NULL AS grupo2, 1 AS su FROM reportsData GROUP BY cliente, nombreComercial ORDER BY CAST(cliente AS INT) ASC"
                    Using SQLConn As New SqlConnection(Vars.mStrBDDatConn)
                        Using SQLDa As New SqlClient.SqlDataAdapter(strSQL, SQLConn)
                            Dim scmData = SQLDa.SelectCommand
                            scmData.CommandText = strSQL
                            scmData.Parameters.AddWithValue("@usuario", userid)
                            Dim rowsAffected = Await Task.Run(Function()
                                                                  Return SQLDa.Fill(dtSucGroups)
                                                              End Function)
                        End Using
                    End Using
                    dtSucGroups = SubsFunc_Generic.Trim_Datatable(dtSucGroups)
                    ' The index is rebuilt so lookups in the row loop resolve against the
                    ' synthetic rows, not the user's own assignments.
                    DicSucGroups = SubsFunc_Generic.BuildIndex(dtSucGroups, 3)
                    swGroup.Stop()
                    WriteDebugLog("IP ADDR: " & Vars.mIp & " -- SU User: " & userid & " , Sucs Count: " & dtSucGroups.Rows.Count & " SU Suc time: " & swGroup.ElapsedMilliseconds.ToString.PadLeft(10, "0") & " ms")
                End If

                ' ************************************************************************************************************************************************
                '
                Dim strDateFilter As String = New String("")
                Dim strDateFilter2 As String = New String("")

                ' Stay 0 when the user row is missing, which means no date filter is applied.
                Dim UsersDateTimeRange As Integer
                Dim onlyToday As Integer
                Dim minutesRange As Integer

                ' The loop condition is always false, so the body runs exactly once.
                Do

                    ' Aquis should come the filters from users

                    Try
                        strSQL = "SELECT soloDatosHoy, usarRangoMinutos, rangoMinutos FROM Usuarios where usuario = @usuario"
                        Using SQLConn As New SqlConnection(Vars.mStrBDSvcConn)
                            Using cmd As New SqlClient.SqlCommand(strSQL, SQLConn)
                                cmd.CommandType = CommandType.Text
                                cmd.Parameters.AddWithValue("@usuario", userid)
                                Await SQLConn.OpenAsync
                                Dim SQLReader = Await cmd.ExecuteReaderAsync
                                Using SQLReader
                                    If SQLReader.HasRows Then
                                        While Await SQLReader.ReadAsync()
                                            ' Column 0 enables date filtering at all. Column 1
                                            ' chooses between "same UTC day" (0) and a minute
                                            ' window (non-zero). Column 2 gives the window size.
                                            ' If several rows match, the last one read wins.
                                            UsersDateTimeRange = Convert.ToInt32(ReadDecimalOrZero(SQLReader, 0, Decimal.Zero))
                                            onlyToday = Convert.ToInt32(ReadDecimalOrZero(SQLReader, 1, Decimal.Zero))
                                            minutesRange = Convert.ToInt32(ReadDecimalOrZero(SQLReader, 2, Decimal.Zero))
                                        End While
                                    End If
                                End Using
                                SQLConn.Close()
                            End Using
                        End Using
                    Catch ex As Exception
                        WriteErrorLog("Error reading user ranges data - 1a - " & ex.Message, False, Nothing)
                        ' If reading the settings fails, the user gets a same-UTC-day filter
                        ' instead of unfiltered data.
                        UsersDateTimeRange = 1               ' default value is one
                        onlyToday = 0
                        minutesRange = 60
                    End Try

                    ' Two forms of each filter are kept. The "AND" form is appended after the
                    ' client list; the "WHERE" form is used when every client is loaded.
                    If UsersDateTimeRange = 1 Then
                        If onlyToday = 0 Then
                            strDateFilter = "AND ( CAST(ultimaActualizacion AS DATE) = CAST(GETUTCDATE() AS DATE) ) "
                            strDateFilter2 = "WHERE CAST(ultimaActualizacion AS DATE) = CAST(GETUTCDATE() AS DATE) "
                        Else
                            ' With minutesRange = 60, rows updated from 60 minutes before now up
                            ' to 120 minutes after now (UTC) are kept.
                            strDateFilter = "AND ( ultimaActualizacion BETWEEN DATEADD(MINUTE, -" & minutesRange & ", GETUTCDATE()) AND DATEADD(MINUTE, 120, GETUTCDATE()) ) "
                            strDateFilter2 = "WHERE ultimaActualizacion BETWEEN DATEADD(MINUTE, -" & minutesRange & ", GETUTCDATE()) AND DATEADD(MINUTE, 120, GETUTCDATE()) "
                        End If
                    Else          ' No date filter
                        strDateFilter = String.Empty
                        strDateFilter2 = String.Empty
                    End If

                    ' The CASTs make client and branch sort numerically, so client 9 comes before
                    ' client 10.
                    strSQL = "SELECT cliente AS grupo, sucursal, descripcion, nombreComercial FROM reportsData WHERE (" & strSucList & ") " & strDateFilter & "ORDER BY CAST(cliente as INT) ASC, CAST(sucursal as INT) ASC"

                    ' In the all-clients mode the client list is ignored and only the date filter
                    ' restricts rows.
                    If InitLoadSucs = 1 Then strSQL = "SELECT cliente AS grupo, sucursal, descripcion, nombreComercial FROM reportsData " & strDateFilter2 & "ORDER BY CAST(cliente as INT) ASC, CAST(sucursal as INT) ASC"

                    Using SQLConn As New SqlConnection(Vars.mStrBDDatConn)
                        Using SQLDa As New SqlClient.SqlDataAdapter(strSQL, SQLConn)
                            SQLDa.SelectCommand.CommandText = strSQL
                            Dim rowsAffected = Await Task.Run(Function()
                                                                  Return SQLDa.Fill(dtResp)
                                                              End Function)
                        End Using
                    End Using

                    ' ****************************************************************************************

                    dtSucs = dtResp.Clone

                    ' Starts as True so the first row always gets a group header, even when its
                    ' group equals the seed value.
                    Dim sucFound As Boolean = True
                    Dim oldGrupoId As Integer = 0
                    ' Seeds the previous group with the first row's group so the change test below
                    ' only fires on later changes.
                    If dtResp.Rows.Count > 0 Then oldGrupoId = CInt((dtResp.Rows(0).Item("grupo")))

                    sucCount = 0
                    For Each rw In dtResp.Rows

                        ' Any conversion or parse failure inside this Try drops the row and
                        ' logs it.
                        Try
                            Dim rowGrupoId As Integer = CInt(rw("grupo"))
                            Dim rowSucursalId = CInt(rw("sucursal"))

                            Dim SVSucs As Integer() = {}

                            ' Process superuser inyect rows 
                            '
                            ' Insert grupo/client data in from group dtsucs, as these ids are not selectgroups, only select sucursals. 

                            If dtSucGroups.Rows.Count > 0 Then
                                ' A header is added whenever the group changes from the previous
                                ' row. In the user's mode this happens only if the assignment
                                ' table has rows.
                                If rowGrupoId <> oldGrupoId Or sucFound = True Then
                                    sucFound = False
                                    Dim grupoName As String = String.Empty
                                    ' The header name comes from column 4 of the matching
                                    ' assignment row when one exists, otherwise from the row's own
                                    ' nombreComercial.
                                    If DicSucGroups.TryGetValue(rowGrupoId.ToString.PadLeft(5, "0"), rwPlu) = True Then
                                        grupoName = rwPlu(4).ToString.Trim
                                    Else
                                        grupoName = rw("nombreComercial")
                                    End If
                                    Dim DR As DataRow = dtSucs.NewRow
                                    DR(0) = rowGrupoId
                                    ' -11 in the branch column marks the row as a group header.
                                    ' Once sorted by number, it comes ahead of every real branch
                                    ' in its group.
                                    DR(1) = -11
                                    DR(2) = grupoName
                                    DR(3) = rw("nombreComercial")
                                    dtSucs.Rows.Add(DR)
                                End If
                            End If

                            ' Column 7 holds the group's allowed branches as a comma list, for
                            ' example "3,7" gives {3, 7}. An empty value leaves the array empty,
                            ' which allows every branch.
                            If DicSucGroups.TryGetValue(rowGrupoId.ToString.PadLeft(5, "0"), rwPlu) = True Then
                                Dim svList As String = rwPlu(7).ToString.Trim
                                If svList.Contains(",") = True Then
                                    Dim vArr = svList.Split(",")
                                    ' A non-numeric entry makes Integer.Parse throw, so the row is
                                    ' dropped by the handler below. The header for that group may
                                    ' already have been added.
                                    SVSucs = vArr.Select(Function(n) Integer.Parse(n)).ToArray()
                                Else
                                    If svList <> String.Empty Then SVSucs = {CInt(svList)}
                                End If
                            End If

                            ' A row is kept when its branch is listed or when no list exists.
                            ' sucCount counts kept branch rows only, not headers.
                            If SVSucs.Contains(rowSucursalId) = True Or SVSucs.Count = 0 Then

                                sucCount = sucCount + 1
                                dtSucs.ImportRow(rw)

                            End If
                        Catch ex As Exception
                            WriteErrorLog("Error dtResp.Rows - " & ex.Message, False, Nothing)
                        End Try

                        ' Runs after the Try, so a row that failed inside it still updates the
                        ' previous group.
                        oldGrupoId = CInt(rw("grupo"))

                    Next
                    '

                    ' ****************************************************************************************

                    If dtSucs.Rows.Count > 0 Then
                        ' When no row survives the loop, dtResp keeps the unfiltered query result.
                        dtResp = New DataTable
                        dtResp = dtSucs.Copy
                    End If

                Loop While 2 < 1

            End If

            ' Sort data.

            Dim rowsSrt As DataTable = dtResp.Clone()

            Try
                ' Retyping grupo and sucursal to Integer on the empty clone makes the later view
                ' sort numeric. ImportRow then converts each value, and a non-numeric value ends
                ' in the handler below.
                If groupsOn = True Then rowsSrt.Columns("grupo").DataType = GetType(Integer)  'Important here
                rowsSrt.Columns("sucursal").DataType = GetType(Integer)

                For Each rw As DataRow In dtResp.Rows
                    rowsSrt.ImportRow(rw)
                Next
                dtResp = New DataTable : dtResp = rowsSrt.Copy
            Catch ex As Exception
                WriteErrorLog("Error in sort dtResp - " & ex.Message, False, Nothing)
                dtResp = New DataTable : dtResp = rowsSrt.Copy ' Empty result set
            End Try

            Dim SortString As String
            If groupsOn = True Then
                ' Group headers (sucursal -11) sort first within each group. For example, group 5
                ' yields header, 1, 2, 10, rather than the text order 1, 10, 2.
                SortString = "nombreComercial ASC, grupo ASC, sucursal ASC"
            Else
                SortString = "sucursal ASC"
            End If

            dtResp.DefaultView.Sort = SortString
            ' ToTable materialises the sorted view, so later index access such as dtResp(0) sees
            ' sorted order.
            dtResp = dtResp.DefaultView.ToTable

            ' *****************************************************

            sW.Stop()

            ' In the no-groups path the stopwatch was never started, so the logged time is 0
            ' there.
            WriteDebugLog("IP ADDR: " & Vars.mIp & " -- User: " & userid & " , SucList, Sucs Count: " & sucCount & "  Time elapsed: " & sW.ElapsedMilliseconds.ToString.PadLeft(10, "0") & " ms")

            ' Take the name from the first sucursal, or the fiscal name when there are none.

            If dtResp.Columns.Contains("nombreComercial") = True Then dtResp.Columns.Remove("nombreComercial")

            ' In group mode the first sorted row is normally a header, so the name is the group
            ' name stored in its descripcion.
            If dtResp.Rows.Count > 0 Then
                strSucName = dtResp(0)("descripcion")
            Else
                strSucName = Vars.mStrNombreFiscal
            End If

            If groupsOn = True Then
                For Each rw In dtResp.Rows
                    Dim R2 = dtData.NewRow()
                    Dim des As String = rw("grupo")
                    Dim dia As String = rw("sucursal")
                    Dim des2 As String = rw("descripcion")
                    ' Client ids are padded to six characters and branch ids to three, so 5 and 7
                    ' become "000005" and "007". A header's -11 is already three characters and
                    ' stays "-11".
                    R2(1) = des.ToString.PadLeft(6, "0").Trim
                    R2(2) = dia.ToString.PadLeft(3, "0").Trim
                    R2(3) = des2.Trim
                    dtData.Rows.Add(R2)
                Next
            Else
                For Each rw In dtResp.Rows
                    Dim R2 = dtData.NewRow()
                    Dim dia As String = rw("sucursal")
                    Dim des2 As String = rw("descripcion")
                    ' Without the grupo column, sucursal and descripcion move to indices 1 and 2.
                    R2(1) = dia.ToString.PadLeft(3, "0").Trim
                    R2(2) = des2.Trim
                    dtData.Rows.Add(R2)
                Next
            End If

            ' Create a variables table
            Dim dtVars As DataTable = New DataTable
            ' A single row of report variables goes with the data. NumeroDeReportes counts every
            ' output row, group headers included.
            dtVars.TableName = "variables"
            dtVars.Columns.Add("Usuario", GetType(String))
            dtVars.Columns.Add("Sucursal", GetType(String))
            dtVars.Columns.Add("Titulo", GetType(String))
            dtVars.Columns.Add("Reporte", GetType(String))
            dtVars.Columns.Add("NumeroDeReportes", GetType(Integer))
            dtVars.Rows.Add(userid, strSucName, "Listado de sucursales.", "Listado", dtData.Rows.Count)

            Dim ds As DataSet = New DataSet
            ds.Tables.Add(dtVars)
            ds.Tables.Add(dtData)

            resp.data = ds

            ' Success values are set in the shared Vars fields as well as in the response, so
            ' callers reading either see the same outcome.
            Vars.mDllStatus = "200"
            Vars.mDllMsg = "Listado de Sucursales."

            resp.status = Vars.mDllStatus
            resp.msg = Vars.mDllMsg
            resp.sucess = True

        Catch ex As Exception
            ' Any exception not handled by an inner Try lands here. The response then carries no
            ' data, only the "400" status and the message.
            Vars.mDllMsg = "ReportList - " & ex.Message
            Vars.mDllStatus = "400"
            WriteErrorLog(Vars.mDllMsg, False, Nothing)
            resp.status = Vars.mDllStatus
            resp.msg = Vars.mDllMsg
            resp.sucess = False
        End Try

        Return resp

    End Function

End Class
