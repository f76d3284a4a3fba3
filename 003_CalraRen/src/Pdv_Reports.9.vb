' Builds three Argus sales reports from the shared order and transaction tables in Vars_Argus: an
' account audit (14), courtesies and discounts (16) and cancellations (17). Each function filters
' those tables with DataTable.Select expressions and copies matching rows into a report-specific
' "data" table. It resolves server or PLU names through the idxEmps and idxPlus lookups and
' accumulates totals into a one-row "variables" table. Both tables are packed into a DataSet on a
' ReportsResponse, and when pdf is "1" the response is also rendered to a base64 PDF. The shared
' fields mDllStatus and mDllMsg are set on both the success and failure paths and copied onto the
' response.
Option Compare Text

Imports Newtonsoft.Json
Imports System.Web.HttpUtility
Imports CalraRen.Vars
Imports CalraRen.clsBase64Files
Imports CalraRen.DBApp
Imports CalraRen.SubsFunc_Generic
Imports System.Data.OleDb

Partial Public Class Pdv_Reports

#Region "Reportes Argus"
    ''' <summary>
    ''' Lists closed accounts plus partially paid open accounts, whose amounts are recomputed from
    ''' their transaction lines rather than read from the order header.
    ''' </summary>
    Function Report14Argus(pdf As String) As ReportsResponse
        Dim resp As New ReportsResponse
        Try
            Dim nvaFila As DataRow
            Dim dtPreData As New DataTable
            dtPreData.Columns.Add("id", GetType(Integer))
            dtPreData.Columns.Add("Folio", GetType(String))
            dtPreData.Columns.Add("Cuenta", GetType(String))
            dtPreData.Columns.Add("Hora", GetType(String))
            dtPreData.Columns.Add("Dia", GetType(String))
            dtPreData.Columns.Add("Localizacion", GetType(String))
            dtPreData.Columns.Add("Mesero", GetType(String))
            dtPreData.Columns.Add("Venta", GetType(Decimal))

            Dim CountCuentas As Integer = 0
            Dim TotalVentaCuentas As Decimal = 0
            Dim TotalEnC_SEfectivo As Decimal
            Dim SubTotalVentas As Decimal
            Dim TotalCobrado As Decimal
            Dim TotalAbierto As Decimal = 0
            Dim TotalAbiertoAnt As Decimal = 0
            Dim TotalAbiertoDiasAnteriores As Decimal = 0
            Dim TotalVenta As Decimal
            Dim TotalCobradoAnt As Decimal = 0
            ' AjusteVenta, Tendered2AfterSub, TotalAbiertoDiasAnteriores and TotalCobradoAnt keep
            ' their zero initial values through the shown code, so the formulas further down
            ' reduce to the closed and open sums.
            Dim Tendered2AfterSub As Decimal = 0
            Dim AjusteVenta As Decimal = 0

            ' Compute returns DBNull when no row has St = '1', which is why that case is mapped to
            ' zero instead of being added.
            Dim TotalCerrados As Object = Vars_Argus.dtOrderRecs.Compute("Sum(Charges)+Sum(Tax)", "St = '1'")
            If IsDBNull(TotalCerrados) Then
                TotalEnC_SEfectivo = 0
            Else
                TotalEnC_SEfectivo = TotalCerrados + AjusteVenta
            End If

            Dim ConsString As String = "Tendered = '1' and Charges <> 0"
            Dim dtTemp14 As DataRow() = Vars_Argus.dtOrderRecs.Select(ConsString)
            Dim dtCerrados14 As New DataTable
            ' CopyToDataTable throws on an empty array, so the copy is done only when rows
            ' matched; otherwise dtCerrados14 stays an empty table and the loop does not run.
            If dtTemp14.Length > 0 Then
                dtCerrados14 = dtTemp14.CopyToDataTable()
            End If
            For Each opcs In dtCerrados14.Rows
                nvaFila = dtPreData.NewRow
                nvaFila("Folio") = opcs("Folio10")
                nvaFila("Cuenta") = opcs("Order")
                nvaFila("Hora") = opcs("Time")
                ' Takes the two characters at positions 2 and 3 of the Date text, so a value
                ' "AB05CD" gives 5. The Dia column is a String, so it holds "5" without the
                ' leading zero. A Date text shorter than four characters, or with non-numeric
                ' characters there, throws and fails the whole report.
                nvaFila("Dia") = CInt(opcs("Date").ToString.Substring(2, 2))
                nvaFila("Localizacion") = opcs("Location")
                ' rwPlu is declared outside this function and is overwritten by every lookup.
                ' Column 1 of the matched employee row is used trimmed, and unmatched server codes
                ' are shown as they are.
                If Vars_Argus.idxEmps.TryGetValue(opcs("PrimaryServer"), rwPlu) Then
                    nvaFila("Mesero") = rwPlu.Item(1).ToString.Trim
                Else
                    nvaFila("Mesero") = opcs("PrimaryServer")
                End If
                ' Closed accounts show Charges plus Tax from the order header. An order with
                ' Charges 100 and Tax 16 shows 116.
                nvaFila("Venta") = opcs("Charges") + opcs("Tax")
                dtPreData.Rows.Add(nvaFila)
            Next
            ' Open accounts are those with a blank Tendered flag that still point to a chain of
            ' transactions.
            ConsString = "Tendered = ' ' and LastTransPointer <> ''"
            Dim dtTemp14P As DataRow() = Vars_Argus.dtOrderRecs.Select(ConsString)
            Dim dtParciales As New DataTable
            If dtTemp14P.Length > 0 Then
                dtParciales = dtTemp14P.CopyToDataTable()
            End If
            Dim nvaFila2 As DataRow
            For Each parcial As DataRow In dtParciales.Rows
                ' The join key is RecPointerExt followed by RecPointer, compared with each
                ' transaction's LastTransPointer.
                ConsString = "LastTransPointer = '" & parcial("RecPointerExt") & parcial("RecPointer") & "'"
                Dim drows As DataRow() = vars_argus.dtOrderTransactions.Select(ConsString)
                Dim GranTotal As Decimal = 0
                For Each row As DataRow In drows
                    ' Voided lines, lines with St '0' and any PLU starting with "9" are left out.
                    ' For example, a 100 line with 16 tax plus a voided 50 line totals 116.
                    If row("Void") = "V" Or row("St") = "0" Or row("PLU").ToString.StartsWith("9") Then Continue For
                    GranTotal += row("Amount") + row("Tax")
                Next
                ' An open account whose remaining lines net to zero is not listed and adds nothing
                ' to TotalAbiertoAnt.
                If GranTotal = 0 Then Continue For
                nvaFila2 = dtPreData.NewRow
                nvaFila2("Folio") = parcial("Folio10")
                nvaFila2("Cuenta") = parcial("Order")
                nvaFila2("Hora") = parcial("Time")
                nvaFila2("Dia") = CInt(parcial("Date").ToString.Substring(2, 2))
                nvaFila2("Localizacion") = parcial("Location")
                ' Unlike the closed-account branch, there is no fallback here, so an unknown
                ' server leaves Mesero empty.
                If Vars_Argus.idxEmps.TryGetValue(parcial("PrimaryServer"), rwPlu) Then
                    nvaFila2("Mesero") = rwPlu.Item(1).ToString.Trim
                End If
                nvaFila2("Venta") = GranTotal
                dtPreData.Rows.Add(nvaFila2)
                TotalAbiertoAnt += GranTotal
            Next
            ' Folio and Hora are strings, so the sort is textual: "10" comes before "9". ToTable
            ' materializes that order so the id numbering below follows it.
            dtPreData.DefaultView.Sort = "Folio ASC, Hora ASC"
            dtPreData = dtPreData.DefaultView.ToTable
            For ix = 0 To dtPreData.Rows.Count - 1
                dtPreData.Rows(ix).Item("id") = ix + 1
                ' CountCuentas ends equal to the number of real rows and is counted before any
                ' placeholder row is added.
                CountCuentas += 1
            Next
            ' With no accounts, one placeholder row of empty strings and zeros is appended so the
            ' data table is never empty. Column types are matched by their full type name.
            If dtPreData.Rows.Count = 0 Then
                Dim newRow1 = dtPreData.NewRow()
                For c As Integer = 0 To dtPreData.Columns.Count - 1
                    If dtPreData.Columns(c).DataType.ToString().Equals("System.String") Then
                        newRow1(c) = String.Empty
                    ElseIf dtPreData.Columns(c).DataType.ToString().Equals("System.DateTime") Then
                        newRow1(c) = DateTime.Now
                    ElseIf dtPreData.Columns(c).DataType.ToString().Equals("System.Decimal") Then
                        newRow1(c) = 0
                    ElseIf dtPreData.Columns(c).DataType.ToString().Equals("System.Int32") Then
                        newRow1(c) = 0
                    End If
                Next
                dtPreData.Rows.InsertAt(newRow1, dtPreData.Rows.Count)
            End If
            ' Closed total plus open total; for example, 1000 closed and 250 open give 1250.
            TotalVentaCuentas = TotalEnC_SEfectivo + TotalAbiertoAnt
            SubTotalVentas = TotalVentaCuentas

            Dim dtInfo14 As New DataTable
            dtInfo14.Columns.Add("Sucursal", GetType(String))
            dtInfo14.Columns.Add("SucursalNombre", GetType(String))
            dtInfo14.Columns.Add("Titulo", GetType(String))
            dtInfo14.Columns.Add("Reporte", GetType(String))
            dtInfo14.Columns.Add("NumeroDeCuentas", GetType(Decimal))
            dtInfo14.Columns.Add("TotalVentaCuentas", GetType(Decimal))
            dtInfo14.Columns.Add("TotalE/SEfectivo", GetType(Decimal))
            dtInfo14.Columns.Add("SubTotalVentas", GetType(Decimal))
            dtInfo14.Columns.Add("TotalCobrado", GetType(Decimal))
            dtInfo14.Columns.Add("TotalAbierto", GetType(Decimal))
            dtInfo14.Columns.Add("TotalAbiertoDiasAnteriores", GetType(Decimal))
            dtInfo14.Columns.Add("TotalVenta", GetType(Decimal))
            dtInfo14.Columns.Add("TotalCobradoVtaAnterior", GetType(Decimal))

            ' With the zero-valued adjustments, TotalCobrado equals the closed total and
            ' TotalVenta equals TotalVentaCuentas, while TotalAbierto equals the open-account sum.
            TotalCobrado = TotalEnC_SEfectivo - Tendered2AfterSub
            TotalAbierto = TotalAbiertoAnt - TotalAbiertoDiasAnteriores
            TotalVenta = (TotalVentaCuentas - TotalAbiertoDiasAnteriores) - Tendered2AfterSub
            ' Values bind to columns by position, not by name. SubTotalVentas lands in
            ' TotalVentaCuentas, TotalCobradoAnt in TotalE/SEfectivo, TotalVentaCuentas in
            ' SubTotalVentas and Tendered2AfterSub in TotalCobradoVtaAnterior.
            dtInfo14.Rows.Add(strSucNumber, strSucName, "AUDITORIA DE CUENTAS", "14",
                              CountCuentas, SubTotalVentas, TotalCobradoAnt,
                              TotalVentaCuentas, TotalCobrado,
                              TotalAbierto, TotalAbiertoDiasAnteriores, TotalVenta, Tendered2AfterSub)
            ' All three reports name their tables "data" and "variables", so the response shape is
            ' the same for each.
            dtPreData.TableName = "data"
            dtInfo14.TableName = "variables"
            Dim dts As DataSet = New DataSet()
            dts.Tables.Add(dtInfo14)
            dts.Tables.Add(dtPreData)
            resp.data = dts
            ' Only the text "1" triggers PDF output; any other value returns the DataSet alone.
            ' StrPdfFileName is a field outside this function and keeps the last report's name.
            If pdf = "1" Then
                StrPdfFileName = "Rep14.pdf"
                resp.fileName = StrPdfFileName
                resp.pdfFile64 = GetPdvBase64String(resp, StrPdfFileName, Nothing, False, "", "", "", "", "", "")
            End If
            mDllStatus = "200"
            mDllMsg = "Reporte 14 Generado."
            resp.status = mDllStatus
            resp.msg = mDllMsg
            resp.sucess = True
        Catch ex As Exception
            mDllMsg = "Report14 - " & ex.Message
            mDllStatus = "400"
            WriteErrorLog(mDllMsg, False, Nothing)
            resp.status = mDllStatus
            resp.msg = mDllMsg
            resp.sucess = False
        End Try
        Return resp
    End Function

    ''' <summary>
    ''' Lists courtesy and discount lines: transactions whose PLU starts with "94", that are not
    ''' voided and that have St '1'.
    ''' </summary>
    Public Function Report16Argus(pdf As String) As ReportsResponse
        Dim resp As New ReportsResponse
        Try
            Dim SubTotalCortDesc As Decimal
            Dim NumeroCortDesc As Integer
            Dim dtPreData As New DataTable
            dtPreData.Columns.Add("id", GetType(Integer))
            dtPreData.Columns.Add("Cuenta", GetType(String))
            dtPreData.Columns.Add("Hora", GetType(String))
            dtPreData.Columns.Add("Plu", GetType(String))
            dtPreData.Columns.Add("Nombre", GetType(String))
            dtPreData.Columns.Add("Importe", GetType(Decimal))
            dtPreData.Columns.Add("Cajero", GetType(String))
            Dim nvaFila As DataRow
            Dim ConsString As String = "PLU LIKE '94%' AND Void <> 'V' AND St = '1'"
            Dim dtArray As DataRow() = Vars_Argus.dtOrderTransactions.Select(ConsString)
            ' Clone copies only the schema, and ImportRow then copies each row. Unlike
            ' CopyToDataTable, this also works when no rows match.
            Dim dtCortesias As DataTable = Vars_Argus.dtOrderTransactions.Clone()
            For Each r As DataRow In dtArray
                dtCortesias.ImportRow(r)
            Next
            For Each opcs In dtCortesias.Rows
                ' Zero-quantity lines are skipped, so they neither appear nor add to the count or
                ' subtotal.
                If opcs("Quantity") = 0 Then Continue For
                nvaFila = dtPreData.NewRow
                nvaFila("Cuenta") = opcs("Order")
                nvaFila("Plu") = opcs("PLU")
                ' Column 2 of the matched PLU row gives the name, and an unknown PLU falls back to
                ' its raw code.
                If Vars_Argus.idxPlus.TryGetValue(opcs("PLU"), rwPlu) Then
                    nvaFila("Nombre") = rwPlu.Item(2).ToString.Trim
                Else
                    nvaFila("Nombre") = opcs("Plu")
                End If
                nvaFila("Importe") = opcs("Amount")
                nvaFila("Cajero") = opcs("CurrentServer")
                nvaFila("Hora") = opcs("Time")
                dtPreData.Rows.Add(nvaFila)
                ' The subtotal is read back from the Decimal column, so it sums Amount as stored.
                ' For example, lines of 50 and 30 give 80 with NumeroCortDesc 2.
                SubTotalCortDesc += nvaFila("Importe")
                NumeroCortDesc += 1
            Next

            For ix = 0 To dtPreData.Rows.Count - 1
                dtPreData.Rows(ix).Item("id") = ix + 1
            Next
            dtPreData = Trim_Datatable(dtPreData)

            ' Same single placeholder row as report 14 when nothing qualifies; the count and
            ' subtotal stay zero.
            If dtPreData.Rows.Count = 0 Then
                Dim newRow1 = dtPreData.NewRow()
                For c As Integer = 0 To dtPreData.Columns.Count - 1
                    If dtPreData.Columns(c).DataType.ToString().Equals("System.String") Then
                        newRow1(c) = String.Empty
                    ElseIf dtPreData.Columns(c).DataType.ToString().Equals("System.DateTime") Then
                        newRow1(c) = DateTime.Now
                    ElseIf dtPreData.Columns(c).DataType.ToString().Equals("System.Decimal") Then
                        newRow1(c) = 0
                    ElseIf dtPreData.Columns(c).DataType.ToString().Equals("System.Int32") Then
                        newRow1(c) = 0
                    End If
                Next
                dtPreData.Rows.InsertAt(newRow1, dtPreData.Rows.Count)
            End If
            Dim dtInfo16 As New DataTable
            dtInfo16.Columns.Add("Sucursal", GetType(String))
            dtInfo16.Columns.Add("SucursalNombre", GetType(String))
            dtInfo16.Columns.Add("Titulo", GetType(String))
            dtInfo16.Columns.Add("Reporte", GetType(String))
            dtInfo16.Columns.Add("TotalCortDesc", GetType(Decimal))
            dtInfo16.Columns.Add("NumeroCortDesc", GetType(Integer))
            dtInfo16.Rows.Add(strSucNumber, strSucName, "CORTESIAS Y DESCUENTOS", "16", SubTotalCortDesc, NumeroCortDesc)

            dtInfo16.TableName = "variables"
            dtPreData.TableName = "data"
            Dim dts As DataSet = New DataSet()
            dts.Tables.Add(dtInfo16)
            dts.Tables.Add(dtPreData)

            resp.data = dts
            If pdf = "1" Then
                StrPdfFileName = "Rep16.pdf"
                resp.fileName = StrPdfFileName
                resp.pdfFile64 = GetPdvBase64String(resp, StrPdfFileName, Nothing, False, "", "", "", "", "", "")
            End If
            mDllStatus = "200"
            mDllMsg = "Reporte 16 Generado."
            resp.status = mDllStatus
            resp.msg = mDllMsg
            resp.sucess = True
        Catch ex As Exception
            mDllMsg = "Report16 - " & ex.Message
            mDllStatus = "400"
            WriteErrorLog(mDllMsg, False, Nothing)
            resp.status = mDllStatus
            resp.msg = mDllMsg
            resp.sucess = False
        End Try
        Return resp
    End Function

    ''' <summary>
    ''' Lists cancelled item lines: PLUs not starting with "9", voided, displayed and with St '1'.
    ''' It also includes a copy of the cancellation-reason table.
    ''' </summary>
    Function Report17Argus(pdf As String) As ReportsResponse
        Dim resp As New ReportsResponse
        Try
            Dim NumeroCancelacion As Integer
            Dim TotalCancelacion As Decimal
            Dim CantidadPlusCancelados As Decimal

            Dim dtData_ As New DataTable
            dtData_.Columns.Add("id", GetType(Integer))
            dtData_.Columns.Add("Plu", GetType(String))
            dtData_.Columns.Add("Nombre", GetType(String))
            dtData_.Columns.Add("Cantidad", GetType(Decimal))
            dtData_.Columns.Add("Venta", GetType(Decimal))
            dtData_.Columns.Add("Mesero", GetType(String))
            dtData_.Columns.Add("GerenteCancela", GetType(String))
            dtData_.Columns.Add("MotivoCancelacion", GetType(String))
            dtData_.Columns.Add("HoraCancelacion", GetType(String))
            dtData_.Columns.Add("Cuenta", GetType(String))

            Dim dtVariables As New DataTable
            dtVariables.Columns.Add("Sucursal", GetType(String))
            dtVariables.Columns.Add("SucursalNombre", GetType(String))
            dtVariables.Columns.Add("Titulo", GetType(String))
            dtVariables.Columns.Add("Reporte", GetType(String))
            dtVariables.Columns.Add("CantidadPlusCancelados", GetType(Decimal))
            dtVariables.Columns.Add("NumeroCancelaciones", GetType(Integer))
            dtVariables.Columns.Add("TotalCancelaciones", GetType(Decimal))

            dtData_.TableName = "data"
            dtVariables.TableName = "variables"

            Dim ConsString As String = "PLU NOT LIKE '9%' AND Void = 'V' AND DisplayStatus='1' AND St = '1'"
            Dim dtArray As DataRow() = Vars_Argus.dtOrderTransactions.Select(ConsString)
            Dim dtCancels As DataTable = vars_argus.dtOrderTransactions.Clone()
            For Each r As DataRow In dtArray
                dtCancels.ImportRow(r)
            Next
            For Each opcs As DataRow In dtCancels.Rows
                ' Each row has its own Try, so a row that fails before Rows.Add is logged and
                ' skipped without touching the counters or stopping the report.
                Try
                    Dim nvafila As DataRow
                    nvafila = dtData_.NewRow
                    nvafila("Plu") = opcs("PLU")
                    ' There is no fallback here, so an unknown PLU leaves Nombre empty.
                    If Vars_Argus.idxPlus.TryGetValue(opcs("PLU"), rwPlu) Then
                        nvafila("Nombre") = rwPlu.Item(2).ToString.Trim
                    End If
                    ' Quantity feeds CantidadPlusCancelados, while each row adds one to
                    ' NumeroCancelacion regardless of its quantity.
                    nvafila("Cantidad") = opcs("Quantity")
                    nvafila("Venta") = opcs("Amount")
                    nvafila("Mesero") = opcs("PrimaryServer")
                    nvafila("GerenteCancela") = opcs("VoidSvr")
                    nvafila("HoraCancelacion") = opcs("Time")
                    nvafila("MotivoCancelacion") = opcs("TypeVoid")
                    nvafila("Cuenta") = opcs("Order")
                    dtData_.Rows.Add(nvafila)
                    NumeroCancelacion += 1
                    CantidadPlusCancelados += nvafila("Cantidad")
                    TotalCancelacion += nvafila("Venta")
                Catch ex As Exception
                    WriteErrorLog("Error in Rep17 Argus  rows - " & ex.Message, False, Nothing)
                End Try
            Next
            ' Sorting by quantity, largest first, happens after the totals are summed, so it
            ' changes only the row order and the ids.
            dtData_.DefaultView.Sort = "Cantidad DESC"
            dtData_ = dtData_.DefaultView.ToTable
            For ix = 0 To dtData_.Rows.Count - 1
                dtData_.Rows(ix).Item("id") = ix + 1
            Next
            dtData_ = Trim_Datatable(dtData_)
            If dtData_.Rows.Count = 0 Then
                Dim newRow1 = dtData_.NewRow()
                For c As Integer = 0 To dtData_.Columns.Count - 1
                    If dtData_.Columns(c).DataType.ToString().Equals("System.String") Then
                        newRow1(c) = String.Empty
                    ElseIf dtData_.Columns(c).DataType.ToString().Equals("System.DateTime") Then
                        newRow1(c) = DateTime.Now
                    ElseIf dtData_.Columns(c).DataType.ToString().Equals("System.Decimal") Then
                        newRow1(c) = 0
                    ElseIf dtData_.Columns(c).DataType.ToString().Equals("System.Int32") Then
                        newRow1(c) = 0
                    End If
                Next
                dtData_.Rows.InsertAt(newRow1, dtData_.Rows.Count)
            End If
            Dim dtMotivos As DataTable = New DataTable("MotivosCancelacion")
            ' Copy yields a separate table with schema and rows, so renaming and trimming it leave
            ' Vars_Argus.dtPOSBMca unchanged.
            dtMotivos = Vars_Argus.dtPOSBMca.Copy
            dtMotivos.TableName = "MotivosCancelacion"
            dtMotivos = Trim_Datatable(dtMotivos)

            ' Three lines with quantities 2, 1, 1 and amounts 80, 40, 40 give
            ' CantidadPlusCancelados 4, NumeroCancelaciones 3 and TotalCancelaciones 160.
            dtVariables.Rows.Add(strSucNumber, strSucName, "CANCELACIONES", "17", CantidadPlusCancelados, NumeroCancelacion, TotalCancelacion)
            Dim dts As DataSet = New DataSet()
            dts.Tables.Add(dtVariables)
            dts.Tables.Add(dtData_)
            ' The reason table is sent as a third table next to data, whose MotivoCancelacion
            ' column holds each line's TypeVoid value.
            dts.Tables.Add(dtMotivos)
            resp.data = dts
            If pdf = "1" Then
                StrPdfFileName = "Rep17.pdf"
                resp.fileName = StrPdfFileName
                resp.pdfFile64 = GetPdvBase64String(resp, StrPdfFileName, Nothing, False, "", "", "", "", "", "")
            End If
            mDllStatus = "200"
            mDllMsg = "Reporte 17 Generado."
            resp.status = mDllStatus
            resp.msg = mDllMsg
            resp.sucess = True
        Catch ex As Exception
            mDllMsg = "Report17 - " & ex.Message
            mDllStatus = "400"
            WriteErrorLog(mDllMsg, False, Nothing)
            resp.status = mDllStatus
            resp.msg = mDllMsg
            resp.sucess = False
        End Try
        Return resp
    End Function
#End Region

End Class
