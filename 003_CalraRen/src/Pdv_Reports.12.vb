' Builds two sales reports from the shared transaction table dtOrderTransactions, one grouped by
' hour and one by product classification, and records a user's last access in the database. Both
' reports use the same row filter (PLU not starting with 9, Void not 'V', St = '1'), count Amount
' plus Tax as sales, and return a DataSet holding a one-row 'variables' table and a 'data' table,
' optionally rendered as a base64 PDF. The classification report first calls ReadPOSRConf, which
' rebuilds mDictClasificacion so that each category name maps to comma-separated PLU leading
' digits, and the report turns those digits into Like filters. Outcomes are also left in the
' shared mDllStatus and mDllMsg fields. Option Compare Text makes VB string comparisons here, such
' as pdf = "1", case-insensitive.
Option Compare Text

Partial Public Class Pdv_Reports

    ''' <summary>
    ''' Returns 24 rows, one per hour, each with quantity, amount plus tax and its share of the
    ''' day's total. When pdf is "1" it also attaches a rendered PDF. Any exception is logged and
    ''' gives status "400" with sucess False, and nothing is rethrown.
    ''' </summary>
    Public Function Report04Argus(pdf As String) As ReportsResponse

        Dim rrRsp As New ReportsResponse
        Dim decTotalAmount As Decimal, decTotalQty As Decimal
        ' Declared with 25 slots, but only indexes 0 to 23 are filled, one per pass of the hour
        ' loop.
        Dim decresultAmount(24) As Decimal, decresultQty(24) As Decimal
        Dim obj As Object
        Dim intQty As Decimal
        Try
            '' Variables a Exportar
            Dim dtExport As New DataTable
            dtExport.Columns.Add("id", GetType(Integer))
            dtExport.Columns.Add("Horario", GetType(String))
            dtExport.Columns.Add("Cantidad", GetType(Decimal))
            dtExport.Columns.Add("Importe", GetType(Decimal))
            dtExport.Columns.Add("Porcentaje", GetType(Decimal))
            Dim dr As DataRow = dtExport.NewRow()
            ' Day total of sales with tax. An empty match returns DBNull, which becomes 0 so the
            ' percentage step can test for it.
            obj = dtOrderTransactions.Compute("Sum(Amount)+Sum(Tax)", "(PLU NOT LIKE '9%' AND Void <> 'V' AND St = '1')")
            If IsDBNull(obj) Then
                decTotalAmount = 0
            Else
                decTotalAmount = CDec(obj)
            End If

            ' Total quantity under the same filter, later written to the variables table as
            ' NumeroDePlus.
            obj = dtOrderTransactions.Compute("Sum(Quantity)", "Void Not Like 'V' AND PLU Not Like '9%' AND St = '1'")
            If IsDBNull(obj) Then
                intQty = 0
            Else
                intQty = CDec(obj)
            End If

            decTotalQty = intQty

            Dim StrHeader As String
            Dim StrWhere As String
            Dim drs As DataRow()
            Dim ExpDta As DataTable
            Dim expDs As DataSet
            For i = 0 To 23
                StrHeader = i.ToString.PadLeft(2, "0") & " - " & (i + 1).ToString.PadLeft(2, "0")
                ' Builds a text range on Time. For example, i = 9 gives Time >= '0900' and Time <
                ' '1000', and the last hour's upper bound is '2400'. The bounds are zero-padded
                ' text, so rows group correctly when Time values use the same four-digit
                ' hour-minute layout.
                StrWhere = "Time >= '" & i.ToString.PadLeft(2, "0") & "00' and Time < '" & (i + 1).ToString.PadLeft(2, "0") & "00'"

                drs = dtOrderTransactions.Select(StrWhere)
                ' Copies the hour's rows into an empty clone with the same schema, so the
                ' aggregate below covers only that hour and the report filter is applied on top.
                ExpDta = dtOrderTransactions.Clone
                For Each dDTR In drs
                    ExpDta.ImportRow(dDTR)
                Next
                ' Hourly amount plus tax. intQty is reused here to hold the amount, not a
                ' quantity.
                obj = ExpDta.Compute("Sum(Amount)+Sum(Tax)", "Void Not Like 'V' AND PLU Not Like '9%' AND St = '1'")
                If IsDBNull(obj) Then
                    intQty = 0
                Else
                    intQty = CDec(obj)
                End If
                decresultAmount(i) = decresultAmount(i) + intQty
                obj = ExpDta.Compute("Sum(Quantity)", "Void Not Like 'V' AND PLU Not Like '9%' AND St = '1'")
                If IsDBNull(obj) Then
                    intQty = 0
                Else
                    intQty = CDec(obj)
                End If
                decresultQty(i) = decresultQty(i) + intQty

                dr = dtExport.NewRow()
                dr("Horario") = StrHeader
                dr("Cantidad") = decresultQty(i)
                dr("Importe") = decresultAmount(i)

                ' Percent of the day's total; for example, 250 of 1000 gives 25. A zero total
                ' writes 0 instead of dividing by zero.
                If decTotalAmount = 0 Then
                    dr("Porcentaje") = 0
                Else
                    dr("Porcentaje") = decresultAmount(i) / decTotalAmount * 100
                End If

                dtExport.Rows.Add(dr)
            Next

            Dim i2 As Integer
            ' Numbers the rows 1 to 24 in hour order once all rows exist.
            For i2 = 0 To dtExport.Rows.Count - 1
                dtExport.Rows(i2)("id") = (i2 + 1)
            Next

            dtExport = Trim_Datatable(dtExport)


            Dim dtVar As New DataTable
            dtVar.Columns.Add("Sucursal", GetType(String))
            dtVar.Columns.Add("SucursalNombre", GetType(String))
            dtVar.Columns.Add("Titulo", GetType(String))
            dtVar.Columns.Add("Reporte", GetType(String))
            dtVar.Columns.Add("NumeroDePlus", GetType(Decimal))
            dtVar.Columns.Add("TotalVenta", GetType(Decimal))
            ' Single header row holding the branch number and name from shared fields, the title,
            ' report code "04", the total quantity and the total amount with tax.
            dtVar.Rows.Add(strSucNumber, strSucName, "VENTAS POR HORA", "04", decTotalQty, decTotalAmount)
            dtExport.TableName = "data"
            dtVar.TableName = "variables"

            expDs = New DataSet
            expDs.Tables.Add(dtVar)
            expDs.Tables.Add(dtExport)
            rrRsp.data = expDs

            ' Only the text "1" requests the PDF. The renderer receives the response, which
            ' already holds the DataSet.
            If pdf = "1" Then
                StrPdfFileName = "Rep04.pdf"
                rrRsp.fileName = StrPdfFileName
                rrRsp.pdfFile64 = GetPdvBase64String(rrRsp, StrPdfFileName, Nothing, False, "", "", "", "", "", "")
            End If

            ' Success values are kept in the shared status fields and also copied into the
            ' response.
            mDllStatus = "200"
            mDllMsg = "Reporte 04 Generado."
            rrRsp.status = mDllStatus
            rrRsp.msg = mDllMsg
            rrRsp.sucess = True

        Catch ex As Exception
            ' Prefixes the exception text with the report name, logs it and reports status 400
            ' instead of rethrowing.
            mDllMsg = "Report04 - " & ex.Message
            mDllStatus = "400"
            WriteErrorLog(mDllMsg, False, Nothing)
            rrRsp.status = mDllStatus
            rrRsp.msg = mDllMsg
            rrRsp.sucess = False
        End Try

        Return rrRsp

    End Function


    ''' <summary>
    ''' Returns one row per classification in mDictClasificacion, with quantity, amount plus tax and
    ''' percent of the day's total, after rebuilding that dictionary through ReadPOSRConf. Error
    ''' handling and PDF output follow the hourly report.
    ''' </summary>
    Public Function Report05Argus(pdf As String) As ReportsResponse

        Dim rrRsp As New ReportsResponse
        Dim decTotalAmount As Decimal, decTotalQty As Decimal
        Dim obj As Object
        Dim strWhere As String = String.Empty
        Dim decresultAmount As Decimal = 0, decresultQty As Decimal = 0
        Dim dtVar As DataTable
        Dim expDs As DataSet

        Try
            ''  Create Data table
            Dim dtExport As New DataTable
            dtExport.Columns.Add("id", GetType(Integer))
            dtExport.Columns.Add("Nombre", GetType(String))
            dtExport.Columns.Add("Cantidad", GetType(Decimal))
            dtExport.Columns.Add("Importe", GetType(Decimal))
            dtExport.Columns.Add("Porcentaje", GetType(Decimal))
            ' Must run before the classification loop because it replaces mDictClasificacion. If
            ' it fails, it still leaves fallback categories.
            ReadPOSRConf()
            Dim dr As DataRow = dtExport.NewRow()
            obj = dtOrderTransactions.Compute("Sum(Amount)", "(PLU NOT LIKE '9%' AND Void <> 'V' AND St = '1')")
            If IsDBNull(obj) Then
                decTotalAmount = 0
            Else
                decTotalAmount = CDec(obj)
            End If

            ' Tax is summed separately and added late-bound. A DBNull tax sum leaves the amount
            ' unchanged.
            obj = dtOrderTransactions.Compute("Sum(Tax)", "(PLU NOT LIKE '9%' AND Void <> 'V' AND St = '1')")
            If IsDBNull(obj) Then
                decTotalAmount = decTotalAmount + 0
            Else
                decTotalAmount = decTotalAmount + obj
            End If

            obj = dtOrderTransactions.Compute("Sum(Quantity)", "(PLU NOT LIKE '9%' AND Void <> 'V' AND St = '1')")
            If IsDBNull(obj) Then
                decTotalQty = 0
            Else
                decTotalQty = CDec(obj)
            End If

            ' Each entry pairs a category name with its comma-separated PLU leading digits. Rows
            ' follow the dictionary's enumeration order, and every category gets a row.
            For Each kvp In mDictClasificacion
                strWhere = String.Empty
                Dim valores As String = kvp.Value
                If valores.Length > 0 Then
                    For Each CVE In valores.Split(CChar(","))
                        ' Adds one Like clause per digit, each followed by ' OR '.
                        strWhere = strWhere & " Plu Like '" & CVE & "%' OR "
                    Next
                    If strWhere.Length > 0 Then
                        ' Dropping the last three characters removes the trailing 'OR ', so "4,5"
                        ' becomes " AND (  Plu Like '4%' OR  Plu Like '5%'  )".
                        strWhere = strWhere.Remove(strWhere.Length - 3, 3)
                        strWhere = " AND ( " & strWhere & " )"
                    End If

                    ' The base filter still excludes PLUs starting with 9, so a category listing
                    ' digit 9 matches nothing.
                    strWhere = "PLU NOT LIKE '9%' AND Void <> 'V' AND St = '1' " & strWhere
                    obj = dtOrderTransactions.Compute("sum(Amount)", strWhere)
                    If IsDBNull(obj) Then
                        decresultAmount = 0
                    Else
                        decresultAmount = CDec(obj)
                    End If

                    obj = dtOrderTransactions.Compute("sum(Tax)", strWhere)
                    If IsDBNull(obj) Then
                        decresultAmount = decresultAmount + 0
                    Else
                        decresultAmount = decresultAmount + obj
                    End If

                    obj = dtOrderTransactions.Compute("sum(Quantity)", strWhere)
                    If IsDBNull(obj) Then
                        decresultQty = 0
                    Else
                        decresultQty = CDec(obj)
                    End If


                Else
                    ' A category with no digits still produces a row, with zero quantity and
                    ' amount.
                    decresultQty = 0
                    decresultAmount = 0
                End If
                dr = dtExport.NewRow()
                dr("Nombre") = kvp.Key
                dr("Cantidad") = decresultQty
                dr("Importe") = decresultAmount

                If decTotalAmount = 0 Then
                    dr("Porcentaje") = 0
                Else
                    dr("Porcentaje") = decresultAmount / decTotalAmount * 100
                End If

                dtExport.Rows.Add(dr)
            Next

            Dim i As Integer
            For i = 0 To dtExport.Rows.Count - 1
                dtExport.Rows(i)("id") = (i + 1)
            Next

            dtVar = New DataTable
            dtVar.Columns.Add("Sucursal", GetType(String))
            dtVar.Columns.Add("SucursalNombre", GetType(String))
            dtVar.Columns.Add("Titulo", GetType(String))
            dtVar.Columns.Add("Reporte", GetType(String))
            dtVar.Columns.Add("NumeroDePlus", GetType(Decimal))
            dtVar.Columns.Add("TotalVenta", GetType(Decimal))
            ' The web account count and web total are written as 0 here.
            dtVar.Columns.Add("NumeroCuentasWeb", GetType(Integer))
            dtVar.Columns.Add("TotalVentaWeb", GetType(Decimal))
            dtVar.Rows.Add(strSucNumber, strSucName, "VENTAS POR CLASIFICACION", "05", decTotalQty, decTotalAmount, 0, 0)

            dtExport.TableName = "data"
            dtVar.TableName = "variables"
            expDs = New DataSet
            expDs.Tables.Add(dtVar)
            expDs.Tables.Add(dtExport)
            rrRsp.data = expDs

            If pdf = "1" Then
                StrPdfFileName = "Rep05.pdf"
                rrRsp.fileName = StrPdfFileName
                rrRsp.pdfFile64 = GetPdvBase64String(rrRsp, StrPdfFileName, Nothing, False, "", "", "", "", "", "")
            End If

            mDllStatus = "200"
            mDllMsg = "Reporte 05 Generado."
            rrRsp.status = mDllStatus
            rrRsp.msg = mDllMsg
            rrRsp.sucess = True

        Catch ex As Exception
            mDllMsg = "Report05 - " & ex.Message
            mDllStatus = "400"
            WriteErrorLog(mDllMsg, False, Nothing)
            rrRsp.status = mDllStatus
            rrRsp.msg = mDllMsg
            rrRsp.sucess = False
        End Try

        Return rrRsp

    End Function

    ''' <summary>
    ''' Rebuilds mDictClasificacion from five fixed categories (codes 1 to 5) and the first eight
    ''' characters of mStrArgusVecSub, then returns True. On any exception it returns False and
    ''' fills a fixed fallback mapping.
    ''' </summary>
    Public Function ReadPOSRConf() As Boolean

        Dim dt As New DataTable
        Dim StrClave As String
        Dim DcPtipo As Dictionary(Of String, DataRow)
        dt.Columns.Add("PdvTip_Cve", GetType(Integer))
        dt.Columns.Add("PdvTip_Des", GetType(String))

        Try
            '' Initialize empty dictionary
            mDictClasificacion = New Dictionary(Of String, String)

            '' Create mock dt for reports categories
            Dim StrLglMadre As String() = {"Alimentos", "Bebidas", "Cover", "Tienda", "Otros"}
            Dim i As Integer
            For i = 0 To 4
                dt.Rows.Add(i + 1, StrLglMadre(i))
            Next


            '' Build indexes and select keys
            DcPtipo = BuildIndex(dt, 0)
            ' The upper bound equals the row count, so indexes 1 to 5 match the codes directly and
            ' index 0 stays unused.
            Dim strTipo(dt.Rows.Count) As String

            '' Loop the data table and build  STR code for plu it fits into every category
            For Each drPTipo As DataRow In dt.Rows
                Dim j As Integer
                For j = 0 To 7
                    ' Appending an empty string turns a Nothing slot into "", so the later Length
                    ' check does not fail for a category that no position matches.
                    strTipo(drPTipo("PdvTip_Cve")) = strTipo(drPTipo("PdvTip_Cve")) & ""
                    ' Each of the first eight characters must be a digit. Digit d at position j
                    ' assigns group j+1 to code d+1; for example, a '3' at position 0 gives STRMAD
                    ' "4", which appends "1," to Tienda. A shorter string or a non-digit throws
                    ' and lands in the catch.
                    Dim STRMAD As String = (CDbl(mStrArgusVecSub.Substring(j, 1)) + 1).ToString
                    Dim strHIJ As String = (j + 1).ToString
                    ' Compares the string with the integer code late-bound. Only the Else branch
                    ' does any work.
                    If STRMAD <> drPTipo("PdvTip_Cve") Then
                    Else
                        strTipo(drPTipo("PdvTip_Cve")) = strTipo(drPTipo("PdvTip_Cve")) & (j + 1).ToString & ","
                    End If
                Next

                '' Select data from CL_ configuration table, if  it exist
                If (DcPtipo.TryGetValue(drPTipo("PdvTip_Cve"), rwPlu) = True) Then
                    StrClave = rwPlu(1).ToString.Trim
                Else
                    '' Wtherwise assign just the clasificacion code
                    StrClave = drPTipo("PdvTip_Cve")
                End If

                '' Add values to the key name
                '' Since string codes must be Strings so the keys can be Strings too
                If strTipo(drPTipo("PdvTip_Cve")).Length > 0 Then
                    ' Drops the trailing comma, so "1,3," becomes "1,3". A category no position
                    ' points to gets an empty string.
                    mDictClasificacion(StrClave) = strTipo(drPTipo("PdvTip_Cve")).TrimEnd(CType(",", Char))
                Else
                    mDictClasificacion(StrClave) = ""
                End If

            Next


            Return True

        Catch ex As Exception
            ReadPOSRConf = False
            ' The indexer overwrites any entries added before the failure, leaving this fixed
            ' five-key mapping.
            mDictClasificacion("Alimentos") = "4,5,6"
            mDictClasificacion("Bebidas") = "1,2,3"
            mDictClasificacion("Cover") = ""
            mDictClasificacion("Tienda") = ""
            mDictClasificacion("Otros") = "7,8"
        End Try

    End Function


    ''' <summary>
    ''' Stores mIp as the user's last IP and the local current time as last access in usuarios. It
    ''' returns True once the update runs, even if no row matched, or False after logging an error.
    ''' </summary>
    Public Function SaveUserLastAccess(appuserid As String) As Boolean

        Dim result As Boolean = False

        Try
            Dim sqlstr As String = "UPDATE usuarios SET ultimoIpaddr = @lastIpaddr, ultimoAcceso = @lastAccess WHERE usuario = @usuario"

            Using sqlconn As New SqlClient.SqlConnection(mStrBDSvcConn)
                Using cmd As New SqlClient.SqlCommand
                    cmd.Connection = sqlconn
                    cmd.CommandType = CommandType.Text
                    cmd.CommandText = sqlstr
                    With cmd
                        ' Values go in as parameters, so the IP and user id are never spliced into
                        ' the SQL text.
                        .Parameters.Add("@lastIpaddr", SqlDbType.Char).Value = mIp
                        .Parameters.Add("@lastAccess", SqlDbType.DateTime).Value = DateTime.Now
                        .Parameters.Add("@usuario", SqlDbType.Char).Value = appuserid
                    End With
                    sqlconn.Open()
                    cmd.ExecuteNonQuery()
                    cmd.Parameters.Clear()
                    sqlconn.Close()
                    result = True
                End Using
            End Using

        Catch ex As Exception
            ' The logged message includes the user id, and the failure is not rethrown.
            WriteErrorLog("Error update client: " & appuserid & " lastAccess" & " - " & ex.Message, False, Nothing)
            result = False
        End Try

        Return result

    End Function

End Class
