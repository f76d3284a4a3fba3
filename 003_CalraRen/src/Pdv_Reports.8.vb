' Builds two sales reports, 01 (sales by supercategory) and 10 (per-PLU movement), from the shared
' order tables dtOrderTransactions and dtOrderRecs, looking up names in idxPlus and tax rates in
' idxTax through the shared rwPlu row. Each report fills a one-row "variables" header table and a
' "data" detail table, wraps them in a DataSet on a ReportsResponse, and renders a base64 PDF only
' when pdf is "1". Both set the shared mDllStatus and mDllMsg and report failures as status "400".
' Option Compare Text makes every string "=" here case-insensitive, so a Void of "v" matches "V"
' and St, Void and pdf checks ignore case.
Option Compare Text

#Region "Imports"

Imports Newtonsoft.Json
Imports System.Linq
Imports System.Xml.Serialization
Imports System.Text.RegularExpressions
Imports CalraRen.Pdv_Printer
Imports CalraRen.Pdv_SearchSpeedData
Imports CalraRen.SubsFunc_Generic
Imports CalraRen.Pdv_Login
Imports CalraRen.Pdv_PrintSal

#End Region

Partial Public Class Pdv_Reports

#Region "Objetos"

#End Region

#Region "Reporte_01"

    ''' <summary>
    ''' Builds report 01. Row amounts come from DataTable.Compute sums over transactions whose PLU
    ''' does not start with "9", are not voided and have St = '1'. The header totals mix sums from
    ''' order records with estimated tax for records not yet tendered.
    ''' </summary>
    Public Function Report01Argus(pdf As String) As ReportsResponse
        Dim objResponse As New ReportsResponse
        Dim I As Integer
        Dim decCtaTaxxVenta, decCriteriosSale, decTotCtaXVenta, decTaxPlusSale, decTaxPlusTax, decCancelSale As Decimal
        ' Arrays have nine slots, 0 to 8, so the loop can index them directly by supercategory
        ' digit; slot 0 is never filled.
        Dim arDecCritTotal() As Decimal = New Decimal(8) {}
        Dim arDecCritTaxes() As Decimal = New Decimal(8) {}
        Dim arDecCritQty() As Decimal = New Decimal(8) {}

        Try

            Dim dtVentaXDep As DataTable = New DataTable With {
                .TableName = "data"
            }
            dtVentaXDep.Columns.Add("id", GetType(Integer))
            dtVentaXDep.Columns.Add("Nombre", GetType(String))
            dtVentaXDep.Columns.Add("Cantidad", GetType(Decimal))
            dtVentaXDep.Columns.Add("Importe", GetType(Decimal))
            dtVentaXDep.Columns.Add("Porcentaje", GetType(Decimal))

            Dim varEnd As Object
            ' The grand total of amount plus tax across all counted PLUs is the denominator for
            ' each row's Porcentaje; an empty match gives DBNull, which is mapped to 0.
            Dim varSales As Object = dtOrderTransactions.Compute("Sum(Amount)+Sum(Tax)", "(PLU NOT LIKE '9%' AND Void <> 'V' AND St = '1')")

            If IsDBNull(varSales) Then
                varEnd = 0
            Else
                varEnd = CType(varSales, Decimal)
            End If

            For I = 1 To 8

                varSales = dtOrderTransactions.Compute("Sum(Amount)+Sum(Tax)", "(PLU LIKE '" & I & "%' AND Void <> 'V' AND St = '1')")

                If IsDBNull(varSales) Then
                    arDecCritTaxes(I) = 0
                Else
                    arDecCritTaxes(I) = CType(varSales, Decimal)
                End If

                varSales = dtOrderTransactions.Compute("Sum(Quantity)", "(PLU LIKE '" & I & "%' AND Void <> 'V' AND St = '1')")

                If IsDBNull(varSales) Then
                    arDecCritQty(I) = 0
                Else
                    arDecCritQty(I) = CType(varSales, Decimal)
                End If

                Dim rwDepsArg As DataRow = dtVentaXDep.NewRow
                Dim valPlu As String = I.ToString

                ' idxPlus keys are padded to five characters, so digit 3 is looked up as "3    ".
                ' A supercategory with a name is listed even at zero quantity; one without a name
                ' is listed as "SUPERCAT n" only if it sold something.
                If idxPlus.TryGetValue(valPlu.PadRight(5, " "c), rwPlu) Then
                    rwDepsArg("Nombre") = rwPlu(2).ToString.Trim
                Else
                    rwDepsArg("Nombre") = "SUPERCAT " & I
                    If arDecCritQty(I) = 0 Then
                        GoTo EndCrit
                    End If
                End If

                rwDepsArg("id") = I
                rwDepsArg("Cantidad") = arDecCritQty(I)
                rwDepsArg("Importe") = arDecCritTaxes(I)

                If varEnd = 0 Then
                    rwDepsArg("Porcentaje") = 0
                Else
                    ' Example: a supercategory with 250 in amount plus tax, out of a 1000 grand
                    ' total, gets 25.
                    rwDepsArg("Porcentaje") = (arDecCritTaxes(I) / varEnd) * 100
                End If

                dtVentaXDep.Rows.Add(rwDepsArg)

EndCrit:
            Next

            ' The total quantity of counted PLUs ends up in the NumeroDePlus column.
            varSales = dtOrderTransactions.Compute("Sum(Quantity)", "Void Not Like 'V' AND PLU Not Like '9%' AND St = '1'")

            If IsDBNull(varSales) Then
                decTotCtaXVenta = 0
            Else
                decTotCtaXVenta = CType(varSales, Decimal)
            End If

            ' varEnd is reused here and no longer holds the grand total. It now holds the amounts
            ' of rows flagged NewDay = 'f', with no St filter, and this sum is subtracted from
            ' record charges below.
            varEnd = dtOrderTransactions.Compute("Sum(Amount)", "PLU NOT LIKE '9%' AND Void <> 'V' AND NewDay = 'f'")
            If IsDBNull(varEnd) Then
                varEnd = 0
            Else
                varEnd = CType(varEnd, Decimal)
            End If

            varSales = dtOrderRecs.Compute("Sum(Charges)", "St = '1'")
            If IsDBNull(varSales) Then
                decCtaTaxxVenta = 0
            Else
                ' Closed amount is record Charges minus the NewDay amount; when Charges sums to
                ' DBNull the subtraction is skipped and the result is 0.
                decCtaTaxxVenta = CType(varSales - varEnd, Decimal)
            End If

            varSales = dtOrderRecs.Compute("Sum(Tax)", "St = '1'")
            If IsDBNull(varSales) Then
                decCriteriosSale = 0
            Else
                decCriteriosSale = CType(varSales, Decimal)
            End If

            ' Counts records tendered with nonzero charges that point to a last transaction; this
            ' count fills the first count column, NumeroDeCuentas.
            Dim sSelect As String = "Tendered = '1' and Charges <> 0 and LastTransPointer <> ''"
            Dim intNumberOpen As Integer = dtOrderRecs.Select(sSelect).Length

            ' Records whose Tendered is a single space are counted, and their rows are copied into
            ' a clone so the loop below works on its own table.
            sSelect = "Tendered = ' ' and LastTransPointer <> ''"
            Dim ArrfilaTemp As DataRow() = dtOrderRecs.Select(sSelect)
            Dim intNumberClosed As Integer = ArrfilaTemp.Length
            Dim dtTempRegCan As DataTable = dtOrderRecs.Clone()

            For Each rowtmp As DataRow In ArrfilaTemp
                dtTempRegCan.ImportRow(rowtmp)
            Next

            For Each row1 As DataRow In dtTempRegCan.Rows

                ' A record's transactions are found by joining RecPointerExt and RecPointer, so
                ' "A" and "0012" match LastTransPointer "A0012".
                sSelect = "LastTransPointer = '" & row1("RecPointerExt") & row1("RecPointer") & "'"
                Dim arrDr As DataRow() = dtOrderTransactions.Select(sSelect)

                For Each row As DataRow In arrDr ' Para todas las PLUS
                    ' Unlike the Compute filters, which demand St = '1', this check drops only St
                    ' = "0". Any other St value is still summed. Or evaluates both sides.
                    If row("Void") = "V" Or row("St") = "0" Then Continue For
                    If row("PLU").ToString.StartsWith("9") Then Continue For

                    decTaxPlusSale += row("Amount")
                    Dim AmnTax As Decimal
                    ' Tax here is estimated from the rate in idxTax rather than read from the Tax
                    ' column. For example, an amount of 200 at rate 16 adds 32. An unknown tax
                    ' code adds no tax.
                    If idxTax.TryGetValue(row("TaxCode"), rwPlu) Then
                        AmnTax = CType(rwPlu(1), Decimal)
                    Else
                        AmnTax = 0
                    End If

                    Dim decAmountTax As Decimal = row("Amount") * (AmnTax / 100)
                    decTaxPlusTax += decAmountTax
                Next
            Next

            ' PLUs starting with "94" are summed and counted as courtesies and discounts. Their
            ' sum stays in varSales and fills TotalCortesiasYDescuentos.
            varSales = dtOrderTransactions.Compute("Sum(Amount)", "PLU LIKE '94%' AND Void <> 'V' AND St = '1'")

            If IsDBNull(varSales) Then
                varSales = 0
            Else
                varSales = CType(varSales, Decimal)
            End If

            varEnd = dtOrderTransactions.Compute("Count(PLU)", "PLU LIKE '94%' AND Void <> 'V' AND St = '1'")

            Dim intNumberTA As Integer
            If IsDBNull(varEnd) Then
                intNumberTA = 0
            Else
                intNumberTA = CType(varEnd, Integer)
            End If

            ' Cancellations are voided, counted PLUs with DisplayStatus '1'. The quantity is
            ' converted to Integer, which rounds any fractional total to the nearest whole number,
            ' with ties going to the even number.
            varEnd = dtOrderTransactions.Compute("Sum(Amount)", "PLU NOT LIKE '9%' AND Void = 'V' AND St = '1' AND DisplayStatus='1'")

            If IsDBNull(varEnd) Then
                decCancelSale = 0
            Else
                decCancelSale = CType(varEnd, Decimal)
            End If

            varEnd = dtOrderTransactions.Compute("Sum(Quantity)", "PLU NOT LIKE '9%' AND Void = 'V' AND St = '1' AND DisplayStatus='1'")

            Dim intNumberVoid As Integer
            If IsDBNull(varEnd) Then
                intNumberVoid = 0
            Else
                intNumberVoid = CType(varEnd, Integer)
            End If

            ' Adding record tax finishes TotalCerrado, and adding the estimated tax finishes
            ' TotalAbierto. For example, 900 plus 144 closed and 200 plus 32 open give a
            ' TotalVenta of 1276.
            decCtaTaxxVenta += decCriteriosSale
            decTaxPlusSale += decTaxPlusTax

            Dim decTotal As Decimal = decCtaTaxxVenta + decTaxPlusSale
            Dim dtResult As DataTable = New DataTable
            dtResult.Columns.Add("Sucursal", GetType(String))
            dtResult.Columns.Add("SucursalNombre", GetType(String))
            dtResult.Columns.Add("Titulo", GetType(String))
            dtResult.Columns.Add("Reporte", GetType(String))
            dtResult.Columns.Add("NumeroDeCuentas", GetType(Integer))
            dtResult.Columns.Add("NumeroDeCuentasAbiertas", GetType(Integer))
            dtResult.Columns.Add("NumeroDeCancelaciones", GetType(Integer))
            dtResult.Columns.Add("NumeroDeCortesiasYDescuentos", GetType(Integer))
            dtResult.Columns.Add("TotalCerrado", GetType(Decimal))
            dtResult.Columns.Add("TotalAbierto", GetType(Decimal))
            dtResult.Columns.Add("TotalVenta", GetType(Decimal))
            dtResult.Columns.Add("TotalCortesiasYDescuentos", GetType(Decimal))
            dtResult.Columns.Add("TotalCancelaciones", GetType(Decimal))
            dtResult.Columns.Add("NumeroDePlus", GetType(Decimal))
            dtResult.TableName = "variables"
            ' Values map to the columns by position. The count of tendered records fills
            ' NumeroDeCuentas and the count of untendered records fills NumeroDeCuentasAbiertas.
            dtResult.Rows.Add(strSucNumber, strSucName, "VENTAS POR SUPERCATEGORIA", "01", intNumberOpen, intNumberClosed, intNumberVoid, intNumberTA, decCtaTaxxVenta, decTaxPlusSale, decTotal, varSales, decCancelSale, decTotCtaXVenta)

            Dim dataTable2 As New DataSet
            dataTable2.Tables.Add(dtResult)
            dataTable2.Tables.Add(dtVentaXDep)

            objResponse.data = dataTable2

            If pdf = "1" Then
                StrPdfFileName = "Rep01.pdf"
                objResponse.fileName = StrPdfFileName
                ' The PDF is built from objResponse, so data must already be assigned. The file
                ' name is also stored in the shared StrPdfFileName.
                objResponse.pdfFile64 = GetPdvBase64String(objResponse, StrPdfFileName, Nothing, False, "", "", "", "", "", "")
            End If

            mDllStatus = "200"
            mDllMsg = "Reporte 01 Generado."
            objResponse.status = mDllStatus
            objResponse.msg = mDllMsg
            objResponse.sucess = True

        Catch ex As Exception

            ' If the failure comes before data is assigned, the response carries no data. A
            ' failure during PDF creation leaves the data set but marks the response unsuccessful.
            mDllMsg = "Report01 - " & ex.Message
            mDllStatus = "400"
            WriteErrorLog(mDllMsg, False, Nothing)
            objResponse.status = mDllStatus
            objResponse.msg = mDllMsg
            objResponse.sucess = False

        End Try

        Return objResponse

    End Function

#End Region

#Region "Reporte_10"

    ''' <summary>
    ''' Builds report 10, which lists one row per distinct PLU. The list is sorted by total, and
    ''' each row's share of the overall sale is given as a percentage.
    ''' </summary>
    Public Function Report10Argus(pdf As String) As ReportsResponse
        Dim objResponse As New ReportsResponse
        Dim decTotalVenta As Decimal
        Dim decTotalPLU As Decimal

        Try
            Dim dtPluaux As New DataTable

            dtPluaux.Columns.Add("id", GetType(Integer))
            dtPluaux.Columns.Add("PLU", GetType(String))
            dtPluaux.Columns.Add("Nombre", GetType(String))
            dtPluaux.Columns.Add("Cantidad", GetType(Decimal))
            dtPluaux.Columns.Add("Total", GetType(Decimal))
            dtPluaux.Columns.Add("IVA", GetType(Decimal))
            dtPluaux.Columns.Add("Porcentaje", GetType(Decimal))

            ' The filter uses StartsWith("V"), so any Void value beginning with V is excluded.
            ' This method ignores Option Compare. A null PLU or Void raises an exception and ends
            ' in the "400" response.
            Dim myresults = From row1 In dtOrderTransactions Where row1.Field(Of String)("PLU").StartsWith("9") = False And
                                row1.Field(Of String)("Void").StartsWith("V") = False And
                                row1.Field(Of String)("St") = "1"

            ' Groups by the exact PLU string. Field(Of Decimal) requires the Quantity, Amount and
            ' Tax columns to hold Decimal values.
            Dim groupingaux = From row1 In myresults
                              Group row1 By VtaxPLUS = row1.Field(Of String)("PLU") Into PLUgrp = Group
                              Select PLU = VtaxPLUS,
                                     pluQuantity = PLUgrp.Sum(Function(row) row.Field(Of Decimal)("Quantity")),
                                     pluSum = PLUgrp.Sum(Function(row) row.Field(Of Decimal)("Amount")),
                                     pluSumTax = PLUgrp.Sum(Function(row) row.Field(Of Decimal)("Tax"))

            ' The query is deferred, so the grouping runs once for this total and again for the
            ' rows below. The total includes groups with zero quantity even though those groups
            ' get no row.
            For Each row In groupingaux
                decTotalVenta += (row.pluSum + row.pluSumTax)
            Next

            For Each row In groupingaux
                If row.pluQuantity = 0 Then Continue For
                Dim rowaux As DataRow = dtPluaux.NewRow()

                rowaux("PLU") = row.PLU

                ' Unlike report 01, the PLU is looked up unpadded, and a missing name gives an
                ' empty string.
                If idxPlus.TryGetValue(row.PLU, rwPlu) Then
                    rowaux("Nombre") = rwPlu(2)
                Else
                    rowaux("Nombre") = String.Empty
                End If

                rowaux("Cantidad") = row.pluQuantity
                rowaux("Total") = row.pluSum + row.pluSumTax
                rowaux("IVA") = row.pluSumTax
                If decTotalVenta = 0 Then
                    rowaux("Porcentaje") = 0
                Else
                    rowaux("Porcentaje") = ((row.pluSum + row.pluSumTax) / decTotalVenta) * 100
                End If

                decTotalPLU += rowaux("Cantidad")
                dtPluaux.Rows.Add(rowaux)
            Next

            dtPluaux = Trim_Datatable(dtPluaux)

            ' Ties on Total are broken by name. The sorted view becomes a new table, and its ids
            ' are then renumbered 1..n. For example, totals 500, 300 for "B" and 300 for "A" get
            ' ids 1, 2 for "A" and 3 for "B".
            dtPluaux.DefaultView.Sort = "Total DESC, Nombre ASC"
            dtPluaux = dtPluaux.DefaultView.ToTable

            'Ordenamiento de renglones
            For I = 0 To dtPluaux.Rows.Count - 1
                dtPluaux.Rows(I)("id") = I + 1
            Next

            ' When nothing qualifies, one placeholder row is appended with empty strings, zeros
            ' and, for any date column, the current time. This way the data table is never empty.
            If dtPluaux.Rows.Count = 0 Then

                If Not dtPluaux.Columns.Contains("Total") Then
                    Dim column As DataColumn = dtPluaux.Columns.Add("Total", GetType(Decimal))
                    column.DefaultValue = 0
                End If

                Dim rowaux As DataRow = dtPluaux.NewRow()
                For I = 0 To dtPluaux.Columns.Count - 1
                    If (dtPluaux.Columns(I).DataType.ToString().Equals("System.String")) Then
                        rowaux(I) = String.Empty
                    ElseIf (dtPluaux.Columns(I).DataType.ToString().Equals("System.DateTime")) Then
                        rowaux(I) = Date.Now
                    ElseIf (dtPluaux.Columns(I).DataType.ToString().Equals("System.Decimal")) Then
                        rowaux(I) = 0
                    ElseIf (dtPluaux.Columns(I).DataType.ToString().Equals("System.Int32")) Then
                        rowaux(I) = 0
                    End If
                Next
                dtPluaux.Rows.InsertAt(rowaux, dtPluaux.Rows.Count)

            End If

            Dim dtVtaAlto As New DataTable
            dtVtaAlto.Columns.Add("Sucursal", GetType(String))
            dtVtaAlto.Columns.Add("SucursalNombre", GetType(String))
            dtVtaAlto.Columns.Add("Titulo", GetType(String))
            dtVtaAlto.Columns.Add("Reporte", GetType(String))
            dtVtaAlto.Columns.Add("TotalPlus", GetType(Decimal))
            dtVtaAlto.Columns.Add("TotalVenta", GetType(Decimal))

            ' The header holds the summed quantities of listed PLUs and the grand total that
            ' includes tax.
            dtVtaAlto.Rows.Add(strSucNumber, strSucName, "ALTO MOV PLU/IMPORTE", "10", decTotalPLU, decTotalVenta)

            Dim dataTable2 As New DataSet

            ' These table names match those used by report 01.
            dtVtaAlto.TableName = "variables"
            dtPluaux.TableName = "data"

            dataTable2.Tables.Add(dtVtaAlto)
            dataTable2.Tables.Add(dtPluaux)

            objResponse.data = dataTable2

            If pdf = "1" Then
                StrPdfFileName = "Rep10.pdf"
                objResponse.fileName = StrPdfFileName
                Dim pdfFile64 As String = GetPdvBase64String(objResponse, StrPdfFileName, Nothing, False, "", "", "", "", "", "")
                objResponse.pdfFile64 = pdfFile64
            End If

            mDllStatus = "200"
            mDllMsg = "Reporte 10 Generado."
            objResponse.status = mDllStatus
            objResponse.msg = mDllMsg
            objResponse.sucess = True

        Catch ex As Exception

            ' Errors are logged with a "Report10" prefix and returned with sucess False and status
            ' "400".
            mDllMsg = "Report10 - " & ex.Message
            mDllStatus = "400"
            WriteErrorLog(mDllMsg, False, Nothing)
            objResponse.status = mDllStatus
            objResponse.msg = mDllMsg
            objResponse.sucess = False

        End Try

        Return objResponse

    End Function

#End Region

End Class
