' Builds the "27" and "98" sales reports by summing the in-memory order tables held in Vars_Argus,
' using DataTable.Compute filters and one LINQ grouping. Each report fills its tables into a
' DataSet and returns it in a ReportsResponse, with status and message copied from Vars.mDllStatus
' and Vars.mDllMsg. Every figure counts only rows whose St is '1', and most also drop rows whose
' Void is 'V'. Report 27 can also attach a base64 PDF. Option Compare Text makes VB string
' comparisons such as pdf = "1" case-insensitive, but it does not change the filter strings
' evaluated by Compute.
Option Compare Text

Imports System.Data.Sql
Imports System.Data.SqlClient
Imports System.ServiceModel
Imports System.Data.SQLite
Imports System.Net.Http
Imports System.Security.Cryptography
Imports System.Web
Imports Newtonsoft.Json
Imports CrystalDecisions.Shared
Imports CrystalDecisions.CrystalReports.Engine
Imports System.IO
Imports Newtonsoft.Json.Linq

Imports System.Drawing.Imaging
Imports System.Drawing.Printing
Imports System.Text.RegularExpressions

Imports System.ComponentModel.DataAnnotations

Partial Public Class Pdv_Reports

    ''' <summary>
    ''' Returns a DataSet with three tables. "variables" is one summary row, "data" holds one row
    ''' per category 1 to 8, and "data2" lists each tender PLU, then Propinas, Cambio and TOTAL
    ''' COBRADO rows. strMeseroNum goes straight into LIKE patterns, so the default "%" matches
    ''' every server and a server number limits only the sums that use those patterns. On any
    ''' exception the response carries status "400" and no data.
    ''' </summary>
    Public Function Report27Argus(pdf As String, Optional ByVal strMeseroNum As String = "%") As ReportsResponse


        Dim response27 As New ReportsResponse

        ' Despite their names, decSumImpAlimentos and decSumImpBebidas end up holding the Amount
        ' sum and the Tax sum of non-9 PLUs for the selected server.
        Dim decSumImpBebidas As Decimal
        Dim decSumImpAlimentos As Decimal
        Dim decSumImpExtras As Decimal
        Dim decSumPorcAlimentos As Decimal
        Dim decEfectivoCobrado As Decimal
        Dim decEfectivoNeto As Decimal
        Dim decTarjetaCobrado As Decimal
        Dim decTotalCobrado As Decimal
        Dim decPropinasCobradas As Decimal
        Dim decTotal As Decimal
        Dim decTotalCuentas As Decimal
        Dim decVentasCuentas As Decimal
        Dim decCortesias As Decimal
        Dim decCredito As Decimal
        Dim decConsumoPersonal As Decimal
        Dim decDepositos As Decimal
        Dim decCertificados As Decimal
        Dim decCuartos As Decimal
        Dim decVales As Decimal
        Dim decEyS_Efectivo As Decimal
        Dim decEyS_Administracion As Decimal

        Dim decFaltanteSobrante As Decimal
        Dim decFaltante As Decimal

        Dim decVentasIva As Decimal
        Dim decTotalVentas As Decimal

        Dim decTipoDeCambio As Decimal


        Dim decPromedioPorPersona As Decimal
        Dim decPromedioPorCuenta As Decimal

        'Variables de respuesta desde el servidor

        Dim intNoPersonas As Integer
        Dim intNoTickets As Integer

        'Variables para Reportes generales sin grupo
        Dim decSuma(8) As Decimal
        ' Sized 0 to 8 and read only at indexes 1 to 8 by the category loop. Slot i holds the
        ' Quantity, Amount and Tax sums of PLUs whose first digit is i.
        Dim decImporteI(8) As Decimal
        Dim decImporteS(8) As Decimal

        Try

            Dim objTemp As Object

            Dim decTotalCobrado_Alimentos As Decimal
            Dim decTotalCobrado_Bebidas As Decimal

            ' Rows are added only inside the category loop, one per category that either has a PLU
            ' entry or a nonzero quantity.
            Dim DtRep27 As New DataTable With {.TableName = "data"}
            DtRep27.Columns.Add("id", GetType(Integer))
            DtRep27.Columns.Add("Nombre", GetType(String))
            DtRep27.Columns.Add("Cantidad", GetType(Decimal))
            DtRep27.Columns.Add("Importe", GetType(Decimal))
            DtRep27.Columns.Add("Porcentaje", GetType(Decimal))

            ' Gets exactly one row, added near the end. Its values are matched to these columns by
            ' position, not by name.
            Dim dtSucursal As New DataTable With {.TableName = "variables"}
            dtSucursal.Columns.Add("Sucursal", GetType(String))
            dtSucursal.Columns.Add("SucursalNombre", GetType(String))
            dtSucursal.Columns.Add("Titulo", GetType(String))
            dtSucursal.Columns.Add("Reporte", GetType(String))

            dtSucursal.Columns.Add("TotalVentasNumPlus", GetType(Decimal))
            dtSucursal.Columns.Add("TotalVentasSub", GetType(Decimal))
            dtSucursal.Columns.Add("TotalVentasIva", GetType(Decimal))
            dtSucursal.Columns.Add("TotalVentas", GetType(Decimal))

            dtSucursal.Columns.Add("Propinas", GetType(Decimal))
            dtSucursal.Columns.Add("Cambio", GetType(Decimal))
            dtSucursal.Columns.Add("TotalCobrado", GetType(Decimal))
            dtSucursal.Columns.Add("EfectivoCobrado", GetType(Decimal))
            dtSucursal.Columns.Add("EfectivoRecibido", GetType(Decimal))
            dtSucursal.Columns.Add("EfectivoNeto", GetType(Decimal))
            dtSucursal.Columns.Add("Tarjetas", GetType(Decimal))

            dtSucursal.Columns.Add("Deposito", GetType(Decimal))
            dtSucursal.Columns.Add("Credito", GetType(Decimal))
            dtSucursal.Columns.Add("Cortesias", GetType(Decimal))
            dtSucursal.Columns.Add("Certificados", GetType(Decimal))
            dtSucursal.Columns.Add("Recompensas", GetType(Decimal))
            dtSucursal.Columns.Add("Cuartos", GetType(Decimal))
            dtSucursal.Columns.Add("Vales", GetType(Decimal))
            dtSucursal.Columns.Add("Documentos", GetType(Decimal))
            dtSucursal.Columns.Add("TotalCuentas", GetType(Decimal))

            dtSucursal.Columns.Add("EyS_Efectivo", GetType(Decimal))

            dtSucursal.Columns.Add("Ventas", GetType(Decimal))
            dtSucursal.Columns.Add("Cobrado", GetType(Decimal))
            dtSucursal.Columns.Add("Abierto", GetType(Decimal))
            dtSucursal.Columns.Add("VentaNeta", GetType(Decimal))

            dtSucursal.Columns.Add("NumeroPersonas", GetType(Integer))
            dtSucursal.Columns.Add("NumeroCuentas", GetType(Integer))
            dtSucursal.Columns.Add("PromedioPorPersona", GetType(Decimal))
            dtSucursal.Columns.Add("PromedioPorCuenta", GetType(Decimal))

            dtSucursal.Columns.Add("TipoDeCambio", GetType(Decimal))

            Try
                ' PLU "91102" supplies the exchange rate from column 3 of its entry. If the key is
                ' absent the rate stays 0, and only an exception during the lookup or conversion
                ' sets it to 1.
                If Vars_Argus.idxPlus.TryGetValue("91102", rwPlu) Then
                    decTipoDeCambio = rwPlu(3)
                End If
            Catch ex As Exception
                decTipoDeCambio = 1
            End Try

            ' Base for the category percentages. Like the Tax sum below, it covers all servers, so
            ' with one server selected the percentages compare that server against the whole day.
            objTemp = Vars_Argus.dtOrderTransactions.Compute("Sum(Amount)", "(PLU NOT LIKE '9%' AND Void <> 'V' AND St = '1')")
            If IsDBNull(objTemp) Then
                decTotalCobrado_Alimentos = 0
            Else
                decTotalCobrado_Alimentos = CDec(objTemp)
            End If

            objTemp = Vars_Argus.dtOrderTransactions.Compute("Sum(Tax)", "(PLU NOT LIKE '9%' AND Void <> 'V' AND St = '1')")
            If IsDBNull(objTemp) Then
                decTotalCobrado_Bebidas = 0
            Else
                decTotalCobrado_Bebidas = CDec(objTemp)
            End If


            ' The loop variable i becomes the first digit of the LIKE pattern. "Plu LIKE '3%'"
            ' takes every PLU beginning with 3.
            For i = 1 To 8

                objTemp = Vars_Argus.dtOrderTransactions.Compute("Sum(Amount)", "((PrimaryServer like '" & strMeseroNum & "' OR CurrentServer like '" & strMeseroNum & "')" & " AND Plu LIKE '" & i & "%' AND Void <> 'V' AND St = '1')")
                If IsDBNull(objTemp) Then
                    decImporteI(i) = 0
                Else
                    decImporteI(i) = CDec(objTemp)
                End If

                objTemp = Vars_Argus.dtOrderTransactions.Compute("Sum(Tax)", "((PrimaryServer like '" & strMeseroNum & "' OR CurrentServer like '" & strMeseroNum & "')" & " AND Plu LIKE '" & i & "%' AND Void <> 'V' AND St = '1')")
                If IsDBNull(objTemp) Then
                    decImporteS(i) = 0
                Else
                    decImporteS(i) = CDec(objTemp)
                End If

                objTemp = Vars_Argus.dtOrderTransactions.Compute("Sum(Quantity)", "((PrimaryServer like '" & strMeseroNum & "' OR CurrentServer like '" & strMeseroNum & "')" & " AND Plu LIKE '" & i & "%' AND Void <> 'V' AND St = '1')")
                If IsDBNull(objTemp) Then
                    decSuma(i) = 0
                Else
                    decSuma(i) = CDec(objTemp)
                End If

                'se llena el return Value
                Dim dr As DataRow = DtRep27.NewRow
                ' The category name is looked up under the digit padded to five characters, so
                ' category 3 uses the key "3" followed by four spaces.
                Dim plu = i.ToString.PadRight(5, " "c)
                Dim capa = "SUPERCAT " & i
                If Vars_Argus.idxPlus.TryGetValue(plu, rwPlu) Then
                    dr("Nombre") = rwPlu(2).ToString.Trim
                Else
                    dr("Nombre") = capa
                    ' A category with no PLU entry and zero quantity gets no row. One that has an
                    ' entry is always listed, even at zero.
                    If decSuma(i) = 0 Then GoTo nextCat
                End If

                dr("id") = i
                dr("Cantidad") = decSuma(i)
                dr("Importe") = decImporteI(i) + decImporteS(i)

                If decTotalCobrado_Alimentos + decTotalCobrado_Bebidas = 0 Then
                    dr("Porcentaje") = 0
                Else
                    ' Worked example: a category with Amount 300 and Tax 48 against all-server
                    ' totals of 1000 and 160 gives 348 / 1160 × 100 = 30.
                    dr("Porcentaje") = ((decImporteI(i) + decImporteS(i)) / (decTotalCobrado_Alimentos + decTotalCobrado_Bebidas)) * 100
                End If

                ' Adds up quantities, not amounts. The result is reported in the
                ' TotalVentasNumPlus column.
                decSumPorcAlimentos = decSumPorcAlimentos + dr("Cantidad")

                DtRep27.Rows.Add(dr)

' GoTo target for skipped categories. Jumping here leaves the prepared row unadded.
nextCat:
            Next

            ' The Change sum of tendered records, reported as Cambio. It is not filtered by
            ' server.
            objTemp = Vars_Argus.dtOrderRecs.Compute("Sum(Change)", "Tendered = '1' AND  St = '1'")
            If IsDBNull(objTemp) Then
                decSumImpExtras = 0
            Else
                decSumImpExtras = CDec(objTemp)
            End If


            objTemp = Vars_Argus.dtOrderTransactions.Compute("Sum(Tip)", "St = '1'")
            If IsDBNull(objTemp) Then
                decPropinasCobradas = 0
            Else
                ' The tip sum has its sign flipped, so negative Tip values become a positive
                ' figure. It is taken over all servers and ignores Void.
                decPropinasCobradas = objTemp * -1
            End If

            ' These two sums apply the server filter to both PrimaryServer and CurrentServer. The
            ' tender sums below use only CurrentServer and do not exclude voided rows.
            objTemp = Vars_Argus.dtOrderTransactions.Compute("Sum(Amount)", "((PrimaryServer like '" & strMeseroNum & "' OR CurrentServer like '" & strMeseroNum & "') AND Void <> 'V' AND St = '1' AND Plu NOT LIKE '9%')")
            If IsDBNull(objTemp) Then
                decSumImpAlimentos = 0
            Else
                decSumImpAlimentos = CDec(objTemp)
            End If

            objTemp = Vars_Argus.dtOrderTransactions.Compute("Sum(Tax)", "((PrimaryServer like '" & strMeseroNum & "' OR CurrentServer like '" & strMeseroNum & "') AND Void <> 'V' AND St = '1' AND Plu NOT LIKE '9%')")
            If IsDBNull(objTemp) Then
                decSumImpBebidas = 0
            Else
                decSumImpBebidas = CDec(objTemp)
            End If

            ' Each tender type is the Amount sum of one two-digit prefix: 91 into
            ' decEfectivoCobrado, then 92, 93, 94, 95, 96, 98 and 99 into the next variables in
            ' order. Prefix 97 is summed nowhere in this group.
            objTemp = Vars_Argus.dtOrderTransactions.Compute("Sum(Amount)", "(CurrentServer like '" & strMeseroNum & "' AND Plu LIKE '91%' AND St = '1')")
            If IsDBNull(objTemp) Then
                decEfectivoCobrado = 0
            Else
                decEfectivoCobrado = CDec(objTemp)
            End If

            objTemp = Vars_Argus.dtOrderTransactions.Compute("Sum(Amount)", "(CurrentServer like '" & strMeseroNum & "' AND Plu LIKE '92%' AND St = '1')")
            If IsDBNull(objTemp) Then
                decTarjetaCobrado = 0
            Else
                decTarjetaCobrado = CDec(objTemp)
            End If

            objTemp = Vars_Argus.dtOrderTransactions.Compute("Sum(Amount)", "(CurrentServer like '" & strMeseroNum & "' AND Plu LIKE '93%' AND St = '1')")
            If IsDBNull(objTemp) Then
                decDepositos = 0
            Else
                decDepositos = CDec(objTemp)
            End If

            objTemp = Vars_Argus.dtOrderTransactions.Compute("Sum(Amount)", "(CurrentServer like '" & strMeseroNum & "' AND Plu LIKE '94%' AND St = '1')")
            If IsDBNull(objTemp) Then
                decCredito = 0
            Else
                decCredito = CDec(objTemp)
            End If

            objTemp = Vars_Argus.dtOrderTransactions.Compute("Sum(Amount)", "(CurrentServer like '" & strMeseroNum & "' AND Plu LIKE '95%' AND St = '1')")
            If IsDBNull(objTemp) Then
                decCortesias = 0
            Else
                decCortesias = CDec(objTemp)
            End If

            objTemp = Vars_Argus.dtOrderTransactions.Compute("Sum(Amount)", "(CurrentServer like '" & strMeseroNum & "' AND Plu LIKE '96%' AND St = '1')")
            If IsDBNull(objTemp) Then
                decCertificados = 0
            Else
                decCertificados = CDec(objTemp)
            End If

            objTemp = Vars_Argus.dtOrderTransactions.Compute("Sum(Amount)", "(CurrentServer like '" & strMeseroNum & "' AND Plu LIKE '98%' AND St = '1')")
            If IsDBNull(objTemp) Then
                decCuartos = 0
            Else
                decCuartos = CDec(objTemp)
            End If

            objTemp = Vars_Argus.dtOrderTransactions.Compute("Sum(Amount)", "(CurrentServer like '" & strMeseroNum & "' AND Plu LIKE '99%' AND St = '1')")
            If IsDBNull(objTemp) Then
                decVales = 0
            Else
                decVales = CDec(objTemp)
            End If

            ' Amount plus Tax for PLUs starting 9730 or 9710, across all servers. It is subtracted
            ' from total sales further down.
            objTemp = Vars_Argus.dtOrderTransactions.Compute("Sum(Amount)+Sum(Tax)", "(PLU LIKE '9730%' OR PLU LIKE '9710%') AND Void <> 'V' AND St = '1'")
            If IsDBNull(objTemp) Then
                decConsumoPersonal = 0
            Else
                decConsumoPersonal = CDec(objTemp)
            End If

            ' Guests and checks come from dtOrderRecs, not dtOrderTransactions, and ignore
            ' strMeseroNum.
            objTemp = Vars_Argus.dtOrderRecs.Compute("Sum(Guests)", "St = '1'")
            If IsDBNull(objTemp) Then
                intNoPersonas = 0
            Else
                intNoPersonas = CInt(objTemp)
            End If

            ' Count(Checks) counts the non-null Checks values of the filtered records, not
            ' distinct check numbers.
            objTemp = Vars_Argus.dtOrderRecs.Compute("Count(Checks)", "St = '1'")
            If IsDBNull(objTemp) Then
                intNoTickets = 0
            Else
                intNoTickets = CInt(objTemp)
            End If

            ' Sales of the selected server are its Amount plus Tax. decVentasIva is just a copy
            ' used by the later differences.
            decVentasCuentas = decSumImpAlimentos + decSumImpBebidas
            decVentasIva = decVentasCuentas

            ' Worked example of the chain below: cash 800 plus change 20 gives 820, tips 50 give
            ' 870, card 300 gives 1170, other tenders 100 give 1270, personal consumption 70 gives
            ' 1200, and sales of 1250 then leave decFaltante at 50.
            decEfectivoNeto = decEfectivoCobrado + decSumImpExtras

            decFaltanteSobrante = decEfectivoNeto + decPropinasCobradas

            decTotal = decFaltanteSobrante + decTarjetaCobrado

            decTotalCuentas = decDepositos + decCredito + decCortesias + decCertificados + decCuartos + decVales

            decTotalVentas = decTotal + decTotalCuentas

            decEyS_Efectivo = decTotalVentas - decConsumoPersonal

            decFaltante = decVentasIva - decEyS_Efectivo

            decEyS_Administracion = decVentasIva - decCredito

            ' Both averages divide only the Amount sum, so tax is left out, and they fall back to
            ' 0 when there are no checks or guests.
            If intNoTickets = 0 Then
                decPromedioPorCuenta = 0
            Else
                decPromedioPorCuenta = decSumImpAlimentos / intNoTickets
            End If

            If intNoPersonas = 0 Then
                decPromedioPorPersona = 0
            Else
                decPromedioPorPersona = decSumImpAlimentos / intNoPersonas
            End If


            'Tabla para día de Operación
            Dim dtMesero As New DataTable With {.TableName = "data2"}
            dtMesero.Columns.Add("PdvPag_Plu", GetType(String))
            dtMesero.Columns.Add("PdvPag_NomL", GetType(String))
            dtMesero.Columns.Add("Cantidad", GetType(Decimal))
            dtMesero.Columns.Add("Importe", GetType(Decimal))
            dtMesero.Columns.Add("propina", GetType(Decimal))

            ' Groups tender PLUs (first digit 9) and sums Quantity, Amount and Tip for each one,
            ' with no server filter. This uses StartsWith("V") rather than equality, so any Void
            ' value beginning with V is dropped. PLU and Void must be non-null in every row, or
            ' StartsWith throws and the catch below takes over.
            Dim PagosxPLU = From row1 In Vars_Argus.dtOrderTransactions _
                      Where row1.Field(Of String)("PLU").StartsWith("9") And Not row1.Field(Of String)("Void").StartsWith("V") And row1.Field(Of String)("St") = "1" _
                      Group row1 By PagosxPLUS = row1.Field(Of String)("PLU") Into PLUgrp = Group _
                      Select PLU = PagosxPLUS, pluQuantity = PLUgrp.Sum(Function(row) row.Field(Of Decimal)("Quantity")), pluSum = PLUgrp.Sum(Function(row) row.Field(Of Decimal)("Amount")), pluSumTip = PLUgrp.Sum(Function(row) row.Field(Of Decimal)("Tip"))

            For Each pPag In PagosxPLU
                ' Groups whose quantities cancel out to zero are left out, even when their amount
                ' is not zero.
                If pPag.pluQuantity <> 0 Then
                    'se llena el return Value
                    Dim dr As DataRow = dtMesero.NewRow
                    dr("PdvPag_Plu") = pPag.PLU
                    ' The tender name lookup uses the exact PLU text as the key, with no padding.
                    If Vars_Argus.idxPlus.TryGetValue(pPag.PLU, rwPlu) Then
                        dr("PdvPag_NomL") = rwPlu(2)
                    Else
                        dr("PdvPag_NomL") = String.Empty
                    End If
                    dr("Cantidad") = pPag.pluQuantity
                    dr("Importe") = pPag.pluSum
                    dr("propina") = pPag.pluSumTip

                    dtMesero.Rows.Add(dr)
                End If
            Next

            dtMesero.TableName = "data2"

            dtMesero = SubsFunc_Generic.Trim_Datatable(dtMesero)

            ' Values are matched by position to Plu, Nombre, Cantidad, Importe and propina. They
            ' are added after the named rows, so Propinas and Cambio count in the total below.
            dtMesero.Rows.Add(String.Empty, "   Propinas", 0, decPropinasCobradas, 0)
            dtMesero.Rows.Add(String.Empty, "   Cambio", 0, decSumImpExtras, 0)

            ' Renaming only changes the names of the data2 columns the report sees. Rows already
            ' added keep their values.
            dtMesero.Columns("PdvPag_Plu").ColumnName = "Plu"
            dtMesero.Columns("PdvPag_NomL").ColumnName = "Nombre"
            ' ===========================================================
            '  TOTAL COBRADO
            ' ===========================================================

            objTemp = dtMesero.Compute("Sum(Importe)", "")
            ' The total is taken before the TOTAL COBRADO row is added, so that row is not summed
            ' into itself.
            If IsDBNull(objTemp) Then
                decTotalCobrado = 0
            Else
                decTotalCobrado = CDec(objTemp)
            End If

            dtMesero.Rows.Add(String.Empty, "TOTAL COBRADO", 0, decTotalCobrado, 0)

            DtRep27 = SubsFunc_Generic.Trim_Datatable(DtRep27)

            ' Matched to the columns by position only. For example decEfectivoNeto lands in
            ' EfectivoRecibido, decTotal in Deposito, decDepositos in Credito, and the negated
            ' decConsumoPersonal in EyS_Efectivo. Adding or reordering a column shifts every value
            ' after it.
            dtSucursal.Rows.Add(strSucNumber, strSucName, "VENTAS DEL DIA", "27", decSumPorcAlimentos, decSumImpAlimentos, decSumImpBebidas, decVentasCuentas,
                                decPropinasCobradas, decSumImpExtras, decTotalCobrado, decEfectivoCobrado, decEfectivoNeto, decFaltanteSobrante,
                                decTarjetaCobrado, decTotal, decDepositos, decCredito, decCortesias, decCertificados, decCuartos, decVales, decTotalCuentas,
                                decTotalVentas, -1 * decConsumoPersonal, decVentasIva, decEyS_Efectivo, decFaltante, decEyS_Administracion, intNoPersonas, intNoTickets,
                                decPromedioPorPersona, decPromedioPorCuenta, decTipoDeCambio)


            ' The table names "variables", "data" and "data2" identify the tables inside the
            ' DataSet.
            Dim dsRep27 As New DataSet
            dsRep27.Tables.Add(dtSucursal)
            dsRep27.Tables.Add(DtRep27)
            dsRep27.Tables.Add(dtMesero)


            Vars.mDllStatus = "200"
            Vars.mDllMsg = "Reporte 27 Generado."

            response27.status = Vars.mDllStatus
            response27.msg = Vars.mDllMsg
            response27.sucess = True
            response27.data = dsRep27

            ' StrPdfFileName is set here before the call and also copied to response27.fileName.
            ' The PDF is built from the response whose data was just filled.
            If pdf = "1" Then
                StrPdfFileName = "Rep27.pdf"
                response27.fileName = StrPdfFileName
                response27.pdfFile64 = GetPdvBase64String(response27, StrPdfFileName, Nothing, False, "", "", "", "", "", "")
            End If


        Catch ex As Exception
            ' On failure, status, message and the error log are set, while data, fileName and
            ' pdfFile64 stay unset.
            Vars.mDllMsg = "Report27 - " & ex.Message
            Vars.mDllStatus = "400"
            SubsFunc_Generic.WriteErrorLog(Vars.mDllMsg, False, Nothing)
            response27.status = Vars.mDllStatus
            response27.msg = Vars.mDllMsg
            response27.sucess = False
        End Try

        ' Returned in every case. The caller tells success from failure by sucess and status.
        Return response27

    End Function

    ''' <summary>
    ''' Returns a single-row store total covering all servers. It has a "variables" table and a
    ''' "data" table, and unlike report 27 it cannot attach a PDF.
    ''' </summary>
    Public Function Report98CloudArgus() As ReportsResponse

        Dim response98 As New ReportsResponse

        ' Runs before the Try, so if the directory cannot be created the exception leaves the
        ' method without a response. CreateDirectory does nothing when the folder already exists.
        IO.Directory.CreateDirectory(Vars.mPathDocsPdv & "Reps\Pdf\000\")

        Try

            Dim intNumeroDePlus As Integer = 0
            Dim decTotalImporte As Decimal
            Dim decTotalCantidad As Decimal

            Dim objTemp As Object

            Dim DtRep98 As New DataTable With {.TableName = "data"}
            DtRep98.Columns.Add("id", GetType(Integer))
            DtRep98.Columns.Add("Sucursal", GetType(String))
            DtRep98.Columns.Add("Descripcion", GetType(String))
            DtRep98.Columns.Add("Plus", GetType(Decimal))
            DtRep98.Columns.Add("Venta", GetType(Decimal))
            DtRep98.Columns.Add("Porcentaje", GetType(Decimal))

            Dim dtSucursal As New DataTable With {.TableName = "variables"}
            dtSucursal.Columns.Add("Sucursal", GetType(String))
            dtSucursal.Columns.Add("SucursalNombre", GetType(String))
            dtSucursal.Columns.Add("Titulo", GetType(String))
            dtSucursal.Columns.Add("Reporte", GetType(String))

            dtSucursal.Columns.Add("NumeroSucursales", GetType(Integer))
            dtSucursal.Columns.Add("VentaTotal", GetType(Decimal))
            dtSucursal.Columns.Add("NumeroDePlus", GetType(Integer))
            dtSucursal.Columns.Add("Generado", GetType(Date))


            '<---------- Sumatoria de ventas cobradas -------->
            decTotalImporte = 0
            decTotalCantidad = 0
            intNumeroDePlus = 1


            ' Total quantity and Amount plus Tax of non-tender PLUs (first digit not 9). With no
            ' wildcard in the pattern, "Not Like 'V'" excludes the same rows as "<> 'V'".
            objTemp = Vars_Argus.dtOrderTransactions.Compute("Sum(Quantity)", "Void Not Like 'V' AND PLU Not Like '9%' AND St = '1'")
            If IsDBNull(objTemp) Then
                decTotalCantidad = 0
            Else
                decTotalCantidad = CDec(objTemp)
            End If
            objTemp = Vars_Argus.dtOrderTransactions.Compute("Sum(Amount)+Sum(Tax)", "PLU NOT LIKE '9%' AND Void <> 'V' AND St = '1'")
            If IsDBNull(objTemp) Then
                decTotalImporte = 0
            Else
                decTotalImporte = CDec(objTemp)
            End If


            ' The only data row, with id 0. Its percentage is fixed at 100 because it is the whole
            ' store.
            DtRep98.Rows.Add(0, strSucNumber, strSucName, decTotalCantidad, decTotalImporte, 100)

            ' NumeroDePlus is an Integer column, so the decimal quantity is stored there as a whole
            ' number. DtRep98 keeps it as Decimal. The Generado time is in UTC.
            dtSucursal.Rows.Add(strSucNumber, strSucName, "VENTAS POR SUCURSAL", "98", intNumeroDePlus, decTotalImporte, decTotalCantidad, Date.UtcNow)


            ' dsSuc is not local, so each call replaces the DataSet it held before. The response
            ' refers to that same object.
            dsSuc = New DataSet
            dsSuc.Tables.Add(dtSucursal)
            dsSuc.Tables.Add(DtRep98)

            Vars.mDllStatus = "200"
            Vars.mDllMsg = "Reporte 98 Generado."

            response98.status = Vars.mDllStatus
            response98.msg = Vars.mDllMsg
            response98.sucess = True
            response98.data = dsSuc

        Catch ex As Exception
            Vars.mDllMsg = "Report98 - " & ex.Message
            Vars.mDllStatus = "400"
            SubsFunc_Generic.WriteErrorLog(Vars.mDllMsg, False, Nothing)
            response98.status = Vars.mDllStatus
            response98.msg = Vars.mDllMsg
            response98.sucess = False
        End Try

        Return response98

    End Function

    ''' <summary>
    ''' Returns a new ReportsResponse without setting any of its fields, and never reads pdf.
    ''' </summary>
    Public Function Report99Argus(pdf As String) As ReportsResponse

        Dim response99 As New ReportsResponse


        Return response99

    End Function

End Class
