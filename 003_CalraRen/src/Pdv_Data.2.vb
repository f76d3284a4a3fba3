Option Compare Text

#Region "Imports"
Imports System.Data.SqlClient
Imports CalraRen.Vars
Imports System.IO
#End Region


Partial Public Class Pdv_Data

    ''' <summary>
    ''' Loads point-of-sale data into dsPdvDta and returns True on success. It returns False when
    ''' the backup cannot be prepared, when the database is absent, or when any stage throws. repNum
    ''' "99" builds seven one-row summary tables and PdvWeb.dat; any other repNum loads the detail,
    ''' catalog and report tables. salesDate "now" or empty reads the live BDPdv database; any other
    ''' salesDate restores that day's backup under a unique name first. loc is a LIKE pattern for
    ''' the location columns. stats swaps in enriched queries and fills extra breakdown tables.
    ''' argus skips the database-existence check.
    ''' </summary>
    Public Async Function GetDSPdv(ByVal repNum As String, Optional ByVal argus As Boolean = False, Optional loc As String = "%", Optional ByVal salesDate As String = "now", Optional filespath As String = "", Optional ByVal stats As Boolean = False) As Task(Of Boolean)

        ' flg is overwritten with a short stage marker before each major stage. The catch block at
        ' the end logs it, so the log shows which stage was running when an exception escaped.
        Dim flg As String = String.Empty
        Dim bGetVtaAnfitri As Boolean = False
        ' bArchZipExist becomes True only when every restore step succeeds. Any other outcome on
        ' the dated path ends the call with False after cleanup.
        Dim bArchZipExist As Boolean = False
        Dim tmpDBName As String = String.Empty
        Dim DescDBSuc As String = String.Empty

        'Define DataSet y tablas a utilizar
        mDsBdPdvData = New DataSet
        ' Every table field gets a new empty instance at the start of each call, so nothing from
        ' an earlier call survives. A DataTable can belong to only one DataSet, and
        ' DataSet.Tables.Add rejects a table already owned elsewhere. Fresh instances therefore
        ' let the tables be attached to the new dsPdvDta again at the end.
        Me.dsPdvDta = New DataSet
        Me.dtPdvPrm = New DataTable
        Me.dtPdvSuc = New DataTable
        Me.davVta = New DataView
        Me.dasVta = New DataSet
        Me.datVta = New DataTable
        Me.dt1 = New DataTable
        Me.dt2 = New DataTable
        Me.dt3 = New DataTable
        Me.dt4 = New DataTable
        Me.dt5 = New DataTable
        Me.dt6 = New DataTable
        Me.dt7 = New DataTable
        Me.dtPdvCta = New DataTable
        Me.dtPdvCdx = New DataTable
        Me.dtPdvPag = New DataTable
        Me.dtPdvPlu = New DataTable
        Me.dtPdvEmp = New DataTable
        Me.dtPdvPos = New DataTable
        Me.dtPdvMca = New DataTable
        Me.dtRep026 = New DataTable
        Me.dtRep027 = New DataTable
        Me.dtRep010 = New DataTable
        Me.dtPdvTip = New DataTable
        Me.dtPdvIva = New DataTable
        Me.dtPdvLoc = New DataTable
        Me.dtPdvDat = New DataTable
        Me.dtPdvSku = New DataTable
        Me.dtPdvTbc = New DataTable
        Me.dtPdvTbt = New DataTable
        Me.dtPluMonExt = New DataTable
        Me.dtSuperCat = New DataTable
        Me.dtCat = New DataTable
        Me.dtSubCat = New DataTable
        Me.dtVtaPos = New DataTable

        ' Each call gets a new GUID. Its full text names a private extraction folder (tmpPath)
        ' under mPathDocsPdv. Its last group, twelve hex digits in the default format, becomes the
        ' suffix of the restored database name. Two calls for the same salesDate therefore use
        ' different folders and database names.
        Dim uuid As String = Guid.NewGuid().ToString
        Dim tmpPath As String = "tmpBD\" & uuid & "\"

        Try
            'Descarga la ultima base de datos de la sucursal y la adjunta para consultar la informacion 
            If salesDate = "now" Or salesDate = "" Or repNum = "99" Then
                ' Under Option Compare Text the string comparisons above ignore case, so "NOW"
                ' also selects the live database. repNum "99" always reads live BDPdv whatever
                ' salesDate is. Only the database name differs between branches; server,
                ' credentials and timeout come from the same shared settings.
                DescDBSuc = "BDPdv"
                mStrBDRepConn = "Server=" & mStrPdvSvrSQL & ";uid=" & uid & ";pwd=" & pwd & ";database=BDPdv;Connection Timeout=" & mIntSQLTimeOut
            Else
                'set db name
                DescDBSuc = "BDPdv" & salesDate & "_" & uuid.Split("-"c)(4)
                'set backup name
                Vars_Argus.strBKFile = "BK" & salesDate & ".zip"
                'build full local path for zip file
                tmpDBName = mStrSierraBDBakPath & salesDate.Substring(0, 4) & "\BK" & salesDate & ".zip"
                'if filepath is set, use it as zip file path
                If Not String.IsNullOrEmpty(filespath) Then
                    ' The zip path is a base folder, then a subfolder named by the first four
                    ' characters of salesDate, then "BK" & salesDate & ".zip". filespath replaces
                    ' only the base folder; the subfolder and file pattern stay the same. A
                    ' salesDate shorter than four characters makes Substring throw, and the outer
                    ' catch turns that into a False return.
                    tmpDBName = filespath & salesDate.Substring(0, 4) & "\BK" & salesDate & ".zip"
                End If
                'check if file exists
                If File.Exists(tmpDBName) Then
                    'create dir to extract
                    IO.Directory.CreateDirectory(mPathDocsPdv & tmpPath)
                    'delete db it exists
                    If SubsFunc.SQLCmdDrop(DescDBSuc.Split("_"c)(0)) Then
                        'extract zip
                        If SubsFunc_Generic.Extract7zLocal(tmpDBName, mPathDocsPdv & tmpPath, "") Then
                            'attach db
                            If SubsFunc.SqlCmdAttach(DescDBSuc, mPathDocsPdv & tmpPath) Then
                                'set mStrBDRepConn
                                mStrBDRepConn = "Server=" & mStrPdvSvrSQL & ";uid=" & uid & ";pwd=" & pwd & ";database=" & DescDBSuc & ";Connection Timeout=" & mIntSQLTimeOut
                                ' The connection string is switched to the restored database only
                                ' after the attach reports success. Later queries on mStrBDRepConn
                                ' then read the restored copy rather than live BDPdv.
                                bArchZipExist = True
                            End If
                        End If
                    End If

                    ' If any of the three steps reported False, the call passes the full suffixed
                    ' name to SQLCmdDrop and deletes the extraction folder recursively. Errors
                    ' during the delete are swallowed so they never replace the False result.
                    If bArchZipExist = False Then
                        SubsFunc.SQLCmdDrop(DescDBSuc)
                        Try
                            If IO.Directory.Exists(mPathDocsPdv & tmpPath) Then
                                IO.Directory.Delete(mPathDocsPdv & tmpPath, True)
                            End If
                        Catch ex2 As Exception
                        End Try
                        Return False
                    End If
                Else
                    ' A missing backup file is logged and ends the call with False. This happens
                    ' before any folder is created or any database call is made, so nothing needs
                    ' cleanup on this path.
                    SubsFunc_Generic.WriteErrorLog("Archivo " & tmpDBName & " no se encuentra", True, Nothing)
                    Return False
                End If
            End If

            ' For non-argus calls, DescDBSuc must exist on mStrPdvSvrSQL, otherwise the call
            ' cleans up and returns False. The live name BDPdv is excluded from the drop, so the
            ' live database is not passed to SQLCmdDrop on this path. ToLower keeps that check
            ' independent of case.
            If argus <> True AndAlso Not SubsFunc_Generic.CheckDatabaseExists(mStrPdvSvrSQL, DescDBSuc) Then
                If DescDBSuc.ToLower <> "bdpdv" Then
                    SubsFunc.SQLCmdDrop(DescDBSuc)
                End If
                Try
                    If IO.Directory.Exists(mPathDocsPdv & tmpPath) Then
                        IO.Directory.Delete(mPathDocsPdv & tmpPath, True)
                    End If
                Catch ex2 As Exception
                End Try
                Return False
            End If

            flg = "PdvPrm 1"
            Dim mStrSvrAnv As String = String.Empty
            Dim mStrPdvSerial As String = String.Empty
            Dim DBAnverso As String = String.Empty

            ' PdvPrm is read only when mIntSucSis is 1. With 0, the BDAnv settings come from
            ' shared values. With any other value neither branch runs, and mStrSvrAnv and
            ' DBAnverso stay empty.
            strSQLQuery = "SELECT * FROM PdvPrm"

            If mIntSucSis = 1 Then
                Try
                    Using cnx As New SqlConnection(mStrBDRepConn)
                        Using cmd As New SqlCommand(strSQLQuery, cnx)
                            cmd.CommandType = CommandType.Text
                            Using dad As New SqlDataAdapter(cmd)
                                ' FillSchema copies the source column definitions into the empty
                                ' table. The two columns are then retyped to Int32 while the table
                                ' holds no rows, because a DataColumn's DataType cannot change
                                ' once it contains data. Fill then converts their values to Int32.
                                ' A failure here is only logged, so the table can stay empty and
                                ' the defaults below apply.
                                dad.FillSchema(Me.dtPdvPrm, SchemaType.Source)
                                If Me.dtPdvPrm.Columns.Contains("PdvPrm_Pac") Then
                                    Me.dtPdvPrm.Columns("PdvPrm_Pac").DataType = GetType(System.Int32)
                                End If
                                If Me.dtPdvPrm.Columns.Contains("PdvPrm_MaxPer") Then
                                    Me.dtPdvPrm.Columns("PdvPrm_MaxPer").DataType = GetType(System.Int32)
                                End If
                                ' Fill blocks, so it runs on a thread-pool thread through
                                ' Task.Run. The Await sits inside the Using blocks, so the
                                ' connection, command and adapter are disposed only after the fill
                                ' has finished.
                                Await Task.Run(Function() dad.Fill(Me.dtPdvPrm))
                            End Using
                        End Using
                    End Using
                Catch ex As Exception
                    SubsFunc_Generic.WriteErrorLog("Stats PdvPrm PdvPrm_Pac PdvPrm_MaxPer --- ", False, ex)
                End Try

                Try
                    ' mStrPdvSerial takes six characters starting at index 36 of PdvPrm_VecLic.
                    ' When the column is DBNull, the fallback "000999" is shorter than 42
                    ' characters, so Substring throws. The catch below then sets "000999" again,
                    ' and the same happens for any stored value shorter than 42 characters.
                    ' mStrSvrAnv stays mStrPdvSvrSQL unless PdvPrm_SvrAnv holds a value.
                    mStrPdvSerial = "000999"
                    mStrSvrAnv = mStrPdvSvrSQL
                    If Me.dtPdvPrm.Rows.Count > 0 Then
                        If Me.dtPdvPrm.Columns.Contains("PdvPrm_VecLic") Then
                            If Not IsDBNull(Me.dtPdvPrm.AsEnumerable().ElementAtOrDefault(0).Item("PdvPrm_VecLic")) Then
                                mStrPdvSerial = CStr(Me.dtPdvPrm.AsEnumerable().ElementAtOrDefault(0).Item("PdvPrm_VecLic"))
                            Else
                                mStrPdvSerial = "000999"
                            End If
                            mStrPdvSerial = mStrPdvSerial.Substring(36, 6)
                        End If
                        If Me.dtPdvPrm.Columns.Contains("PdvPrm_SvrAnv") Then
                            If Not IsDBNull(Me.dtPdvPrm.AsEnumerable().ElementAtOrDefault(0).Item("PdvPrm_SvrAnv")) Then
                                mStrSvrAnv = CStr(Me.dtPdvPrm.AsEnumerable().ElementAtOrDefault(0).Item("PdvPrm_SvrAnv"))
                            Else
                                mStrSvrAnv = mStrPdvSvrSQL
                            End If
                        End If
                    Else
                        mStrPdvSerial = "000999"
                        mStrSvrAnv = mStrPdvSvrSQL
                    End If
                Catch ex As Exception
                    SubsFunc_Generic.WriteErrorLog("Stats PdvPrm - " & ex.Message, False, Nothing)
                    mStrPdvSerial = "000999"
                    mStrSvrAnv = mStrPdvSvrSQL
                End Try

                ' Surrounding spaces from the column are removed before the name goes into the
                ' Server= part of connection strings and into CheckDatabaseExists.
                mStrSvrAnv = mStrSvrAnv.Trim

                ' When mIntReportsSucBdPdv equals "1", server, license and database name come from
                ' shared values, and this method does not rebuild mStrBDAnvConn. Otherwise the
                ' name is "BDAnv_", the serial, "_" and the current year from the clock, not from
                ' salesDate. For example, serial "123456" gives "BDAnv_123456_" followed by the
                ' four-digit year.
                If mIntReportsSucBdPdv = "1" Then
                    mStrSvrAnv = mStrAnvSvrSQL
                    mStrPdvSerial = mStrAnvLic
                    DBAnverso = mStrBDAnv
                Else
                    DBAnverso = "BDAnv_" & mStrPdvSerial & "_" & DateTime.Now.Year
                    mStrBDAnvConn = "Server=" & mStrSvrAnv & ";uid=" & uid & ";pwd=" & pwd & ";database=" & DBAnverso & ";Connection Timeout=" & mIntSQLTimeOut
                End If

                ' Reading PdvSuc has no local Try. A failure here goes to the outer catch, and the
                ' whole call returns False after cleanup.
                strSQLQuery = "SELECT * FROM PdvSuc"
                Using cnx As New SqlConnection(mStrBDRepConn)
                    Using cmd As New SqlCommand(strSQLQuery, cnx)
                        cmd.CommandType = CommandType.Text
                        Using dad As New SqlDataAdapter(cmd)
                            Await Task.Run(Function() dad.Fill(Me.dtPdvSuc))
                        End Using
                    End Using
                End Using
            ElseIf mIntSucSis = 0 Then
                ' With mIntSucSis 0, the three BDAnv settings come from shared values and nothing
                ' is read from PdvPrm. dtPdvPrm and dtPdvSuc stay empty but are still added to the
                ' result later.
                mStrSvrAnv = mStrAnvSvrSQL
                mStrPdvSerial = mStrAnvLic
                DBAnverso = mStrBDAnv
            End If

            ' Summary mode builds dt1 to dt7 and one pipe-separated text line per table. It always
            ' queries the live BDPdv, even if a backup was restored above; that restored copy is
            ' still removed at the end.
            If repNum = "99" Then
                mStrBDRepConn = "Server=" & mStrPdvSvrSQL & ";uid=" & uid & ";pwd=" & pwd & ";database=BDPdv;Connection Timeout=" & mIntSQLTimeOut
                flg = "98"

                ' VB array bounds are upper bounds, so these arrays hold 8, 53 and 13 elements.
                ' Index 0 is never written. The loops fill 1–7 (Monday to Sunday), 1–52 and 1–12.
                Dim arrDiaVen(7) As Decimal
                Dim arrSemVen(52) As Decimal
                Dim arrMesVen(12) As Decimal
                Dim lineas As New List(Of String)

                Dim iVentasDia As Decimal
                Dim iVentaPas As Decimal
                Dim iPdvPrm_PdvPrm_VtaUltVal As Decimal
                Dim iDivisionPropinas As Int32
                Dim iPdvPrm_PdvPrm_VtaUltAno2 As Decimal
                Dim iPdvPrm_PdvPrm_VtaUltAno3 As Decimal
                Dim iPdvPrm_PdvPrm_VtaUltAno4 As Decimal
                Dim mPdvNumCom As Integer
                Dim mPdvNumCom100 As Integer
                Dim iPdvPrm_PdvPrm_VtaProPor As Decimal
                Dim iVentaPorcAyer As Decimal
                Dim iVentaSemanaActual As Decimal
                Dim iVentaSemPor As Decimal
                Dim iVentaMesActual As Decimal
                Dim iVentaMesPor As Decimal
                Dim iMesAcu As Decimal
                Dim iVentaVanPor As Decimal
                Dim sLin As String
                Dim index As Integer

                If mIntSucSis = 1 Then
                    Try
                        Try
                            If Not IsDBNull(dtPdvPrm.AsEnumerable().ElementAtOrDefault(0).Item(77)) Then
                                Dim pa As Decimal = CDec(dtPdvPrm.AsEnumerable().ElementAtOrDefault(0).Item(77))
                            End If
                        Catch ex As Exception
                        End Try

                        Try
                            If Not IsDBNull(dtPdvPrm.AsEnumerable().ElementAtOrDefault(0).Item(78)) Then
                                Dim pa As Decimal = CDec(dtPdvPrm.AsEnumerable().ElementAtOrDefault(0).Item(78))
                            End If
                        Catch ex As Exception
                        End Try

                        Try
                            If Not IsDBNull(dtPdvPrm.AsEnumerable().ElementAtOrDefault(0).Item(79)) Then
                                Dim pa As Decimal = CDec(dtPdvPrm.AsEnumerable().ElementAtOrDefault(0).Item(79))
                            End If
                        Catch ex As Exception
                        End Try

                        ' Columns 80 and 81 are read by position, so they depend on PdvPrm's
                        ' column order. DBNull gives 0 for both. An exception gives 0 for
                        ' iPdvPrm_PdvPrm_VtaUltVal but 100 for iDivisionPropinas. Exceptions
                        ' include an empty table, where ElementAtOrDefault returns Nothing, or
                        ' fewer than 82 columns.
                        Try
                            If IsDBNull(dtPdvPrm.AsEnumerable().ElementAtOrDefault(0).Item(80)) Then
                                iPdvPrm_PdvPrm_VtaUltVal = 0
                            Else
                                iPdvPrm_PdvPrm_VtaUltVal = CDec(dtPdvPrm.AsEnumerable().ElementAtOrDefault(0).Item(80))
                            End If
                        Catch ex As Exception
                            iPdvPrm_PdvPrm_VtaUltVal = 0
                        End Try

                        Try
                            If IsDBNull(dtPdvPrm.AsEnumerable().ElementAtOrDefault(0).Item(81)) Then
                                iDivisionPropinas = 0
                            Else
                                iDivisionPropinas = CInt(dtPdvPrm.AsEnumerable().ElementAtOrDefault(0).Item(81))
                            End If
                        Catch ex As Exception
                            iDivisionPropinas = 100
                        End Try

                        ' The three earlier-year totals are read by column name and fall back to 0
                        ' on DBNull or any error. They are only copied into dt7 and its text line.
                        Try
                            If IsDBNull(dtPdvPrm.AsEnumerable().ElementAtOrDefault(0).Item("PdvPrm_VtaUltAno2")) Then
                                iPdvPrm_PdvPrm_VtaUltAno2 = 0
                            Else
                                iPdvPrm_PdvPrm_VtaUltAno2 = CDec(dtPdvPrm.AsEnumerable().ElementAtOrDefault(0).Item("PdvPrm_VtaUltAno2"))
                            End If
                        Catch ex As Exception
                            iPdvPrm_PdvPrm_VtaUltAno2 = 0
                        End Try

                        Try
                            If IsDBNull(dtPdvPrm.AsEnumerable().ElementAtOrDefault(0).Item("PdvPrm_VtaUltAno3")) Then
                                iPdvPrm_PdvPrm_VtaUltAno3 = 0
                            Else
                                iPdvPrm_PdvPrm_VtaUltAno3 = CDec(dtPdvPrm.AsEnumerable().ElementAtOrDefault(0).Item("PdvPrm_VtaUltAno3"))
                            End If
                        Catch ex As Exception
                            iPdvPrm_PdvPrm_VtaUltAno3 = 0
                        End Try

                        Try
                            If IsDBNull(dtPdvPrm.AsEnumerable().ElementAtOrDefault(0).Item("PdvPrm_VtaUltAno4")) Then
                                iPdvPrm_PdvPrm_VtaUltAno4 = 0
                            Else
                                iPdvPrm_PdvPrm_VtaUltAno4 = CDec(dtPdvPrm.AsEnumerable().ElementAtOrDefault(0).Item("PdvPrm_VtaUltAno4"))
                            End If
                        Catch ex As Exception
                            iPdvPrm_PdvPrm_VtaUltAno4 = 0
                        End Try
                    Catch ex As Exception
                    End Try
                End If

                ' All period keys come from the machine clock, not from salesDate. DayOfWeek is 0
                ' for Sunday. WeekOfYear here counts Monday-based weeks with week 1 holding
                ' January 1, so it can exceed 52. The arrSemVen reads below that would then be out
                ' of range sit inside Try blocks that yield 0.
                Dim diaActual As Integer = Now.Day
                Dim diaSemActual As Integer = Now.DayOfWeek
                Dim SemanaAño As Integer = DatePart(DateInterval.WeekOfYear, Now, FirstDayOfWeek.Monday)
                Dim mesActual As Integer = Now.Month
                Dim diaActualAño As Integer = Now.DayOfYear

                If mIntSucSis = 1 Then
                    ' Today's total is subtotal plus tax over PdvCdx lines. Lines are excluded
                    ' when their first two PLU characters compare at or above '88' as strings
                    ' (prefixes 88, 89 and 9x), when PdvCdx_Vod is 'V', or when PdvCdx_Fwd is 'f'.
                    strSQLQuery = "SELECT SUM(PdvCdx.PdvCdx_Sub+PdvCdx.PdvCdx_Iva) AS aSub FROM PdvCdx " & _
                                  "WHERE (NOT (SUBSTRING(PdvCdx.PdvCdx_Plu, 1, 2) >= '88')) AND (NOT (PdvCdx.PdvCdx_Vod = 'V')) AND " & _
                                  "(NOT (PdvCdx.PdvCdx_Fwd = 'f')) AND PdvCdx.PdvCdx_Loc LIKE @loc"

                    iVentasDia = 0

                    Try
                        Using localCnx = New SqlConnection(mStrBDRepConn)
                            Using cmd As SqlCommand = New SqlCommand(strSQLQuery, localCnx)
                                cmd.CommandType = CommandType.Text
                                ' loc is sent as a parameter. The default "%" matches every
                                ' non-null location. A Nothing loc becomes an empty string, which
                                ' LIKE matches only against empty values.
                                cmd.Parameters.AddWithValue("@loc", If(loc, String.Empty))
                                Await localCnx.OpenAsync()
                                Dim myObj As Object = Await cmd.ExecuteScalarAsync()

                                ' SUM over no matching rows returns NULL, which arrives as DBNull
                                ' and becomes 0. Any query error also yields 0 instead of failing
                                ' the call.
                                If IsDBNull(myObj) = True Then
                                    iVentasDia = CDec(0)
                                Else
                                    iVentasDia = CDec(myObj)
                                End If

                                'Cierra la conexion a la BD Pdv
                                localCnx.Close()
                            End Using
                        End Using

                    Catch ex As System.Exception
                        iVentasDia = CDec(0)
                    End Try

                ElseIf mIntSucSis = 0 Then
                    Try
                        ' With mIntSucSis 0, the day total comes from
                        ' Vars_Argus.dtOrderTransactions in memory. It is Sum(Amount) plus
                        ' Sum(Tax) over rows whose PLU does not start with '9', whose Void is not
                        ' 'V' and whose St is '1'. Compute returns DBNull when no row matches, so
                        ' that part adds 0.
                        Dim ventasargus As Object = Vars_Argus.dtOrderTransactions.Compute("Sum(Amount)", "(PLU NOT LIKE '9%' AND Void <> 'V' AND St = '1')")
                        If IsDBNull(ventasargus) = True Then
                            iVentasDia = CDec(0)
                        Else
                            iVentasDia = CDec(ventasargus)
                        End If
                        ventasargus = Vars_Argus.dtOrderTransactions.Compute("Sum(Tax)", "(PLU NOT LIKE '9%' AND Void <> 'V' AND St = '1')")
                        If IsDBNull(ventasargus) = True Then
                            iVentasDia += 0
                        Else
                            iVentasDia += ventasargus
                        End If
                    Catch ex As System.Exception
                        iVentasDia = CDec(0)
                    End Try
                End If

                'Busca si previamente se consultaron anfitriones
                'Verifica si la BD del Anfitrion Existe
                bGetVtaAnfitri = SubsFunc_Generic.CheckDatabaseExists(mStrSvrAnv, DBAnverso)

                ' If the BDAnv database chosen above is missing, the shared server and license are
                ' tried with the current year. mStrBDAnvConn is rebuilt only when that second
                ' database exists. When neither exists, dt1–dt4 stay empty and only a 503 line is
                ' logged.
                If Not bGetVtaAnfitri Then
                    mStrSvrAnv = mStrAnvSvrSQL
                    mStrPdvSerial = mStrAnvLic
                    DBAnverso = "BDAnv_" & mStrAnvLic & "_" & DateTime.Now.Year.ToString
                    bGetVtaAnfitri = SubsFunc_Generic.CheckDatabaseExists(mStrSvrAnv, DBAnverso)
                    If bGetVtaAnfitri Then
                        mStrBDAnvConn = "Server=" & mStrSvrAnv & ";uid=" & uid & ";pwd=" & pwd & ";database=" & DBAnverso & ";Connection Timeout=" & mIntSQLTimeOut
                    End If
                End If

                If bGetVtaAnfitri Then
                    ' Daily history query: amount, day of month and day of year for every row of
                    ' AnvVtaTot. There is no date filter, so each scan below takes the first view
                    ' row whose day-of-year equals the wanted value.
                    strSQLQuery = "SELECT AnvVtaTot_Importe AS aImp, DAY(AnvVtaTot_Fecha) AS aDia, { fn DAYOFYEAR(AnvVtaTot_Fecha) } AS aDiaAno " & _
                                  "FROM AnvVtaTot"

                    'obtener la venta de los ultimos 365 días
                    Using localCnx = New SqlConnection(mStrBDAnvConn)
                        Using localCmd As SqlCommand = New SqlCommand(strSQLQuery, localCnx)
                            localCmd.CommandType = CommandType.Text
                            Using mySqlClient As SqlDataAdapter = New SqlDataAdapter(localCmd)
                                dasVta = New DataSet()
                                ' Each fill uses a fresh DataSet. datVta and davVta point at its
                                ' table and at the table's DefaultView. DefaultView is a live
                                ' view, so rows added to datVta afterwards also appear when davVta
                                ' is scanned.
                                Await Task.Run(Function() mySqlClient.Fill(dasVta, "tblVta"))
                                datVta = dasVta.Tables("tblVta")
                                If dasVta IsNot Nothing Then
                                    'Crea al dataview
                                    davVta = New DataView()
                                    'Define al tabla
                                    davVta = dasVta.Tables("tblVta").DefaultView
                                End If
                            End Using
                        End Using
                    End Using

                    'Revisa si existe el día de la consulta actual (hoy) en el datatable, si no existe añade el día
                    If datVta.Select("aDiaAno = '" & diaActualAño & "'", "").Count = 0 Then
                        ' Today's day-of-year is guaranteed a row here, with amount 0, set by
                        ' ordinal in query order (aImp, aDia, aDiaAno). The scans below then
                        ' always reach today's slot, which takes the live iVentasDia even before
                        ' AnvVtaTot holds a total for today.
                        Dim dRowDia As DataRow = datVta.NewRow
                        dRowDia(0) = 0
                        dRowDia(1) = DateTime.Now.Day
                        dRowDia(2) = DateTime.Now.DayOfYear
                        datVta.Rows.Add(dRowDia)
                    End If

                    'Obtiene el número del dia de la semana
                    If diaSemActual = 0 Then
                        ' Moving Sunday from 0 to 7 numbers the days Monday 1 to Sunday 7, so the
                        ' subtraction below lands on the Monday of the current week.
                        diaSemActual = 7
                    End If

                    'Obtiene la venta de los ultimo 7 dias
                    'detecta el lunes como el primer dia de la semana
                    Dim iDiasAnoPas As Integer = diaActualAño - (diaSemActual - 1)
                    ' iDiasAnoPas starts at this week's Monday: day-of-year 100 on a Wednesday (3)
                    ' gives 100 − 2 = 98, and the loop visits days 98 to 104. Days with no row,
                    ' such as the rest of the week after today, keep 0. Early in January the start
                    ' can be zero or negative, and those slots stay 0 because no previous-year day
                    ' is looked up.
                    For iDiaSem = 1 To 7
                        For index = 0 To davVta.Count - 1
                            If davVta.Item(index)("aDiaAno") = iDiasAnoPas Then
                                Try
                                    iVentaPas = davVta.Item(index)("aImp")
                                Catch ex As Exception
                                    iVentaPas = 0
                                End Try

                                ' For today's slot the stored amount is replaced by iVentasDia, so
                                ' the row shows the live total read from PdvCdx or from the
                                ' in-memory data.
                                If davVta.Item(index)("aDiaAno") = diaActualAño Then
                                    iVentaPas = iVentasDia
                                End If

                                arrDiaVen(iDiaSem) = iVentaPas
                                Exit For
                            End If
                        Next

                        iDiasAnoPas += 1
                    Next

                    'Obtener la venta del día anterior
                    For index = 0 To davVta.Count - 1
                        If davVta.Item(index)("aDiaAno") = diaActualAño - 1 Then
                            Try
                                iVentaPas = davVta.Item(index)("aImp")
                            Catch ex As Exception
                                iVentaPas = 0
                            End Try

                            Exit For
                        End If
                    Next

                    Try
                        ' The change against yesterday is a percentage: today 1200 and yesterday
                        ' 1000 give ((1200 − 1000) / 1000) × 100 = 20. A zero yesterday makes
                        ' Decimal division throw DivideByZeroException, which the catch turns into
                        ' 0.
                        iVentaPorcAyer = ((iVentasDia - iVentaPas) / iVentaPas) * 100
                    Catch ex As Exception
                        iVentaPorcAyer = 0
                    End Try

                    sLin = ""
                    'Crea la tabla y define las columnas ----------------------------------------------------
                    'Crea la nueva tabla
                    Me.dt1 = New DataTable
                    ' dt1 gets Decimal columns d1–d7 and a single row. The same values are joined
                    ' into sLin with "|". The format "##0.00" keeps at least one integer digit and
                    ' two decimals, so 0.5 becomes "0.50", using the current culture's decimal
                    ' separator.
                    For index = 1 To 7
                        'Añade columnas a la tabla
                        Me.dt1.Columns.Add("d" + index.ToString, GetType(Decimal))
                    Next

                    'Crea la fila
                    Dim drw As DataRow
                    drw = Me.dt1.NewRow
                    'Obtiene la venta del dia con 2 decimales
                    For index = 1 To 7
                        'Añade valores a las columnas de la fila
                        drw.Item("d" & index) = Decimal.Round(arrDiaVen(index), 2)
                        sLin += Format(arrDiaVen(index), "##0.00").ToString
                        If index <> 7 Then sLin += "|"
                    Next

                    'Añade la fila a la tabla
                    Me.dt1.Rows.Add(drw)

                    'crear linea separada por pipe y añadir al array
                    lineas.Add(sLin)

                    ' SET DATEFIRST 1 makes Monday the first day for the ODBC WEEK function in
                    ' this batch. That matches the Monday-based SemanaAño computed in VB. The
                    ' totals cover every row of AnvVtaTot, grouped by week number only.
                    strSQLQuery = "SET DATEFIRST 1; SELECT SUM(AnvVtaTot_Importe) AS aImp, { fn WEEK(AnvVtaTot_Fecha) } AS aSem " & _
                                    "FROM  AnvVtaTot GROUP BY { fn WEEK(AnvVtaTot_Fecha) }"

                    Using local As SqlConnection = New SqlConnection(mStrBDAnvConn)
                        Using localCmd As SqlCommand = New SqlCommand(strSQLQuery, local)
                            localCmd.CommandType = CommandType.Text
                            Using mySqlClient As SqlDataAdapter = New SqlDataAdapter(localCmd)
                                dasVta = New DataSet()
                                Await Task.Run(Function() mySqlClient.Fill(dasVta, "tblVta"))
                                datVta = dasVta.Tables("tblVta")
                                If dasVta IsNot Nothing Then
                                    'Crea al dataview
                                    davVta = New DataView()
                                    'Define al tabla
                                    davVta = dasVta.Tables("tblVta").DefaultView
                                End If
                            End Using
                        End Using
                    End Using

                    'Revisa si existe la semana de la consulta actual (hoy) en el datatable, si no existe añade la semana
                    If datVta.Select("aSem = '" & SemanaAño & "'", "").Count = 0 Then
                        ' A missing current-week row is added with amount 0, by ordinal (aImp,
                        ' aSem), so the scan below reaches the current week and adds today's sales
                        ' to it.
                        Dim dRowDia As DataRow = datVta.NewRow
                        dRowDia(0) = 0
                        dRowDia(1) = SemanaAño
                        datVta.Rows.Add(dRowDia)
                    End If

                    'Obtiene la venta de las ultimas 52 semanas
                    For iSem = 1 To 52
                        For index = 0 To davVta.Count - 1
                            'Verifica que el valor exista en la semana actual
                            If davVta.Item(index)("aSem") = iSem Then

                                Try
                                    iVentaPas = davVta.Item(index)("aImp")
                                Catch ex As Exception
                                    iVentaPas = 0
                                End Try

                                If SemanaAño = iSem Then
                                    iVentaPas += iVentasDia
                                End If

                                arrSemVen(iSem) = iVentaPas
                                Exit For
                            End If
                        Next
                    Next

                    'Obtener la venta de la semana actual
                    Try
                        iVentaSemanaActual = arrSemVen(SemanaAño)
                    Catch ex As Exception
                        iVentaSemanaActual = 0
                    End Try

                    'Obtener la venta de la semana anterior
                    For index = 0 To davVta.Count - 1
                        ' The previous week is SemanaAño − 1. In week 1 that is 0, which matches
                        ' no row.
                        If davVta.Item(index)("aSem") = SemanaAño - 1 Then
                            Try
                                iVentaPas = davVta.Item(index)("aImp")
                            Catch ex As Exception
                                iVentaPas = 0
                            End Try
                            Exit For
                        End If
                    Next

                    Try
                        ' Same percentage rule as the daily figure, using the current week
                        ' including today. A zero previous week yields 0 through the catch.
                        iVentaSemPor = ((arrSemVen(SemanaAño) - iVentaPas) / iVentaPas) * 100
                    Catch ex As Exception
                        iVentaSemPor = 0
                    End Try

                    'Crea la tabla y define las columnas -----------------------------------------------------

                    Me.dt2 = New DataTable
                    For index = 1 To 52
                        Me.dt2.Columns.Add("s" + index.ToString, GetType(Decimal))
                    Next

                    'Crea la fila
                    Dim drw2 As DataRow
                    drw2 = Me.dt2.NewRow

                    'Obtiene la venta de las ultimas 52 semanas
                    sLin = ""
                    For index = 1 To 52
                        drw2.Item("s" & index) = Decimal.Round(arrSemVen(index), 2)
                        sLin += Format(arrSemVen(index), "##0.00").ToString
                        If index <> 52 Then sLin += "|"
                    Next

                    'Añade la fila a la tabla
                    Me.dt2.Rows.Add(drw2)

                    'crear linea separada por pipe y añadir al array
                    lineas.Add(sLin)

                    'Obtiene la venta de las ultimas 4 semanas
                    'Crea la nueva tabla
                    sLin = ""
                    Me.dt3 = New DataTable
                    For index = 1 To 4
                        'Añadir columnas a la tabla
                        Me.dt3.Columns.Add("u" + index.ToString, GetType(Decimal))
                    Next

                    'Crea la nueva fila
                    Dim drw3 As DataRow
                    drw3 = Me.dt3.NewRow

                    'Obtiene la venta de las ultimas 4 semanas
                    Dim iSem3 As Integer = 3
                    ' The last four weeks are read from arrSemVen at SemanaAño−3 up to SemanaAño,
                    ' oldest first, into u1–u4: week 10 gives weeks 7, 8, 9 and 10. In week 2 the
                    ' first index is −1, which throws and gives 0, and index 0 is the unused slot,
                    ' so the row reads 0, 0, week 1, week 2.
                    For index = 1 To 4
                        Try
                            iVentaPas = arrSemVen(SemanaAño - iSem3)
                        Catch ex As Exception
                            iVentaPas = 0
                        End Try
                        drw3.Item("u" & index) = Decimal.Round(iVentaPas, 2)
                        sLin += Format(iVentaPas, "##0.00").ToString
                        If index <> 4 Then sLin += "|"
                        iSem3 -= 1 'Disminuye una unidad la ubicacion del indice en el arreglo
                    Next

                    'Añade la fila a la tabla
                    Me.dt3.Rows.Add(drw3)

                    'crear linea separada por pipe y añadir al array
                    lineas.Add(sLin)

                    ' Monthly totals are grouped by MONTH of AnvVtaTot_Fecha, again over every row
                    ' of the table.
                    Vars.strSQLQuery = "SELECT SUM(AnvVtaTot_Importe) AS aImp, MONTH(AnvVtaTot_Fecha) AS aMes FROM  AnvVtaTot GROUP BY MONTH(AnvVtaTot_Fecha)"

                    'obtener la venta de los meses del año
                    Using localCnx = New SqlConnection(mStrBDAnvConn)
                        Using localCmd As SqlCommand = New SqlCommand(strSQLQuery, localCnx)
                            localCmd.CommandType = CommandType.Text
                            Using mySqlClient As SqlDataAdapter = New SqlDataAdapter(localCmd)
                                dasVta = New DataSet()
                                Await Task.Run(Function() mySqlClient.Fill(dasVta, "tblVta"))
                                datVta = dasVta.Tables("tblVta")
                                If dasVta IsNot Nothing Then
                                    'Crea al dataview
                                    davVta = New DataView()
                                    'Define al tabla
                                    davVta = dasVta.Tables("tblVta").DefaultView
                                End If
                            End Using
                        End Using
                    End Using

                    'Revisa si existe el mes de la consulta actual (hoy) en el datatable, si no existe añade el mes
                    If datVta.Select("aMes = '" & mesActual & "'", "").Count = 0 Then
                        ' A missing current-month row is added with amount 0, by ordinal (aImp,
                        ' aMes), so the current month always receives today's live sales below.
                        Dim dRowDia As DataRow = datVta.NewRow
                        dRowDia(0) = 0
                        dRowDia(1) = mesActual
                        datVta.Rows.Add(dRowDia)
                    End If

                    'Obtiene la venta mensual del ano
                    For iMes = 1 To 12
                        ' Each month 1–12 takes its stored total, and the current month also adds
                        ' iVentasDia. Months without a row keep 0.
                        For index = 0 To davVta.Count - 1
                            If davVta.Item(index)("aMes") = iMes Then
                                Try
                                    iVentaPas = davVta.Item(index)("aImp")
                                Catch ex As Exception
                                    iVentaPas = 0
                                End Try

                                If mesActual = iMes Then
                                    iVentaPas += iVentasDia
                                End If

                                arrMesVen(iMes) = iVentaPas
                                Exit For
                            End If
                        Next
                    Next

                    'Obtener la venta del mes actual
                    Try
                        iVentaMesActual = arrMesVen(mesActual)
                    Catch ex As Exception
                        iVentaMesActual = 0
                    End Try

                    'Obtener la venta del mes anterior
                    For index = 0 To davVta.Count - 1
                        ' The previous month is mesActual − 1. In January that is 0, which matches
                        ' no row.
                        If davVta.Item(index)("aMes") = mesActual - 1 Then
                            Try
                                iVentaPas = davVta.Item(index)("aImp")
                            Catch ex As Exception
                                iVentaPas = 0
                            End Try
                            Exit For
                        End If
                    Next

                    Try
                        iVentaMesPor = ((arrMesVen(mesActual) - iVentaPas) / iVentaPas) * 100
                    Catch ex As Exception
                        iVentaMesPor = 0
                    End Try

                    'Crea la tabla y define las columnas ----------------------------------------------------
                    sLin = ""
                    ' iMesAcu sums the stored monthly amounts, read again from davVta column 0
                    ' (aImp) without today's sales, then adds iVentasDia once after the loop. dt4
                    ' and its line use arrMesVen instead, whose current month already includes
                    ' today. Stored months of 1000 and 2000 plus a current month of 500, with 100
                    ' sold today, give iMesAcu 3600 and a current-month cell of 600.
                    iMesAcu = 0
                    Me.dt4 = New DataTable
                    For index = 1 To 12
                        'Añade columnas a la tabla
                        Me.dt4.Columns.Add("m" + index.ToString, GetType(Decimal))
                    Next

                    'Crea la nueva fila
                    Dim drw4 As DataRow
                    drw4 = Me.dt4.NewRow
                    'Obtiene la venta mensual del ano
                    For index = 1 To 12
                        Try
                            Dim drVentMes As DataRow()
                            drVentMes = davVta.ToTable().Select("aMes = '" & index & "'", "")
                            If drVentMes.Count > 0 Then
                                iVentaPas = drVentMes(0)(0)
                            Else
                                iVentaPas = 0
                            End If
                        Catch ex As Exception
                            iVentaPas = 0
                        End Try
                        iMesAcu += iVentaPas
                        drw4.Item("m" & index) = Decimal.Round(arrMesVen(index), 2)
                        sLin += Format(arrMesVen(index), "##0.00").ToString
                        If index <> 12 Then sLin += "|"
                    Next
                    iMesAcu += iVentasDia

                    'Añade la fila a la tabla
                    Me.dt4.Rows.Add(drw4)

                    'crear linea separada por pipe y añadir al array
                    lineas.Add(sLin)

                    Try
                        ' This is iMesAcu as a percentage change against iPdvPrm_PdvPrm_VtaUltVal:
                        ' 3600 against 3000 gives 20. It is computed only when the reference is
                        ' non-zero; otherwise it keeps its default 0.
                        If iPdvPrm_PdvPrm_VtaUltVal <> 0 Then iVentaVanPor = ((iMesAcu - iPdvPrm_PdvPrm_VtaUltVal) / iPdvPrm_PdvPrm_VtaUltVal) * 100
                    Catch ex As Exception
                        iVentaVanPor = 0
                    End Try
                Else
                    ' The 503 message is only logged. The counts below still run, and the call can
                    ' still return True.
                    SubsFunc_Generic.WriteErrorLog("503 - " & DBAnverso & " no se encuentra!!", False, Nothing)
                End If


                ' Sums PdvCta_Per over accounts with PdvCta_StaAbi '0' for the location. This
                ' query runs for both mIntSucSis values. A NULL sum or any error gives 0.
                Vars.strSQLQuery = "SELECT SUM(PdvCta_Per) AS aPer FROM PdvCta " & _
                                   "WHERE PdvCta_StaAbi = '0' AND PdvCta_Loc LIKE @loc"

                Try
                    Using localCnx = New SqlConnection(mStrBDRepConn)
                        Using cmd As SqlCommand = New SqlCommand(Vars.strSQLQuery, localCnx)
                            cmd.CommandType = CommandType.Text
                            cmd.Parameters.AddWithValue("@loc", If(loc, String.Empty))
                            Await localCnx.OpenAsync()
                            Dim myObj As Object = Await cmd.ExecuteScalarAsync()
                            If IsDBNull(myObj) = True Then
                                mPdvNumCom = 0
                            Else
                                mPdvNumCom = CInt(myObj)
                            End If

                            'Cierra la conexion a la BD Pdv
                            localCnx.Close()
                        End Using
                    End Using

                Catch ex As System.Exception
                    mPdvNumCom = 0
                End Try

                ' The second count sums PdvCta_StaAbi '1' accounts when mIntSucSis is 1. With 0,
                ' it is Sum(Guests) over Vars_Argus.dtOrderRecs rows with St '1', and DBNull or an
                ' error gives 0.
                If mIntSucSis = 1 Then
                    Try
                        Vars.strSQLQuery = "SELECT SUM(PdvCta_Per) AS aPer FROM PdvCta " & _
                                           "WHERE PdvCta_StaAbi = '1' AND PdvCta_Loc LIKE @loc"

                        Using localCnx = New SqlConnection(mStrBDRepConn)
                            Using cmd As SqlCommand = New SqlCommand(Vars.strSQLQuery, localCnx)
                                cmd.CommandType = CommandType.Text
                                cmd.Parameters.AddWithValue("@loc", If(loc, String.Empty))
                                Await localCnx.OpenAsync()
                                Dim myObj As Object = Await cmd.ExecuteScalarAsync
                                If IsDBNull(myObj) = True Then
                                    mPdvNumCom100 = 0
                                Else
                                    mPdvNumCom100 = CInt(myObj)
                                End If

                                'Cierra la conexion a la BD Pdv
                                localCnx.Close()
                            End Using
                        End Using

                    Catch ex As System.Exception
                        mPdvNumCom100 = 0
                    End Try
                ElseIf mIntSucSis = 0 Then
                    Dim nPeople As Object
                    Try
                        nPeople = Vars_Argus.dtOrderRecs.Compute("Sum(Guests)", "St = '1'")
                        If IsDBNull(nPeople) Then
                            mPdvNumCom100 = 0
                        Else
                            mPdvNumCom100 = CInt(nPeople)
                        End If
                    Catch ex As System.Exception
                        mPdvNumCom100 = 0
                    End Try
                End If

                Try
                    ' The first count is expressed as a percentage of iDivisionPropinas: 45 and 90
                    ' give (45 / 90) × 100 = 50. VB's "/" on integers produces a Double, so the
                    ' fraction is kept. A zero divisor leaves 0, and the divisor is always 0 on
                    ' the mIntSucSis 0 path because column 81 is never read there.
                    If iDivisionPropinas <> 0 Then
                        iPdvPrm_PdvPrm_VtaProPor = (mPdvNumCom / iDivisionPropinas) * 100
                    End If
                Catch ex As Exception
                    iPdvPrm_PdvPrm_VtaProPor = 0
                End Try

                sLin = ""
                ' dt5 holds c1–c4: the two counts, the divisor and the ratio. In the text line the
                ' first three are plain integers and the ratio has one decimal, while dt5 stores
                ' it rounded to two.
                Me.dt5 = New DataTable
                For index = 1 To 4
                    Me.dt5.Columns.Add("c" + index.ToString, GetType(Decimal))
                Next

                Dim drw5 As DataRow
                drw5 = Me.dt5.NewRow
                drw5(0) = mPdvNumCom
                drw5(1) = mPdvNumCom100
                drw5(2) = iDivisionPropinas
                drw5(3) = Decimal.Round(iPdvPrm_PdvPrm_VtaProPor, 2)

                sLin = mPdvNumCom.ToString & "|" & mPdvNumCom100.ToString & "|" & iDivisionPropinas.ToString & "|" & Format(iPdvPrm_PdvPrm_VtaProPor, "##0.0").ToString

                Me.dt5.Rows.Add(drw5)

                'crear linea separada por pipe y añadir al array
                lineas.Add(sLin)

                sLin = ""
                ' The summary fields, in order, are: today, % vs yesterday, current week, % vs
                ' previous week, current month, % vs previous month, iMesAcu, and % vs
                ' iPdvPrm_PdvPrm_VtaUltVal. Amounts get two decimals and percentages one. dt6
                ' columns r1–r8 hold the same values in the same order, rounded to two.
                sLin = Format(iVentasDia, "##0.00").ToString & "|" & Format(iVentaPorcAyer, "##0.0").ToString & "|" & Format(iVentaSemanaActual, "##0.00").ToString & "|" & _
                        Format(iVentaSemPor, "##0.0").ToString & "|" & Format(iVentaMesActual, "##0.00").ToString & "|" & Format(iVentaMesPor, "##0.0").ToString & _
                        "|" & Format(iMesAcu, "##0.00").ToString & "|" & Format(iVentaVanPor, "##0.0").ToString

                Me.dt6 = New DataTable
                For index = 1 To 8
                    Me.dt6.Columns.Add("r" + index.ToString, GetType(Decimal))
                Next

                Dim drw6 As DataRow
                drw6 = Me.dt6.NewRow
                drw6(0) = Decimal.Round(iVentasDia, 2)
                drw6(1) = Decimal.Round(iVentaPorcAyer, 2)
                drw6(2) = Decimal.Round(iVentaSemanaActual, 2)
                drw6(3) = Decimal.Round(iVentaSemPor, 2)
                drw6(4) = Decimal.Round(iVentaMesActual, 2)
                drw6(5) = Decimal.Round(iVentaMesPor, 2)
                drw6(6) = Decimal.Round(iMesAcu, 2)
                drw6(7) = Decimal.Round(iVentaVanPor, 2)

                Me.dt6.Rows.Add(drw6)

                'crear linea separada por pipe y añadir al array
                lineas.Add(sLin)

                ' dt7 columns are named a0–a4, starting at 0, unlike the other summary tables
                ' which start at 1.
                Me.dt7 = New DataTable
                For index = 0 To 4
                    Me.dt7.Columns.Add("a" + index.ToString, GetType(Decimal))
                Next

                Dim drw7 As DataRow
                drw7 = Me.dt7.NewRow
                drw7(0) = Decimal.Round(iMesAcu, 2)
                drw7(1) = Decimal.Round(iPdvPrm_PdvPrm_VtaUltVal, 2)
                drw7(2) = Decimal.Round(iPdvPrm_PdvPrm_VtaUltAno2, 2)
                drw7(3) = Decimal.Round(iPdvPrm_PdvPrm_VtaUltAno3, 2)
                drw7(4) = Decimal.Round(iPdvPrm_PdvPrm_VtaUltAno4, 2)
                Me.dt7.Rows.Add(drw7)

                'crear linea separada por pipe y añadir al array
                sLin = Format(iMesAcu, "##0.00").ToString & "|" & Format(iPdvPrm_PdvPrm_VtaUltVal, "##0.00").ToString & "|" & _
                Format(iPdvPrm_PdvPrm_VtaUltAno2, "##0.0").ToString & "|" & Format(iPdvPrm_PdvPrm_VtaUltAno3, "##0.00").ToString & "|" & Format(iPdvPrm_PdvPrm_VtaUltAno4, "##0.0").ToString
                ' In this line iPdvPrm_PdvPrm_VtaUltAno2 and iPdvPrm_PdvPrm_VtaUltAno4 have one
                ' decimal, while the other three values have two. dt7 rounds all five to two.
                lineas.Add(sLin)

                ' Consumers find the summary tables in dsPdvDta by these names. dtPdvPrm and
                ' dtPdvSuc are added too, so the summary result also carries the rows read at the
                ' start (empty when mIntSucSis is 0).
                Me.dt1.TableName = "diario"
                Me.dt2.TableName = "semanal"
                Me.dt3.TableName = "ultimas4semanas"
                Me.dt4.TableName = "mensual"
                Me.dt5.TableName = "comensales"
                Me.dt6.TableName = "resumen"
                Me.dt7.TableName = "anual"

                Me.dsPdvDta.Tables.Add(Me.dt1)
                Me.dsPdvDta.Tables.Add(Me.dt2)
                Me.dsPdvDta.Tables.Add(Me.dt3)
                Me.dsPdvDta.Tables.Add(Me.dt4)
                Me.dsPdvDta.Tables.Add(Me.dt5)
                Me.dsPdvDta.Tables.Add(Me.dt6)
                Me.dsPdvDta.Tables.Add(Me.dt7)

                Me.dtPdvPrm.TableName = "PdvPrm"
                Me.dsPdvDta.Tables.Add(Me.dtPdvPrm)
                Me.dtPdvSuc.TableName = "PdvSuc"
                Me.dsPdvDta.Tables.Add(Me.dtPdvSuc)

                'Si no existe la BD Anfitrion de la Sucursal entonces llena las tablas del Anfitrion con datos vacios
                If Not bGetVtaAnfitri Then CleanDT(repNum)

                'Escribe la tabla en el disco duro para poderla utilizar directamente en el Flexdashweb
                Try
                    ' PdvWeb.dat is overwritten with one line per table in the order dt1 to dt7
                    ' when the BDAnv database was found. Otherwise only the dt5, dt6 and dt7 lines
                    ' exist, so the file has three lines. A write failure is logged and does not
                    ' change the return value.
                    IO.File.WriteAllLines(mPathDocs & "Pdv\" & "PdvWeb.dat", lineas)
                Catch ex As Exception
                    SubsFunc_Generic.WriteErrorLog("GetDSPdv - " & ex.Message, False, Nothing)
                End Try
            Else
                ' Detail mode (any repNum other than "99") loads the detail, catalog and report
                ' tables from mStrBDRepConn. The stats-only breakdown tables stay empty when stats
                ' is False but are still added to the DataSet under their names.
                flg = "01,10....  PdvPlu"

                If stats Then
                    ' Lists PLUs whose code starts with '91', except '91102', and whose PdvPlu_Vec
                    ' has '1' at position 33 (SUBSTRING is 1-based). A row for 91102 is inserted
                    ' at position 0 later from other tables.
                    strSQLQuery = "
SELECT
    PdvPlu_Cve AS PLU,
    PdvPlu_NomL AS Nombre,
    PdvPlu_Pre1 AS TipoCambio,
    PdvPlu_Pre2 AS Maximo
FROM
    PdvPlu
WHERE
    PdvPlu_Cve NOT LIKE '91102'
    AND PdvPlu_Cve LIKE '91%'
    AND SUBSTRING (PdvPlu_Vec, 33, 1) = '1'
ORDER BY
    PLU ASC;"

                    Using cnx As New SqlConnection(mStrBDRepConn)
                        Using cmd As New SqlCommand(strSQLQuery, cnx)
                            cmd.CommandType = CommandType.Text
                            Using dad As New SqlDataAdapter(cmd)
                                dad.FillSchema(dtPluMonExt, SchemaType.Source)
                                Await Task.Run(Function() dad.Fill(dtPluMonExt))
                            End Using
                        End Using
                    End Using
                End If

                If stats Then
                    ' Sales are grouped by the first PLU character, using today's line filters
                    ' plus a '0' at PdvPlu_Vec position 47 and a positive quantity. perct divides
                    ' each group's total with tax by the window sum over the groups that survive
                    ' HAVING: groups totalling 300 and 700 get 30 and 70.
                    strSQLQuery = "
SELECT
    --ROW_NUMBER() OVER(ORDER BY SUBSTRING ( PdvCdx.PdvCdx_Plu, 1, 1 ) ASC) AS id,
    CAST(SUBSTRING ( PdvCdx.PdvCdx_Plu, 1, 1 ) AS INTEGER) AS category,
    'Categoria ' + SUBSTRING ( PdvCdx.PdvCdx_Plu, 1, 1 ) AS name,
    SUM ( PdvCdx.PdvCdx_Can ) AS qty,
    SUM ( PdvCdx.PdvCdx_Sub ) AS amount,
    SUM ( PdvCdx.PdvCdx_Sub + PdvCdx.PdvCdx_Iva ) * 100 / SUM ( SUM ( PdvCdx.PdvCdx_Sub + PdvCdx.PdvCdx_Iva ) ) OVER ( ) AS perct
FROM
    PdvCdx
    INNER JOIN PdvPlu ON PdvCdx.PdvCdx_Plu = PdvPlu.PdvPlu_Cve
WHERE
    ( NOT ( SUBSTRING ( PdvCdx.PdvCdx_Plu, 1, 2 ) >= '88' ) )
    AND ( NOT ( PdvCdx.PdvCdx_Vod = 'V' ) )
    AND ( NOT ( PdvCdx.PdvCdx_Fwd = 'f' ) )
    AND ( PdvCdx.PdvCdx_Loc LIKE @loc)
GROUP BY
    SUBSTRING ( PdvCdx.PdvCdx_Plu, 1, 1 ),
    SUBSTRING ( PdvPlu.PdvPlu_Vec, 47, 1 )
HAVING
    ( SUBSTRING ( PdvPlu.PdvPlu_Vec, 47, 1 ) = '0' )
    AND SUM ( PdvCdx.PdvCdx_Can ) > 0
ORDER BY
    category ASC;"

                    Using conn = New SqlConnection(mStrBDRepConn)
                        Using cmd = New SqlCommand(strSQLQuery, conn)
                            cmd.CommandType = CommandType.Text
                            cmd.Parameters.AddWithValue("@loc", If(loc, String.Empty))
                            Using dad = New SqlDataAdapter(cmd)
                                Await Task.Run(Function() dad.Fill(dtSuperCat))
                            End Using
                        End Using
                    End Using
                End If

                If stats Then
                    ' Same breakdown with two-character PLU prefixes. The exclusion still tests
                    ' the first two characters against '88'.
                    strSQLQuery = "
SELECT
    --ROW_NUMBER() OVER(ORDER BY SUBSTRING ( PdvCdx.PdvCdx_Plu, 1, 2 ) ASC) AS id,
    CAST(SUBSTRING ( PdvCdx.PdvCdx_Plu, 1, 2 ) AS INTEGER) AS category,
    'Categoria ' + SUBSTRING ( PdvCdx.PdvCdx_Plu, 1, 2 ) AS name,
    SUM ( PdvCdx.PdvCdx_Can ) AS qty,
    SUM ( PdvCdx.PdvCdx_Sub ) AS amount,
    SUM ( PdvCdx.PdvCdx_Sub + PdvCdx.PdvCdx_Iva ) * 100 / SUM ( SUM ( PdvCdx.PdvCdx_Sub + PdvCdx.PdvCdx_Iva ) ) OVER ( ) AS perct
FROM
    PdvCdx
    INNER JOIN PdvPlu ON PdvCdx.PdvCdx_Plu = PdvPlu.PdvPlu_Cve
WHERE
    ( NOT ( SUBSTRING ( PdvCdx.PdvCdx_Plu, 1, 2 ) >= '88' ) )
    AND ( NOT ( PdvCdx.PdvCdx_Vod = 'V' ) )
    AND ( NOT ( PdvCdx.PdvCdx_Fwd = 'f' ) )
    AND ( PdvCdx.PdvCdx_Loc LIKE @loc)
GROUP BY
    SUBSTRING ( PdvCdx.PdvCdx_Plu, 1, 2 ),
    SUBSTRING ( PdvPlu.PdvPlu_Vec, 47, 1 )
HAVING
    ( SUBSTRING ( PdvPlu.PdvPlu_Vec, 47, 1 ) = '0' )
    AND SUM ( PdvCdx.PdvCdx_Can ) > 0
ORDER BY
    category ASC;"

                    Using conn = New SqlConnection(mStrBDRepConn)
                        Using cmd = New SqlCommand(strSQLQuery, conn)
                            cmd.CommandType = CommandType.Text
                            cmd.Parameters.AddWithValue("@loc", If(loc, String.Empty))
                            Using dad = New SqlDataAdapter(cmd)
                                Await Task.Run(Function() dad.Fill(dtCat))
                            End Using
                        End Using
                    End Using
                End If

                If stats Then
                    ' Same breakdown with three-character PLU prefixes. Grouping, the position-47
                    ' test and the percentage rule are unchanged.
                    strSQLQuery = "
SELECT
    --ROW_NUMBER() OVER(ORDER BY SUBSTRING ( PdvCdx.PdvCdx_Plu, 1, 3 ) ASC) AS id,
    CAST(SUBSTRING ( PdvCdx.PdvCdx_Plu, 1, 3 ) AS INTEGER) AS category,
    'Categoria ' + SUBSTRING ( PdvCdx.PdvCdx_Plu, 1, 3 ) AS name,
    SUM ( PdvCdx.PdvCdx_Can ) AS qty,
    SUM ( PdvCdx.PdvCdx_Sub ) AS amount,
    SUM ( PdvCdx.PdvCdx_Sub + PdvCdx.PdvCdx_Iva ) * 100 / SUM ( SUM ( PdvCdx.PdvCdx_Sub + PdvCdx.PdvCdx_Iva ) ) OVER ( ) AS perct
FROM
    PdvCdx
    INNER JOIN PdvPlu ON PdvCdx.PdvCdx_Plu = PdvPlu.PdvPlu_Cve
WHERE
    ( NOT ( SUBSTRING ( PdvCdx.PdvCdx_Plu, 1, 2 ) >= '88' ) )
    AND ( NOT ( PdvCdx.PdvCdx_Vod = 'V' ) )
    AND ( NOT ( PdvCdx.PdvCdx_Fwd = 'f' ) )
    AND ( PdvCdx.PdvCdx_Loc LIKE @loc)
GROUP BY
    SUBSTRING ( PdvCdx.PdvCdx_Plu, 1, 3 ),
    SUBSTRING ( PdvPlu.PdvPlu_Vec, 47, 1 )
HAVING
    ( SUBSTRING ( PdvPlu.PdvPlu_Vec, 47, 1 ) = '0' )
    AND SUM ( PdvCdx.PdvCdx_Can ) > 0
ORDER BY
    category ASC;"

                    Using conn = New SqlConnection(mStrBDRepConn)
                        Using cmd = New SqlCommand(strSQLQuery, conn)
                            cmd.CommandType = CommandType.Text
                            cmd.Parameters.AddWithValue("@loc", If(loc, String.Empty))
                            Using dad = New SqlDataAdapter(cmd)
                                Await Task.Run(Function() dad.Fill(dtSubCat))
                            End Using
                        End Using
                    End Using
                End If

                If stats Then
                    ' Sales per PdvCdx_Pos value with its PdvPos_Des. The filters differ from the
                    ' category queries: PdvCdx_Fwd must equal '0', only PLUs starting with '889'
                    ' are excluded, and the inner JOIN drops lines whose terminal has no PdvPos
                    ' row.
                    strSQLQuery = "
SELECT
    PdvCdx.PdvCdx_Pos AS Pos,
    PdvPos.PdvPos_Des AS PosName,
    SUM ( PdvCdx.PdvCdx_Can ) AS PosPlusCount,
    SUM ( PdvCdx.PdvCdx_Sub ) AS PosPlusSub,
    SUM ( PdvCdx.PdvCdx_Iva ) AS PosPlusIva,
    SUM ( PdvCdx.PdvCdx_Sub + PdvCdx.PdvCdx_Iva ) AS PosPlusTotal,
    SUM ( PdvCdx.PdvCdx_Sub + PdvCdx.PdvCdx_Iva ) * 100 / SUM ( SUM ( PdvCdx.PdvCdx_Sub + PdvCdx.PdvCdx_Iva ) ) OVER ( ) AS PosPlusPercent
FROM
    PdvCdx
    JOIN PdvPos ON PdvCdx.PdvCdx_Pos = PdvPos.PdvPos_Cve
WHERE
    PdvCdx.PdvCdx_Vod NOT LIKE 'V' AND PdvCdx.PdvCdx_Fwd = '0' AND PdvCdx.PdvCdx_Plu NOT LIKE '889%' AND PdvCdx.PdvCdx_Loc LIKE @loc
GROUP BY
    PdvCdx.PdvCdx_Pos, PdvPos.PdvPos_Des
ORDER BY
    PdvCdx.PdvCdx_Pos ASC;"

                    Using conn = New SqlConnection(mStrBDRepConn)
                        Using cmd = New SqlCommand(strSQLQuery, conn)
                            cmd.CommandType = CommandType.Text
                            cmd.Parameters.AddWithValue("@loc", If(loc, String.Empty))
                            Using dad = New SqlDataAdapter(cmd)
                                Await Task.Run(Function() dad.Fill(dtVtaPos))
                            End Using
                        End Using
                    End Using
                End If

                'Obtiene el nombre de plu: Complete
                strSQLQuery = "SELECT * FROM PdvPlu"
                Dim dtPdvPlu2 As New DataTable
                Using cnx = New SqlConnection(mStrBDRepConn)
                    Using cmd = New SqlCommand(strSQLQuery, cnx)
                        cmd.CommandType = CommandType.Text
                        Using dad = New SqlDataAdapter(cmd)
                            'Volver al tipo original de dato y darle el mismo nombre
                            dad.FillSchema(Me.dtPdvPlu, SchemaType.Source)
                            'Para que muestre el tipo original de dato hay que cambiar en la tabla el valor de los datos.
                            If dtPdvPlu.Columns.Contains("PdvPlu_CanPlu") Then
                                ' PdvPlu_CanPlu is retyped after FillSchema and before Fill, the
                                ' only point where a DataColumn's type can still change, so Fill
                                ' stores its values as Int32.
                                dtPdvPlu.Columns("PdvPlu_CanPlu").DataType = GetType(System.Int32)
                            End If
                            Await Task.Run(Function() dad.Fill(Me.dtPdvPlu))
                        End Using
                    End Using
                End Using

                flg = "01,10....  PdvEmp"
                'Obtiene el nombre de cada empleado por el numero de cta
                strSQLQuery = "SELECT * FROM PdvEmp"

                Using cnx As New SqlConnection(mStrBDRepConn)
                    Using cmd As New SqlCommand(strSQLQuery, cnx)
                        cmd.CommandType = CommandType.Text
                        Using dad As New SqlDataAdapter(cmd)
                            dad.FillSchema(Me.dtPdvEmp, SchemaType.Source)
                            Await Task.Run(Function() dad.Fill(Me.dtPdvEmp))
                        End Using
                    End Using
                End Using
                'Obtiene el header de la cuenta: Opcional
                flg = "01,10....  PdvCta"

                ' The plain query returns every PdvCta column for the location. With stats it is
                ' replaced below by a query that adds employee and customer names through LEFT
                ' JOINs, so accounts without a matching row get NULL names.
                strSQLQuery = "SELECT * FROM PdvCta WHERE PdvCta_Loc Like @loc"

                If stats Then
                    strSQLQuery = "
DECLARE @sqlcmd VARCHAR(MAX)
if (select count(*) from INFORMATION_SCHEMA.COLUMNS  where TABLE_SCHEMA = 'dbo' AND TABLE_NAME = 'PdvCta' and (COLUMN_NAME = 'PdvCta_SubCalc' or COLUMN_NAME = 'PdvCta_IvaCalc' or COLUMN_NAME = 'PdvCta_StaWeb' or COLUMN_NAME = 'PdvCta_FecImp' or COLUMN_NAME = 'PdvCta_TarCer' or COLUMN_NAME = 'PdvCta_SalCer' or COLUMN_NAME = 'PdvCta_PagCer' or COLUMN_NAME = 'PdvCta_TarPun' or COLUMN_NAME = 'PdvCta_SalPun' or COLUMN_NAME = 'PdvCta_StaMan')) < 10
 begin
  SET @sqlcmd = '
SELECT
    PdvCta.PdvCta_Con,
    PdvCta.PdvCta_Hor,
    PdvCta.PdvCta_Fec,
    PdvCta.PdvCta_Pos,
    PdvCta.PdvCta_Cta,
    PdvCta.PdvCta_Per,
    PdvCta.PdvCta_Not,
    PdvCta.PdvCta_Abr,
    PdvCta.PdvCta_Cla,
    PdvCta.PdvCta_Cli,
    PdvCta.PdvCta_Sub,
    PdvCta.PdvCta_Iva,
    PdvCta.PdvCta_Cre,
    PdvCta.PdvCta_Cam,
    PdvCta.PdvCta_Caj,
    PdvCta.PdvCta_Fol,
    PdvCta.PdvCta_Loc,
    PdvCta.PdvCta_Hrc,
    PdvCta.PdvCta_Sta,
    PdvCta.PdvCta_Env,
    PdvCta.PdvCta_NomCta,
    PdvCta.PdvCta_NumImp,
    PdvCta.PdvCta_TipVxt,
    PdvCta.PdvCta_StaAbi,
    PdvCta.PdvCta_Pro,
    PdvCta.PdvCta_91,
    PdvCta.PdvCta_92,
    PdvCta.PdvCta_93,
    PdvCta.PdvCta_94,
    PdvCta.PdvCta_95,
    PdvCta.PdvCta_96,
    PdvCta.PdvCta_97,
    PdvCta.PdvCta_98,
    PdvCta.PdvCta_99,
    PdvCta.PdvCta_FolTxt,
    PdvCta.PdvCta_Dia,
    PdvCta.PdvCta_Tip,
    PdvCta.PdvCta_Hom,
    PdvCta.PdvCta_Fwd,
    PdvCta.PdvCta_Nota,
    PdvCta.PdvCta_StaEsEfe,
    PdvCta.PdvCta_NumPro,
    CAST(0 AS DECIMAL) AS PdvCta_SubCalc,
    CAST(0 AS DECIMAL) AS PdvCta_IvaCalc,
    CAST(0 AS INTEGER) AS PdvCta_StaWeb,
    NULL AS PdvCta_FecImp,
    NULL AS PdvCta_TarCer,
    CAST(0 AS DECIMAL) AS PdvCta_SalCer,
    CAST(0 AS DECIMAL) AS PdvCta_PagCer,
    NULL AS PdvCta_TarPun,
    CAST(0 AS DECIMAL) AS PdvCta_SalPun,
    CAST(0 AS INTEGER) AS PdvCta_StaMan,
    Abr.PdvEmp_NomL AS PdvCta_AbrNomL,
    Abr.PdvEmp_NomC AS PdvCta_AbrNomC,
    CAST(Abr.PdvEmp_Aut AS INTEGER) AS PdvCta_AbrAut,
    Caj.PdvEmp_NomL AS PdvCta_CajNomL,
    Caj.PdvEmp_NomC AS PdvCta_CajNomC,
    CAST(Caj.PdvEmp_Aut AS INTEGER) AS PdvCta_CajAut,
    Cli.PdvCli_Nom AS PdvCta_CliNom
FROM
    dbo.PdvCta
    LEFT JOIN dbo.PdvEmp AS Abr ON PdvCta.PdvCta_Abr = Abr.PdvEmp_Cve
    LEFT JOIN dbo.PdvEmp AS Caj ON PdvCta.PdvCta_Caj = Caj.PdvEmp_Cve
    LEFT JOIN dbo.PdvCli AS Cli ON PdvCta.PdvCta_Cli = Cli.PdvCli_Cve
WHERE
    PdvCta_Loc LIKE '" & loc & "'
ORDER BY
    PdvCta_Con ASC;'
 end
 else
 begin
 SET @sqlcmd = '
SELECT
    PdvCta.PdvCta_Con,
    PdvCta.PdvCta_Hor,
    PdvCta.PdvCta_Fec,
    PdvCta.PdvCta_Pos,
    PdvCta.PdvCta_Cta,
    PdvCta.PdvCta_Per,
    PdvCta.PdvCta_Not,
    PdvCta.PdvCta_Abr,
    PdvCta.PdvCta_Cla,
    PdvCta.PdvCta_Cli,
    PdvCta.PdvCta_Sub,
    PdvCta.PdvCta_Iva,
    PdvCta.PdvCta_Cre,
    PdvCta.PdvCta_Cam,
    PdvCta.PdvCta_Caj,
    PdvCta.PdvCta_Fol,
    PdvCta.PdvCta_Loc,
    PdvCta.PdvCta_Hrc,
    PdvCta.PdvCta_Sta,
    PdvCta.PdvCta_Env,
    PdvCta.PdvCta_NomCta,
    PdvCta.PdvCta_NumImp,
    PdvCta.PdvCta_TipVxt,
    PdvCta.PdvCta_StaAbi,
    PdvCta.PdvCta_Pro,
    PdvCta.PdvCta_91,
    PdvCta.PdvCta_92,
    PdvCta.PdvCta_93,
    PdvCta.PdvCta_94,
    PdvCta.PdvCta_95,
    PdvCta.PdvCta_96,
    PdvCta.PdvCta_97,
    PdvCta.PdvCta_98,
    PdvCta.PdvCta_99,
    PdvCta.PdvCta_FolTxt,
    PdvCta.PdvCta_Dia,
    PdvCta.PdvCta_Tip,
    PdvCta.PdvCta_Hom,
    PdvCta.PdvCta_Fwd,
    PdvCta.PdvCta_Nota,
    PdvCta.PdvCta_StaEsEfe,
    PdvCta.PdvCta_NumPro,
    PdvCta.PdvCta_SubCalc,
    PdvCta.PdvCta_IvaCalc,
    PdvCta.PdvCta_StaWeb,
    PdvCta.PdvCta_FecImp,
    PdvCta.PdvCta_TarCer,
    PdvCta.PdvCta_SalCer,
    PdvCta.PdvCta_PagCer,
    PdvCta.PdvCta_TarPun,
    PdvCta.PdvCta_SalPun,
    PdvCta.PdvCta_StaMan,
    Abr.PdvEmp_NomL AS PdvCta_AbrNomL,
    Abr.PdvEmp_NomC AS PdvCta_AbrNomC,
    CAST(Abr.PdvEmp_Aut AS INTEGER) AS PdvCta_AbrAut,
    Caj.PdvEmp_NomL AS PdvCta_CajNomL,
    Caj.PdvEmp_NomC AS PdvCta_CajNomC,
    CAST(Caj.PdvEmp_Aut AS INTEGER) AS PdvCta_CajAut,
    Cli.PdvCli_Nom AS PdvCta_CliNom
FROM
    dbo.PdvCta
    LEFT JOIN dbo.PdvEmp AS Abr ON PdvCta.PdvCta_Abr = Abr.PdvEmp_Cve
    LEFT JOIN dbo.PdvEmp AS Caj ON PdvCta.PdvCta_Caj = Caj.PdvEmp_Cve
    LEFT JOIN dbo.PdvCli AS Cli ON PdvCta.PdvCta_Cli = Cli.PdvCli_Cve
WHERE
    PdvCta_Loc LIKE '" & loc & "'
ORDER BY
    PdvCta_Con ASC;'
 end

 EXEC(@sqlcmd); "

                    ' INFORMATION_SCHEMA is checked for ten newer PdvCta columns. Fewer than ten
                    ' selects the query that substitutes constants (0 or NULL) for all ten, so
                    ' both variants return the same column names. For example, a table with seven
                    ' of the ten still gets the constant version.
                    Dim dtFillHeaders As New DataTable

                    Using cnx As New SqlConnection(mStrBDRepConn)
                        Using cmd As New SqlCommand("select * from INFORMATION_SCHEMA.COLUMNS  where TABLE_SCHEMA = 'dbo' AND TABLE_NAME = 'PdvCta' and (COLUMN_NAME = 'PdvCta_SubCalc' or COLUMN_NAME = 'PdvCta_IvaCalc' or COLUMN_NAME = 'PdvCta_StaWeb' or COLUMN_NAME = 'PdvCta_FecImp' or COLUMN_NAME = 'PdvCta_TarCer' or COLUMN_NAME = 'PdvCta_SalCer' or COLUMN_NAME = 'PdvCta_PagCer' or COLUMN_NAME = 'PdvCta_TarPun' or COLUMN_NAME = 'PdvCta_SalPun' or COLUMN_NAME = 'PdvCta_StaMan')", cnx)
                            cmd.CommandType = CommandType.Text
                            Using dad As New SqlDataAdapter(cmd)
                                dad.FillSchema(dtFillHeaders, SchemaType.Source)
                                Await Task.Run(Function() dad.Fill(dtFillHeaders))
                            End Using
                        End Using
                    End Using

                    flg = "01,10,11....  PdvCta"
                    ' The probe returns one row per column found, so Rows.Count is how many of the
                    ' ten exist.
                    If dtFillHeaders.Rows.Count < 10 Then
                        strSQLQuery = "
SELECT
    PdvCta.PdvCta_Con,
    PdvCta.PdvCta_Hor,
    PdvCta.PdvCta_Fec,
    PdvCta.PdvCta_Pos,
    PdvCta.PdvCta_Cta,
    PdvCta.PdvCta_Per,
    PdvCta.PdvCta_Not,
    PdvCta.PdvCta_Abr,
    PdvCta.PdvCta_Cla,
    PdvCta.PdvCta_Cli,
    PdvCta.PdvCta_Sub,
    PdvCta.PdvCta_Iva,
    PdvCta.PdvCta_Cre,
    PdvCta.PdvCta_Cam,
    PdvCta.PdvCta_Caj,
    PdvCta.PdvCta_Fol,
    PdvCta.PdvCta_Loc,
    PdvCta.PdvCta_Hrc,
    PdvCta.PdvCta_Sta,
    PdvCta.PdvCta_Env,
    PdvCta.PdvCta_NomCta,
    PdvCta.PdvCta_NumImp,
    PdvCta.PdvCta_TipVxt,
    PdvCta.PdvCta_StaAbi,
    PdvCta.PdvCta_Pro,
    PdvCta.PdvCta_91,
    PdvCta.PdvCta_92,
    PdvCta.PdvCta_93,
    PdvCta.PdvCta_94,
    PdvCta.PdvCta_95,
    PdvCta.PdvCta_96,
    PdvCta.PdvCta_97,
    PdvCta.PdvCta_98,
    PdvCta.PdvCta_99,
    PdvCta.PdvCta_FolTxt,
    PdvCta.PdvCta_Dia,
    PdvCta.PdvCta_Tip,
    PdvCta.PdvCta_Hom,
    PdvCta.PdvCta_Fwd,
    PdvCta.PdvCta_Nota,
    PdvCta.PdvCta_StaEsEfe,
    PdvCta.PdvCta_NumPro,
    CAST(0 AS DECIMAL) AS PdvCta_SubCalc,
    CAST(0 AS DECIMAL) AS PdvCta_IvaCalc,
    CAST(0 AS INTEGER) AS PdvCta_StaWeb,
    NULL AS PdvCta_FecImp,
    CAST(NULL AS VARCHAR) AS PdvCta_TarCer,
    CAST(0 AS DECIMAL) AS PdvCta_SalCer,
    CAST(0 AS DECIMAL) AS PdvCta_PagCer,
    CAST(NULL AS VARCHAR) AS PdvCta_TarPun,
    CAST(0 AS DECIMAL) AS PdvCta_SalPun,
    CAST(0 AS VARCHAR) AS PdvCta_StaMan,
    Abr.PdvEmp_NomL AS PdvCta_AbrNomL,
    Abr.PdvEmp_NomC AS PdvCta_AbrNomC,
    CAST(Abr.PdvEmp_Aut AS INTEGER) AS PdvCta_AbrAut,
    Caj.PdvEmp_NomL AS PdvCta_CajNomL,
    Caj.PdvEmp_NomC AS PdvCta_CajNomC,
    CAST(Caj.PdvEmp_Aut AS INTEGER) AS PdvCta_CajAut,
    Cli.PdvCli_Nom AS PdvCta_CliNom
FROM
    dbo.PdvCta
    LEFT JOIN dbo.PdvEmp AS Abr ON PdvCta.PdvCta_Abr = Abr.PdvEmp_Cve
    LEFT JOIN dbo.PdvEmp AS Caj ON PdvCta.PdvCta_Caj = Caj.PdvEmp_Cve
    LEFT JOIN dbo.PdvCli AS Cli ON PdvCta.PdvCta_Cli = Cli.PdvCli_Cve
WHERE
    PdvCta_Loc LIKE @loc
ORDER BY
    PdvCta_Con ASC;"
                    Else
                        strSQLQuery = "
SELECT
    PdvCta.PdvCta_Con,
    PdvCta.PdvCta_Hor,
    PdvCta.PdvCta_Fec,
    PdvCta.PdvCta_Pos,
    PdvCta.PdvCta_Cta,
    PdvCta.PdvCta_Per,
    PdvCta.PdvCta_Not,
    PdvCta.PdvCta_Abr,
    PdvCta.PdvCta_Cla,
    PdvCta.PdvCta_Cli,
    PdvCta.PdvCta_Sub,
    PdvCta.PdvCta_Iva,
    PdvCta.PdvCta_Cre,
    PdvCta.PdvCta_Cam,
    PdvCta.PdvCta_Caj,
    PdvCta.PdvCta_Fol,
    PdvCta.PdvCta_Loc,
    PdvCta.PdvCta_Hrc,
    PdvCta.PdvCta_Sta,
    PdvCta.PdvCta_Env,
    PdvCta.PdvCta_NomCta,
    PdvCta.PdvCta_NumImp,
    PdvCta.PdvCta_TipVxt,
    PdvCta.PdvCta_StaAbi,
    PdvCta.PdvCta_Pro,
    PdvCta.PdvCta_91,
    PdvCta.PdvCta_92,
    PdvCta.PdvCta_93,
    PdvCta.PdvCta_94,
    PdvCta.PdvCta_95,
    PdvCta.PdvCta_96,
    PdvCta.PdvCta_97,
    PdvCta.PdvCta_98,
    PdvCta.PdvCta_99,
    PdvCta.PdvCta_FolTxt,
    PdvCta.PdvCta_Dia,
    PdvCta.PdvCta_Tip,
    PdvCta.PdvCta_Hom,
    PdvCta.PdvCta_Fwd,
    PdvCta.PdvCta_Nota,
    PdvCta.PdvCta_StaEsEfe,
    PdvCta.PdvCta_NumPro,
    PdvCta.PdvCta_SubCalc,
    PdvCta.PdvCta_IvaCalc,
    PdvCta.PdvCta_StaWeb,
    PdvCta.PdvCta_FecImp,
    PdvCta.PdvCta_TarCer,
    PdvCta.PdvCta_SalCer,
    PdvCta.PdvCta_PagCer,
    PdvCta.PdvCta_TarPun,
    PdvCta.PdvCta_SalPun,
    PdvCta.PdvCta_StaMan,
    Abr.PdvEmp_NomL AS PdvCta_AbrNomL,
    Abr.PdvEmp_NomC AS PdvCta_AbrNomC,
    CAST(Abr.PdvEmp_Aut AS INTEGER) AS PdvCta_AbrAut,
    Caj.PdvEmp_NomL AS PdvCta_CajNomL,
    Caj.PdvEmp_NomC AS PdvCta_CajNomC,
    CAST(Caj.PdvEmp_Aut AS INTEGER) AS PdvCta_CajAut,
    Cli.PdvCli_Nom AS PdvCta_CliNom
FROM
    dbo.PdvCta
    LEFT JOIN dbo.PdvEmp AS Abr ON PdvCta.PdvCta_Abr = Abr.PdvEmp_Cve
    LEFT JOIN dbo.PdvEmp AS Caj ON PdvCta.PdvCta_Caj = Caj.PdvEmp_Cve
    LEFT JOIN dbo.PdvCli AS Cli ON PdvCta.PdvCta_Cli = Cli.PdvCli_Cve
WHERE
    PdvCta_Loc LIKE @loc
ORDER BY
    PdvCta_Con ASC;"
                    End If

                End If

                ' FillSchema copies column types, lengths, read-only flags and any primary key the
                ' source reports. When a key is present, Fill updates rows with a matching key
                ' instead of appending duplicates.
                Using cnx As New SqlConnection(mStrBDRepConn)
                    Using cmd As New SqlCommand(strSQLQuery, cnx)
                        cmd.CommandType = CommandType.Text
                        cmd.Parameters.AddWithValue("@loc", If(loc, String.Empty))
                        Using dad As New SqlDataAdapter(cmd)
                            dad.FillSchema(Me.dtPdvCta, SchemaType.Source)
                            Await Task.Run(Function() dad.Fill(Me.dtPdvCta))
                        End Using
                    End Using
                End Using

                'Llena la tabla PdvCdx
                flg = "01,10....  PdvCdx"
                strSQLQuery = "SELECT * FROM PdvCdx WHERE PdvCdx_Loc LIKE @loc"

                If stats Then
                    ' The PdvCdx probe counts six newer columns. Below 4, all six are constants
                    ' and PdvIva is not joined. At 4 or 5, TabIva, SubCalc, IvaCalc and DscCalc
                    ' are read and PdvIva is joined for the rate, while DscPlu and AutDsc stay
                    ' constants. At 6 every column is read. Only the count is checked, not which
                    ' columns were found.
                    Dim dtFillDetails As New DataTable
                    Using cnx As New SqlConnection(mStrBDRepConn)
                        Using cmd As New SqlCommand("select * from INFORMATION_SCHEMA.COLUMNS  where TABLE_SCHEMA = 'dbo' AND TABLE_NAME = 'PdvCdx' and (COLUMN_NAME = 'PdvCdx_SubCalc' or COLUMN_NAME = 'PdvCdx_IvaCalc' or COLUMN_NAME = 'PdvCdx_DscCalc' or COLUMN_NAME = 'PdvCdx_TabIva' or COLUMN_NAME = 'PdvCdx_DscPlu' or COLUMN_NAME = 'PdvCdx_AutDsc')", cnx)
                            cmd.CommandType = CommandType.Text
                            Using dad As New SqlDataAdapter(cmd)
                                dad.FillSchema(dtFillDetails, SchemaType.Source)
                                Await Task.Run(Function() dad.Fill(dtFillDetails))
                            End Using
                        End Using
                    End Using
                    Dim iCntDetalle As Integer = dtFillDetails.Rows.Count

                    If iCntDetalle < 4 Then
                        ' The constants keep the column list identical to the full query: '0' for
                        ' TabIva, 0 for the calculated amounts, the rate and DscPlu, and '' for
                        ' AutDsc.
                        strSQLQuery = "
SELECT
    PdvCdx.PdvCdx_Cve,
    PdvCdx.PdvCdx_Ptr,
    PdvCdx.PdvCdx_Hor,
    PdvCdx.PdvCdx_Fec,
    PdvCdx.PdvCdx_Pos,
    PdvCdx.PdvCdx_Cta,
    PdvCdx.PdvCdx_Not,
    PdvCdx.PdvCdx_StaEnv,
    PdvCdx.PdvCdx_Can,
    PdvCdx.PdvCdx_Uni,
    PdvCdx.PdvCdx_Sub,
    PdvCdx.PdvCdx_Vod,
    PdvCdx.PdvCdx_GteCanc,
    PdvCdx.PdvCdx_HorCanc,
    PdvCdx.PdvCdx_Plu,
    PdvCdx.PdvCdx_Iva,
    PdvCdx.PdvCdx_Abr,
    PdvCdx.PdvCdx_Ord,
    PdvCdx.PdvCdx_Loc,
    PdvCdx.PdvCdx_Mca,
    PdvCdx.Pdvcdx_Reo,
    PdvCdx.PdvCdx_NomL,
    PdvCdx.PdvCdx_NomC,
    PdvCdx.PdvCdx_VodImp,
    PdvCdx.PdvCdx_StaAbi,
    PdvCdx.PdvCdx_Fwd,
    PdvCdx.PdvCdx_Sku,
    PdvCdx.PdvCdx_NumVen,
    PdvCdx.PdvCdx_Bono,
    PdvCdx.PdvCdx_StaCort,
    '0' AS PdvCdx_TabIva,
    CAST(0 AS DECIMAL) AS PdvCdx_SubCalc,
    CAST(0 AS DECIMAL) AS PdvCdx_IvaCalc,
    CAST(0 AS DECIMAL) AS PdvCdx_DscCalc,
    Abr.PdvEmp_NomL AS PdvCdx_AbrNomL,
    Abr.PdvEmp_NomC AS PdvCdx_AbrNomC,
    CAST(Abr.PdvEmp_Aut AS INTEGER) AS PdvCdx_AbrAut,
    Ord.PdvEmp_NomL AS PdvCdx_OrdNomL,
    Ord.PdvEmp_NomC AS PdvCdx_OrdNomC,
    CAST(Ord.PdvEmp_Aut AS INTEGER) AS PdvCdx_OrdAut,
    GteCanc.PdvEmp_NomL AS PdvCdx_GteCancNomL,
    GteCanc.PdvEmp_NomC AS PdvCdx_GteCancNomC,
    CAST(GteCanc.PdvEmp_Aut AS INTEGER) AS PdvCdx_GteCancAut,
    Mca.PdvMca_Des AS PdvCdx_McaDes,
    Sku.PdvSku_NomL AS PdvCdx_SkuNomL,
    Sku.PdvSku_NomC AS PdvCdx_SkuNomC,
    CAST(0 AS DECIMAL) AS PdvCdx_TabIvaPorc,
    CAST(Plu.PdvPlu_Mod AS INT) AS PdvCdx_PluMod,
    CAST(0 AS DECIMAL) AS PdvCdx_DscPlu,
    '' AS PdvCdx_AutDsc
FROM
    PdvCdx
    LEFT JOIN dbo.PdvEmp AS Abr ON PdvCdx.PdvCdx_Abr = Abr.PdvEmp_Cve
    LEFT JOIN dbo.PdvEmp AS Ord ON PdvCdx.PdvCdx_Ord = Ord.PdvEmp_Cve
    LEFT JOIN dbo.PdvEmp AS GteCanc ON PdvCdx.PdvCdx_GteCanc = GteCanc.PdvEmp_Cve
    LEFT JOIN dbo.PdvMca AS Mca ON PdvCdx.PdvCdx_Mca = Mca.PdvMca_Cve
    LEFT JOIN dbo.PdvSku AS Sku ON PdvCdx.PdvCdx_Sku = Sku.PdvSku_Cve
    LEFT JOIN dbo.PdvPlu AS Plu ON PdvCdx.PdvCdx_Plu = Plu.PdvPlu_Cve
WHERE
    PdvCdx_Loc LIKE @loc
ORDER BY
    PdvCdx_Cve ASC"
                    ElseIf iCntDetalle < 6 Then
                        strSQLQuery = "
SELECT
    PdvCdx.PdvCdx_Cve,
    PdvCdx.PdvCdx_Ptr,
    PdvCdx.PdvCdx_Hor,
    PdvCdx.PdvCdx_Fec,
    PdvCdx.PdvCdx_Pos,
    PdvCdx.PdvCdx_Cta,
    PdvCdx.PdvCdx_Not,
    PdvCdx.PdvCdx_StaEnv,
    PdvCdx.PdvCdx_Can,
    PdvCdx.PdvCdx_Uni,
    PdvCdx.PdvCdx_Sub,
    PdvCdx.PdvCdx_Vod,
    PdvCdx.PdvCdx_GteCanc,
    PdvCdx.PdvCdx_HorCanc,
    PdvCdx.PdvCdx_Plu,
    PdvCdx.PdvCdx_Iva,
    PdvCdx.PdvCdx_Abr,
    PdvCdx.PdvCdx_Ord,
    PdvCdx.PdvCdx_Loc,
    PdvCdx.PdvCdx_Mca,
    PdvCdx.Pdvcdx_Reo,
    PdvCdx.PdvCdx_NomL,
    PdvCdx.PdvCdx_NomC,
    PdvCdx.PdvCdx_VodImp,
    PdvCdx.PdvCdx_StaAbi,
    PdvCdx.PdvCdx_Fwd,
    PdvCdx.PdvCdx_Sku,
    PdvCdx.PdvCdx_NumVen,
    PdvCdx.PdvCdx_Bono,
    PdvCdx.PdvCdx_StaCort,
    PdvCdx.PdvCdx_TabIva,
    PdvCdx.PdvCdx_SubCalc,
    PdvCdx.PdvCdx_IvaCalc,
    PdvCdx.PdvCdx_DscCalc,
    Abr.PdvEmp_NomL AS PdvCdx_AbrNomL,
    Abr.PdvEmp_NomC AS PdvCdx_AbrNomC,
    CAST(Abr.PdvEmp_Aut AS INTEGER) AS PdvCdx_AbrAut,
    Ord.PdvEmp_NomL AS PdvCdx_OrdNomL,
    Ord.PdvEmp_NomC AS PdvCdx_OrdNomC,
    CAST(Ord.PdvEmp_Aut AS INTEGER) AS PdvCdx_OrdAut,
    GteCanc.PdvEmp_NomL AS PdvCdx_GteCancNomL,
    GteCanc.PdvEmp_NomC AS PdvCdx_GteCancNomC,
    CAST(GteCanc.PdvEmp_Aut AS INTEGER) AS PdvCdx_GteCancAut,
    Mca.PdvMca_Des AS PdvCdx_McaDes,
    Sku.PdvSku_NomL AS PdvCdx_SkuNomL,
    Sku.PdvSku_NomC AS PdvCdx_SkuNomC,
    COALESCE(TabIva.PdvIva_Porc, 0) AS PdvCdx_TabIvaPorc,
    CAST(Plu.PdvPlu_Mod AS INT) AS PdvCdx_PluMod,
    CAST(0 AS DECIMAL) AS PdvCdx_DscPlu,
    '' AS PdvCdx_AutDsc
FROM
    PdvCdx
    LEFT JOIN dbo.PdvEmp AS Abr ON PdvCdx.PdvCdx_Abr = Abr.PdvEmp_Cve
    LEFT JOIN dbo.PdvEmp AS Ord ON PdvCdx.PdvCdx_Ord = Ord.PdvEmp_Cve
    LEFT JOIN dbo.PdvEmp AS GteCanc ON PdvCdx.PdvCdx_GteCanc = GteCanc.PdvEmp_Cve
    LEFT JOIN dbo.PdvMca AS Mca ON PdvCdx.PdvCdx_Mca = Mca.PdvMca_Cve
    LEFT JOIN dbo.PdvSku AS Sku ON PdvCdx.PdvCdx_Sku = Sku.PdvSku_Cve
    LEFT JOIN dbo.PdvIva AS TabIva ON PdvCdx.PdvCdx_TabIva = TabIva.PdvIva_Cve
    LEFT JOIN dbo.PdvPlu AS Plu ON PdvCdx.PdvCdx_Plu = Plu.PdvPlu_Cve
WHERE
    PdvCdx_Loc LIKE @loc
ORDER BY
    PdvCdx_Cve ASC"
                    Else
                        strSQLQuery = "
SELECT
    PdvCdx.PdvCdx_Cve,
    PdvCdx.PdvCdx_Ptr,
    PdvCdx.PdvCdx_Hor,
    PdvCdx.PdvCdx_Fec,
    PdvCdx.PdvCdx_Pos,
    PdvCdx.PdvCdx_Cta,
    PdvCdx.PdvCdx_Not,
    PdvCdx.PdvCdx_StaEnv,
    PdvCdx.PdvCdx_Can,
    PdvCdx.PdvCdx_Uni,
    PdvCdx.PdvCdx_Sub,
    PdvCdx.PdvCdx_Vod,
    PdvCdx.PdvCdx_GteCanc,
    PdvCdx.PdvCdx_HorCanc,
    PdvCdx.PdvCdx_Plu,
    PdvCdx.PdvCdx_Iva,
    PdvCdx.PdvCdx_Abr,
    PdvCdx.PdvCdx_Ord,
    PdvCdx.PdvCdx_Loc,
    PdvCdx.PdvCdx_Mca,
    PdvCdx.Pdvcdx_Reo,
    PdvCdx.PdvCdx_NomL,
    PdvCdx.PdvCdx_NomC,
    PdvCdx.PdvCdx_VodImp,
    PdvCdx.PdvCdx_StaAbi,
    PdvCdx.PdvCdx_Fwd,
    PdvCdx.PdvCdx_Sku,
    PdvCdx.PdvCdx_NumVen,
    PdvCdx.PdvCdx_Bono,
    PdvCdx.PdvCdx_StaCort,
    PdvCdx.PdvCdx_TabIva,
    PdvCdx.PdvCdx_SubCalc,
    PdvCdx.PdvCdx_IvaCalc,
    PdvCdx.PdvCdx_DscCalc,
    Abr.PdvEmp_NomL AS PdvCdx_AbrNomL,
    Abr.PdvEmp_NomC AS PdvCdx_AbrNomC,
    CAST(Abr.PdvEmp_Aut AS INTEGER) AS PdvCdx_AbrAut,
    Ord.PdvEmp_NomL AS PdvCdx_OrdNomL,
    Ord.PdvEmp_NomC AS PdvCdx_OrdNomC,
    CAST(Ord.PdvEmp_Aut AS INTEGER) AS PdvCdx_OrdAut,
    GteCanc.PdvEmp_NomL AS PdvCdx_GteCancNomL,
    GteCanc.PdvEmp_NomC AS PdvCdx_GteCancNomC,
    CAST(GteCanc.PdvEmp_Aut AS INTEGER) AS PdvCdx_GteCancAut,
    Mca.PdvMca_Des AS PdvCdx_McaDes,
    Sku.PdvSku_NomL AS PdvCdx_SkuNomL,
    Sku.PdvSku_NomC AS PdvCdx_SkuNomC,
    COALESCE(TabIva.PdvIva_Porc, 0) AS PdvCdx_TabIvaPorc,
    CAST(Plu.PdvPlu_Mod AS INT) AS PdvCdx_PluMod,
    PdvCdx_DscPlu,
    PdvCdx_AutDsc
FROM
    PdvCdx
    LEFT JOIN dbo.PdvEmp AS Abr ON PdvCdx.PdvCdx_Abr = Abr.PdvEmp_Cve
    LEFT JOIN dbo.PdvEmp AS Ord ON PdvCdx.PdvCdx_Ord = Ord.PdvEmp_Cve
    LEFT JOIN dbo.PdvEmp AS GteCanc ON PdvCdx.PdvCdx_GteCanc = GteCanc.PdvEmp_Cve
    LEFT JOIN dbo.PdvMca AS Mca ON PdvCdx.PdvCdx_Mca = Mca.PdvMca_Cve
    LEFT JOIN dbo.PdvSku AS Sku ON PdvCdx.PdvCdx_Sku = Sku.PdvSku_Cve
    LEFT JOIN dbo.PdvIva AS TabIva ON PdvCdx.PdvCdx_TabIva = TabIva.PdvIva_Cve
    LEFT JOIN dbo.PdvPlu AS Plu ON PdvCdx.PdvCdx_Plu = Plu.PdvPlu_Cve
WHERE
    PdvCdx_Loc LIKE @loc
ORDER BY
    PdvCdx_Cve ASC"
                    End If
                End If

                flg = "01,10,11....  PdvCdx"

                'Returns dtPdvCdx as dataTable
                'Each row has the information of each product in the order

                Using cnx As New SqlConnection(mStrBDRepConn)
                    Using cmd As New SqlCommand(strSQLQuery, cnx)
                        cmd.CommandType = CommandType.Text
                        cmd.Parameters.AddWithValue("@loc", If(loc, String.Empty))
                        Using dad As New SqlDataAdapter(cmd)
                            dad.FillSchema(Me.dtPdvCdx, SchemaType.Source)
                            Await Task.Run(Function() dad.Fill(Me.dtPdvCdx))
                        End Using
                    End Using
                End Using

                flg = "01,10....  PdvPag"
                strSQLQuery = "SELECT * FROM PdvPag WHERE PdvPag_Loc LIKE @loc"

                'Llena la tabla PdvPag
                If stats Then
                    ' With stats, payments gain employee names. PdvPag_IsForeignCurrency starts at
                    ' 0 and is set later from PluMonExt. PdvPag_Conversion is PdvPag_Imp divided
                    ' by PdvPag_Tca as DECIMAL(10,2): 200 and 20 give 10.00. A zero Tca becomes
                    ' NULL through NULLIF, so COALESCE returns 0.
                    strSQLQuery = "
SELECT
    PdvPag.PdvPag_Con,
    PdvPag.PdvPag_Ptr,
    PdvPag.PdvPag_Hor,
    PdvPag.PdvPag_Fec,
    PdvPag.PdvPag_Pos,
    PdvPag.PdvPag_Cta,
    PdvPag.PdvPag_Not,
    PdvPag.PdvPag_StaEnv,
    PdvPag.PdvPag_Abr,
    PdvPag.PdvPag_Ord,
    PdvPag.PdvPag_Loc,
    PdvPag.PdvPag_Plu,
    PdvPag.PdvPag_NomL,
    PdvPag.PdvPag_NomC,
    PdvPag.PdvPag_Imp,
    PdvPag.PdvPag_Pro,
    PdvPag.PdvPag_Tca,
    PdvPag.PdvPag_Nota,
    PdvPag.PdvPag_Ext,
    Abr.PdvEmp_NomL AS PdvPag_AbrNomL,
    Abr.PdvEmp_NomC AS PdvPag_AbrNomC,
    CAST(Abr.PdvEmp_Aut AS INTEGER) AS PdvPag_AbrAut,
    Ord.PdvEmp_NomL AS PdvPag_OrdNomL,
    Ord.PdvEmp_NomC AS PdvPag_OrdNomC,
    CAST(Ord.PdvEmp_Aut AS INTEGER) AS PdvPag_OrdAut,
    CAST(0 AS INTEGER) AS PdvPag_IsForeignCurrency,
    CAST(COALESCE((PdvPag.PdvPag_Imp / NULLIF(PdvPag.PdvPag_Tca, 0)),0) AS DECIMAL(10,2)) AS PdvPag_Conversion
FROM
    dbo.PdvPag
    LEFT JOIN dbo.PdvEmp AS Abr ON PdvPag.PdvPag_Abr = Abr.PdvEmp_Cve
    LEFT JOIN dbo.PdvEmp AS Ord ON PdvPag.PdvPag_Ord = Ord.PdvEmp_Cve
WHERE
    PdvPag_Loc LIKE @loc
ORDER BY
    PdvPag_Con ASC"
                End If

                Using cnx As New SqlConnection(mStrBDRepConn)
                    Using cmd As New SqlCommand(strSQLQuery, cnx)
                        cmd.CommandType = CommandType.Text
                        cmd.Parameters.AddWithValue("@loc", If(loc, String.Empty))
                        Using dad As New SqlDataAdapter(cmd)
                            dad.FillSchema(Me.dtPdvPag, SchemaType.Source)
                            ' Payments are filled with whichever query was chosen above; both
                            ' filter by location.
                            Await Task.Run(Function() dad.Fill(Me.dtPdvPag))
                        End Using
                    End Using
                End Using

                flg = "01,10....  PdvPos"

                'Tabla llena el catalogo de puntos de venta para poder interpretar la terminal
                strSQLQuery = "SELECT * FROM PdvPos WHERE PdvPos_Loc LIKE @loc"

                Using cnx As New SqlConnection(mStrBDRepConn)
                    Using cmd As New SqlCommand(strSQLQuery, cnx)
                        cmd.CommandType = CommandType.Text
                        cmd.Parameters.AddWithValue("@loc", If(loc, String.Empty))
                        Using dad As New SqlDataAdapter(cmd)
                            dad.FillSchema(Me.dtPdvPos, SchemaType.Source)
                            Await Task.Run(Function() dad.Fill(Me.dtPdvPos))
                        End Using
                    End Using
                End Using

                'PdvMca
                flg = "01,10....  PdvMca"
                ' From here the catalog tables load every row ordered by their key, without a
                ' location filter; only PdvPos above is filtered by loc.
                strSQLQuery = "SELECT * FROM PdvMca ORDER BY PdvMca_Cve"

                Using cnx As New SqlConnection(mStrBDRepConn)
                    Using cmd As New SqlCommand(strSQLQuery, cnx)
                        cmd.CommandType = CommandType.Text
                        Using dad As New SqlDataAdapter(cmd)
                            dad.FillSchema(Me.dtPdvMca, SchemaType.Source)
                            Await Task.Run(Function() dad.Fill(Me.dtPdvMca))
                        End Using
                    End Using
                End Using

                flg = "01,10....  PdvTip"
                strSQLQuery = "SELECT * FROM PdvTip ORDER BY PdvTip_Cve"

                Using cnx As New SqlConnection(mStrBDRepConn)
                    Using cmd As New SqlCommand(strSQLQuery, cnx)
                        cmd.CommandType = CommandType.Text
                        Using dad As New SqlDataAdapter(cmd)
                            dad.FillSchema(Me.dtPdvTip, SchemaType.Source)
                            Await Task.Run(Function() dad.Fill(Me.dtPdvTip))
                        End Using
                    End Using
                End Using

                flg = "01,10....  PdvTpo"
                ' PdvTpo columns are renamed Clave and Tipo and stored in dtRep026, named Rep026
                ' later.
                strSQLQuery = "SELECT PdvTpo_Cve as Clave, PdvTpo_Des as Tipo FROM PdvTpo ORDER BY PdvTpo_Cve"

                Using cnx As New SqlConnection(mStrBDRepConn)
                    Using cmd As New SqlCommand(strSQLQuery, cnx)
                        cmd.CommandType = CommandType.Text
                        Using dad As New SqlDataAdapter(cmd)
                            dad.FillSchema(Me.dtRep026, SchemaType.Source)
                            Await Task.Run(Function() dad.Fill(Me.dtRep026))
                        End Using
                    End Using
                End Using

                flg = "01,10....  PdvIva"
                strSQLQuery = "SELECT * FROM PdvIva ORDER BY PdvIva_Cve"

                Using cnx As New SqlConnection(mStrBDRepConn)
                    Using cmd As New SqlCommand(strSQLQuery, cnx)
                        cmd.CommandType = CommandType.Text
                        Using dad As New SqlDataAdapter(cmd)
                            dad.FillSchema(Me.dtPdvIva, SchemaType.Source)
                            Await Task.Run(Function() dad.Fill(Me.dtPdvIva))
                        End Using
                    End Using
                End Using

                flg = "01,10....  PdvLoc"
                strSQLQuery = "SELECT * FROM PdvLoc ORDER BY PdvLoc_Cve"

                Using cnx As New SqlConnection(mStrBDRepConn)
                    Using cmd As New SqlCommand(strSQLQuery, cnx)
                        cmd.CommandType = CommandType.Text
                        Using dad As New SqlDataAdapter(cmd)
                            dad.FillSchema(Me.dtPdvLoc, SchemaType.Source)
                            Await Task.Run(Function() dad.Fill(Me.dtPdvLoc))
                        End Using
                    End Using
                End Using

                flg = "01,10....  PdvDat"
                strSQLQuery = "SELECT * FROM PdvDat ORDER BY PdvDat_Cve"

                Using cnx As New SqlConnection(mStrBDRepConn)
                    Using cmd As New SqlCommand(strSQLQuery, cnx)
                        cmd.CommandType = CommandType.Text
                        Using dad As New SqlDataAdapter(cmd)
                            dad.FillSchema(Me.dtPdvDat, SchemaType.Source)
                            Await Task.Run(Function() dad.Fill(Me.dtPdvDat))
                        End Using
                    End Using
                End Using

                flg = "01,10....  PdvSku"
                strSQLQuery = "SELECT * FROM PdvSku ORDER BY PdvSku_Cve"

                Using cnx As New SqlConnection(mStrBDRepConn)
                    Using cmd As New SqlCommand(strSQLQuery, cnx)
                        cmd.CommandType = CommandType.Text
                        Using dad As New SqlDataAdapter(cmd)
                            dad.FillSchema(Me.dtPdvSku, SchemaType.Source)
                            Await Task.Run(Function() dad.Fill(Me.dtPdvSku))
                        End Using
                    End Using
                End Using

                flg = "01,10....  PdvTbc"
                strSQLQuery = "SELECT * FROM PdvTbc ORDER BY PdvTbc_Cve"

                Using cnx As New SqlConnection(mStrBDRepConn)
                    Using cmd As New SqlCommand(strSQLQuery, cnx)
                        cmd.CommandType = CommandType.Text
                        Using dad As New SqlDataAdapter(cmd)
                            dad.FillSchema(Me.dtPdvTbc, SchemaType.Source)
                            Await Task.Run(Function() dad.Fill(Me.dtPdvTbc))
                        End Using
                    End Using
                End Using

                flg = "01,10....  PdvTbt"
                strSQLQuery = "SELECT * FROM PdvTbt ORDER BY PdvTbt_Cve"

                Using cnx As New SqlConnection(mStrBDRepConn)
                    Using cmd As New SqlCommand(strSQLQuery, cnx)
                        cmd.CommandType = CommandType.Text
                        Using dad As New SqlDataAdapter(cmd)
                            dad.FillSchema(Me.dtPdvTbt, SchemaType.Source)
                            Await Task.Run(Function() dad.Fill(Me.dtPdvTbt))
                        End Using
                    End Using
                End Using

                flg = "01,10....  PdvPag 2"
                strSQLQuery = "
SELECT
    PdvPag_Plu,
    PdvPag_NomL,
    COUNT ( PdvPag_Plu ) AS Cantidad,
    SUM ( PdvPag_Imp ) AS Importe,
    SUM ( PdvPag_Pro ) AS propina
FROM
    PdvPag
WHERE
    PdvPag_Loc LIKE @loc
GROUP BY
    PdvPag_Plu,
    PdvPag_NomL
ORDER BY
    PdvPag_Plu ASC"

                ' Payments are grouped by PLU and name, counting only payments whose PdvPag_Ptr
                ' matches a PdvCta_Con with PdvCta_StaAbi '1'. The filter is on the joined table,
                ' so payments without a matching account drop out, as with an inner join.
                strSQLQuery = "
SELECT
    PdvPag.PdvPag_Plu,
    PdvPag.PdvPag_NomL,
    COUNT ( PdvPag.PdvPag_Plu ) AS Cantidad,
    SUM ( PdvPag.PdvPag_Imp ) AS Importe,
    SUM ( PdvPag.PdvPag_Pro ) AS propina
FROM
    dbo.PdvPag
    LEFT JOIN dbo.PdvCta ON PdvPag.PdvPag_Ptr = PdvCta.PdvCta_Con
WHERE
    PdvPag_Loc LIKE @loc
    AND PdvCta.PdvCta_StaAbi LIKE '1'
GROUP BY
    PdvPag.PdvPag_Plu,
    PdvPag.PdvPag_NomL
ORDER BY
    PdvPag.PdvPag_Plu ASC"

                If stats Then
                    ' With stats, the account-status filter is dropped, so every payment for the
                    ' location is counted. PropinaCount counts payments whose PdvPag_Pro is above
                    ' zero. The last two columns are constants.
                    strSQLQuery = "
SELECT
    PdvPag.PdvPag_Plu,
    PdvPag.PdvPag_NomL,
    COUNT ( PdvPag.PdvPag_Plu ) AS Cantidad,
    SUM ( PdvPag.PdvPag_Imp ) AS Importe,
    SUM ( PdvPag.PdvPag_Pro ) AS Propina,
    SUM ( CASE WHEN PdvPag_Pro > 0 THEN 1 ELSE 0 END) AS PropinaCount,
    0 AS isforeigncurrency,
    CAST(0 AS DECIMAL) AS conversion
FROM
    PdvPag
WHERE
    PdvPag_Loc LIKE @loc
GROUP BY
    PdvPag.PdvPag_Plu,
    PdvPag.PdvPag_NomL
ORDER BY
    PdvPag.PdvPag_Plu ASC;
"
                End If

                Using cnx As New SqlConnection(mStrBDRepConn)
                    Using cmd As New SqlCommand(strSQLQuery, cnx)
                        cmd.CommandType = CommandType.Text
                        cmd.Parameters.AddWithValue("@loc", If(loc, String.Empty))
                        Using dad As New SqlDataAdapter(cmd)
                            dad.FillSchema(Me.dtRep027, SchemaType.Source)
                            Await Task.Run(Function() dad.Fill(Me.dtRep027))
                        End Using
                    End Using
                End Using

                flg = "01,10....  PdvCdx 2"
                ' PLU sales for the plain report. Rows are excluded when PdvCdx_Vod is 'V', when
                ' PdvCdx_Fwd is not '0', when quantity is zero, or when the PLU starts with 888,
                ' 889 or 89. Output is sorted by Total descending, then name. PdvCdx_Ord LIKE '%'
                ' removes rows whose PdvCdx_Ord is NULL.
                strSQLQuery = "
SELECT
    PdvCdx.PdvCdx_Plu AS PLU,
    PdvPlu.PdvPlu_NomL AS Nombre,
    PdvPlu.PdvPlu_Vec AS Vector,
    SUM ( PdvCdx.PdvCdx_Can ) AS Cantidad,
    SUM ( PdvCdx.PdvCdx_Sub ) AS Total,
    SUM ( PdvCdx.PdvCdx_Iva ) AS IVA
FROM
    PdvCdx INNER JOIN dbo.PdvPlu ON PdvCdx.PdvCdx_Plu = PdvPlu.PdvPlu_Cve
WHERE
    PdvCdx.PdvCdx_Vod NOT LIKE 'V'
    AND PdvCdx.PdvCdx_Fwd LIKE '0'
    AND PdvCdx.PdvCdx_Ord LIKE '%'
    AND PdvCdx.PdvCdx_Can <> 0
    AND (PdvCdx_Plu NOT LIKE '888%'
    AND PdvCdx_Plu NOT LIKE '889%'
    AND PdvCdx_Plu NOT LIKE '89%')
    AND PdvCdx.PdvCdx_Loc LIKE @loc
GROUP BY
    PdvCdx.PdvCdx_Plu,
    PdvPlu.PdvPlu_NomL,
    PdvPlu.PdvPlu_Vec
ORDER BY
    Total DESC, Nombre ASC
"

                If stats Then
                    ' With stats, rows are grouped per PLU and PdvCdx_Sku. For a non-null Sku,
                    ' Nombre and NombreCorto come from RankedCdx row 1, the line with the highest
                    ' PdvCdx_Cve for that Sku, read through FOR XML PATH and trimmed. RankedCdx
                    ' has no location filter, so that line can come from another location. A null
                    ' Sku uses the PdvPlu names.
                    strSQLQuery = "
WITH RankedCdx AS (
    SELECT
        PdvCdx_Sku,
        PdvCdx_NomL,
                PdvCdx_NomC,
        ROW_NUMBER() OVER (PARTITION BY PdvCdx_Sku ORDER BY PdvCdx_Cve DESC) AS RowNum
    FROM
        dbo.PdvCdx
    WHERE
        PdvCdx_NomL IS NOT NULL AND PdvCdx_Sku IS NOT NULL
)
SELECT
    PdvCdx.PdvCdx_Plu AS PLU,
    CASE
        WHEN PdvCdx.PdvCdx_Sku IS NULL THEN RTRIM(CAST(PdvPlu.PdvPlu_NomL AS VARCHAR(MAX)))
        ELSE RTRIM(CAST((
            SELECT PdvCdx_NomL AS [data()]
            FROM RankedCdx
            WHERE RankedCdx.PdvCdx_Sku = PdvCdx.PdvCdx_Sku AND RowNum = 1
            FOR XML PATH(''), TYPE
                        ) AS VARCHAR(MAX)))
    END AS Nombre,
    CASE
        WHEN PdvCdx.PdvCdx_Sku IS NULL THEN RTRIM(CAST(PdvPlu.PdvPlu_NomC AS VARCHAR(MAX)))
        ELSE RTRIM(CAST((
            SELECT PdvCdx_NomC AS [data()]
            FROM RankedCdx
            WHERE RankedCdx.PdvCdx_Sku = PdvCdx.PdvCdx_Sku AND RowNum = 1
            FOR XML PATH(''), TYPE
                        ) AS VARCHAR(MAX)))
    END AS NombreCorto,
    SUM(PdvCdx.PdvCdx_Can) AS Cantidad,
    SUM(PdvCdx.PdvCdx_Sub) AS Total,
    SUM(PdvCdx.PdvCdx_Iva) AS IVA,
    MIN(PdvPlu.PdvPlu_Vec) AS Vec
FROM
    dbo.PdvCdx
    INNER JOIN dbo.PdvPlu ON PdvCdx.PdvCdx_Plu = PdvPlu.PdvPlu_Cve
WHERE
    PdvCdx.PdvCdx_Vod NOT LIKE 'V' AND
    PdvCdx.PdvCdx_Fwd LIKE '0' AND
    PdvCdx.PdvCdx_Can <> 0 AND
    (PdvCdx_Plu NOT LIKE '888%' AND PdvCdx_Plu NOT LIKE '889%' AND PdvCdx_Plu NOT LIKE '89%') AND
    PdvCdx.PdvCdx_Loc LIKE @loc
GROUP BY
    PdvCdx.PdvCdx_Plu,
    PdvPlu.PdvPlu_NomL,
    PdvPlu.PdvPlu_NomC,
    PdvCdx.PdvCdx_Sku
ORDER BY
    PLU ASC;
"
                End If

                Using cnx As New SqlConnection(mStrBDRepConn)
                    Using cmd As New SqlCommand(strSQLQuery, cnx)
                        cmd.CommandType = CommandType.Text
                        cmd.Parameters.AddWithValue("@loc", If(loc, String.Empty))
                        Using dad As New SqlDataAdapter(cmd)
                            dad.FillSchema(Me.dtRep010, SchemaType.Source)
                            Await Task.Run(Function() dad.Fill(Me.dtRep010))
                        End Using
                    End Using
                End Using

                If stats Then
                    ' A row for PLU 91102 is inserted at position 0 of PluMonExt. The name and
                    ' Maximo come from PdvPlu ordinals 1 and 6, and TipoCambio from ordinal 1 of
                    ' the PdvPrm row with PdvPrm_Cve '0001', when those rows exist. Otherwise the
                    ' row holds only the PLU. Lookup by column name falls back to a
                    ' case-insensitive match, so "plu" finds the PLU column.
                    Dim foundPdvRows() As DataRow = dtPdvPlu.Select("PdvPlu_Cve = '91102'")
                    Dim foundPrmRows() As DataRow = If(dtPdvPrm.Columns.Contains("PdvPrm_Cve"), dtPdvPrm.Select("PdvPrm_Cve = '0001'"), New DataRow() {})
                    Dim nRow As DataRow = dtPluMonExt.NewRow()
                    nRow("plu") = "91102"
                    If foundPdvRows.Count > 0 Then
                        nRow("Nombre") = foundPdvRows(0).Item(1)
                        If foundPrmRows.Count > 0 Then nRow("TipoCambio") = foundPrmRows(0).Item(1)
                        nRow("Maximo") = foundPdvRows(0).Item(6)
                    End If
                    dtPluMonExt.Rows.InsertAt(nRow, 0)

                    ' Each PdvPag row whose PdvPag_Plu is found in the index built from PluMonExt
                    ' column 0 gets PdvPag_IsForeignCurrency 1. The columns are made writable
                    ' first because FillSchema can mark constant or computed query columns as
                    ' read-only.
                    Dim idxPlu = SubsFunc_Generic.BuildIndex(dtPluMonExt, 0)
                    For Each cl As DataColumn In dtPdvPag.Columns
                        cl.ReadOnly = False
                    Next
                    For Each drw As DataRow In dtPdvPag.Rows
                        If idxPlu.TryGetValue(drw("PdvPag_Plu"), rwPlu) Then
                            drw("PdvPag_IsForeignCurrency") = 1
                        End If
                    Next
                End If

                If Not stats Then
                    ' Without stats, each of these six tables that came back empty gets one row.
                    ' Strings are set to "", dates to DateTime.Now, Decimal and Int32 to 0, and
                    ' other types are left DBNull. Each of the six therefore returns at least one
                    ' row.
                    If dtPdvCta.Rows.Count = 0 Then
                        Dim nRow As DataRow = dtPdvCta.NewRow()
                        For index As Integer = 0 To dtPdvCta.Columns.Count - 1
                            If dtPdvCta.Columns(index).DataType.ToString.Equals("System.String") Then
                                nRow(index) = String.Empty
                            ElseIf dtPdvCta.Columns(index).DataType.ToString.Equals("System.DateTime") Then
                                nRow(index) = DateTime.Now
                            ElseIf dtPdvCta.Columns(index).DataType.ToString.Equals("System.Decimal") Then
                                nRow(index) = 0
                            ElseIf dtPdvCta.Columns(index).DataType.ToString.Equals("System.Int32") Then
                                nRow(index) = 0
                            End If
                        Next
                        dtPdvCta.Rows.InsertAt(nRow, dtPdvCta.Rows.Count)
                    End If

                    If dtPdvCdx.Rows.Count = 0 Then
                        Dim nRow As DataRow = dtPdvCdx.NewRow()
                        For index As Integer = 0 To dtPdvCdx.Columns.Count - 1
                            If dtPdvCdx.Columns(index).DataType.ToString.Equals("System.String") Then
                                nRow(index) = String.Empty
                            ElseIf dtPdvCdx.Columns(index).DataType.ToString.Equals("System.DateTime") Then
                                nRow(index) = DateTime.Now
                            ElseIf dtPdvCdx.Columns(index).DataType.ToString.Equals("System.Decimal") Then
                                nRow(index) = 0
                            ElseIf dtPdvCdx.Columns(index).DataType.ToString.Equals("System.Int32") Then
                                nRow(index) = 0
                            End If
                        Next
                        dtPdvCdx.Rows.InsertAt(nRow, dtPdvCdx.Rows.Count)
                    End If

                    If dtPdvPag.Rows.Count = 0 Then
                        Dim nRow As DataRow = dtPdvPag.NewRow()
                        For index As Integer = 0 To dtPdvPag.Columns.Count - 1
                            If dtPdvPag.Columns(index).DataType.ToString.Equals("System.String") Then
                                nRow(index) = String.Empty
                            ElseIf dtPdvPag.Columns(index).DataType.ToString.Equals("System.DateTime") Then
                                nRow(index) = DateTime.Now
                            ElseIf dtPdvPag.Columns(index).DataType.ToString.Equals("System.Decimal") Then
                                nRow(index) = 0
                            ElseIf dtPdvPag.Columns(index).DataType.ToString.Equals("System.Int32") Then
                                nRow(index) = 0
                            End If
                        Next
                        dtPdvPag.Rows.InsertAt(nRow, dtPdvPag.Rows.Count)
                    End If

                    If dtRep010.Rows.Count = 0 Then
                        ' Rep010 gets a Decimal Total column with default 0 only when the result
                        ' has no such column, before its placeholder row is built.
                        If Not dtRep010.Columns.Contains("Total") Then dtRep010.Columns.Add("Total", GetType(Decimal)).DefaultValue = 0
                        Dim nRow As DataRow = dtRep010.NewRow()
                        For index As Integer = 0 To dtRep010.Columns.Count - 1
                            If dtRep010.Columns(index).DataType.ToString.Equals("System.String") Then
                                nRow(index) = String.Empty
                            ElseIf dtRep010.Columns(index).DataType.ToString.Equals("System.DateTime") Then
                                nRow(index) = DateTime.Now
                            ElseIf dtRep010.Columns(index).DataType.ToString.Equals("System.Decimal") Then
                                nRow(index) = 0
                            ElseIf dtRep010.Columns(index).DataType.ToString.Equals("System.Int32") Then
                                nRow(index) = 0
                            End If
                        Next
                        dtRep010.Rows.InsertAt(nRow, dtRep010.Rows.Count)
                    End If

                    If dtRep026.Rows.Count = 0 Then
                        Dim nRow As DataRow = dtRep026.NewRow()
                        For index As Integer = 0 To dtRep026.Columns.Count - 1
                            If dtRep026.Columns(index).DataType.ToString.Equals("System.String") Then
                                nRow(index) = String.Empty
                            ElseIf dtRep026.Columns(index).DataType.ToString.Equals("System.DateTime") Then
                                nRow(index) = DateTime.Now
                            ElseIf dtRep026.Columns(index).DataType.ToString.Equals("System.Decimal") Then
                                nRow(index) = 0
                            ElseIf dtRep026.Columns(index).DataType.ToString.Equals("System.Int32") Then
                                nRow(index) = 0
                            End If
                        Next
                        dtRep026.Rows.InsertAt(nRow, dtRep026.Rows.Count)
                    End If

                    If dtRep027.Rows.Count = 0 Then
                        Dim nRow As DataRow = dtRep027.NewRow()
                        For index As Integer = 0 To dtRep027.Columns.Count - 1
                            If dtRep027.Columns(index).DataType.ToString.Equals("System.String") Then
                                nRow(index) = String.Empty
                            ElseIf dtRep027.Columns(index).DataType.ToString.Equals("System.DateTime") Then
                                nRow(index) = DateTime.Now
                            ElseIf dtRep027.Columns(index).DataType.ToString.Equals("System.Decimal") Then
                                nRow(index) = 0
                            ElseIf dtRep027.Columns(index).DataType.ToString.Equals("System.Int32") Then
                                nRow(index) = 0
                            End If
                        Next
                        dtRep027.Rows.InsertAt(nRow, dtRep027.Rows.Count)
                    End If

                    ' For PdvEmp, PdvPos and PdvPlu, the field is replaced by the table that
                    ' NewDataTableBlankRow returns, so the new reference is what goes into
                    ' dsPdvDta below.
                    If Me.dtPdvEmp.Rows.Count = 0 Then
                        Me.dtPdvEmp = SubsFunc_Generic.NewDataTableBlankRow(Me.dtPdvEmp)
                    End If

                    If Me.dtPdvPos.Rows.Count = 0 Then
                        Me.dtPdvPos = SubsFunc_Generic.NewDataTableBlankRow(Me.dtPdvPos)
                    End If

                    If Me.dtPdvPlu.Rows.Count = 0 Then
                        Me.dtPdvPlu = SubsFunc_Generic.NewDataTableBlankRow(Me.dtPdvPlu)
                    End If
                End If

                ''objects from flexdashweb need to be 100% compatible
                For Each cdx In dtPdvCdx.Rows
                    ' PdvCdx quantities at or above Int32.MaxValue are replaced by 1. The loop is
                    ' late-bound over Object rows and runs for both stats values.
                    If cdx("PdvCdx_Can") >= Int32.MaxValue Then
                        cdx("PdvCdx_Can") = 1
                    End If
                Next

                For Each cRow In dtRep010.Rows
                    ' In Rep010, Cantidad values at or above Decimal.MaxValue are replaced by 1 in
                    ' the same way.
                    If cRow("Cantidad") >= Decimal.MaxValue Then
                        cRow("Cantidad") = 1
                    End If
                Next

                ' Consumers look tables up in dsPdvDta by these names. Each name must be unique
                ' within the DataSet for Tables.Add to accept the table.
                dtPdvCdx.TableName = "PdvCdx"
                dtPdvCta.TableName = "PdvCta"
                dtPdvPag.TableName = "PdvPag"
                dtPdvPlu.TableName = "PdvPlu"
                dtPdvPos.TableName = "PdvPos"
                dtPdvEmp.TableName = "PdvEmp"
                dtPdvPrm.TableName = "PdvPrm"
                dtPdvSuc.TableName = "PdvSuc"
                dtPdvMca.TableName = "PdvMca"
                dtRep026.TableName = "Rep026"
                dtRep027.TableName = "Rep027"
                dtRep010.TableName = "Rep010"
                dtPdvTip.TableName = "PdvTip"
                dtPdvIva.TableName = "PdvIva"
                dtPdvLoc.TableName = "PdvLoc"
                dtPdvDat.TableName = "PdvDat"
                dtPdvSku.TableName = "PdvSku"
                dtPdvTbc.TableName = "PdvTbc"
                dtPdvTbt.TableName = "PdvTbt"
                dtPluMonExt.TableName = "PluMonExt"
                dtSuperCat.TableName = "salesbysupercategory"
                dtCat.TableName = "salesbycategory"
                dtSubCat.TableName = "salesbysubcategory"
                dtVtaPos.TableName = "salesbypos"

                'Aquí necesita utilizar el DSPdvDta que contiene todas las tablas del PDV y del Anfitrion
                dsPdvDta.Tables.Add(dtPdvCdx)
                dsPdvDta.Tables.Add(dtPdvCta)
                dsPdvDta.Tables.Add(dtPdvPag)
                dsPdvDta.Tables.Add(dtPdvPlu)
                dsPdvDta.Tables.Add(dtPdvPos)
                dsPdvDta.Tables.Add(dtPdvEmp)
                dsPdvDta.Tables.Add(dtPdvSuc)
                dsPdvDta.Tables.Add(dtPdvPrm)
                dsPdvDta.Tables.Add(dtPdvMca)
                dsPdvDta.Tables.Add(dtRep026)
                dsPdvDta.Tables.Add(dtRep027)
                dsPdvDta.Tables.Add(dtRep010)
                dsPdvDta.Tables.Add(dtPdvTip)
                dsPdvDta.Tables.Add(dtPdvIva)
                dsPdvDta.Tables.Add(dtPdvLoc)
                dsPdvDta.Tables.Add(dtPdvDat)
                dsPdvDta.Tables.Add(dtPdvSku)
                dsPdvDta.Tables.Add(dtPdvTbc)
                dsPdvDta.Tables.Add(dtPdvTbt)
                dsPdvDta.Tables.Add(dtPluMonExt)
                dsPdvDta.Tables.Add(dtSuperCat)
                dsPdvDta.Tables.Add(dtCat)
                dsPdvDta.Tables.Add(dtSubCat)
                dsPdvDta.Tables.Add(dtVtaPos)

                ' All columns in every table are made writable, clearing read-only flags that
                ' FillSchema set, so the returned tables can be edited.
                For Each table As DataTable In dsPdvDta.Tables
                    For Each cl As DataColumn In table.Columns
                        cl.ReadOnly = False
                    Next
                Next
            End If

            ' DataSet.Copy duplicates both structure and data, so mDsBdPdvData does not change
            ' when dsPdvDta or the table fields are changed later.
            mDsBdPdvData = dsPdvDta.Copy
            ' After a successful dated run, the restored database is passed to SQLCmdDrop and the
            ' extraction folder is deleted. The live BDPdv name is excluded, which covers repNum
            ' "99" and an empty salesDate, both of which use live BDPdv.
            If salesDate <> "now" AndAlso Not String.IsNullOrEmpty(DescDBSuc) Then
                If DescDBSuc.ToLower <> "bdpdv" Then
                    SubsFunc.SQLCmdDrop(DescDBSuc)
                End If
                Try
                    If IO.Directory.Exists(mPathDocsPdv & tmpPath) Then
                        IO.Directory.Delete(mPathDocsPdv & tmpPath, True)
                    End If
                Catch ex2 As Exception
                End Try
            End If

            Return True

        Catch ex As Exception
            ' On any exception the status becomes "500", and the log line carries flg, the last
            ' stage marker reached. The same cleanup as the success path runs, then CleanDT, and
            ' the call returns False.
            mDllStatus = "500"
            SubsFunc_Generic.WriteErrorLog(mDllStatus & " - flg: " & flg & " - " & ex.Message, False, Nothing)
            If String.IsNullOrEmpty(DescDBSuc) = False Then
                If DescDBSuc.ToLower <> "bdpdv" Then
                    SubsFunc.SQLCmdDrop(DescDBSuc)
                End If
                Try
                    If IO.Directory.Exists(mPathDocsPdv & tmpPath) Then
                        IO.Directory.Delete(mPathDocsPdv & tmpPath, True)
                    End If
                Catch ex2 As Exception
                End Try

            End If
            CleanDT(repNum)
            Return False
        End Try

    End Function

End Class
