' Builds point-of-sale sales reports as DataSets by summing columns of the shared tables dtPdvCdx,
' dtPdvCta, dtPdvPag and dtRep027 with DataTable.Compute filter expressions. Report27 produces a
' "variables" table with a single row of totals, a "data" table with one row per leading PLU
' digit, and a "data2" payments table, and can also attach a base64 PDF. Report98Cloud produces a
' single-branch sales total and also stores its DataSet in the class field dsSuc. Both methods
' write their outcome to Vars.mDllStatus and Vars.mDllMsg as well as to the returned
' ReportsResponse. Option Compare Text makes VB string comparisons in this file, such as the pdf
' flag check, text-based; filter expressions follow each DataTable's own settings.
Option Compare Text

Partial Public Class Pdv_Reports

    '##############################################################################################################################
    '########   REPORTES INICIA ZONA #############################################################################################
    '#############################################################################################
    Public Function Report27(pdf As String, Optional strMeseroNum As String = "%") As ReportsResponse
        ' Report27 catches every exception inside its body, so the caller always gets a
        ' ReportsResponse back. strMeseroNum is used as a LIKE pattern on the Abr columns, and the
        ' default "%" matches every row. It is inserted verbatim between single quotes, so it must
        ' not contain a quote.
        Dim tot1 As Decimal
        ' tot1 ends up as the sum of payments whose PLU starts with 91. tot2 sums the Cantidad of
        ' every row actually added to the data table.
        Dim tot2 As Decimal
        Dim varPLUM As Decimal
        ' iTem is assigned twice. Its final value is the subtotal of lines whose Vod is '.', and
        ' that value feeds TotalVentasSub, the subtotal and both averages.
        Dim iTem As Decimal
        Dim rep As New ReportsResponse

        ' An upper bound of 8 gives nine slots. Only slots 1 to 8 are used, indexed by the leading
        ' digit of the PLU.
        Dim aCantidad(8) As Decimal
        Dim aImporteSub(8) As Decimal
        Dim aImporteIva(8) As Decimal

        Try
            Dim upper1 As Integer
            Dim upper2 As Decimal
            Dim efectivorecibido As Decimal
            Dim cambio As Decimal
            Dim propina As Decimal
            Dim efectivoneto As Decimal
            Dim documentos As Decimal
            Dim totalcobrado As Decimal

            ' Gets one row per leading PLU digit 1 to 8 that passes the name/quantity check in the
            ' loop.
            Dim varTableRet = New DataTable With {
                .TableName = "data"
            }

            varTableRet.Columns.Add("id", GetType(System.Int32))
            varTableRet.Columns.Add("Nombre", GetType(System.String))
            varTableRet.Columns.Add("Cantidad", GetType(System.Decimal))
            varTableRet.Columns.Add("Importe", GetType(System.Decimal))
            varTableRet.Columns.Add("Porcentaje", GetType(System.Decimal))

            ' Receives exactly one row, added positionally further down, so the order of these
            ' columns is the order the values must follow.
            Dim varTableRetVar = New DataTable With {
                .TableName = "variables"
            }
            varTableRetVar.Columns.Add("Sucursal", GetType(System.String))
            varTableRetVar.Columns.Add("SucursalNombre", GetType(System.String))
            varTableRetVar.Columns.Add("Titulo", GetType(System.String))
            varTableRetVar.Columns.Add("Reporte", GetType(System.String))
            varTableRetVar.Columns.Add("TotalVentasNumPlus", GetType(System.Decimal))
            varTableRetVar.Columns.Add("TotalVentasSub", GetType(System.Decimal))
            varTableRetVar.Columns.Add("TotalVentasIva", GetType(System.Decimal))
            varTableRetVar.Columns.Add("TotalVentas", GetType(System.Decimal))
            varTableRetVar.Columns.Add("Propinas", GetType(System.Decimal))
            varTableRetVar.Columns.Add("Cambio", GetType(System.Decimal))
            varTableRetVar.Columns.Add("TotalCobrado", GetType(System.Decimal))
            varTableRetVar.Columns.Add("EfectivoCobrado", GetType(System.Decimal))
            varTableRetVar.Columns.Add("EfectivoRecibido", GetType(System.Decimal))
            varTableRetVar.Columns.Add("EfectivoNeto", GetType(System.Decimal))
            varTableRetVar.Columns.Add("Tarjetas", GetType(System.Decimal))
            varTableRetVar.Columns.Add("Deposito", GetType(System.Decimal))
            varTableRetVar.Columns.Add("Credito", GetType(System.Decimal))
            varTableRetVar.Columns.Add("Cortesias", GetType(System.Decimal))
            varTableRetVar.Columns.Add("Certificados", GetType(System.Decimal))
            varTableRetVar.Columns.Add("Recompensas", GetType(System.Decimal))
            varTableRetVar.Columns.Add("Cuartos", GetType(System.Decimal))
            varTableRetVar.Columns.Add("Vales", GetType(System.Decimal))
            varTableRetVar.Columns.Add("Documentos", GetType(System.Decimal))
            varTableRetVar.Columns.Add("TotalCuentas", GetType(System.Decimal))
            varTableRetVar.Columns.Add("EyS_Efectivo", GetType(System.Decimal))
            varTableRetVar.Columns.Add("Ventas", GetType(System.Decimal))
            varTableRetVar.Columns.Add("Cobrado", GetType(System.Decimal))
            varTableRetVar.Columns.Add("Abierto", GetType(System.Decimal))
            varTableRetVar.Columns.Add("VentaNeta", GetType(System.Decimal))
            varTableRetVar.Columns.Add("NumeroPersonas", GetType(System.Int32))
            varTableRetVar.Columns.Add("NumeroCuentas", GetType(System.Int32))
            varTableRetVar.Columns.Add("PromedioPorPersona", GetType(System.Decimal))
            varTableRetVar.Columns.Add("PromedioPorCuenta", GetType(System.Decimal))

            varTableRetVar.Columns.Add("TipoDeCambio", GetType(System.Decimal))    '//-- columna para tipo de cambio (Usa dolares) --

            Dim varRowRet As DataRow
            Dim varTableRet2 As DataTable
            Dim varDtStSets As DataSet

            Dim varSubTotal4 As Decimal     'subtotal mas iva
            Dim varTtotal2 As Decimal       'total de ventas

            Dim varEfecTotal4 As Decimal
            Dim varEfecCobC92 As Decimal
            Dim varTarjetaC04 As Decimal
            Dim varDeposito4 As Decimal
            Dim varCreditoC4 As Decimal
            Dim varCortesiaC097 As Decimal
            Dim faltaC098 As Decimal
            Dim varCuartoC099 As Decimal
            Dim varEySEfectivo As Decimal
            Dim varTcobrado4 As Decimal     'totalcobrado
            Dim varCobrado4 As Decimal
            Dim varAbierto4 As Decimal
            Dim varVentaNeta4 As Decimal
            Dim varPromPer4 As Decimal
            Dim varPromCta4 As Decimal

            Dim varNumCan4 As Integer       'numero de cuentas

            '-----------------------------------PLUS MESEROS------------------------
            Try
                ' varPLUM comes from the second field of parameter row "0001" and ends up in the
                ' TipoDeCambio column. It stays 0 when the key is absent and becomes 1 only if
                ' reading or converting that field throws. rwPlu is a class-level variable that is
                ' reused by the name lookup in the loop.
                If idxRepPrm.TryGetValue("0001", rwPlu) Then : varPLUM = rwPlu.Item(1) : End If
            Catch ex As Exception
                varPLUM = 1
            End Try

            ''--------------------obtener datos para tabla ------------------------------
            'totales sub y total reporte 27
            Dim can As Object
            Dim totale4, totaliva4 As Decimal

            ' Grand totals cover every line that is not voided, has Fwd '0' and is outside the 88
            ' PLU prefix. Their sum is the denominator of Porcentaje. Compute returns DBNull when
            ' no row matches, which is why each sum is checked.
            can = dtPdvCdx.Compute("Sum(PdvCdx_Sub)", "(PdvCdx_Abr like '" & strMeseroNum & "' AND PdvCdx_Vod NOT LIKE 'V' AND PdvCdx_Fwd = '0' AND PdvCdx_Plu NOT LIKE '88%')")
            If IsDBNull(can) Then
                totale4 = 0
            Else
                totale4 = CType(can, Decimal)
            End If

            can = dtPdvCdx.Compute("Sum(PdvCdx_Iva)", "(PdvCdx_Abr like '" & strMeseroNum & "' AND PdvCdx_Vod NOT LIKE 'V' AND PdvCdx_Fwd = '0' AND PdvCdx_Plu NOT LIKE '88%')")
            If IsDBNull(can) Then
                totaliva4 = 0
            Else
                totaliva4 = CType(can, Decimal)
            End If

            ' For each digit i, the filter LIKE 'i%' selects PLUs starting with that digit. For i
            ' = 8 the NOT LIKE '88%' clause still removes the 88 prefix, so '85' is counted but
            ' '88' is not.
            For i = 1 To 8
                can = dtPdvCdx.Compute("Sum(PdvCdx_Sub)", "(PdvCdx_Abr like '" & strMeseroNum & "' AND PdvCdx_Plu LIKE '" & i & "%' AND PdvCdx_Vod <> 'V' AND PdvCdx_Fwd = '0' AND PdvCdx_Plu NOT LIKE '88%' )")
                If IsDBNull(can) Then
                    aImporteSub(i) = 0
                Else
                    aImporteSub(i) = CType(can, Decimal)
                End If

                can = dtPdvCdx.Compute("Sum(PdvCdx_Iva)", "(PdvCdx_Abr like '" & strMeseroNum & "' AND PdvCdx_Plu LIKE '" & i & "%' AND PdvCdx_Vod <> 'V' AND PdvCdx_Fwd = '0' AND PdvCdx_Plu NOT LIKE '88%' )")
                If IsDBNull(can) Then
                    aImporteIva(i) = 0
                Else
                    aImporteIva(i) = CType(can, Decimal)
                End If

                can = dtPdvCdx.Compute("Sum(PdvCdx_Can)", "(PdvCdx_Abr like '" & strMeseroNum & "' AND PdvCdx_Plu LIKE '" & i & "%' AND PdvCdx_Vod <> 'V' AND PdvCdx_Fwd = '0' AND PdvCdx_Plu NOT LIKE '88%' )")
                If IsDBNull(can) Then
                    aCantidad(i) = 0
                Else
                    aCantidad(i) = CType(can, Decimal)
                End If

                varRowRet = varTableRet.NewRow

                ' The lookup key is the digit padded to five characters, so 3 becomes "3    ". A
                ' category without a name row is skipped when its quantity is zero, but a named
                ' category is kept even with zero quantity.
                If idxRepPlu.TryGetValue(i.ToString().PadRight(5, " "c), rwPlu) Then
                    varRowRet.Item("Nombre") = rwPlu(2).ToString().Trim()
                Else
                    varRowRet.Item("Nombre") = "SUPERCAT " & i
                    If aCantidad(i) = 0 Then : Continue For : End If
                End If
                varRowRet.Item("id") = i
                varRowRet.Item("Cantidad") = aCantidad(i)
                varRowRet.Item("Importe") = aImporteSub(i) + aImporteIva(i)
                ' Example: sub 80 plus IVA 20 against totals of 300 and 100 gives 100 / 400 * 100
                ' = 25. A zero total yields 0 instead of a division error.
                If (totale4 + totaliva4) = 0 Then
                    varRowRet.Item("Porcentaje") = 0
                Else
                    varRowRet.Item("Porcentaje") = ((aImporteSub(i) + aImporteIva(i)) / (totale4 + totaliva4)) * 100
                End If

                ' Only rows that reach this point, meaning they were not skipped, add to the
                ' quantity total.
                tot2 = tot2 + varRowRet.Item("Cantidad")

                varTableRet.Rows.Add(varRowRet)

            Next

            ' Change and tips come from accounts with StaAbi '1' and Fwd '0' in dtPdvCta, and are
            ' not restricted by strMeseroNum.
            can = dtPdvCta.Compute("Sum(PdvCta_Cam)", "PdvCta_StaAbi = '1' AND PdvCta_Fwd = '0'")
            If IsDBNull(can) Then
                cambio = 0
            Else
                cambio = CType(can, Decimal)
            End If

            can = dtPdvCta.Compute("Sum(PdvCta_Pro)", "PdvCta_StaAbi = '1' AND PdvCta_Fwd = '0'")
            If IsDBNull(can) Then
                propina = 0
            Else
                ' Tips are stored negated, so adding propina to the cash total subtracts them. A
                ' sum of 120 gives -120.
                propina = can * -1
            End If

            ''''''''' DEFINIR VALORES TOTALES EFECTIVO RECIBIDO Y DESGLOSE POR CUENTAS
            can = dtPdvCdx.Compute("Sum(PdvCdx_Sub)", "(PdvCdx_Abr like '" & strMeseroNum & "' AND PdvCdx_StaAbi LIKE '1' AND PdvCdx_Vod NOT LIKE 'V' AND PdvCdx_Fwd = '0' AND PdvCdx_Plu NOT LIKE '88%')")
            If IsDBNull(can) Then
                iTem = 0
            Else
                iTem = CType(can, Decimal)
            End If

            ' upper2 is the IVA of lines in accounts with StaAbi '1', and it becomes
            ' TotalVentasIva. The subtotal from the query just above is later replaced in iTem.
            can = dtPdvCdx.Compute("Sum(PdvCdx_Iva)", "(PdvCdx_Abr like '" & strMeseroNum & "' AND PdvCdx_StaAbi LIKE '1' AND PdvCdx_Vod NOT LIKE 'V' AND PdvCdx_Fwd = '0' AND PdvCdx_Plu NOT LIKE '88%')")
            If IsDBNull(can) Then
                upper2 = 0
            Else
                upper2 = CType(can, Decimal)
            End If

            ' Payments are split by two-digit PLU prefix. 91 goes to tot1, and 92, 93, 94, 95, 96,
            ' 98 and 99 each get their own variable. No sum is taken for prefix 97.
            can = dtPdvPag.Compute("Sum(PdvPag_Imp)", "(PdvPag_Abr like '" & strMeseroNum & "' AND PdvPag_Plu LIKE '91%')")
            If IsDBNull(can) Then
                tot1 = 0
            Else
                tot1 = CType(can, Decimal)
            End If

            can = dtPdvPag.Compute("Sum(PdvPag_Imp)", "(PdvPag_Abr like '" & strMeseroNum & "' AND PdvPag_Plu LIKE '92%')")
            If IsDBNull(can) Then
                varEfecCobC92 = 0
            Else
                varEfecCobC92 = CType(can, Decimal)
            End If

            can = dtPdvPag.Compute("Sum(PdvPag_Imp)", "(PdvPag_Abr like '" & strMeseroNum & "' AND PdvPag_Plu LIKE '93%')")
            If IsDBNull(can) Then
                varTarjetaC04 = 0
            Else
                varTarjetaC04 = CType(can, Decimal)
            End If

            can = dtPdvPag.Compute("Sum(PdvPag_Imp)", "(PdvPag_Abr like '" & strMeseroNum & "' AND PdvPag_Plu LIKE '94%')")
            If IsDBNull(can) Then
                varDeposito4 = 0
            Else
                varDeposito4 = CType(can, Decimal)
            End If

            can = dtPdvPag.Compute("Sum(PdvPag_Imp)", "(PdvPag_Abr like '" & strMeseroNum & "' AND PdvPag_Plu LIKE '95%')")
            If IsDBNull(can) Then
                varCreditoC4 = 0
            Else
                varCreditoC4 = CType(can, Decimal)
            End If

            can = dtPdvPag.Compute("Sum(PdvPag_Imp)", "(PdvPag_Abr like '" & strMeseroNum & "' AND PdvPag_Plu LIKE '96%')")
            If IsDBNull(can) Then
                varCortesiaC097 = 0
            Else
                varCortesiaC097 = CType(can, Decimal)
            End If

            can = dtPdvPag.Compute("Sum(PdvPag_Imp)", "(PdvPag_Abr like '" & strMeseroNum & "' AND PdvPag_Plu LIKE '98%')")
            If IsDBNull(can) Then
                faltaC098 = 0
            Else
                faltaC098 = CType(can, Decimal)
            End If

            can = dtPdvPag.Compute("Sum(PdvPag_Imp)", "(PdvPag_Abr like '" & strMeseroNum & "' AND PdvPag_Plu LIKE '99%')")
            If IsDBNull(can) Then
                varCuartoC099 = 0
            Else
                varCuartoC099 = CType(can, Decimal)
            End If

            'TRANSFERENCIAS
            can = dtPdvCdx.Compute("Sum(PdvCdx_Sub)", "(PdvCdx_Abr like '" & strMeseroNum & "' AND PdvCdx_Fwd = '0' AND PdvCdx_Vod = '.' AND PdvCdx_Plu NOT LIKE '88%' )")
            ' iTem now takes the subtotal of lines with Vod '.', Fwd '0' and no 88 prefix, which
            ' replaces the earlier value.
            If IsDBNull(can) Then
                iTem = 0
            Else
                iTem = CType(can, Decimal)
            End If

            ' varEySEfectivo adds up accounts flagged StaEsEfe '1', over all of dtPdvCta. It is
            ' subtracted from the collected amount and reported negated in EyS_Efectivo.
            can = dtPdvCta.Compute("Sum(PdvCta_Sub)", "PdvCta_StaEsEfe = '1'")

            If IsDBNull(can) Then
                varEySEfectivo = 0
            Else
                varEySEfectivo = CType(can, Decimal)
            End If

            ''''''''' DEFINIR VALORES NUMERO DE PERSONAS ---------------------

            can = dtPdvCta.Compute("Sum(PdvCta_Per)", "PdvCta_Fwd = '0' AND PdvCta_StaEsEfe = '0'")
            ' Diners are counted over Fwd '0' accounts that are not StaEsEfe, minus the diners on
            ' accounts whose FolTxt is 'Cancel'. Example: 40 - 4 = 36.
            If IsDBNull(can) Then
                upper1 = 0
            Else
                upper1 = CType(can, Integer)
            End If

            can = dtPdvCta.Compute("Sum(PdvCta_Per)", "PdvCta_FolTxt = 'Cancel'")
            If IsDBNull(can) Then
                upper1 = upper1 - 0
            Else
                upper1 = upper1 - can
            End If

            ' The account count is handled the same way. If the cancelled count comes back DBNull,
            ' the whole count is reset to 0 rather than left unchanged.
            can = dtPdvCta.Compute("Count(PdvCta_Not)", "PdvCta_Fwd = '0' AND PdvCta_StaEsEfe = '0'")
            If IsDBNull(can) Then
                varNumCan4 = 0
            Else
                varNumCan4 = CType(can, Integer)
            End If

            can = dtPdvCta.Compute("Count(PdvCta_Not)", "PdvCta_FolTxt = 'Cancel'")
            If IsDBNull(can) Then
                varNumCan4 = 0
            Else
                varNumCan4 = varNumCan4 - can
            End If

            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ''''''''''''''''''IMPORTES 4'''''''''''''''''''''''''''''''''''''''''''''''''''''''''
            ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

            varSubTotal4 = iTem + upper2
            ' Cash chain example: with tot1 1000, cambio 50, propina -120 and 92-payments 200,
            ' efectivorecibido is 1050, efectivoneto is 930 and varEfecTotal4 is 1130.
            varTtotal2 = varSubTotal4
            efectivorecibido = tot1 + cambio
            efectivoneto = efectivorecibido + propina
            varEfecTotal4 = efectivoneto + varEfecCobC92

            'SUMA DE LOS DIFERENTES TIPOS DE PAGO
            documentos = varTarjetaC04 + varDeposito4 + varCreditoC4 + varCortesiaC097 + faltaC098 + varCuartoC099

            ' documentos adds prefixes 93, 94, 95, 96, 98 and 99. Continuing the example with
            ' documentos 500 and varEySEfectivo 30, TotalCuentas is 1630 and Cobrado is 1600.
            varTcobrado4 = varEfecTotal4 + documentos
            varCobrado4 = varTcobrado4 - varEySEfectivo
            ' Example: ventas 1800 minus cobrado 1600 leaves 200 open, and VentaNeta is ventas
            ' minus the 94-prefix deposits.
            varAbierto4 = varTtotal2 - varCobrado4
            varVentaNeta4 = varTtotal2 - varDeposito4

            ' Both averages divide the '.'-line subtotal iTem, not the total with IVA. Example:
            ' 3000 over 12 accounts gives 250. A zero divisor yields 0.
            If varNumCan4 = 0 Then
                varPromCta4 = 0
            Else
                varPromCta4 = iTem / varNumCan4
            End If

            If upper1 = 0 Then
                varPromPer4 = 0
            Else
                varPromPer4 = iTem / upper1
            End If

            ' This placeholder is replaced right away by a copy of dtRep027, so the name "data2"
            ' has to be set again after the copy. Copying also means the rows appended below do
            ' not touch the shared dtRep027.
            varTableRet2 = New DataTable With {
                .TableName = "data2"
            }
            varTableRet2 = dtRep027.Copy()
            varTableRet = SubsFunc_Generic.Trim_Datatable(varTableRet)
            varTableRet2 = SubsFunc_Generic.Trim_Datatable(varTableRet2)
            varTableRet2.TableName = "data2"
            ' These rows are added positionally, so dtRep027 must have five columns with the
            ' amount in the fourth, named Importe. The renames that follow need the columns
            ' PdvPag_Plu and PdvPag_NomL to exist.
            varTableRet2.Rows.Add(String.Empty, "   Propinas", 0, propina, 0)
            varTableRet2.Rows.Add(String.Empty, "   Cambio", 0, cambio, 0)
            varTableRet2.Columns("PdvPag_Plu").ColumnName = "Plu"
            varTableRet2.Columns("PdvPag_NomL").ColumnName = "Nombre"

            ' The total includes the tips and change rows just added. It is computed before the
            ' TOTAL COBRADO row is appended, so that row does not count itself.
            can = varTableRet2.Compute("Sum(Importe)", "")
            If IsDBNull(can) Then
                totalcobrado = 0
            Else
                totalcobrado = CType(can, Decimal)
            End If
            varTableRet2.Rows.Add(String.Empty, "TOTAL COBRADO", 0, totalcobrado, 0)

            ' The 34 values map to the columns by position, not by name. For example,
            ' varEfecCobC92 lands in Tarjetas and varPLUM in TipoDeCambio, so any column change
            ' must shift this list to match.
            varTableRetVar.Rows.Add(strSucNumber, strSucName, "VENTAS DEL DIA", "27", tot2, iTem, upper2, varSubTotal4, propina, cambio, totalcobrado, tot1, efectivorecibido, efectivoneto, varEfecCobC92, varEfecTotal4, varTarjetaC04, varDeposito4, varCreditoC4, varCortesiaC097, faltaC098, varCuartoC099, documentos, varTcobrado4, (-1 * varEySEfectivo), varTtotal2, varCobrado4, varAbierto4, varVentaNeta4, upper1, varNumCan4, varPromPer4, varPromCta4, varPLUM)
            ' Tables are added in the order variables, data, data2, which is how callers find them
            ' by index.
            varDtStSets = New DataSet
            varDtStSets.Tables.Add(varTableRetVar)
            varDtStSets.Tables.Add(varTableRet)
            varDtStSets.Tables.Add(varTableRet2)

            Vars.mDllStatus = "200" : Vars.mDllMsg = "Reporte 27 Generado." : rep.status = Vars.mDllStatus : rep.msg = Vars.mDllMsg : rep.sucess = True
            rep.data = varDtStSets

            ' rep.data must already be set, because GetPdvBase64String receives rep. The file name
            ' goes into the class-level StrPdfFileName as well as into the response.
            If pdf = "1" Then
                StrPdfFileName = "Rep27.pdf"
                rep.fileName = StrPdfFileName
                rep.pdfFile64 = GetPdvBase64String(rep, StrPdfFileName, Nothing, False, "", "", "", "", "", "")
            End If

        Catch ex As Exception
            ' If the failure happens after rep.data was assigned, for example during PDF
            ' generation, the data stays in the response but it is marked 400 and unsuccessful.
            Vars.mDllMsg = "Report27 - " & ex.Message() : Vars.mDllStatus = "400"
            SubsFunc_Generic.WriteErrorLog(Vars.mDllMsg, False, Nothing)
            rep.status = Vars.mDllStatus : rep.msg = Vars.mDllMsg : rep.sucess = False
        End Try
        Return rep
    End Function

    ''' <summary>
    ''' Sums the sales totals of the current branch into a one-row DataSet titled "VENTAS POR
    ''' SUCURSAL". The result is both returned and kept in the class field dsSuc.
    ''' </summary>
    Public Function Report98Cloud() As ReportsResponse
        Dim rep As New ReportsResponse

        ' This runs outside the Try, so a failure creating the folder propagates to the caller
        ' instead of producing a 400 response. The call does nothing when the folder already
        ' exists.
        IO.Directory.CreateDirectory(Vars.mPathDocsPdv & "Reps\Pdf\000\")

        Try
            Dim idx As Integer = 0
            '--------------------obtener datos para tabla ------------------------------
            Dim varImp As Decimal
            Dim varCan As Decimal
            Dim can As Object

            Dim varTableRet = New DataTable With {
                .TableName = "data"
            }
            varTableRet.Columns.Add("id", GetType(System.Int32))
            varTableRet.Columns.Add("Sucursal", GetType(System.String))
            varTableRet.Columns.Add("Descripcion", GetType(System.String))
            varTableRet.Columns.Add("Plus", GetType(System.Decimal))
            varTableRet.Columns.Add("Venta", GetType(System.Decimal))
            varTableRet.Columns.Add("Porcentaje", GetType(System.Decimal))

            Dim varTableRetVar = New DataTable With {
                .TableName = "variables"
            }
            varTableRetVar.Columns.Add("Sucursal", GetType(System.String))
            varTableRetVar.Columns.Add("SucursalNombre", GetType(System.String))
            varTableRetVar.Columns.Add("Titulo", GetType(System.String))
            varTableRetVar.Columns.Add("Reporte", GetType(System.String))
            varTableRetVar.Columns.Add("NumeroSucursales", GetType(System.Int32))
            varTableRetVar.Columns.Add("VentaTotal", GetType(System.Decimal))
            varTableRetVar.Columns.Add("NumeroDePlus", GetType(System.Int32))
            varTableRetVar.Columns.Add("Generado", GetType(System.DateTime))

            varImp = 0
            varCan = 0
            idx = 1

            '********************* Totales **********************************************
            can = dtPdvCdx.Compute("Sum(PdvCdx_Sub)", "(PdvCdx_Plu NOT LIKE '88%' AND PdvCdx_Fwd NOT LIKE 'f' AND PdvCdx_Vod NOT LIKE 'V')")
            ' These totals filter on Fwd NOT LIKE 'f' instead of Fwd = '0' as Report27 does, so
            ' they can include lines that Report27 leaves out. Sub and IVA are added together into
            ' varImp.
            If IsDBNull(can) Then
                varImp = 0
            Else
                varImp = CType(can, Decimal)
            End If
            can = dtPdvCdx.Compute("Sum(PdvCdx_Iva)", "(PdvCdx_Plu NOT LIKE '88%' AND PdvCdx_Fwd NOT LIKE 'f' AND PdvCdx_Vod NOT LIKE 'V')")
            If IsDBNull(can) Then
                varImp = varImp + 0
            Else
                varImp = varImp + can
            End If

            can = dtPdvCdx.Compute("Sum(PdvCdx_Can)", "(PdvCdx_Plu NOT LIKE '88%' AND PdvCdx_Fwd NOT LIKE 'f' AND PdvCdx_Vod NOT LIKE 'V')")
            If IsDBNull(can) Then
                varCan = 0
            Else
                varCan = CType(can, Decimal)
            End If
            '****************************************************************************

            varTableRet.Rows.Add(0, strSucNumber, strSucName, varCan, varImp, 100)
            ' NumeroSucursales is always 1, taken from idx. The decimal quantity goes into the
            ' Int32 NumeroDePlus column, and Generado is stamped in UTC. With a single branch row,
            ' its Porcentaje is fixed at 100.
            varTableRetVar.Rows.Add(strSucNumber, strSucName, "VENTAS POR SUCURSAL", "98", idx, varImp, varCan, Date.UtcNow())

            '----------------------------------------------------------------------------

            dsSuc = New DataSet
            ' dsSuc is replaced on every successful call, and other code in the class can read it
            ' after this method returns.
            dsSuc.Tables.Add(varTableRetVar)
            dsSuc.Tables.Add(varTableRet)

            Vars.mDllStatus = "200" : Vars.mDllMsg = "Reporte 98 Generado." : rep.status = Vars.mDllStatus : rep.msg = Vars.mDllMsg : rep.sucess = True
            rep.data = dsSuc

        Catch ex As Exception
            ' On failure dsSuc keeps whatever it held before, while the response carries status
            ' 400 and no data.
            Vars.mDllMsg = "Report98 - " & ex.Message() : Vars.mDllStatus = "400"
            SubsFunc_Generic.WriteErrorLog(Vars.mDllMsg, False, Nothing)
            rep.status = Vars.mDllStatus : rep.msg = Vars.mDllMsg : rep.sucess = False
        End Try
        Return rep
    End Function

End Class
