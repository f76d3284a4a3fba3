' Builds one DataSet of daily point-of-sale statistics from tables the class already holds: order
' lines (dtPdvCdx), orders (dtPdvCta), payments (dtPdvPag) and several prepared report tables.
' Names are resolved through the idxRep dictionaries. StatsVtaDia runs a fixed sequence of
' sections, each building its own DataTable: voids, adjustments, parameters, categories, sales by
' service type, sales by hour, per-order audit, audit by hour, sales by PLU, day totals, payment
' forms and average minutes. Thirteen tables are added to the DataSet only at the end. Many
' figures are DataTable.Compute sums over filter strings that drop forwarded rows (Fwd '0'),
' voided lines and PLUs starting with 88. The rwPlu row receives every TryGetValue result, so it
' is meaningful only right after a successful lookup.
Option Compare Text
Imports System.Globalization
Partial Public Class Pdv_Reports

#Region "Stats"

    ''' <summary>
    ''' No table is added to StatsVtasDs until every section has run. An exception raised before the
    ''' final Adds therefore returns a DataSet with no tables, with the error status set in the
    ''' Catch below.
    ''' </summary>
    Function StatsVtaDia() As DataSet
        Dim StatsVtasDs As New DataSet

        Dim Columns_Cat(8) As Decimal
        Dim Rows_Cat(8) As Decimal
        Dim Total_Cat(8) As Decimal

        Try
            Dim POSTotalSalesCategory As New DataTable
            POSTotalSalesCategory.TableName = "salesbycategory"
            POSTotalSalesCategory.Columns.Add("category", GetType(Integer))
            POSTotalSalesCategory.Columns.Add("name", GetType(String))
            POSTotalSalesCategory.Columns.Add("qty", GetType(Decimal))
            POSTotalSalesCategory.Columns.Add("amount", GetType(Decimal))
            POSTotalSalesCategory.Columns.Add("perct", GetType(Decimal))

            ' Column order here must match the positional DaySales.Rows.Add at the end, where 39
            ' values fill these 39 columns in sequence. Adding, removing or moving a column needs
            ' the same change in that call.
            Dim DaySales As New DataTable With {.TableName = "salestotals"}
            DaySales.Columns.Add("pluscount", GetType(Decimal))
            DaySales.Columns.Add("subtotal", GetType(Decimal))
            DaySales.Columns.Add("tax", GetType(Decimal))
            DaySales.Columns.Add("totalsales", GetType(Decimal))
            DaySales.Columns.Add("cashcollected", GetType(Decimal))
            DaySales.Columns.Add("change", GetType(Decimal))
            DaySales.Columns.Add("cashreceived", GetType(Decimal))
            DaySales.Columns.Add("tips", GetType(Decimal))
            DaySales.Columns.Add("netcash", GetType(Decimal))
            DaySales.Columns.Add("cards", GetType(Decimal))
            DaySales.Columns.Add("deposit", GetType(Decimal))
            DaySales.Columns.Add("housecharges", GetType(Decimal))
            DaySales.Columns.Add("adjustments", GetType(Decimal))
            DaySales.Columns.Add("adjustmentscount", GetType(Integer))
            DaySales.Columns.Add("giftcards", GetType(Decimal))
            DaySales.Columns.Add("rewards", GetType(Decimal))
            DaySales.Columns.Add("roomservice", GetType(Decimal))
            DaySales.Columns.Add("vouchers", GetType(Decimal))
            DaySales.Columns.Add("documents", GetType(Decimal))
            DaySales.Columns.Add("totalcharged", GetType(Decimal))
            DaySales.Columns.Add("cashinout", GetType(Decimal))
            DaySales.Columns.Add("charged", GetType(Decimal))
            DaySales.Columns.Add("open", GetType(Decimal))
            DaySales.Columns.Add("netsales", GetType(Decimal))
            DaySales.Columns.Add("personscount", GetType(Integer))
            DaySales.Columns.Add("closedorderscount", GetType(Integer))
            DaySales.Columns.Add("openorderscount", GetType(Integer))
            DaySales.Columns.Add("averagetotalperperson", GetType(Decimal))
            DaySales.Columns.Add("averagetotalperorder", GetType(Decimal))
            DaySales.Columns.Add("averageminutesperorder", GetType(Decimal))
            DaySales.Columns.Add("exchangerate", GetType(Decimal))
            DaySales.Columns.Add("voids", GetType(Decimal))
            DaySales.Columns.Add("voidscount", GetType(Integer))
            DaySales.Columns.Add("voidpluscount", GetType(Decimal))
            DaySales.Columns.Add("maximumocuppancy", GetType(Integer))
            DaySales.Columns.Add("openpluscount", GetType(Decimal))
            DaySales.Columns.Add("actualpersonscount", GetType(Integer))
            DaySales.Columns.Add("firstorder", GetType(DateTime))
            DaySales.Columns.Add("lastorder", GetType(DateTime))

            ' Void detail rows. id is filled after the loop as a 1-based sequence, and pointer
            ' carries the line's PdvCdx_Ptr so each void can be matched to its order.
            Dim _dtVoids As New DataTable With {.TableName = "salesvoids"}
            _dtVoids.Columns.Add("id", GetType(Integer))
            _dtVoids.Columns.Add("plu", GetType(String))
            _dtVoids.Columns.Add("name", GetType(String))
            _dtVoids.Columns.Add("qty", GetType(Decimal))
            _dtVoids.Columns.Add("amount", GetType(Decimal))
            _dtVoids.Columns.Add("server", GetType(String))
            _dtVoids.Columns.Add("servername", GetType(String))
            _dtVoids.Columns.Add("voidmanager", GetType(String))
            _dtVoids.Columns.Add("voidmanagername", GetType(String))
            _dtVoids.Columns.Add("voidmotive", GetType(String))
            _dtVoids.Columns.Add("voidtime", GetType(String))
            _dtVoids.Columns.Add("order", GetType(String))
            _dtVoids.Columns.Add("pointer", GetType(Integer))

            Dim POSAdjustments As New DataTable With {.TableName = "salesadjustments"}
            POSAdjustments.Columns.Add("id", GetType(Integer))
            POSAdjustments.Columns.Add("order", GetType(String))
            POSAdjustments.Columns.Add("time", GetType(String))
            POSAdjustments.Columns.Add("plu", GetType(String))
            POSAdjustments.Columns.Add("name", GetType(String))
            POSAdjustments.Columns.Add("amount", GetType(Decimal))
            POSAdjustments.Columns.Add("cashier", GetType(String))
            POSAdjustments.Columns.Add("cashiername", GetType(String))
            POSAdjustments.Columns.Add("ordersubtotal", GetType(Decimal))
            POSAdjustments.Columns.Add("perct", GetType(Decimal))
            POSAdjustments.Columns.Add("pointer", GetType(Integer))

            Dim SalesByHour As New DataTable With {.TableName = "salesbyhour"}
            SalesByHour.Columns.Add("id", GetType(Integer))
            SalesByHour.Columns.Add("hour", GetType(Integer))
            SalesByHour.Columns.Add("personscount", GetType(Integer))
            SalesByHour.Columns.Add("pluscount", GetType(Decimal))
            SalesByHour.Columns.Add("sales", GetType(Decimal))
            SalesByHour.Columns.Add("percentage", GetType(Decimal))

            Dim SalesByType As New DataTable With {.TableName = "salesbytype"}
            SalesByType.Columns.Add("type", GetType(Integer))
            SalesByType.Columns.Add("name", GetType(String))
            SalesByType.Columns.Add("qty", GetType(Decimal))
            SalesByType.Columns.Add("amount", GetType(Decimal))
            SalesByType.Columns.Add("perct", GetType(Decimal))

            ' The order-detail loop writes these columns by ordinal 1 to 16, so their order here
            ' decides which value lands where. id (ordinal 0) is filled only after sorting, and
            ' fec is removed before returning.
            Dim POSSalesAudit As New DataTable With {.TableName = "salesaccountsaudit"}
            POSSalesAudit.Columns.Add("id", GetType(Integer))
            POSSalesAudit.Columns.Add("pointer", GetType(Integer))
            POSSalesAudit.Columns.Add("invoice", GetType(String))
            POSSalesAudit.Columns.Add("order", GetType(String))
            POSSalesAudit.Columns.Add("day", GetType(Integer))
            POSSalesAudit.Columns.Add("time", GetType(String))
            POSSalesAudit.Columns.Add("server", GetType(String))
            POSSalesAudit.Columns.Add("servername", GetType(String))
            POSSalesAudit.Columns.Add("amount", GetType(Decimal))
            POSSalesAudit.Columns.Add("forward", GetType(Integer))
            POSSalesAudit.Columns.Add("open", GetType(Integer))
            POSSalesAudit.Columns.Add("cashinout", GetType(Integer))
            POSSalesAudit.Columns.Add("adjustments", GetType(Integer))
            POSSalesAudit.Columns.Add("voids", GetType(Integer))
            POSSalesAudit.Columns.Add("plus", GetType(Decimal))
            POSSalesAudit.Columns.Add("guests", GetType(Integer))
            POSSalesAudit.Columns.Add("fec", GetType(DateTime))

            Dim POSSalesAuditbyHour As New DataTable With {.TableName = "salesaccountsauditbyhour"}
            POSSalesAuditbyHour.Columns.Add("id", GetType(Integer))
            POSSalesAuditbyHour.Columns.Add("hour", GetType(Integer))
            POSSalesAuditbyHour.Columns.Add("guestscount", GetType(Integer))
            POSSalesAuditbyHour.Columns.Add("pluscount", GetType(Decimal))
            POSSalesAuditbyHour.Columns.Add("sales", GetType(Decimal))
            POSSalesAuditbyHour.Columns.Add("percentage", GetType(Decimal))

            Dim POSSalesbyPlu As New DataTable With {.TableName = "salesbyplu"}
            POSSalesbyPlu.Columns.Add("category", GetType(Integer))
            POSSalesbyPlu.Columns.Add("categoryname", GetType(String))
            POSSalesbyPlu.Columns.Add("plu", GetType(String))
            POSSalesbyPlu.Columns.Add("pluname", GetType(String))
            POSSalesbyPlu.Columns.Add("qty", GetType(Decimal))
            POSSalesbyPlu.Columns.Add("amount", GetType(Decimal))

            Dim POSTotalSalesbySuperCategory As New DataTable
            Dim TotalSalesByCategory As New DataTable
            Dim POSTotalSalesbySubCategory As New DataTable
            Dim POSSalesbyPos As New DataTable

            ' Valor receives every Compute result. Sum, Min and Max return DBNull when no row
            ' passes the filter, which is why each call is followed by an IsDBNull check that
            ' substitutes 0 or a fallback date.
            Dim Valor As Object = Nothing
            Dim ArregloCta() As DataRow
            Dim wstr As String

            Dim vVoidsCount As Integer = 0
            Dim vCantVoids As Decimal = 0
            Dim vTotalVoids As Decimal = 0
            Dim vAdjustments As Decimal = 0
            Dim vAdjustmentsCount As Integer = 0

            '--Voids
            ArregloCta = dtPdvCdx.Select("PdvCdx_Fwd = '0' AND PdvCdx_Vod LIKE 'V' AND PdvCdx_Plu NOT LIKE '88%' ", "PdvCdx_Cve")

            ' The Select above keeps lines with Fwd '0', a Vod of exactly V (LIKE without a
            ' wildcard is an equality) and a PLU not starting with 88, ordered by PdvCdx_Cve. Void
            ' ids later follow that order. The rows are copied into a clone of dtPdvCdx before
            ' looping.
            Dim filteredsalesview As DataTable = dtPdvCdx.Clone
            For Each ro As DataRow In ArregloCta
                filteredsalesview.ImportRow(ro)
            Next

            ' RepDic maps column 0 of dtPdvMca to its row. Column 1 of the matched row becomes
            ' voidmotive, and Sin Definir is used when the line's PdvCdx_Mca code has no entry.
            Dim RepDic As Dictionary(Of String, DataRow) = SubsFunc_Generic.BuildIndex(dtPdvMca, 0)
            For Each coli As Object In filteredsalesview.Rows
                ' Each void row has its own Try. A row whose fields fail to convert or add is
                ' logged and skipped, and the remaining voids are still listed and counted.
                Try
                    Dim pUnidad As Integer
                    ' Column 5 of the PLU's idxRepPlu row becomes pUnidad. A PLU absent from the
                    ' index gets 0, so its void is never dropped by the zero-amount test below.
                    If idxRepPlu.TryGetValue(coli("PdvCdx_Plu"), rwPlu) Then
                        pUnidad = CInt(rwPlu(5))
                    Else
                        pUnidad = 0
                    End If

                    ' A void is dropped only when Sub plus Iva is 0 and pUnidad is 1. For example,
                    ' a void with Sub 0 and Iva 0 on a PLU whose column 5 is 0 still appears with
                    ' amount 0 and still raises the count.
                    If ((coli("PdvCdx_Sub") + coli("PdvCdx_Iva")) = 0) And (pUnidad = 1) Then
                        Continue For
                    End If

                    Dim MotReportName As String
                    If RepDic.TryGetValue(coli("PdvCdx_Mca"), rwPlu) Then
                        MotReportName = rwPlu(1)
                    Else
                        MotReportName = "Sin Definir"
                    End If

                    Dim waiterName As String
                    ' Names here come from column 1 of the idxRepEmp row, while the audit section
                    ' reads column 2 of the same index. Mesero and Gerente fill in for unknown
                    ' codes.
                    If idxRepEmp.TryGetValue(coli("PdvCdx_Abr"), rwPlu) Then
                        waiterName = rwPlu(1)
                    Else
                        waiterName = "Mesero"
                    End If

                    Dim casReName As String
                    If idxRepEmp.TryGetValue(coli("PdvCdx_GteCanc"), rwPlu) Then
                        casReName = rwPlu(1)
                    Else
                        casReName = "Gerente"
                    End If

                    Dim newVoid As DataRow = _dtVoids.NewRow
                    newVoid("plu") = coli("PdvCdx_Plu")
                    newVoid("name") = coli("PdvCdx_NomL")
                    newVoid("qty") = coli("PdvCdx_Can")
                    newVoid("amount") = coli("PdvCdx_Sub") + coli("PdvCdx_Iva")
                    newVoid("server") = coli("PdvCdx_Abr")
                    newVoid("servername") = waiterName
                    newVoid("voidmanager") = coli("PdvCdx_GteCanc")
                    newVoid("voidmanagername") = casReName
                    newVoid("voidmotive") = MotReportName
                    newVoid("voidtime") = coli("PdvCdx_HorCanc")
                    newVoid("order") = coli("PdvCdx_Cta")
                    newVoid("pointer") = coli("PdvCdx_Ptr")
                    _dtVoids.Rows.Add(newVoid)

                    ' These three totals reach DaySales as voidscount, voidpluscount and voids.
                    ' The amount is tax-inclusive: Sub 85 and Iva 15 add 100.
                    vVoidsCount += 1

                    vCantVoids += coli("PdvCdx_Can")
                    vTotalVoids += coli("PdvCdx_Sub") + coli("PdvCdx_Iva")
                Catch ex As Exception
                    SubsFunc_Generic.WriteErrorLog("Error in Rep17 GallaDex rows - " & ex.Message, False, Nothing)
                End Try
            Next

            ' Ids are assigned after the loop so they stay consecutive from 1 to n, even when rows
            ' were skipped or failed.
            For inc As Integer = 0 To _dtVoids.Rows.Count - 1
                _dtVoids.Rows(inc)("id") = inc + 1
            Next
            _dtVoids = SubsFunc_Generic.Trim_Datatable(_dtVoids)

            '--Adjustments
            ArregloCta = dtPdvPag.Select("PdvPag_PLU LIKE '94%'", "PdvPag_Fec")

            ' The Select above keeps payments whose PLU starts with 94, in PdvPag_Fec order, and
            ' copies them into a clone so the loop reads a separate table.
            Dim filteredAdjustments As DataTable = dtPdvPag.Clone
            For Each ro As DataRow In ArregloCta
                filteredAdjustments.ImportRow(ro)
            Next

            For Each pag As Object In filteredAdjustments.Rows
                Dim vPointer As String = pag("PdvPag_Ptr")
                Dim vFwd As String
                Dim vStaAbi As String
                Dim cashierName As String
                Dim orderSubtotal As Decimal
                Dim adjPerct As Decimal

                ' Column 38 of the order row is read as the forward flag. An order missing from
                ' idxRepCta gets "0" here but also gets vStaAbi "0" below, so adjustments on
                ' unknown orders never reach the table.
                If idxRepCta.TryGetValue(vPointer, rwPlu) Then
                    vFwd = rwPlu(38).ToString.Trim
                Else
                    vFwd = "0"
                End If

                ' Under Option Compare Text this comparison ignores case, so both f and F exclude
                ' the order. After that, only orders whose column 23 is not "0" are kept.
                If vFwd <> "f" Then
                    If idxRepCta.TryGetValue(vPointer, rwPlu) Then
                        vStaAbi = rwPlu(23).ToString.Trim
                    Else
                        vStaAbi = "0"
                    End If

                    If vStaAbi <> "0" Then
                        If idxRepEmp.TryGetValue(pag("PdvPag_Ord"), rwPlu) Then
                            cashierName = rwPlu(1)
                        Else
                            cashierName = "Cajero"
                        End If

                        ' The percentage is the adjustment over the order's Sub plus Iva. An
                        ' adjustment of 50 on an order of 180 plus 20 gives 50 / 200 * 100 = 25. A
                        ' zero order total leaves 0 instead of dividing.
                        If idxRepCta.TryGetValue(vPointer, rwPlu) Then
                            adjPerct = 0
                            orderSubtotal = rwPlu("PdvCta_Sub") + rwPlu("PdvCta_Iva")
                            If orderSubtotal <> 0 Then
                                adjPerct = (pag("PdvPag_Imp") / orderSubtotal) * 100
                            End If
                        Else
                            orderSubtotal = 0
                            adjPerct = 0
                        End If

                        Dim newAdjustment As DataRow = POSAdjustments.NewRow
                        newAdjustment("order") = pag("PdvPag_Cta")
                        newAdjustment("plu") = pag("PdvPag_Plu")
                        ' When the PLU is absent from idxRepPlu, name stays DBNull and no fallback
                        ' text is set.
                        If idxRepPlu.TryGetValue(pag("PdvPag_Plu"), rwPlu) Then
                            newAdjustment("name") = rwPlu(1).ToString.Trim
                        End If
                        newAdjustment("amount") = pag("PdvPag_Imp")
                        newAdjustment("cashier") = pag("PdvPag_Ord")
                        newAdjustment("cashiername") = cashierName
                        newAdjustment("time") = pag("PdvPag_Hor")
                        newAdjustment("ordersubtotal") = orderSubtotal
                        newAdjustment("perct") = adjPerct
                        newAdjustment("pointer") = vPointer
                        POSAdjustments.Rows.Add(newAdjustment)

                        ' Only vAdjustmentsCount from this loop reaches DaySales. vAdjustments is
                        ' overwritten later by the order-level Sum(PdvCta_94).
                        vAdjustments += newAdjustment("amount")
                        vAdjustmentsCount += 1
                    End If
                End If
            Next

            For inc As Integer = 0 To POSAdjustments.Rows.Count - 1
                POSAdjustments.Rows(inc)("id") = inc + 1
            Next
            POSAdjustments = SubsFunc_Generic.Trim_Datatable(POSAdjustments)

            '--Tipo de cambio
            Dim vExchangeRate As Decimal
            ' Parameter row 0001, column 1, gives the exchange rate. A missing row, a DBNull value
            ' or any conversion error all give 1.
            Try
                If idxRepPrm.TryGetValue("0001", rwPlu) Then
                    If IsDBNull(rwPlu(1)) Then
                        vExchangeRate = 1
                    Else
                        vExchangeRate = rwPlu(1)
                    End If
                Else
                    vExchangeRate = 1
                End If
            Catch ex As Exception
                vExchangeRate = 1
            End Try

            Dim vMaxOccupancy As Integer = 1
            Try
                ' Column 81 of the same parameter row gives the maximum occupancy. AndAlso stops
                ' at the first False, and any exception is swallowed, so every failure leaves the
                ' default of 1.
                If idxRepPrm.TryGetValue("0001", rwPlu) AndAlso rwPlu.ItemArray.Length >= 81 AndAlso Not IsDBNull(rwPlu(81)) Then
                    vMaxOccupancy = rwPlu(81)
                End If
            Catch ex As Exception
            End Try

            Dim vTotVta4 As Decimal
            Dim vTotVta5 As Decimal

            Valor = dtPdvCdx.Compute("Sum(PdvCdx_Sub)", "(PdvCdx_Vod NOT LIKE 'V' AND PdvCdx_Fwd = '0' AND PdvCdx_Plu NOT LIKE '88%')")
            If IsDBNull(Valor) Then
                vTotVta4 = 0
            Else
                vTotVta4 = Valor
            End If

            Valor = dtPdvCdx.Compute("Sum(PdvCdx_Iva)", "(PdvCdx_Vod NOT LIKE 'V' AND PdvCdx_Fwd = '0' AND PdvCdx_Plu NOT LIKE '88%')")
            If IsDBNull(Valor) Then
                vTotVta5 = 0
            Else
                vTotVta5 = Valor
            End If

            '--Supercategorias, categorias y subcategorias
            POSTotalSalesbySuperCategory = dtSuperCat.Copy
            For Each rowCat As DataRow In POSTotalSalesbySuperCategory.Rows
                ' Category codes are padded on the right to five characters to match the idxRepPlu
                ' key form, so 3 becomes 3 followed by four spaces. Column 2 of the matched row is
                ' the display name; otherwise a label built from the code is used. The two loops
                ' below follow the same rule.
                If idxRepPlu.TryGetValue(rowCat("category").ToString.PadRight(5, " "c), rwPlu) Then
                    rowCat("name") = rwPlu(2).ToString.Trim
                Else
                    rowCat("name") = "Supercategoria " & rowCat("category")
                End If
            Next

            TotalSalesByCategory = dtCat.Copy
            For Each rowCat As DataRow In TotalSalesByCategory.Rows
                If idxRepPlu.TryGetValue(rowCat("category").ToString.PadRight(5, " "c), rwPlu) Then
                    rowCat("name") = rwPlu(2).ToString.Trim
                Else
                    rowCat("name") = "Categoria " & rowCat("category")
                End If
            Next

            POSTotalSalesbySubCategory = dtSubCat.Copy
            For Each rowCat As DataRow In POSTotalSalesbySubCategory.Rows
                If idxRepPlu.TryGetValue(rowCat("category").ToString.PadRight(5, " "c), rwPlu) Then
                    rowCat("name") = rwPlu(2).ToString.Trim
                Else
                    rowCat("name") = "Subcategoria " & rowCat("category")
                End If
            Next

            POSTotalSalesbySuperCategory = SubsFunc_Generic.Trim_Datatable(POSTotalSalesbySuperCategory)
            TotalSalesByCategory = SubsFunc_Generic.Trim_Datatable(TotalSalesByCategory)
            POSTotalSalesbySubCategory = SubsFunc_Generic.Trim_Datatable(POSTotalSalesbySubCategory)

            POSSalesbyPos = dtVtaPos.Copy
            POSSalesbyPos = SubsFunc_Generic.Trim_Datatable(POSSalesbyPos)

            '--Por tipo de servicio
            SalesByType = New DataTable
            ' The service types come from dtRep026. Clave and Tipo are renamed to type and name,
            ' and qty, amount and perct are appended. Column 0 is the key matched against
            ' PdvCta_Tip below.
            SalesByType = dtRep026.Copy
            If SalesByType.Columns.Contains("Clave") Then
                SalesByType.Columns("Clave").ColumnName = "type"
            End If
            If SalesByType.Columns.Contains("Tipo") Then
                SalesByType.Columns("Tipo").ColumnName = "name"
            End If
            SalesByType.Columns.Add("qty", GetType(Decimal))
            SalesByType.Columns.Add("amount", GetType(Decimal))
            SalesByType.Columns.Add("perct", GetType(Decimal))
            SalesByType.TableName = "salesbytype"
            SalesByType.AcceptChanges()

            Dim TotalQty As Decimal = 0
            Dim TotalAmount As Decimal = 0

            For Each colin As DataRow In SalesByType.Rows
                Dim vSub As Decimal = 0
                Dim vCan As Decimal = 0

                ' Orders of this type are found by PdvCta_Tip. Each order's PdvCta_Con is then
                ' matched against line pointers PdvCdx_Ptr. Only lines with Vod exactly '.' count,
                ' which is narrower than the NOT LIKE 'V' test used for some day totals.
                ArregloCta = dtPdvCta.Select("PdvCta_Tip = '" & colin(0) & "'", "PdvCta_Con")
                Dim dtPdvCtaTable As New DataTable
                ' With no matching orders, dtPdvCtaTable stays an empty table, so the inner loop
                ' does not run and the type gets qty 0 and amount 0.
                If ArregloCta.Count > 0 Then
                    dtPdvCtaTable = ArregloCta.CopyToDataTable
                End If

                For x As Integer = 0 To dtPdvCtaTable.Rows.Count - 1
                    Dim _Con As String = dtPdvCtaTable(x)("PdvCta_Con").ToString

                    Valor = dtPdvCdx.Compute("Sum(PdvCdx_Can)", "(PdvCdx_Vod LIKE '.' AND PdvCdx_Fwd = '0' AND PdvCdx_Ptr = '" & _Con & "' And PdvCdx_Plu NOT LIKE '88%' )")
                    If IsDBNull(Valor) Then
                        vCan = vCan + 0
                    Else
                        vCan = vCan + Valor
                    End If

                    ' Sub and then Iva are added into the same vSub, so amount is the
                    ' tax-inclusive total for the type.
                    Valor = dtPdvCdx.Compute("Sum(PdvCdx_Sub)", "(PdvCdx_Vod LIKE '.' AND PdvCdx_Fwd = '0' AND PdvCdx_Ptr = '" & _Con & "' AND PdvCdx_Plu NOT LIKE '88%' )")
                    If IsDBNull(Valor) Then
                        vSub = vSub + 0
                    Else
                        vSub = vSub + Valor
                    End If

                    Valor = dtPdvCdx.Compute("Sum(PdvCdx_Iva)", "(PdvCdx_Vod LIKE '.' AND PdvCdx_Fwd = '0' AND PdvCdx_Ptr = '" & _Con & "' AND PdvCdx_Plu NOT LIKE '88%' )")
                    If IsDBNull(Valor) Then
                        vSub = vSub + 0
                    Else
                        vSub = vSub + Valor
                    End If
                Next

                colin("qty") = vCan
                colin("amount") = vSub

                TotalQty = TotalQty + vCan
                TotalAmount = TotalAmount + vSub
            Next

            ' Percentages need the grand total, so they are set in a second pass. Types of 300 and
            ' 700 give 30 and 70, and a day with a zero total gives 0 for every type.
            For Each colin As DataRow In SalesByType.Rows
                If TotalAmount = 0 Then
                    colin("perct") = 0
                Else
                    colin("perct") = (colin("amount") / TotalAmount) * 100
                End If
            Next

            SalesByType = SubsFunc_Generic.Trim_Datatable(SalesByType)

            '--Consolidado por horario
            Dim HourlyPluCount(23) As Decimal
            Dim HourlyPluAmount(23) As Decimal
            Dim TotalPluPercentage(23) As Decimal
            Dim HourlyPersonsCount(23) As Integer

            Dim TotalSales_Plus As Decimal
            Dim nt_plus As Decimal

            ' TotalSales_Plus is the tax-inclusive total of all '.' lines that are not forwarded
            ' and not 88 PLUs. It is the denominator of each hour's percentage.
            Valor = dtPdvCdx.Compute("Sum(PdvCdx_Sub)", "(PdvCdx_Fwd = '0' AND PdvCdx_Vod = '.' AND PdvCdx_Plu NOT LIKE '88%' )")
            If IsDBNull(Valor) Then
                TotalSales_Plus = 0
            Else
                TotalSales_Plus = Valor
            End If

            Valor = dtPdvCdx.Compute("Sum(PdvCdx_Iva)", "(PdvCdx_Fwd = '0' AND PdvCdx_Vod = '.' AND PdvCdx_Plu NOT LIKE '88%' )")
            If IsDBNull(Valor) Then
                TotalSales_Plus = TotalSales_Plus + 0
            Else
                TotalSales_Plus = TotalSales_Plus + Valor
            End If

            Valor = dtPdvCdx.Compute("Sum(PdvCdx_Can)", "(PdvCdx_Fwd = '0' AND PdvCdx_Vod = '.' AND PdvCdx_Plu NOT LIKE '88%' )")
            If IsDBNull(Valor) Then
                nt_plus = 0
            Else
                nt_plus = Valor
            End If

            Dim desde As DateTime
            Dim hacia As DateTime

            ' The hour range spans the earliest and latest PdvCdx_Fec among non-forwarded lines,
            ' voids included. With no such lines both fall back to Vars.mStrSaleDate, so desde
            ' equals hacia and no hourly rows are built.
            Valor = dtPdvCdx.Compute("MIN(PdvCdx_Fec)", "PdvCdx_Fwd = '0'")
            If IsDBNull(Valor) Then
                desde = Vars.mStrSaleDate
            Else
                desde = CDate(Valor)
            End If

            Valor = dtPdvCdx.Compute("MAX(PdvCdx_Fec)", "PdvCdx_Fwd = '0'")
            If IsDBNull(Valor) Then
                hacia = Vars.mStrSaleDate
            Else
                hacia = CDate(Valor)
            End If

            Dim hre_ini As Integer
            Dim hre_fin As Integer
            Dim hra_ini As Integer
            Dim hre_plus As Integer
            Dim W_Subtotal As Decimal

            ' ToString("HH") gives the two-digit 24-hour text, which is converted implicitly to
            ' Integer.
            hre_ini = desde.ToString("HH")
            hre_fin = hacia.ToString("HH")

            hra_ini = hre_ini

            Dim pcnt_vta(23) As Integer
            Dim k As Integer

            k = 0

            ' Identical first and last timestamps produce no hourly rows at all. Otherwise the
            ' walk lists every hour from the first to the last, wrapping past midnight.
            If desde = hacia Then
            Else
                hra_ini = hre_ini - 1
                k = 0
                ' Example: desde 22:15 and hacia 01:40 give hre_ini 22 and hre_fin 1. Starting
                ' from 21, the loop stores 22 and 23, turns 24 into 0 because 1 < 22, stores 0 and
                ' 1, then stops with k = 4. A range from 10:05 to 12:30 stores 10, 11 and 12.
                While hre_fin <> hra_ini
                    hra_ini = hra_ini + 1
                    If hra_ini = 24 And hre_fin < hre_ini Then
                        hra_ini = 0
                    End If

                    pcnt_vta(k) = hra_ini
                    k = k + 1
                End While
                ' Shrinking the array to k entries keeps only the hours visited, in walk order, so
                ' the rows below follow the business day across midnight rather than clock order.
                ReDim Preserve pcnt_vta(k - 1)

                For hx As Integer = 0 To k - 1
                    Dim hp As Integer
                    hp = pcnt_vta(hx)

                    Dim HourStudy As String = hp.ToString.PadLeft(2, "0") & " - " & (hp + 1).ToString.PadLeft(2, "0")

                    ' Hours are matched by comparing the PdvCdx_Hor text with the range HH:00 to
                    ' HH:59. This relies on that text starting with a two-digit hour, which
                    ' PadLeft gives the bounds.
                    wstr = "PdvCdx_Hor >= '" & hp.ToString.PadLeft(2, "0") & ":00' and PdvCdx_Hor <= '" & hp.ToString.PadLeft(2, "0") & ":59'"
                    ArregloCta = dtPdvCdx.Select(wstr)
                    Dim vwTemp As DataTable = dtPdvCdx.Clone
                    ' The clone supplies an empty table with the right schema, so Compute still
                    ' works when the hour has no lines. Sum then returns DBNull and the hour gets
                    ' 0.
                    If ArregloCta.Count > 0 Then
                        vwTemp = ArregloCta.CopyToDataTable.Copy
                    End If

                    Valor = vwTemp.Compute("Sum(PdvCdx_Sub)", "PdvCdx_Vod = '.' AND PdvCdx_Fwd = '0' AND PdvCdx_Plu NOT LIKE '88%' ")
                    If IsDBNull(Valor) Then
                        W_Subtotal = 0
                    Else
                        W_Subtotal = Valor
                    End If

                    Valor = vwTemp.Compute("Sum(PdvCdx_Iva)", "PdvCdx_Vod = '.' AND PdvCdx_Fwd = '0' AND PdvCdx_Plu NOT LIKE '88%' ")
                    If IsDBNull(Valor) Then
                        W_Subtotal = W_Subtotal + 0
                    Else
                        W_Subtotal = W_Subtotal + Valor
                    End If

                    ' Each hour appears at most once in the walk, so += here acts as an assignment
                    ' into the zero-initialised 24-slot arrays.
                    HourlyPluAmount(hp) += W_Subtotal

                    Valor = vwTemp.Compute("Sum(PdvCdx_Can)", "PdvCdx_Vod = '.' AND PdvCdx_Fwd = '0' AND PdvCdx_Plu NOT LIKE '88%' ")
                    If IsDBNull(Valor) Then
                        W_Subtotal = 0
                    Else
                        W_Subtotal = Valor
                    End If

                    HourlyPluCount(hp) += W_Subtotal

                    If TotalSales_Plus = 0 Then
                        TotalPluPercentage(hp) = 0
                    Else
                        ' Example: 400 of tax-inclusive sales in the hour, out of a day total of
                        ' 1,600, gives 25.
                        TotalPluPercentage(hp) = (HourlyPluAmount(hp) / TotalSales_Plus) * 100
                    End If

                    ' Guests for the hour are the PdvCta_Per sum of non-forwarded orders whose own
                    ' PdvCta_Hor falls in the hour. Amounts, by contrast, follow each line's
                    ' PdvCdx_Hor.
                    wstr = "PdvCta_Hor >= '" & hp.ToString.PadLeft(2, "0") & ":00' and PdvCta_Hor <= '" & hp.ToString.PadLeft(2, "0") & ":59'"
                    ArregloCta = dtPdvCta.Select(wstr)
                    Dim vwTemp1 As DataTable = dtPdvCta.Clone
                    If ArregloCta.Count > 0 Then
                        vwTemp1 = ArregloCta.CopyToDataTable.Copy
                    End If

                    Valor = vwTemp1.Compute("Sum(PdvCta_Per)", "PdvCta_Fwd = '0'")
                    If IsDBNull(Valor) Then
                        hre_plus = 0
                    Else
                        hre_plus = Valor
                    End If

                    HourlyPersonsCount(hp) += hre_plus

                    Dim dtRow As DataRow
                    dtRow = SalesByHour.NewRow
                    dtRow("hour") = hp
                    dtRow("personscount") = HourlyPersonsCount(hp)
                    dtRow("pluscount") = HourlyPluCount(hp)
                    dtRow("sales") = HourlyPluAmount(hp)
                    dtRow("percentage") = TotalPluPercentage(hp)
                    SalesByHour.Rows.Add(dtRow)
                Next

                For k2 As Integer = 0 To SalesByHour.Rows.Count - 1
                    SalesByHour.Rows(k2)("id") = k2 + 1
                Next
            End If

            '--Detalle de cuentas
            For Each rowCta As DataRow In dtPdvCta.Rows
                ' Orders with an empty PdvCta_Cta are skipped. With Option Compare Text, the
                ' PdvCta_FolTxt comparisons below also ignore case, so cancel in any casing counts
                ' as Cancel.
                If Not rowCta("PdvCta_Cta") = "" Then
                    Dim waiterName As String
                    ' Server names here use column 2 of the idxRepEmp row, trimmed. An unknown
                    ' code shows the code itself.
                    If idxRepEmp.TryGetValue(rowCta("PdvCta_Abr"), rwPlu) Then
                        waiterName = rwPlu(2).ToString.Trim
                    Else
                        waiterName = rowCta("PdvCta_Abr")
                    End If

                    Dim newPosAudit As DataRow = POSSalesAudit.NewRow

                    newPosAudit(1) = rowCta("PdvCta_Con")
                    newPosAudit(2) = rowCta("PdvCta_FolTxt").ToString
                    newPosAudit(3) = rowCta("PdvCta_Cta")
                    newPosAudit(4) = rowCta("PdvCta_Dia")
                    newPosAudit(5) = rowCta("PdvCta_Hor")
                    newPosAudit(6) = rowCta("PdvCta_Abr")
                    newPosAudit(7) = waiterName

                    ' Cancelled orders get amount 0 but are never added, because Rows.Add sits
                    ' inside the following non-Cancel branch. They are therefore absent from the
                    ' audit and from the audit-by-hour totals.
                    If rowCta("PdvCta_FolTxt").ToString = "Cancel" Then
                        newPosAudit(8) = 0
                    Else
                        newPosAudit(8) = rowCta("PdvCta_Sub") + rowCta("PdvCta_Iva")
                    End If

                    If rowCta("PdvCta_FolTxt").ToString <> "Cancel" Then

                        ' An order with empty FolTxt has its amount rebuilt from its lines: Sub
                        ' plus Iva of every non-V, non-88 line with its pointer, with no Fwd
                        ' filter. Orders with other text keep PdvCta_Sub plus PdvCta_Iva.
                        If rowCta("PdvCta_FolTxt").ToString = "" Then
                            Valor = dtPdvCdx.Compute("Sum(PdvCdx_Sub)", "(PdvCdx_Ptr = '" & rowCta("PdvCta_Con") & "' AND PdvCdx_Vod <> 'V' AND PdvCdx_Plu NOT LIKE '88%' )")
                            If IsDBNull(Valor) Then
                                newPosAudit(8) = 0
                            Else
                                newPosAudit(8) = Valor
                            End If
                            Valor = dtPdvCdx.Compute("Sum(PdvCdx_Iva)", "(PdvCdx_Ptr = '" & rowCta("PdvCta_Con") & "' AND PdvCdx_Vod <> 'V' AND PdvCdx_Plu NOT LIKE '88%' )")
                            If IsDBNull(Valor) Then
                                newPosAudit(8) += 0
                            Else
                                newPosAudit(8) += Valor
                            End If
                        End If

                        Dim StaAbi As Integer
                        Dim StaEsEfe As Integer
                        Dim forward As Integer
                        Dim Adjusted As Integer
                        Dim cta_canc_pend As Integer
                        Dim Vta_Can As Decimal
                        Dim Guests As Integer

                        ' TryParse leaves 0 for non-numeric status text, so such an order is
                        ' reported with open = 1 - 0 = 1.
                        Integer.TryParse(rowCta("PdvCta_StaAbi"), StaAbi)
                        Integer.TryParse(rowCta("PdvCta_StaEsEfe"), StaEsEfe)

                        'Traducir los valores logicos de la base a los valores del reporte
                        If CStr(rowCta("PdvCta_Fwd")) <> "f" Then
                            forward = 0
                        Else
                            forward = 1
                        End If

                        ' Any nonzero PdvCta_94 value on the order sets the adjusted flag.
                        If rowCta("PdvCta_94") <> 0 Then
                            Adjusted = 1
                        Else
                            Adjusted = 0
                        End If

                        ' The flag is 1 when the order has at least one V line, regardless of Fwd
                        ' or PLU prefix. ToTable is used only to count the view's rows.
                        Dim vwVoids As New DataView(dtPdvCdx, "PdvCdx_Ptr = " & rowCta("PdvCta_Con") & " AND PdvCdx_Vod LIKE 'V'", Nothing, DataViewRowState.CurrentRows)

                        If vwVoids.ToTable.Rows.Count > 0 Then
                            cta_canc_pend = 1
                        Else
                            cta_canc_pend = 0
                        End If

                        Valor = dtPdvCdx.Compute("Sum(PdvCdx_Can)", "(PdvCdx_Ptr = '" & rowCta("PdvCta_Con") & "' AND PdvCdx_Vod <> 'V' AND PdvCdx_Plu NOT LIKE '88%' )")
                        If IsDBNull(Valor) Then
                            Vta_Can = 0
                        Else
                            Vta_Can = Valor
                        End If

                        ' A person count of 0 is reported as 1 guest, so every audited order
                        ' counts for at least one guest in the hourly sums. vCtasSalidasEfe later
                        ' uses the raw PdvCta_Per.
                        If rowCta("PdvCta_Per") = 0 Then
                            Guests = 1
                        Else
                            Guests = rowCta("PdvCta_Per")
                        End If

                        newPosAudit(9) = forward
                        ' open is the inverse of StaAbi: 1 becomes 0 and 0 becomes 1.
                        newPosAudit(10) = (1 - StaAbi)
                        newPosAudit(11) = StaEsEfe
                        newPosAudit(12) = Adjusted
                        newPosAudit(13) = cta_canc_pend
                        newPosAudit(14) = Vta_Can
                        newPosAudit(15) = Guests
                        newPosAudit(16) = rowCta("PdvCta_Fec")

                        POSSalesAudit.Rows.Add(newPosAudit)
                    End If
                End If
            Next

            ' Sorting through DefaultView and ToTable yields a new table in invoice, day, time
            ' order. Ids are numbered afterwards, so they follow that order.
            POSSalesAudit.DefaultView.Sort = "invoice ASC, day ASC, time ASC"
            POSSalesAudit = POSSalesAudit.DefaultView.ToTable

            For inci As Integer = 0 To POSSalesAudit.Rows.Count - 1
                POSSalesAudit.Rows(inci)("id") = inci + 1
            Next

            POSSalesAudit = SubsFunc_Generic.Trim_Datatable(POSSalesAudit)

            '--Cuentas por hora
            If POSSalesAudit.Rows.Count > 0 Then
                Dim AccountsTotalPluCount(23) As Decimal
                Dim AccountsTotalPluAmount(23) As Decimal
                Dim HourlyPercentage(23) As Decimal
                Dim HourlyGuestsCount(23) As Integer
                Dim AccountsAmount As Decimal
                Dim vValue As Decimal

                ' AccountsAmount, the total of audited amounts, is the denominator of each hour's
                ' percentage. The hour range now comes from the audit's fec values rather than
                ' from line times.
                Valor = POSSalesAudit.Compute("Sum(amount)", "")
                If IsDBNull(Valor) Then
                    AccountsAmount = 0
                Else
                    AccountsAmount = Valor
                End If

                Valor = POSSalesAudit.Compute("MIN(fec)", "")
                If IsDBNull(Valor) Then
                    desde = Vars.mStrSaleDate
                Else
                    desde = CDate(Valor)
                End If

                Valor = POSSalesAudit.Compute("MAX(fec)", "")
                If IsDBNull(Valor) Then
                    hacia = Vars.mStrSaleDate
                Else
                    hacia = CDate(Valor)
                End If

                ' The array is reset to 24 entries because the earlier ReDim Preserve shrank it.
                ' The hour walk below runs over the hour range of the audited orders.
                hre_ini = desde.ToString("HH")
                hre_fin = hacia.ToString("HH")
                ReDim pcnt_vta(23)
                hra_ini = hre_ini - 1
                k = 0
                ' This walk has no desde = hacia guard. Equal hours make hra_ini start one below
                ' hre_ini, so the loop stores exactly that one hour.
                While hre_fin <> hra_ini
                    hra_ini = hra_ini + 1
                    If hra_ini = 24 And hre_fin < hre_ini Then
                        hra_ini = 0
                    End If

                    pcnt_vta(k) = hra_ini
                    k = k + 1
                End While
                ReDim Preserve pcnt_vta(k - 1)

                For kx As Integer = 0 To k - 1
                    Dim hh As Integer = pcnt_vta(kx)
                    ' A failure inside one hour is swallowed, so only that hour's row is missing
                    ' from the result.
                    Try
                        Dim HourStudy As String = hh.ToString.PadLeft(2, "0") & " - " & (hh + 1).ToString.PadLeft(2, "0")

                        ' Rows are matched on the audit's time text, copied from PdvCta_Hor, using
                        ' the same HH:00 to HH:59 string range as the sales-by-hour section.
                        wstr = "time >= '" & hh.ToString.PadLeft(2, "0") & ":00' and time <= '" & hh.ToString.PadLeft(2, "0") & ":59'"
                        ArregloCta = POSSalesAudit.Select(wstr)

                        Dim vwTem1 As DataTable = POSSalesAudit.Clone
                        If ArregloCta.Count > 0 Then
                            vwTem1 = ArregloCta.CopyToDataTable.Copy
                        End If

                        Valor = vwTem1.Compute("Sum(amount)", "")
                        If IsDBNull(Valor) Then
                            vValue = 0
                        Else
                            vValue = Valor
                        End If
                        AccountsTotalPluAmount(hh) = vValue

                        Valor = vwTem1.Compute("Sum(plus)", "")
                        If IsDBNull(Valor) Then
                            vValue = 0
                        Else
                            vValue = Valor
                        End If
                        AccountsTotalPluCount(hh) = vValue

                        Valor = vwTem1.Compute("Sum(guests)", "")
                        If IsDBNull(Valor) Then
                            vValue = 0
                        Else
                            vValue = Valor
                        End If
                        ' The guests sum comes back as a Decimal through vValue and is converted
                        ' to Int32 for the Integer array and column.
                        HourlyGuestsCount(hh) = Convert.ToInt32(vValue)

                        If AccountsAmount = 0 Then
                            HourlyPercentage(hh) = 0
                        Else
                            HourlyPercentage(hh) = (AccountsTotalPluAmount(hh) / AccountsAmount) * 100
                        End If

                        Dim dr2 As DataRow = POSSalesAuditbyHour.NewRow
                        dr2("hour") = hh
                        dr2("guestscount") = HourlyGuestsCount(hh)
                        dr2("pluscount") = AccountsTotalPluCount(hh)
                        dr2("sales") = AccountsTotalPluAmount(hh)
                        dr2("percentage") = HourlyPercentage(hh)
                        POSSalesAuditbyHour.Rows.Add(dr2)
                    Catch ex As Exception
                    End Try
                Next
            End If

            ' fec was needed only for the hour range. It is dropped so the returned audit table
            ' does not carry it.
            If POSSalesAudit.Columns.Contains("fec") Then
                POSSalesAudit.Columns.Remove("fec")
            End If

            For kn As Integer = 0 To POSSalesAuditbyHour.Rows.Count - 1
                POSSalesAuditbyHour.Rows(kn)("id") = kn + 1
            Next

            '--Ventas por PLU
            Dim POSSalesbyPluTable As New DataTable

            For Each itemPlugorsals As DataRow In dtRep010.Rows
                ' The category is the first character of the PLU code, converted implicitly to
                ' Integer. A non-digit first character throws here and, with no local Try, ends
                ' the method in the outer Catch.
                Dim categoryRep010 As Integer = itemPlugorsals("plu").ToString.Substring(0, 1)
                Dim filaPluData As DataRow = POSSalesbyPlu.NewRow
                filaPluData("category") = categoryRep010
                If idxRepPlu.TryGetValue(categoryRep010.ToString.PadRight(5, " "c), rwPlu) Then
                    filaPluData("categoryname") = rwPlu(2).ToString.Trim
                Else
                    filaPluData("categoryname") = "SUPERCAT " & categoryRep010
                End If
                filaPluData("plu") = itemPlugorsals("plu").ToString.TrimEnd
                Dim pluCatName As String = itemPlugorsals("nombre").ToString.TrimEnd
                Dim vEC As String = itemPlugorsals("vec").ToString
                ' The short name replaces the long one when the long name contains a semicolon or
                ' when vec's character at index 21 is 1. Or evaluates both sides, so vec needs at
                ' least 22 characters even when the name has a semicolon, or Substring throws.
                If pluCatName.Contains(";") Or vEC.Substring(21, 1) = "1" Then
                    pluCatName = itemPlugorsals("nombrecorto").ToString.TrimEnd
                End If
                filaPluData("pluname") = pluCatName
                filaPluData("qty") = itemPlugorsals("cantidad")
                filaPluData("amount") = itemPlugorsals("total") + itemPlugorsals("iva")
                ' PLUs whose tax-inclusive amount is 0 are left out, even when their quantity is
                ' nonzero.
                If filaPluData("amount") = 0 Then
                Else
                    POSSalesbyPlu.Rows.Add(filaPluData)
                End If
            Next
            POSSalesbyPlu = POSSalesbyPlu

            '--Ventas totales
            Dim vSubTotal As Decimal
            Dim vTax As Decimal
            Dim vTotalSales As Decimal
            Dim vCashCollected As Decimal
            Dim vChange As Decimal
            Dim vCashReceived As Decimal
            Dim vTips As Decimal
            Dim vNetCash As Decimal
            Dim vCards As Decimal
            Dim vDeposit As Decimal
            Dim vHouseCharges As Decimal
            Dim vGiftCards As Decimal
            Dim vRewards As Decimal
            Dim vRoomService As Decimal
            Dim vVouchers As Decimal
            Dim vDocuments As Decimal
            Dim vTotalCharged As Decimal
            Dim vCashInOut As Decimal
            Dim vCharged As Decimal
            Dim vOpen As Decimal
            Dim vNetSales As Decimal
            Dim vTotVta9 As Decimal
            Dim vTotVta19 As Decimal
            Dim vTotVta15Count As Integer

            ' Change and tips cover orders with StaAbi 1 and Fwd 0. The PdvCta_91 to PdvCta_99
            ' sums below filter on StaAbi 1 only. Tips are the negated PdvCta_Pro sum, so a sum of
            ' 30 becomes -30.
            Valor = dtPdvCta.Compute("Sum(PdvCta_Cam)", "PdvCta_StaAbi = '1' AND PdvCta_Fwd = '0'")
            If IsDBNull(Valor) Then
                vChange = 0
            Else
                vChange = Valor
            End If

            Valor = dtPdvCta.Compute("Sum(PdvCta_Pro)", "PdvCta_StaAbi = '1' AND PdvCta_Fwd = '0'")
            If IsDBNull(Valor) Then
                vTips = 0
            Else
                vTips = Valor * (-1)
            End If

            Valor = dtPdvCdx.Compute("Sum(PdvCdx_Sub)", "(PdvCdx_StaAbi LIKE '1' AND PdvCdx_Vod NOT LIKE 'V' AND PdvCdx_Fwd = '0' AND PdvCdx_Plu NOT LIKE '88%')")
            If IsDBNull(Valor) Then
                vSubTotal = 0
            Else
                vSubTotal = Valor
            End If

            Valor = dtPdvCdx.Compute("Sum(PdvCdx_Iva)", "(PdvCdx_StaAbi LIKE '1' AND PdvCdx_Vod NOT LIKE 'V' AND PdvCdx_Fwd = '0' AND PdvCdx_Plu NOT LIKE '88%')")
            If IsDBNull(Valor) Then
                vTax = 0
            Else
                vTax = Valor
            End If

            ' Lines with PLUs 8893, 8894 and 8897 form vTotVta9 (the cashin payment row) and 8898
            ' forms vTotVta19 (the cashout row). The NOT LIKE '88%' filters keep these lines out
            ' of the sales figures.
            Valor = dtPdvCdx.Compute("Sum(PdvCdx_Sub)", "(PdvCdx_StaAbi LIKE '1' AND PdvCdx_Vod NOT LIKE 'V' AND PdvCdx_Fwd = '0' AND (PdvCdx_Plu LIKE '8893%' OR PdvCdx_Plu LIKE '8894%' OR PdvCdx_Plu LIKE '8897%'))")
            If IsDBNull(Valor) Then
                vTotVta9 = 0
            Else
                vTotVta9 = Valor
            End If

            Valor = dtPdvCdx.Compute("Sum(PdvCdx_Iva)", "(PdvCdx_StaAbi LIKE '1' AND PdvCdx_Vod NOT LIKE 'V' AND PdvCdx_Fwd = '0' AND (PdvCdx_Plu LIKE '8893%' OR PdvCdx_Plu LIKE '8894%' OR PdvCdx_Plu LIKE '8897%'))")
            If IsDBNull(Valor) Then
                vTotVta9 = vTotVta9 + 0
            Else
                vTotVta9 = vTotVta9 + Valor
            End If

            Valor = dtPdvCdx.Compute("Sum(PdvCdx_Sub)", "(PdvCdx_StaAbi LIKE '1' AND PdvCdx_Vod NOT LIKE 'V' AND PdvCdx_Fwd = '0' AND PdvCdx_Plu LIKE '8898%')")
            If IsDBNull(Valor) Then
                vTotVta19 = 0
            Else
                vTotVta19 = Valor
            End If

            Valor = dtPdvCdx.Compute("Sum(PdvCdx_Iva)", "(PdvCdx_StaAbi LIKE '1' AND PdvCdx_Vod NOT LIKE 'V' AND PdvCdx_Fwd = '0' AND PdvCdx_Plu LIKE '8898%')")
            If IsDBNull(Valor) Then
                vTotVta19 = vTotVta19 + 0
            Else
                vTotVta19 = vTotVta19 + Valor
            End If

            Valor = dtPdvCta.Compute("Sum(PdvCta_91)", "(PdvCta_StaAbi = '1')")
            If IsDBNull(Valor) Then
                vCashCollected = 0
            Else
                vCashCollected = Valor
            End If

            Valor = dtPdvCta.Compute("Sum(PdvCta_92)", "(PdvCta_StaAbi = '1')")
            If IsDBNull(Valor) Then
                vCards = 0
            Else
                vCards = Valor
            End If

            Valor = dtPdvCta.Compute("Sum(PdvCta_93)", "(PdvCta_StaAbi = '1')")
            If IsDBNull(Valor) Then
                vHouseCharges = 0
            Else
                vHouseCharges = Valor
            End If

            ' This order-level total replaces the sum built in the adjustments loop. It is the
            ' value stored in DaySales and subtracted for net sales.
            Valor = dtPdvCta.Compute("Sum(PdvCta_94)", "(PdvCta_StaAbi = '1')")
            If IsDBNull(Valor) Then
                vAdjustments = 0
            Else
                vAdjustments = Valor
            End If

            Valor = dtPdvCta.Compute("Sum(PdvCta_95)", "(PdvCta_StaAbi = '1')")
            If IsDBNull(Valor) Then
                vGiftCards = 0
            Else
                vGiftCards = Valor
            End If

            Valor = dtPdvCta.Compute("Sum(PdvCta_96)", "(PdvCta_StaAbi = '1')")
            If IsDBNull(Valor) Then
                vRewards = 0
            Else
                vRewards = Valor
            End If

            Valor = dtPdvCta.Compute("Sum(PdvCta_97)", "(PdvCta_StaAbi = '1')")
            If IsDBNull(Valor) Then
                vCashInOut = 0
            Else
                vCashInOut = Valor
            End If

            Valor = dtPdvCta.Compute("Count(PdvCta_97)", "(PdvCta_StaAbi = '1' AND PdvCta_97 > 0)")
            If IsDBNull(Valor) Then
                vTotVta15Count = 0
            Else
                vTotVta15Count = Valor
            End If

            Valor = dtPdvCta.Compute("Sum(PdvCta_98)", "(PdvCta_StaAbi = '1')")
            If IsDBNull(Valor) Then
                vRoomService = 0
            Else
                vRoomService = Valor
            End If

            Valor = dtPdvCta.Compute("Sum(PdvCta_99)", "(PdvCta_StaAbi = '1')")
            If IsDBNull(Valor) Then
                vVouchers = 0
            Else
                vVouchers = Valor
            End If

            ' vSubTotal and vTax are recomputed here without the StaAbi condition and with Vod
            ' exactly '.', replacing the closed-only values above. vTotalSales therefore includes
            ' lines of open orders, while vCharged counts only StaAbi 1 orders.
            Valor = dtPdvCdx.Compute("Sum(PdvCdx_Sub)", "(PdvCdx_Fwd = '0' AND PdvCdx_Vod = '.' AND PdvCdx_Plu NOT LIKE '88%' )")
            If IsDBNull(Valor) Then
                vSubTotal = 0
            Else
                vSubTotal = Valor
            End If

            Valor = dtPdvCdx.Compute("Sum(PdvCdx_Iva)", "(PdvCdx_Fwd = '0' AND PdvCdx_Vod = '.' AND PdvCdx_Plu NOT LIKE '88%')")
            If IsDBNull(Valor) Then
                vTax = 0
            Else
                vTax = Valor
            End If

            Dim vCtasSalidasEfe As Integer
            Dim vCtasCanTotAntVta As Integer
            Dim vCtasCerr As Integer
            Dim vCtasAbi As Integer
            Dim V_Can_Plu As Decimal
            Dim V_Door As Decimal

            ' Persons are the PdvCta_Per sum for non-forwarded orders with StaEsEfe 0, minus
            ' persons on Cancel orders; 40 persons with 4 on cancelled orders gives 36. The result
            ' is personscount and the divisor for the average per person.
            Valor = dtPdvCta.Compute("Sum(PdvCta_Per)", "PdvCta_Fwd = '0' AND PdvCta_StaEsEfe = '0'")
            If IsDBNull(Valor) Then
                vCtasSalidasEfe = 0
            Else
                vCtasSalidasEfe = Valor
            End If

            Valor = dtPdvCta.Compute("Sum(PdvCta_Per)", "PdvCta_FolTxt = 'Cancel'")
            If IsDBNull(Valor) Then
                vCtasSalidasEfe = vCtasSalidasEfe - 0
            Else
                vCtasSalidasEfe = vCtasSalidasEfe - Valor
            End If

            ' Persons on non-forwarded orders with StaEsEfe 0 and StaAbi 0. This becomes
            ' actualpersonscount.
            Valor = dtPdvCta.Compute("Sum(PdvCta_Per)", "PdvCta_Fwd = '0' AND PdvCta_StaEsEfe = '0' AND PdvCta_StaAbi = '0'")
            If IsDBNull(Valor) Then
                vCtasCanTotAntVta = 0
            Else
                vCtasCanTotAntVta = Valor
            End If

            ' Closed orders are those with StaEsEfe 0, StaAbi 1 and Fwd 0, minus every Cancel
            ' order, forwarded or not. Count(PdvCta_Not) counts rows where that column is not
            ' null.
            Valor = dtPdvCta.Compute("Count(PdvCta_Not)", "PdvCta_Fwd = '0' AND PdvCta_StaEsEfe = '0' AND PdvCta_StaAbi = '1'")
            If IsDBNull(Valor) Then
                vCtasCerr = 0
            Else
                vCtasCerr = Valor
            End If

            Valor = dtPdvCta.Compute("Count(PdvCta_Not)", "PdvCta_FolTxt = 'Cancel'")
            If IsDBNull(Valor) Then
                vCtasCerr = 0
            Else
                vCtasCerr = vCtasCerr - Valor
            End If

            ' Open orders use the same filter with StaAbi 0 and become openorderscount.
            Valor = dtPdvCta.Compute("Count(PdvCta_Not)", "PdvCta_Fwd = '0' AND PdvCta_StaEsEfe = '0' AND PdvCta_StaAbi = '0'")
            If IsDBNull(Valor) Then
                vCtasAbi = 0
            Else
                vCtasAbi = Valor
            End If

            Valor = dtPdvCdx.Compute("Sum(PdvCdx_Can)", "(PdvCdx_Vod NOT LIKE 'V' AND PdvCdx_Fwd = '0' AND PdvCdx_Plu NOT LIKE '88%')")
            If IsDBNull(Valor) Then
                V_Can_Plu = 0
            Else
                V_Can_Plu = Valor
            End If

            ' V_Door is the item quantity on lines with StaAbi 0, stored as openpluscount.
            ' V_Can_Plu above is the quantity for all non-V lines and becomes pluscount.
            Valor = dtPdvCdx.Compute("Sum(PdvCdx_Can)", "(PdvCdx_StaAbi LIKE '0' AND PdvCdx_Vod NOT LIKE 'V' AND PdvCdx_Fwd = '0' AND PdvCdx_Plu NOT LIKE '88%')")
            If IsDBNull(Valor) Then
                V_Door = 0
            Else
                V_Door = Valor
            End If

            Dim d_INI As DateTime
            Dim d_FIN As DateTime
            Dim LastOrder As DateTime

            ' With no matching lines, TryParseExact returns False for this text and leaves d_INI
            ' at DateTime.MinValue. The same fallback applies to d_FIN and LastOrder.
            Valor = dtPdvCdx.Compute("MIN(PdvCdx_Fec)", "(PdvCdx_Fwd = '0' AND PdvCdx_Vod = '.')")
            If IsDBNull(Valor) Then
                Date.TryParseExact("0000-01-01 00:00:00",
                                   "yyyy-MM-dd HH:mm:ss",
                                   CultureInfo.InvariantCulture,
                                   DateTimeStyles.None,
                                   d_INI)
            Else
                d_INI = Valor
            End If

            Valor = dtPdvCdx.Compute("MAX(PdvCdx_Fec)", "(PdvCdx_Fwd = '0' AND PdvCdx_Vod = '.')")
            If IsDBNull(Valor) Then
                Date.TryParseExact("0000-01-01 00:00:00",
                                   "yyyy-MM-dd HH:mm:ss",
                                   CultureInfo.InvariantCulture,
                                   DateTimeStyles.None,
                                   d_FIN)
            Else
                d_FIN = Valor
            End If

            Valor = dtPdvPag.Compute("MAX(PdvPag_Fec)", "PdvPag_Plu LIKE '9%'")
            If IsDBNull(Valor) Then
                Date.TryParseExact("0000-01-01 00:00:00",
                                   "yyyy-MM-dd HH:mm:ss",
                                   CultureInfo.InvariantCulture,
                                   DateTimeStyles.None,
                                   LastOrder)
            Else
                LastOrder = Valor
            End If

            ' LastOrder is the latest payment time among PLUs starting with 9, raised to d_FIN
            ' when the last sold line is later.
            If d_FIN > LastOrder Then LastOrder = d_FIN

            ' Example chain: subtotal 900 plus tax 100 gives total 1000. Collected 300 plus change
            ' 20 gives received 320, and tips of -30 give net cash 290. Cards of 400 give deposit
            ' 690, and documents of 150 give total charged 840. With cash in/out 0, charged is
            ' 840, open is 160, and with adjustments of 50 net sales are 950.
            vTotalSales = vSubTotal + vTax
            vCashReceived = vCashCollected + vChange
            vNetCash = vCashReceived + vTips
            vDeposit = vNetCash + vCards
            vDocuments = vHouseCharges + vAdjustments + vGiftCards + vRewards + vRoomService + vVouchers
            vTotalCharged = vDeposit + vDocuments
            vCharged = vTotalCharged + vCashInOut
            vOpen = vTotalSales - vCharged
            vNetSales = vTotalSales - vAdjustments

            Dim vAvgPerOrder As Decimal
            Dim vAvgPerPerson As Decimal

            ' Averages divide vCharged by closed orders and by persons; 840 over 12 closed orders
            ' gives 70. A zero divisor gives 0.
            If vCtasCerr = 0 Then
                vAvgPerOrder = 0
            Else
                vAvgPerOrder = vCharged / vCtasCerr
            End If

            If vCtasSalidasEfe = 0 Then
                vAvgPerPerson = 0
            Else
                vAvgPerPerson = vCharged / vCtasSalidasEfe
            End If

            '--Formas de pago
            Dim RepSalesPaymentData As New DataTable
            RepSalesPaymentData = dtRep027.Copy
            RepSalesPaymentData.TableName = "salespayments"

            ' This section runs only when dtRep027 has rows. Otherwise its empty copy is returned
            ' under salespayments with its own column names, without the renames and summary rows
            ' below.
            If RepSalesPaymentData.Rows.Count > 0 Then

                ' vTemp becomes an IN list that starts with 91102 and adds each PLU of
                ' dtPluMonExt. The trailing comma is trimmed, and the values are inserted without
                ' quotes.
                Dim vTemp As String = "91102,"

                For Each vPlu As DataRow In dtPluMonExt.Rows
                    vTemp &= vPlu("PLU") & ","
                Next

                vTemp = vTemp.TrimEnd(","c)

                ArregloCta = dtPdvPag.Select("PdvPag_Plu IN ( " & vTemp & " )")
                Dim vPLUDatatable As DataTable
                If ArregloCta.Count > 0 Then
                    vPLUDatatable = ArregloCta.CopyToDataTable
                End If

                Dim PlusByConversion As New DataTable
                PlusByConversion.Columns.Add("plu", GetType(String))
                PlusByConversion.Columns.Add("amount", GetType(Decimal))

                Dim _TotalPluAmount As Decimal

                ' For each PLU in dtPluMonExt, the PdvPag_Conversion total of its payments goes
                ' into PlusByConversion. That table is then indexed by plu, so matching payment
                ' rows get IsForeignCurrency = 1 and the total in Conversion.
                For Each rowPLU As DataRow In dtPluMonExt.Rows
                    _TotalPluAmount = 0

                    Valor = dtPdvPag.Compute("SUM(PdvPag_Conversion)", "PdvPag_Plu LIKE '" & rowPLU("PLU") & "'")
                    If IsDBNull(Valor) Then
                        _TotalPluAmount = 0
                    Else
                        _TotalPluAmount = Valor
                    End If

                    Dim newRow As DataRow = PlusByConversion.NewRow
                    newRow("plu") = rowPLU("PLU")
                    newRow("amount") = _TotalPluAmount
                    PlusByConversion.Rows.Add(newRow)
                Next

                If dtPluMonExt.Rows.Count > 0 Then
                    Dim idxConversion As Dictionary(Of String, DataRow) = SubsFunc_Generic.BuildIndex(PlusByConversion, 0)

                    For Each vRow As DataRow In RepSalesPaymentData.Rows
                        If idxConversion.TryGetValue(vRow("PdvPag_Plu"), rwPlu) Then
                            vRow("IsForeignCurrency") = 1
                            vRow("Conversion") = rwPlu(1)
                        End If
                    Next
                End If

                ' With MaxLength 6 on PdvPag_Plu, the column rejects values longer than six
                ' characters. The r01 to r07 keys added below fit within that limit.
                RepSalesPaymentData.Columns("PdvPag_Plu").MaxLength = 6

                Dim TotalTipsCount As Integer
                Dim TotDoor As Integer
                Dim TotDocumentsCount As Integer
                Dim TotCount As Integer
                Dim TotChangeCount As Integer
                Dim TotCin As Integer
                Dim TotChout As Integer

                Valor = RepSalesPaymentData.Compute("SUM(PropinaCount)", "")
                If IsDBNull(Valor) Then
                    TotalTipsCount = 0
                Else
                    TotalTipsCount = Valor
                End If

                ' Counts are Cantidad sums by PLU prefix: 91 and 92 feed the deposit row, 93 to 99
                ' the documents row, and every 9 prefix the total-charges row.
                Valor = RepSalesPaymentData.Compute("SUM(Cantidad)", "PdvPag_Plu LIKE '91%' OR PdvPag_Plu LIKE '92%'")
                If IsDBNull(Valor) Then
                    TotDoor = 0
                Else
                    TotDoor = Valor
                End If

                Valor = RepSalesPaymentData.Compute("SUM(Cantidad)", "PdvPag_Plu LIKE '93%' OR PdvPag_Plu LIKE '94%' OR PdvPag_Plu LIKE '95%' OR PdvPag_Plu LIKE '96%' OR PdvPag_Plu LIKE '97%' OR PdvPag_Plu LIKE '98%' OR PdvPag_Plu LIKE '99%'")
                If IsDBNull(Valor) Then
                    TotDocumentsCount = 0
                Else
                    TotDocumentsCount = Valor
                End If

                Valor = RepSalesPaymentData.Compute("SUM(Cantidad)", "PdvPag_Plu LIKE '9%'")
                If IsDBNull(Valor) Then
                    TotCount = 0
                Else
                    TotCount = Valor
                End If

                ' TotChangeCount counts closed, non-forwarded orders with nonzero PdvCta_Cam.
                ' TotCin and TotChout count the cash-in and cash-out lines rather than summing
                ' them.
                Valor = dtPdvCta.Compute("Count(PdvCta_Cam)", "PdvCta_StaAbi = '1' AND PdvCta_Fwd = '0' AND PdvCta_Cam <> 0")
                If IsDBNull(Valor) Then
                    TotChangeCount = 0
                Else
                    TotChangeCount = Valor
                End If

                Valor = dtPdvCdx.Compute("Count(PdvCdx_Sub)", "(PdvCdx_StaAbi LIKE '1' AND PdvCdx_Vod NOT LIKE 'V' AND PdvCdx_Fwd = '0' AND (PdvCdx_Plu LIKE '8893%' OR PdvCdx_Plu LIKE '8894%' OR PdvCdx_Plu LIKE '8897%'))")
                If IsDBNull(Valor) Then
                    TotCin = 0
                Else
                    TotCin = Valor
                End If

                Valor = dtPdvCdx.Compute("Count(PdvCdx_Sub)", "(PdvCdx_StaAbi LIKE '1' AND PdvCdx_Vod NOT LIKE 'V' AND PdvCdx_Fwd = '0' AND PdvCdx_Plu LIKE '8898%')")
                If IsDBNull(Valor) Then
                    TotChout = 0
                Else
                    TotChout = Valor
                End If

                ' The eight values are assigned by position into dtRep027's first eight columns in
                ' that table's own order, so it needs at least eight columns. Each row pairs a
                ' count with the total computed above.
                RepSalesPaymentData.Rows.Add("r01", "tips", TotalTipsCount, vTips, 0, 0, 0, 0.0)
                RepSalesPaymentData.Rows.Add("r02", "change", TotChangeCount, vChange, 0, 0, 0, 0.0)
                RepSalesPaymentData.Rows.Add("r03", "deposit", TotDoor, vDeposit, 0, 0, 0, 0.0)
                RepSalesPaymentData.Rows.Add("r04", "documents", TotDocumentsCount, vDocuments, 0, 0, 0, 0.0)
                RepSalesPaymentData.Rows.Add("r05", "cashin", TotCin, vTotVta9, 0, 0, 0, 0.0)
                RepSalesPaymentData.Rows.Add("r06", "cashout", TotChout, vTotVta19, 0, 0, 0, 0.0)
                RepSalesPaymentData.Rows.Add("r07", "total charges", TotCount, vTotalCharged, 0, 0, 0, 0.0)

                ' The renames come after the Compute calls above, which still rely on the original
                ' names Cantidad, PropinaCount and PdvPag_Plu.
                RepSalesPaymentData.Columns("PdvPag_Plu").ColumnName = "plu"
                RepSalesPaymentData.Columns("PdvPag_NomL").ColumnName = "name"
                RepSalesPaymentData.Columns("Cantidad").ColumnName = "qty"
                RepSalesPaymentData.Columns("Importe").ColumnName = "amount"
                RepSalesPaymentData.Columns("Propina").ColumnName = "tips"
                RepSalesPaymentData.Columns("PropinaCount").ColumnName = "tipscount"

                RepSalesPaymentData = SubsFunc_Generic.Trim_Datatable(RepSalesPaymentData)
            End If

            '--Promedio de minutos por cuenta cerrada
            Dim vAvgMinutes As Decimal = 0

            For Each vPdvCtaRow1 As DataRow In dtPdvCta.Rows
                ' Open orders (StaAbi 0) and forwarded ones (Fwd f, in any case under Option
                ' Compare Text) are skipped. Each remaining order adds the minutes from its
                ' PdvCta_Fec to its latest payment.
                If (vPdvCtaRow1("PdvCta_StaAbi") = "0") Or (vPdvCtaRow1("PdvCta_Fwd") = "f") Then
                Else
                    Dim VarTempNew As String = vPdvCtaRow1("PdvCta_Fec")
                    Dim vTemp As String = vPdvCtaRow1("PdvCta_Fec")

                    ' Payments are sorted by PdvPag_Fec descending, so row 0 is the latest. An
                    ' order with no payments keeps its own date and adds 0 minutes; one at 13:10
                    ' with its last payment at 13:55 adds 45.
                    Dim vwPag As New DataView(dtPdvPag, "PdvPag_Ptr = " & vPdvCtaRow1("PdvCta_Con"), "PdvPag_Fec DESC", DataViewRowState.CurrentRows)
                    Dim newTable1 As DataTable = vwPag.ToTable()

                    If newTable1.Rows.Count > 0 Then
                        vTemp = newTable1.Rows(0)("PdvPag_Fec")
                    End If

                    Dim date1 As DateTime = Convert.ToDateTime(VarTempNew)
                    Dim tspan As TimeSpan = Convert.ToDateTime(vTemp) - date1
                    Dim vTiempito As Decimal = CDec(tspan.TotalMinutes)

                    vAvgMinutes = vAvgMinutes + vTiempito
                End If
            Next

            ' The sum is divided by vCtasCerr, whose filter (StaEsEfe 0, Fwd 0, minus Cancel
            ' orders) differs from the rows summed above. Orders of 30, 45 and 15 minutes with
            ' vCtasCerr 3 give 30.
            If vCtasCerr > 0 Then
                vAvgMinutes = vAvgMinutes / vCtasCerr
            Else
                vAvgMinutes = 0
            End If

            ' DaySales receives vAvgMinutes as a decimal. Only the hh:mm text uses the TimeSpan,
            ' whose minutes come from Convert.ToInt32, rounding halves to even.
            Dim TimeSpanSw As TimeSpan
            TimeSpanSw = New TimeSpan(0, Convert.ToInt32(vAvgMinutes), 0)
            Dim tts As String = TimeSpanSw.Hours.ToString.PadLeft(2, "0") & ":" & TimeSpanSw.Minutes.ToString.PadLeft(2, "0")

            ' Values are positional and must follow the 39 DaySales columns exactly. For example,
            ' vCtasSalidasEfe lands in personscount, vCtasCerr in closedorderscount, V_Door in
            ' openpluscount and vCtasCanTotAntVta in actualpersonscount.
            DaySales.Rows.Add(V_Can_Plu, vSubTotal, vTax, vTotalSales, vCashCollected, vChange, vCashReceived, vTips, vNetCash, vCards,
                              vDeposit, vHouseCharges, vAdjustments, vAdjustmentsCount, vGiftCards, vRewards, vRoomService, vVouchers, vDocuments, vTotalCharged,
                              vCashInOut, vCharged, vOpen, vNetSales, vCtasSalidasEfe, vCtasCerr, vCtasAbi, vAvgPerPerson, vAvgPerOrder, vAvgMinutes,
                              vExchangeRate, vTotalVoids, vVoidsCount, vCantVoids, vMaxOccupancy, V_Door, vCtasCanTotAntVta, d_INI, LastOrder)

            ' This sequence sets the order of DataSet.Tables. Table names must be distinct or Add
            ' throws, and the copied category and per-POS tables keep their source tables' names.
            StatsVtasDs.Tables.Add(DaySales)
            StatsVtasDs.Tables.Add(RepSalesPaymentData)
            StatsVtasDs.Tables.Add(_dtVoids)
            StatsVtasDs.Tables.Add(POSAdjustments)
            StatsVtasDs.Tables.Add(SalesByHour)
            StatsVtasDs.Tables.Add(POSSalesAudit)
            StatsVtasDs.Tables.Add(POSSalesAuditbyHour)
            StatsVtasDs.Tables.Add(SalesByType)
            StatsVtasDs.Tables.Add(POSSalesbyPlu)
            StatsVtasDs.Tables.Add(POSTotalSalesbySuperCategory)
            StatsVtasDs.Tables.Add(TotalSalesByCategory)
            StatsVtasDs.Tables.Add(POSTotalSalesbySubCategory)
            StatsVtasDs.Tables.Add(POSSalesbyPos)

        Catch ex As Exception
            ' On failure the message and status 400 are stored in Vars and written to the error
            ' log. StatsVtasDs is returned either way.
            Vars.mDllMsg = "StatsVtas - " & ex.Message
            Vars.mDllStatus = "400"
            SubsFunc_Generic.WriteErrorLog(Vars.mDllMsg, False, Nothing)
        End Try

        Return StatsVtasDs

    End Function

#End Region

End Class
