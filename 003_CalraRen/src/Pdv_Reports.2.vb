' Builds three point-of-sale reports (account audit, courtesies and discounts, and cancellations)
' from tables and lookup dictionaries held by the class, such as dtPdvCta, dtPdvCdx, dtPdvPag,
' dtPdvMca and the idxRep indexes, which must be loaded before any report is called. Each method
' fills a detail table named "data" and a one-row header table named "variables", puts them in a
' DataSet on a ReportsResponse, and renders a base64 PDF through GetPdvBase64String when pdf is
' "1". Status and message go first to the shared mDllStatus and mDllMsg fields and then to the
' response. Option Compare Text makes this file's string comparisons, such as the checks against
' "Cancel" and "f", case-insensitive.
Option Compare Text
Imports System.Web.UI
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Drawing.Printing
Imports System.Security.Cryptography

Partial Public Class Pdv_Reports

#Region "Reports"
    ''' <summary>
    ''' Walks every account in dtPdvCta, adds one detail row per account and accumulates the header
    ''' totals. Canceled accounts are listed with a sale of zero but add to no total.
    ''' </summary>
    Public Function Report14(ByVal pdf As String) As ReportsResponse
        Dim rs As New ReportsResponse
        Try
            ' TotVta sums every non-canceled detail sale. TotESEfe sums the subtotals of cash
            ' in/out accounts and is negated later. TotAbiAnt and TotAbi split the remaining
            ' accounts by StaAbi. TotCobVtaAnt is the part of TotAbiAnt whose Fwd is "f".
            Dim VTotCta As Integer
            Dim TotESEfe As Decimal
            Dim TotSubTot As Decimal
            Dim TotAbi As Decimal
            Dim TotAbiAnt As Decimal
            Dim TotVta As Decimal
            Dim TotCobVtaAnt As Decimal

            ' The header Rows.Add call fills these columns by position, so adding or reordering a
            ' column needs the same change in that call.
            Dim dtFinalHead = New DataTable
            With dtFinalHead
                .Columns.Add("Sucursal", GetType(String))
                .Columns.Add("SucursalNombre", GetType(String))
                .Columns.Add("Titulo", GetType(String))
                .Columns.Add("Reporte", GetType(String))
                .Columns.Add("NumeroDeCuentas", GetType(Decimal))
                .Columns.Add("TotalVentaCuentas", GetType(Decimal))
                .Columns.Add("TotalE/SEfectivo", GetType(Decimal))
                .Columns.Add("SubTotalVentas", GetType(Decimal))
                .Columns.Add("TotalCobrado", GetType(Decimal))
                .Columns.Add("TotalAbierto", GetType(Decimal))
                .Columns.Add("TotalAbiertoDiasAnteriores", GetType(Decimal))
                .Columns.Add("TotalVenta", GetType(Decimal))
                .Columns.Add("TotalCobradoVtaAnterior", GetType(Decimal))
            End With

            '===DataTable para Detalle
            Dim dtFinal = New DataTable
            ' Rows are filled by index, so index 1 is Folio through index 7, which is Venta. The
            ' id column is numbered only after sorting.
            With dtFinal
                .Columns.Add("id", GetType(Integer))
                .Columns.Add("Folio", GetType(String))
                .Columns.Add("Cuenta", GetType(String))
                .Columns.Add("Hora", GetType(String))
                .Columns.Add("Dia", GetType(String))
                .Columns.Add("Localizacion", GetType(String))
                .Columns.Add("Mesero", GetType(String))
                .Columns.Add("Venta", GetType(Decimal))
            End With

            Dim pdvTicketTotal As Object
            ' Holds the sum of both subtotal and IVA of the line items of unclosed accounts whose
            ' Fwd is "f". It feeds three header values.
            Dim iva_etessf As Decimal
            '=============Detalle por cuenta===============================================================================================================================================================================
            For Each c As DataRow In dtPdvCta.Rows
                '=============Detalle por cuenta===============================================================================================================================================================================
                'Detalle de Cuentas
                Dim NomEms As String
                ' rwPlu is a shared field reused as the lookup target. When the abbreviation is
                ' not in idxRepEmp, the raw abbreviation is shown as the waiter.
                If idxRepEmp.TryGetValue(c!PdvCta_Abr, rwPlu) Then NomEms = rwPlu.Item(2).ToString.Trim Else NomEms = c!PdvCta_Abr
                Dim myrow = dtFinal.NewRow
                myrow(1) = c!PdvCta_FolTxt.ToString
                myrow(2) = c!PdvCta_Cta
                myrow(3) = c!PdvCta_Hor
                myrow(4) = c!PdvCta_Dia
                myrow(5) = c!PdvCta_Loc
                myrow(6) = NomEms
                ' Because of Option Compare Text, "CANCEL" or "cancel" also counts as canceled.
                If c!PdvCta_FolTxt.ToString = "Cancel" Then '=====Solicitado 30 junio 2017
                    myrow(7) = 0
                Else
                    myrow(7) = c!PdvCta_Sub + c!PdvCta_Iva
                End If
                dtFinal.Rows.Add(myrow)

                If c!PdvCta_FolTxt.ToString <> "Cancel" Then '=====Solicitado 10 julio 2017
                    ''====== Suma CERO el Total Venta si el paquete completo no se consumio 26 ene 2018, en Check SSTA-60
                    'ES-STF-CORRECCION EN EL CALCULO DEL IMPORTE CUANDO SE CONSUME UN PAQUETE (Plus, Beb, Srv y Alt)  PARCIALMENTE
                    If c!PdvCta_FolTxt.ToString = "" Then '=====No debe aparecer el total cuando la cuenta no ha sido cerrada 14 sep 2021
                        ' Line items belong to the account when PdvCdx_Ptr equals PdvCta_Con, are
                        ' not voided ('V') and have a PLU not starting with 88. In this branch
                        ' Venta stays Sub + Iva and the item sums go only to iva_etessf.
                        If c!PdvCta_Fwd = "f" Then '=====Calcula todo pq el paquete no ha terminado o esta completo 
                            pdvTicketTotal = dtPdvCdx.Compute("Sum(PdvCdx_Sub)", "(PdvCdx_Ptr = '" & c!PdvCta_Con & "' AND PdvCdx_Vod <> 'V' AND PdvCdx_Plu NOT LIKE '88%' )")
                            ' Compute returns DBNull when no item matches the filter, so the
                            ' DBNull check keeps the addition from failing.
                            If IsDBNull(pdvTicketTotal) Then
                                iva_etessf += 0
                            Else '======Suma el valor pq no es nulo 
                                iva_etessf += pdvTicketTotal
                            End If

                            pdvTicketTotal = dtPdvCdx.Compute("Sum(PdvCdx_Iva)", "(PdvCdx_Ptr = '" & c!PdvCta_Con & "' AND PdvCdx_Vod <> 'V' AND PdvCdx_Plu NOT LIKE '88%' )")
                            If IsDBNull(pdvTicketTotal) Then
                                iva_etessf += 0
                            Else '======Suma el valor pq no es nulo 
                                iva_etessf += pdvTicketTotal
                            End If
                        Else '======Si el paquete no se completa SUma CERO No contabiliza lo que no consumieron
                            ' When Fwd is not "f", Venta is replaced by the sum of matching items.
                            ' For example, items with Sub 100 and 50 and Iva 16 and 8 give 174.
                            ' With no match it gives 0, so unconsumed parts of a package add
                            ' nothing.
                            pdvTicketTotal = dtPdvCdx.Compute("Sum(PdvCdx_Sub)", "(PdvCdx_Ptr = '" & c!PdvCta_Con & "' AND PdvCdx_Vod <> 'V' AND PdvCdx_Plu NOT LIKE '88%' )")
                            If IsDBNull(pdvTicketTotal) Then '======Suma el CERO pq to do es nulo 
                                myrow(7) = 0
                            Else
                                myrow(7) = pdvTicketTotal
                            End If

                            pdvTicketTotal = dtPdvCdx.Compute("Sum(PdvCdx_Iva)", "(PdvCdx_Ptr = '" & c!PdvCta_Con & "' AND PdvCdx_Vod <> 'V' AND PdvCdx_Plu NOT LIKE '88%' )")
                            If IsDBNull(pdvTicketTotal) Then '======Suma el CERO pq to do es nulo 
                                ' myrow(7) is an Object, so this addition is late-bound and takes
                                ' the Decimal value set just above.
                                myrow(7) += 0
                            Else
                                myrow(7) += pdvTicketTotal
                            End If
                        End If
                    End If

                    '=============Totales==========================================================================================================================================================================================
                    TotVta += myrow(7)

                    ' The cash-flag check comes first, so a cash in/out account never enters the
                    ' open totals, whatever its StaAbi.
                    Dim StaAbi As String = c!PdvCta_StaAbi
                    If c!PdvCta_StaEsEfe = "1" Then
                        ' Only the subtotal is added here, without IVA, unlike the detail Venta.
                        TotESEfe += c!Pdvcta_sub
                    Else
                        If StaAbi = "1" Then
                            TotAbiAnt += myrow(7)
                        Else
                            TotAbi += myrow(7)
                        End If

                        ' And is not short-circuit, so both comparisons run. These accounts are
                        ' counted in TotAbiAnt as well, which the header later subtracts.
                        If c!PdvCta_Fwd = "f" And StaAbi = "1" Then
                            TotCobVtaAnt += myrow(7)
                        End If
                    End If
                End If
            Next

            ' The negation makes cash movements reduce the subtotal. For example, TotVta 1000 and
            ' cash 200 give TotESEfe -200 and TotSubTot 800.
            TotESEfe = TotESEfe * -1

            TotSubTot = TotVta + TotESEfe
            '======Detalles SubReporte
            dtFinal.DefaultView.Sort = "Folio ASC, Cuenta ASC, Dia ASC, Hora ASC"
            dtFinal = dtFinal.DefaultView.ToTable
            For i = 0 To dtFinal.Rows.Count - 1
                dtFinal.Rows(i).Item("id") = i + 1
            Next
            dtFinal = Trim_Datatable(dtFinal)
            '======Encabezado del reporte
            VTotCta = dtPdvCta.Rows.Count

            ' TotalCobrado is TotAbiAnt minus TotCobVtaAnt, TotalAbierto is TotAbi minus
            ' iva_etessf, and TotalAbiertoDiasAnteriores is iva_etessf. TotalVenta is TotSubTot
            ' minus iva_etessf minus TotCobVtaAnt. For example, 800, 150 and 50 give 600.
            dtFinalHead.Rows.Add(strSucNumber, strSucName, "AUDITORIA DE CUENTAS", "14", VTotCta, TotVta, TotESEfe, TotSubTot, TotAbiAnt - TotCobVtaAnt, TotAbi - iva_etessf, iva_etessf, TotSubTot - iva_etessf - TotCobVtaAnt, TotCobVtaAnt)

            dtFinal.TableName = "data"
            dtFinalHead.TableName = "variables"

            Dim DataSet1 As New DataSet
            DataSet1.Tables.Add(dtFinalHead)
            DataSet1.Tables.Add(dtFinal)

            ' data is set before PDF generation, so if the PDF step throws, the response still
            ' carries the DataSet but with status "400".
            rs.data = DataSet1
            ' Only the exact text "1" produces a PDF. Any other value, including Nothing, returns
            ' data only.
            If pdf = "1" Then
                StrPdfFileName = "Rep14.pdf"
                rs.fileName = StrPdfFileName
                rs.pdfFile64 = GetPdvBase64String(rs, StrPdfFileName, Nothing, False, "", "", "", "", "", "")
            End If

            ' The shared status fields keep the outcome of the last report run after this method
            ' returns.
            mDllStatus = "200"
            mDllMsg = "Reporte 14 Generado."
            rs.status = mDllStatus
            rs.msg = mDllMsg
            rs.sucess = True

        Catch ex As Exception
            ' On any failure the message gets the method name as a prefix, is logged and is
            ' returned with sucess False. No exception leaves the method.
            mDllMsg = "Report14 - " & ex.Message
            mDllStatus = "400"

            WriteErrorLog(mDllMsg, False, Nothing)
            rs.status = mDllStatus
            rs.msg = mDllMsg
            rs.sucess = False
        End Try
        Return rs
    End Function

    ''' <summary>
    ''' Lists payments whose PLU starts with "94" in PdvPag_Fec order, with their total amount and
    ''' count in the header.
    ''' </summary>
    Public Function Report16(ByVal pdf As String) As ReportsResponse
        Dim rs As New ReportsResponse
        Try

            Dim PorMenorCodBar As Decimal = 0
            Dim NumCortDsct As Integer = 0

            ''===DataTable Detalle
            Dim dtFinal = New DataTable
            With dtFinal
                .Columns.Add("id", GetType(Integer))
                .Columns.Add("Cuenta", GetType(String))
                .Columns.Add("Hora", GetType(String))
                .Columns.Add("Plu", GetType(String))
                .Columns.Add("Nombre", GetType(String))
                .Columns.Add("Importe", GetType(Decimal))
                .Columns.Add("Cajero", GetType(String))
            End With

            '=======Consolidado Ccdesc
            Dim CciasDesc() As DataRow = dtPdvPag.Select("PdvPag_PLU LIKE '94%'", "PdvPag_Fec")
            Dim dtCcDsct = dtPdvPag.Clone
            For Each n As DataRow In CciasDesc
                dtCcDsct.ImportRow(n)
            Next

            ' g is untyped, so the column reads below are late-bound.
            For Each g In dtCcDsct.Rows
                Dim flCta As String = g("PdvPag_Ptr")

                Dim NomMes As String
                If idxRepCta.TryGetValue(flCta, rwPlu) Then NomMes = rwPlu.Item(38).ToString.Trim
                Dim myrow = dtFinal.NewRow
                myrow("Cuenta") = g("PdvPag_Cta")
                myrow("Plu") = g("PdvPag_Plu")

                ' When the PLU is not in idxRepPlu, Nombre stays DBNull.
                If idxRepPlu.TryGetValue(g("PdvPag_Plu"), rwPlu) Then myrow("Nombre") = rwPlu.Item(1).ToString.Trim

                myrow("Importe") = g("PdvPag_Imp")
                myrow("Cajero") = g("PdvPag_Ord")
                myrow("Hora") = g("PdvPag_Hor")
                dtFinal.Rows.Add(myrow)

                ' PorMenorCodBar sums the amounts of all listed rows, and NumCortDsct ends equal
                ' to the detail row count.
                PorMenorCodBar += myrow("Importe")
                NumCortDsct += 1
            Next

            '======Detalles 
            For i = 0 To dtFinal.Rows.Count - 1
                dtFinal.Rows(i).Item("id") = i + 1
            Next
            dtFinal = Trim_Datatable(dtFinal)

            '======Encabezado
            Dim dtFinalHead = New DataTable
            With dtFinalHead
                .Columns.Add("Sucursal", GetType(String))
                .Columns.Add("SucursalNombre", GetType(String))
                .Columns.Add("Titulo", GetType(String))
                .Columns.Add("Reporte", GetType(String))
                .Columns.Add("TotalCortDesc", GetType(Decimal))
                .Columns.Add("NumeroCortDesc", GetType(Integer))
            End With
            ' Values match the header columns by position: branch, name, title, report number,
            ' total, count.
            dtFinalHead.Rows.Add(strSucNumber, strSucName, "CORTESIAS Y DESCUENTOS", "16", PorMenorCodBar, NumCortDsct)

            dtFinalHead.TableName = "variables"
            dtFinal.TableName = "data"
            Dim DataSet1 As New DataSet
            DataSet1.Tables.Add(dtFinalHead)
            DataSet1.Tables.Add(dtFinal)

            rs.data = DataSet1

            If pdf = "1" Then
                StrPdfFileName = "Rep16.pdf"
                rs.fileName = StrPdfFileName
                rs.pdfFile64 = GetPdvBase64String(rs, StrPdfFileName, Nothing, False, "", "", "", "", "", "")
            End If

            mDllStatus = "200"
            mDllMsg = "Reporte 16 Generado."
            rs.status = mDllStatus
            rs.msg = mDllMsg
            rs.sucess = True

        Catch ex As Exception
            mDllMsg = "Report16 - " & ex.Message
            mDllStatus = "400"

            WriteErrorLog(mDllMsg, False, Nothing)
            rs.status = mDllStatus
            rs.msg = mDllMsg
            rs.sucess = False
        End Try
        Return rs
    End Function

    ''' <summary>
    ''' Lists canceled line items from dtPdvCdx, with their quantity, amount and count in the
    ''' header. The full cancellation-reason table is added as a third table.
    ''' </summary>
    Public Function Report17(ByVal pdf As String) As ReportsResponse
        Dim rs As New ReportsResponse
        Try
            Dim CantTotCanc, ImporTotCanc As Decimal
            Dim NumCanc As Integer

            'Detalle de cancelaciones
            Dim dtFinal = New DataTable
            With dtFinal
                .Columns.Add("id", GetType(Integer))
                .Columns.Add("Plu", GetType(String))
                .Columns.Add("Nombre", GetType(String))
                .Columns.Add("Cantidad", GetType(Decimal))
                .Columns.Add("Venta", GetType(Decimal))
                .Columns.Add("Mesero", GetType(String))
                .Columns.Add("GerenteCancela", GetType(String))
                .Columns.Add("MotivoCancelacion", GetType(String))
                .Columns.Add("HoraCancelacion", GetType(String))
                .Columns.Add("Cuenta", GetType(String))
            End With

            Dim dtFinalHead = New DataTable
            With dtFinalHead
                .Columns.Add("Sucursal", GetType(String))
                .Columns.Add("SucursalNombre", GetType(String))
                .Columns.Add("Titulo", GetType(String))
                .Columns.Add("Reporte", GetType(String))

                .Columns.Add("CantidadPlusCancelados", GetType(Decimal))
                .Columns.Add("NumeroCancelaciones", GetType(Integer))
                .Columns.Add("TotalCancelaciones", GetType(Decimal))
            End With

            dtFinal.TableName = "data"
            dtFinalHead.TableName = "variables"

            ' Keeps items with Fwd '0' that are voided (LIKE 'V' has no wildcard, so it matches
            ' only the exact text) and whose PLU does not start with 88, ordered by PdvCdx_Cve.
            Dim CancelaPlus() As DataRow = dtPdvCdx.Select("PdvCdx_Fwd = '0' AND PdvCdx_Vod LIKE 'V' AND PdvCdx_Plu NOT LIKE '88%' ", "PdvCdx_Cve")
            Dim dtCancPlus = dtPdvCdx.Clone

            For Each n As DataRow In CancelaPlus
                dtCancPlus.ImportRow(n)
            Next

            For Each g In dtCancPlus.Rows
                ' A failing row is logged and skipped without stopping the report. Rows.Add and
                ' NumCanc come before the sums, so a failure in a sum leaves that row listed and
                ' counted.
                Try
                    Dim myrow = dtFinal.NewRow

                    myrow("Plu") = g("PdvCdx_Plu")
                    myrow("Nombre") = g("PdvCdx_NomL")
                    myrow("Cantidad") = g("PdvCdx_Can")
                    ' Venta is Sub + Iva, the same amount added to ImporTotCanc.
                    myrow("Venta") = g("PdvCdx_Sub") + g("PdvCdx_Iva")
                    myrow("Mesero") = g("PdvCdx_Abr")
                    myrow("GerenteCancela") = g("PdvCdx_GteCanc")
                    myrow("MotivoCancelacion") = g("PdvCdx_Mca")
                    myrow("HoraCancelacion") = g("PdvCdx_HorCanc")
                    myrow("Cuenta") = g("PdvCdx_Cta")
                    dtFinal.Rows.Add(myrow)

                    NumCanc += 1
                    CantTotCanc += g("PdvCdx_Can")
                    ImporTotCanc += (g("PdvCdx_Sub") + g("PdvCdx_Iva"))

                Catch ex As Exception
                    WriteErrorLog("Error in Rep17 GallaDex rows - " & ex.Message, False, Nothing)
                End Try

            Next
            ' ids follow the PdvCdx_Cve order from Select.
            For i = 0 To dtFinal.Rows.Count - 1
                dtFinal.Rows(i).Item("id") = i + 1
            Next

            dtFinal = Trim_Datatable(dtFinal)

            Dim dtMctivosCancelacionRepose As New DataTable With {.TableName = "MotivosCancelacion"}
            ' Copy replaces the empty table created on the line above, so the name has to be set
            ' again. Working on a copy keeps the renames below out of dtPdvMca.
            dtMctivosCancelacionRepose = dtPdvMca.Copy
            dtMctivosCancelacionRepose.TableName = "MotivosCancelacion"

            Try
                For Each col As DataColumn In dtMctivosCancelacionRepose.Columns
                    ' Strips the "PdvMca_" prefix from each column name. If a rename throws, the
                    ' empty Catch ends the loop and leaves the rest of the names unchanged.
                    col.ColumnName = col.ColumnName.Replace("PdvMca_", "")
                Next
            Catch ex As Exception

            End Try
            dtMctivosCancelacionRepose = Trim_Datatable(dtMctivosCancelacionRepose)

            ' Values match the header columns by position: total quantity, number of
            ' cancellations, and total amount.
            dtFinalHead.Rows.Add(strSucNumber, strSucName, "CANCELACIONES", "17", CantTotCanc, NumCanc, ImporTotCanc)

            Dim DataSet1 As New DataSet
            DataSet1.Tables.Add(dtFinalHead)
            DataSet1.Tables.Add(dtFinal)
            ' The DataSet holds three tables here, where the other reports hold two.
            DataSet1.Tables.Add(dtMctivosCancelacionRepose)

            rs.data = DataSet1

            If pdf = "1" Then
                StrPdfFileName = "Rep17.pdf"
                rs.fileName = StrPdfFileName
                rs.pdfFile64 = GetPdvBase64String(rs, StrPdfFileName, Nothing, False, "", "", "", "", "", "")
            End If

            mDllStatus = "200"
            mDllMsg = "Reporte 17 Generado."
            rs.status = mDllStatus
            rs.msg = mDllMsg
            rs.sucess = True

        Catch ex As Exception
            ' Same handling as the other reports: prefixed message, log entry, status "400", and
            ' the response returned with sucess False.
            mDllMsg = "Report17 - " & ex.Message
            mDllStatus = "400"

            WriteErrorLog(mDllMsg, False, Nothing)
            rs.status = mDllStatus
            rs.msg = mDllMsg
            rs.sucess = False
        End Try
        Return rs
    End Function
#End Region

End Class
