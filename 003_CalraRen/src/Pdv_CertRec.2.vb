' Records a gift-certificate sale in the point-of-sale database and hands the new account back to
' the caller. InsertPayment picks the next account number above the configured prefix. It builds
' one order line and one payment line for the amount, then writes a PdvCta header, PdvCdx lines
' and PdvPag lines, tying the child rows to the header through the identity the header insert
' returns. When a flag in the parameter vector is set, it also draws a command folio from
' dbo.sp_FolioCmd and writes PdvCdxTab and PdvCtaTab rows under that folio. Each step opens its
' own connection and no transaction spans them, so a step that fails logs its code and returns
' with status False while the rows already written stay in place. Option Compare Text makes the
' string equality tests below case-insensitive.
Option Compare Text
Imports System.Data.SqlClient
Partial Public Class Pdv_CertRec

    ''' <summary>
    ''' Takes strid, decAmount and strFolioPayPal. strid becomes part of every line name as "Cer "
    ''' &amp; strid. decAmount is used as the header subtotal and credit, the order-line subtotal
    ''' and the single payment amount. strFolioPayPal is printed only on a marker cardex line, and
    ''' only when mIntFolPaypal is 1. The result has status True, the account number, the folio text
    ''' and the cashier only after every enabled step has succeeded.
    ''' </summary>
    Async Function InsertPayment(strid As String, decAmount As Decimal, strFolioPayPal As String) As Task(Of GiftCard_InsertPayInfo)


        Dim mInfo As New GiftCard_InsertPayInfo
        Dim mIntLastFol As Integer
        Dim mDtaPlu As New DataTable
        ' Indexed by the second digit of a payment PLU. Only slots 1 to 9 are filled, and they
        ' feed PdvCta_91 to PdvCta_99; slots 0 and 10 stay zero.
        Dim decFormas(10) As Decimal
        Dim mDtaPag As New DataTable
        Dim mDtaGte As New DataTable
        Dim mDtaPdv As New DataTable
        Dim mDtaCfg As New DataTable
        Dim strInsert As String
        Dim strPtr As String
        Dim All_plu As New List(Of PluOrden)()
        Dim pagos As New List(Of PagoOrden)()
        Dim strGteCob As String
        Dim strHorCta As String
        Dim intTipoCliente As Integer
        Dim strVeces As String
        Dim mPtrFolCmd As Integer
        ' Set from position 47 of the parameter vector. When True, the command-folio step and the
        ' PdvCdxTab/PdvCtaTab inserts run after the payments.
        Dim mStaTS As Boolean = False

        ' This outer Catch logs any exception not handled by an inner block. The caller then
        ' gets mInfo with status False and no error code set here.
        Try
            ' Failure is the default, so every early Return below reports status False without
            ' having to set it.
            mInfo.status = False

            ''''''''''''''''' CREAR CUENTA '''''''''''''''''''
            Try

                ' The prefix must be numeric, or CInt throws into the catch below. For example, a
                ' prefix of "500" gives 500, which is searched as "000500".
                Dim lngFolio As Integer = CInt(mStrGiftCardPrefix)

                ''obtener ultimo folio de acuerdo al prefijo
                Using mCon As New SqlConnection(mStrBDPdvConn)
                    Using mCmd As New SqlCommand
                        With mCmd
                            .Connection = mCon
                            .CommandType = CommandType.Text
                            ' PdvCta_Cta is compared as text, so the six-digit zero padding is
                            ' what makes the ordering numeric. With a prefix of 500 and accounts
                            ' "000498" and "000512", this query returns "000512".
                            .CommandText = "SELECT TOP 1 PdvCta_Cta FROM PdvCta WHERE PdvCta_Cta >= '" & lngFolio.ToString().PadLeft(6, "0"c) & "' ORDER BY PdvCta_Cta DESC"
                            Await mCon.OpenAsync()
                            ' ExecuteScalar returns Nothing when no account is at or above the
                            ' prefix. The implicit conversion to Integer turns that into 0, which
                            ' the check further down treats as "no account yet".
                            mIntLastFol = Await mCmd.ExecuteScalarAsync()

                        End With
                        mCon.Close()
                    End Using

                    '''''''''Cargar datatables a utilizar ''''''''''''
                    mDtaPlu = Await PluCatDataTable()
                    mDtaGte = Await EmpCatDataTable()
                    mDtaPdv = Await PosCatDataTable()
                    mDtaCfg = Await ParamsDatatable()
                End Using

            Catch ex As Exception
                ' Returns without logging and without setting mDllStatus, so the caller sees only
                ' status False.
                Return mInfo
            End Try
            'FECHA CUENTA
            Dim dtmFecCta As DateTime = DateTime.Now
            ' This HH:mm string is the hour stamped on the header, on every cardex line and on
            ' every payment line. dtmFecCta carries the full date and time.
            strHorCta = dtmFecCta.ToString("HH:mm")
            'Punto de venta
            Dim strPos As String = mStrGiftCardPos
            Dim intTipVta As Integer = 1
            Dim intTipCli As Integer = 1

            ' Written to PdvCta_StaWeb.
            intTipoCliente = 2

            ' The configured cashier is used as the opener (Abr), the order-taker (Ord) and the
            ' cashier (Caj), and it is returned in mInfo.caj.
            Dim strPersona As String = mStrGiftCardCashier

            Dim strOrden As String = mStrGiftCardCashier

            Dim strStaAbi As String = "1"

            Dim strPlu As String = "Cer " & strid

            ' rwPlu is a shared holder that every TryGetValue overwrites, so a column must be read
            ' from it right after the lookup that filled it. An unknown cashier stops the method
            ' with code 8811 before anything is written.
            If Not idxEmp.TryGetValue(strPersona, rwPlu) Then
                mDllMsg = "Mesero " & strPersona & " no se encuentra"
                mDllStatus = "8811"
                WriteErrorLog(mDllStatus & " - " & mDllMsg, False, Nothing)
                Return mInfo
            End If

            'Sacar la clase de la tabla empleados
            Dim strClaPdv As String = String.Empty
            ' The employee's class comes from column 4 of the employee row.
            If idxEmp.TryGetValue(strPersona, rwPlu) Then strClaPdv = CStr(rwPlu(4)) Else strClaPdv = "8"

            'no se escuentro el ultimo folio
            If mIntLastFol = 0 Then
                mIntLastFol = CInt(mStrGiftCardPrefix) + 1
            Else
                'tomar el ultimo + 1
                mIntLastFol = mIntLastFol + 1
            End If
            ' Padded to six digits, so 513 becomes "000513". A number above 999999 keeps all its
            ' digits and produces a longer string.
            strGteCob = mIntLastFol.ToString().PadLeft(6, "0"c)


            ' Used only as PdvCtaTab_Vta.
            strVeces = mStrPdvTipoVta

            ' The header stores the whole amount as both subtotal and credit, with zero tax and
            ' zero change. The tax split is stored separately in PdvCta_SubCalc and
            ' PdvCta_IvaCalc.
            Dim decSubCta As Decimal = decAmount
            Dim decIvaCta As Decimal = 0
            Dim decCreCta As Decimal = decAmount
            Dim decCamCta As Decimal = 0
            Dim intFolCta As Integer = 0


            Dim strLocal As String
            ' The location comes from column 5 of the POS row, or "1" when the POS is not in
            ' idxPos.
            If idxPos.TryGetValue(strPos, rwPlu) Then strLocal = CStr(rwPlu(5)) Else strLocal = "1"

            ' Read from the clock separately from strHorCta, so it can differ by a minute if the
            ' clock rolls over between the two reads.
            Dim strHorCap As String = DateTime.Now.ToString("HH:mm")
            Dim strStaCta As String = "1"
            Dim intEnvCta As Integer = 1
            Dim strFolTextoCta As String = "Certif"
            'Insertar la cuenta
            Dim mIntNumeroImp As Integer
            Dim decPro As Decimal
            '/////////////////LISTA PARA PLU S////////////////////////////////////////////
            Dim dtaOrden As New DataTable
            Dim dtaPagos As New DataTable
            'Lista plu
            Dim orden As New PluOrden With {.cantidad = 1, .iva = 0, .plu = mStrGiftCardCertPlu, .subTotal = decAmount, .tablaIva = "0"}

            Dim pago1 As New PagoOrden With {.plu = mStrGiftCardPayPlu, .unitario = decAmount}
            All_plu.Add(orden)
            pagos.Add(pago1)
            ' The columns are later read by name ("plu", "cantidad", "unitario", "subtotal",
            ' "iva", "tablaIva"), each guarded by Columns.Contains. If a property of PluOrden or
            ' PagoOrden is renamed, the matching value silently stays at its default instead of
            ' failing.
            dtaOrden = ListOfToDatatable(All_plu)
            dtaPagos = ListOfToDatatable(pagos)
            ' When PayPal folio printing is on, two zero-amount marker rows are appended directly
            ' to the order table.
            If mIntFolPaypal = 1 Then
                'add directo al datatable
                Try
                    Dim dRow As DataRow
                    dRow = dtaOrden.NewRow
                    ' PLU "88992" with quantity 9998 or 9999 is the key the cardex loop uses to
                    ' turn these rows into text labels, and the command loop uses it to skip them.
                    ' Any change here must be matched in both places.
                    dRow("plu") = "88992"
                    dRow("cantidad") = 9998
                    dRow("unitario") = 0
                    dRow("subtotal") = 0
                    dRow("iva") = 0
                    dRow("tablaIva") = 0
                    dtaOrden.Rows.Add(dRow)

                    dRow = dtaOrden.NewRow
                    dRow("plu") = "88992"
                    dRow("cantidad") = 9999
                    dRow("unitario") = 0
                    dRow("subtotal") = 0
                    dRow("iva") = 0
                    dRow("tablaIva") = 0
                    dtaOrden.Rows.Add(dRow)

                Catch ex As Exception
                    ' Code 4413. Nothing has been written to the database yet.
                    mDllMsg = "Error //> " & ex.Message
                    mDllStatus = "4413"
                    WriteErrorLog(mDllStatus & " - " & mDllMsg, False, Nothing)
                    Return mInfo
                End Try
            End If

            Dim decformaspago1 As Decimal
            Dim decformaspago2 As Decimal
            Dim decformaspago3 As Decimal
            Dim decformaspago4 As Decimal
            Dim decformaspago5 As Decimal
            Dim decformaspago6 As Decimal
            Dim decformaspago7 As Decimal
            Dim decformaspago8 As Decimal
            Dim decformaspago9 As Decimal

            'PAGOS TOTALES PLU X
            For A As Integer = 1 To 9
                ' Adds up payments by PLU prefix. A payment PLU such as "93001" matches "93%" when
                ' A is 3 and lands in decFormas(3), which becomes PdvCta_93.
                Dim oTot = dtaPagos.Compute("Sum(unitario)", "PLU like '9" & A & "%'")
                If IsDBNull(oTot) Then
                    ' Compute returns DBNull when no payment PLU matches the prefix, so that slot
                    ' stays 0.
                    decFormas(A) += 0
                Else
                    decFormas(A) += oTot
                End If
            Next
            'todas las formas de pagos
            decformaspago1 = decFormas(1)
            decformaspago2 = decFormas(2)
            decformaspago3 = decFormas(3)
            decformaspago4 = decFormas(4)
            decformaspago5 = decFormas(5)
            decformaspago6 = decFormas(6)
            decformaspago7 = decFormas(7)
            decformaspago8 = decFormas(8)
            decformaspago9 = decFormas(9)
            ' The day of the month, converted implicitly from its two-digit string, so "07"
            ' becomes 7. It is sent as PdvCta_Dia, while intAno (1) is sent as PdvCta_Hom.
            Dim intHom As Integer = DateTime.Now.ToString("dd")

            Dim intTipo As Integer = 1
            Dim strTip As String = intTipo.ToString()
            Dim intAno As Integer = 1

            Dim strFwd As String = "0"
            Dim strTmp As String = "1"
            Dim strExt As String = "0"

            Dim decSubCalculo As Decimal
            Dim decIvaCalculo As Decimal
            Dim mStrSumSub As Decimal
            Dim mStrSumIva As Decimal

            'Obtener los totales de subtotal e iva
            Dim oSumSub = dtaOrden.Compute("Sum(subTotal)", String.Empty)
            If IsDBNull(oSumSub) Then mStrSumSub = 0 Else mStrSumSub = CDec(oSumSub)
            Dim oSumIva = dtaOrden.Compute("Sum(iva)", String.Empty)
            If IsDBNull(oSumIva) Then mStrSumIva = 0 Else mStrSumIva = CDec(oSumIva)

            Dim decPdvPrm_Iva As Decimal = 0
            decSubCalculo = 0
            decIvaCalculo = 0
            Dim decPdvPrm_Tca As Decimal = 0
            ' Defaults to 250 zeros, so the option checks at positions 37 and 47 read "0" when the
            ' configuration has no PdvPrm_VecPdv column.
            Dim strPdvPrm_VecPdv As String = StrDup(250, "0")
            Dim mStaVecPdv As Boolean

            Try
                ' When the parameter table has several rows, the last row's values win. The
                ' Finally block is empty, so a failed CDec or CStr (for example on DBNull) goes to
                ' the outer catch and ends the method.
                For Each mRow As DataRow In mDtaCfg.Rows
                    If mRow.Table.Columns.Contains("PdvPrm_Iva") Then decPdvPrm_Iva = CDec(mRow("PdvPrm_Iva"))
                    If mRow.Table.Columns.Contains("PdvPrm_VecPdv") Then strPdvPrm_VecPdv = CStr(mRow("PdvPrm_VecPdv"))
                    If mRow.Table.Columns.Contains("PdvPrm_Tca") Then decPdvPrm_Tca = CDec(mRow("PdvPrm_Tca"))

                Next
            Finally
            End Try
            Try
                'si tiene impuesto incluido el pdv
                If strPdvPrm_VecPdv.Substring(37, 1) = "1" Then
                    mStaVecPdv = False
                Else
                    mStaVecPdv = True
                End If
            Catch ex As Exception
                WriteErrorLog("strPdvPrm_VecPdv //> " & ex.Message, False, Nothing)
            End Try

            Try    'armar subtotal y iva para la cuenta
                ' Turns the percentage into a fraction, and the cardex loop relies on this
                ' fraction too. Example: rate 16 becomes 0.16. A sum of 100 with 0 tax gives 100 /
                ' 1.16 = 86.2069 as the subtotal and 13.7931 as the tax.
                decPdvPrm_Iva = decPdvPrm_Iva / 100
                decSubCalculo = (mStrSumSub + mStrSumIva) / (1 + decPdvPrm_Iva)
                decIvaCalculo = decSubCalculo * decPdvPrm_Iva

            Catch ex As Exception
                WriteErrorLog("decPdvPrm_Iva //> " & ex.Message, False, Nothing)
            End Try

            'tipo cliente (para determinar si es cliente o mesero)
            Dim tipoCliente As String = "0"

            Try

                'INSERTAR CUENTA
                strInsert = vbCrLf & "INSERT INTO PdvCta (PdvCta_Hor, PdvCta_Fec, PdvCta_Pos, PdvCta_Cta, PdvCta_Per, PdvCta_Not, PdvCta_Abr, PdvCta_Cla, PdvCta_Cli, PdvCta_Sub," & _
                    vbCrLf & "PdvCta_Iva, PdvCta_Cre, PdvCta_Cam, PdvCta_Fol, PdvCta_Loc, PdvCta_Sta, PdvCta_Env, PdvCta_NomCta, PdvCta_NumImp, PdvCta_TipVxt," & _
                    vbCrLf & "PdvCta_StaAbi, PdvCta_Pro, PdvCta_91, PdvCta_92, PdvCta_93, PdvCta_94, PdvCta_95, PdvCta_96, PdvCta_97, PdvCta_98, PdvCta_99," & _
                    vbCrLf & "PdvCta_Dia, PdvCta_Tip, PdvCta_Hom, PdvCta_Fwd, PdvCta_Nota, PdvCta_StaEsEfe, PdvCta_SubCalc, PdvCta_IvaCalc, PdvCta_StaWeb," & _
                    vbCrLf & "PdvCta_Hrc, PdvCta_Caj, PdvCta_FolTxt)" & _
                    vbCrLf & "VALUES (@PdvCta_Hor, @PdvCta_Fec, @PdvCta_Pos, @PdvCta_Cta, @PdvCta_Per, @PdvCta_Not, @PdvCta_Abr, @PdvCta_Cla, @PdvCta_Cli," & _
                    vbCrLf & "@PdvCta_Sub, @PdvCta_Iva, @PdvCta_Cre, @PdvCta_Cam, @PdvCta_Fol, @PdvCta_Loc, @PdvCta_Sta, @PdvCta_Env, @PdvCta_NomCta, @PdvCta_NumImp," & _
                    vbCrLf & "@PdvCta_TipVxt, @PdvCta_StaAbi, @PdvCta_Pro, @PdvCta_91, @PdvCta_92, @PdvCta_93, @PdvCta_94, @PdvCta_95, @PdvCta_96, @PdvCta_97," & _
                    vbCrLf & "@PdvCta_98, @PdvCta_99, @PdvCta_Dia, @PdvCta_Tip, @PdvCta_Hom, @PdvCta_Fwd, @PdvCta_Nota, @PdvCta_StaEsEfe, @PdvCta_SubCalc," & _
                    vbCrLf & "@PdvCta_IvaCalc, @PdvCta_StaWeb, @PdvCta_Hrc, @PdvCta_Caj, @PdvCta_FolTxt);" & _
                    vbCrLf & "SELECT SCOPE_IDENTITY()" & vbCrLf
                Using mCon As SqlConnection = New SqlConnection(mStrBDPdvConn)
                    Using mCmd As New SqlCommand
                        With mCmd
                            .Connection = mCon
                            .CommandType = CommandType.Text
                            .CommandText = strInsert
                            .Parameters.Add("@PdvCta_Hor", SqlDbType.Char).Value = strHorCta
                            .Parameters.Add("@PdvCta_Fec", SqlDbType.DateTime).Value = dtmFecCta
                            .Parameters.Add("@PdvCta_Pos", SqlDbType.Char).Value = strPos
                            .Parameters.Add("@PdvCta_Cta", SqlDbType.Char).Value = strGteCob
                            .Parameters.Add("@PdvCta_Per", SqlDbType.Int).Value = intTipVta
                            .Parameters.Add("@PdvCta_Not", SqlDbType.Int).Value = intTipCli
                            .Parameters.Add("@PdvCta_Abr", SqlDbType.Char).Value = strPersona
                            .Parameters.Add("@PdvCta_Cla", SqlDbType.Char).Value = strClaPdv
                            .Parameters.Add("@PdvCta_Cli", SqlDbType.Char).Value = System.DBNull.Value
                            .Parameters.Add("@PdvCta_Sub", SqlDbType.Decimal).Value = decSubCta
                            .Parameters.Add("@PdvCta_Iva", SqlDbType.Decimal).Value = decIvaCta
                            .Parameters.Add("@PdvCta_Cre", SqlDbType.Decimal).Value = decCreCta
                            .Parameters.Add("@PdvCta_Cam", SqlDbType.Decimal).Value = decCamCta
                            .Parameters.Add("@PdvCta_Caj", SqlDbType.Char).Value = strOrden
                            .Parameters.Add("@PdvCta_Fol", SqlDbType.Int).Value = intFolCta
                            .Parameters.Add("@PdvCta_Loc", SqlDbType.Char).Value = strLocal
                            .Parameters.Add("@PdvCta_Hrc", SqlDbType.Char).Value = strHorCap
                            .Parameters.Add("@PdvCta_Sta", SqlDbType.Char).Value = strStaCta
                            .Parameters.Add("@PdvCta_Env", SqlDbType.Int).Value = intEnvCta
                            .Parameters.Add("@PdvCta_NomCta", SqlDbType.Char).Value = System.DBNull.Value
                            ' mIntNumeroImp and decPro are never assigned, so both go in as 0.
                            .Parameters.Add("@PdvCta_NumImp", SqlDbType.Int).Value = mIntNumeroImp
                            .Parameters.Add("@PdvCta_TipVxt", SqlDbType.Char).Value = strTip
                            .Parameters.Add("@PdvCta_StaAbi", SqlDbType.Char).Value = strStaAbi

                            .Parameters.Add("@PdvCta_Pro", SqlDbType.Decimal).Value = decPro

                            .Parameters.Add("@PdvCta_91", SqlDbType.Decimal).Value = decformaspago1
                            .Parameters.Add("@PdvCta_92", SqlDbType.Decimal).Value = decformaspago2
                            .Parameters.Add("@PdvCta_93", SqlDbType.Decimal).Value = decformaspago3
                            .Parameters.Add("@PdvCta_94", SqlDbType.Decimal).Value = decformaspago4
                            .Parameters.Add("@PdvCta_95", SqlDbType.Decimal).Value = decformaspago5
                            .Parameters.Add("@PdvCta_96", SqlDbType.Decimal).Value = decformaspago6
                            .Parameters.Add("@PdvCta_97", SqlDbType.Decimal).Value = decformaspago7
                            .Parameters.Add("@PdvCta_98", SqlDbType.Decimal).Value = decformaspago8
                            .Parameters.Add("@PdvCta_99", SqlDbType.Decimal).Value = decformaspago9
                            .Parameters.Add("@PdvCta_FolTxt", SqlDbType.Char).Value = strFolTextoCta

                            .Parameters.Add("@PdvCta_Dia", SqlDbType.Int).Value = intHom
                            .Parameters.Add("@PdvCta_Tip", SqlDbType.Int).Value = intTipo
                            .Parameters.Add("@PdvCta_Hom", SqlDbType.Int).Value = intAno
                            .Parameters.Add("@PdvCta_Fwd", SqlDbType.Char).Value = strFwd
                            .Parameters.Add("@PdvCta_Nota", SqlDbType.Char).Value = strTmp
                            .Parameters.Add("@PdvCta_StaEsEfe", SqlDbType.Char).Value = strExt
                            .Parameters.Add("@PdvCta_NumPro", SqlDbType.Char).Value = System.DBNull.Value
                            .Parameters.Add("@PdvCta_SubCalc", SqlDbType.Decimal).Value = decSubCalculo
                            .Parameters.Add("@PdvCta_IvaCalc", SqlDbType.Decimal).Value = decIvaCalculo
                            .Parameters.Add("@PdvCta_StaWeb", SqlDbType.Int).Value = intTipoCliente

                            Await mCon.OpenAsync()
                            ' The header identity is kept as a string. It is bound later to the
                            ' Int parameters PdvCdx_Ptr and PdvPag_Ptr, which link every detail
                            ' row to this header.
                            strPtr = CStr(Await mCmd.ExecuteScalarAsync())
                            mCmd.Parameters.Clear()


                        End With
                        mDllMsg = "Cuenta Actualizada Correctamente"
                    End Using

                End Using

            Catch ex As Exception
                ' Code 4401. This happens before any cardex or payment line is written.
                mDllMsg = "Error al capturar cuenta  //> " & ex.ToString
                mDllStatus = "4401"
                WriteErrorLog(mDllStatus & " - " & mDllMsg, False, Nothing)
                Return mInfo
            End Try


            'cardex
            Try

                strInsert = vbCrLf & "INSERT INTO PdvCdx (PdvCdx_Ptr, PdvCdx_Hor, PdvCdx_Fec, PdvCdx_Pos, PdvCdx_Cta, PdvCdx_Not, PdvCdx_StaEnv, PdvCdx_Can, PdvCdx_Uni, PdvCdx_Sub, PdvCdx_Vod, PdvCdx_GteCanc," & _
                    vbCrLf & "PdvCdx_HorCanc, PdvCdx_Plu, PdvCdx_Iva, PdvCdx_Abr, PdvCdx_Ord, PdvCdx_Loc, PdvCdx_Mca, Pdvcdx_Reo, PdvCdx_NomL, PdvCdx_NomC, PdvCdx_VodImp,PdvCdx_StaAbi, PdvCdx_Fwd," & _
                    vbCrLf & "PdvCdx_Bono, PdvCdx_StaCort, PdvCdx_TabIva, PdvCdx_SubCalc, PdvCdx_IvaCalc, PdvCdx_DscCalc, PdvCdx_DscPlu, PdvCdx_AutDsc)" & _
                    vbCrLf & "VALUES (@PdvCdx_Ptr, @PdvCdx_Hor, @PdvCdx_Fec, @PdvCdx_Pos, @PdvCdx_Cta, @PdvCdx_Not, @PdvCdx_StaEnv, @PdvCdx_Can, @PdvCdx_Uni, @PdvCdx_Sub, @PdvCdx_Vod, @PdvCdx_GteCanc," & _
                    vbCrLf & "@PdvCdx_HorCanc, @PdvCdx_Plu, @PdvCdx_Iva, @PdvCdx_Abr, @PdvCdx_Ord, @PdvCdx_Loc, @PdvCdx_Mca, @PdvCdx_Reo, @PdvCdx_NomL, @PdvCdx_NomC, @PdvCdx_VodImp, @PdvCdx_StaAbi," & _
                    vbCrLf & "@PdvCdx_Fwd, @PdvCdx_Bono, @PdvCdx_StaCort, @PdvCdx_TabIva, @PdvCdx_SubCalc, @PdvCdx_IvaCalc, @PdvCdx_DscCalc, @PdvCdx_DscPlu, @PdvCdx_AutDsc);" & vbCrLf

                ' One connection and one command are reused for every order row. The command's
                ' parameters are rebuilt for each row and cleared after it runs.
                Using mCon As SqlConnection = New SqlConnection(mStrBDPdvConn)
                    Using mCmd As New SqlCommand

                        For Each mRow As DataRow In dtaOrden.Rows
                            Dim strPluCdx As String = String.Empty
                            Dim strNomL As String = String.Empty
                            Dim strNomC As String = String.Empty
                            Dim strTabIva As String = String.Empty
                            Dim decCantPlu As Decimal
                            Dim decUniPlu As Decimal
                            Dim decSubPlu As Decimal
                            Dim decIvaPlu As Decimal
                            Dim decSubCalcPlu As Decimal
                            Dim decIvaCalcPlu As Decimal

                            ' Each column is read only if present; a missing column leaves the
                            ' default (empty string or 0).
                            If mRow.Table.Columns.Contains("plu") Then strPluCdx = CStr(mRow("plu"))
                            If mRow.Table.Columns.Contains("cantidad") Then decCantPlu = CDec(mRow("cantidad"))
                            If mRow.Table.Columns.Contains("unitario") Then decUniPlu = CDec(mRow("unitario"))
                            If mRow.Table.Columns.Contains("subtotal") Then decSubPlu = CDec(mRow("subtotal"))
                            If mRow.Table.Columns.Contains("iva") Then decIvaPlu = CDec(mRow("iva"))
                            If mRow.Table.Columns.Contains("tablaIva") Then strTabIva = CStr(mRow("tablaIva"))

                            ' Example with rate 0.16 and a line subtotal of 100: when tax is
                            ' backed out, the line gets 86.2069 as the calculated subtotal and
                            ' 13.7931 as the tax. Otherwise it gets 100 and 0.
                            If mStaVecPdv Then
                                decSubCalcPlu = decSubPlu
                                decIvaCalcPlu = 0
                            Else
                                decSubCalcPlu = (decSubPlu + decIvaPlu) / (1 + decPdvPrm_Iva)
                                decIvaCalcPlu = decSubCalcPlu * decPdvPrm_Iva
                            End If

                            ' Every line gets the long name "Cer " & strid. The short name comes
                            ' from column 2 of the PLU catalog row, or is empty when the PLU is
                            ' unknown.
                            strNomL = "Cer " & strid
                            strPlu = strNomL
                            If idxPlu.TryGetValue(strPluCdx, rwPlu) Then strNomC = CStr(rwPlu(2)) Else strNomC = ""

                            Dim blnNomC As Boolean = True
                            ' Marker rows become label lines: quantity 9998 prints "*Folio Paypal"
                            ' and 9999 prints "*" followed by the PayPal folio. Their quantity is
                            ' then reset to 0 and their short name is sent as NULL.
                            If strPluCdx = "88992" Then
                                Select Case decCantPlu
                                    Case 9998
                                        strNomL = "*Folio Paypal"
                                    Case 9999
                                        strNomL = "*" & strFolioPayPal
                                End Select
                                decCantPlu = 0
                                blnNomC = False
                            End If

                            With mCmd
                                .Connection = mCon
                                .CommandType = CommandType.Text
                                .CommandText = strInsert
                                .Parameters.Add("@PdvCdx_Ptr", SqlDbType.Int).Value = strPtr
                                .Parameters.Add("@PdvCdx_Hor", SqlDbType.Char).Value = strHorCta
                                .Parameters.Add("@PdvCdx_Fec", SqlDbType.DateTime).Value = dtmFecCta
                                .Parameters.Add("@PdvCdx_Pos", SqlDbType.Char).Value = strPos
                                .Parameters.Add("@PdvCdx_Cta", SqlDbType.Char).Value = strGteCob
                                .Parameters.Add("@PdvCdx_Not", SqlDbType.Int).Value = intTipCli
                                ' Fixed flags: "s" for sent, "." for the void and cancel fields,
                                ' and zeros for the discount and bonus columns.
                                .Parameters.Add("@PdvCdx_StaEnv", SqlDbType.Char).Value = "s"
                                .Parameters.Add("@PdvCdx_Can", SqlDbType.Decimal).Value = decCantPlu
                                .Parameters.Add("@PdvCdx_Uni", SqlDbType.Decimal).Value = decUniPlu
                                .Parameters.Add("@PdvCdx_Sub", SqlDbType.Decimal).Value = decSubPlu
                                .Parameters.Add("@PdvCdx_Vod", SqlDbType.Char).Value = "."
                                .Parameters.Add("@PdvCdx_GteCanc", SqlDbType.Char).Value = "."
                                .Parameters.Add("@PdvCdx_HorCanc", SqlDbType.Char).Value = "."
                                .Parameters.Add("@PdvCdx_Plu", SqlDbType.Char).Value = strPluCdx
                                .Parameters.Add("@PdvCdx_Iva", SqlDbType.Decimal).Value = decIvaPlu
                                .Parameters.Add("@PdvCdx_Abr", SqlDbType.Char).Value = strPersona
                                .Parameters.Add("@PdvCdx_Ord", SqlDbType.Char).Value = strPersona
                                .Parameters.Add("@PdvCdx_Loc", SqlDbType.Char).Value = strLocal
                                .Parameters.Add("@PdvCdx_Mca", SqlDbType.Char).Value = "."
                                .Parameters.Add("@Pdvcdx_Reo", SqlDbType.Char).Value = "1"
                                .Parameters.Add("@PdvCdx_NomL", SqlDbType.Text).Value = strNomL
                                .Parameters.Add("@PdvCdx_VodImp", SqlDbType.Char).Value = "0"
                                .Parameters.Add("@PdvCdx_StaAbi", SqlDbType.Char).Value = strStaAbi
                                .Parameters.Add("@PdvCdx_Fwd", SqlDbType.Char).Value = "0"
                                .Parameters.Add("@PdvCdx_Bono", SqlDbType.Decimal).Value = 0
                                .Parameters.Add("@PdvCdx_StaCort", SqlDbType.Char).Value = "0"
                                .Parameters.Add("@PdvCdx_TabIva", SqlDbType.Char).Value = strTabIva
                                .Parameters.Add("@PdvCdx_SubCalc", SqlDbType.Decimal).Value = decSubCalcPlu
                                .Parameters.Add("@PdvCdx_IvaCalc", SqlDbType.Decimal).Value = decIvaCalcPlu
                                .Parameters.Add("@PdvCdx_DscCalc", SqlDbType.Decimal).Value = 0
                                .Parameters.Add("@PdvCdx_DscPlu", SqlDbType.Int).Value = 0
                                .Parameters.Add("@PdvCdx_AutDsc", SqlDbType.Char).Value = DBNull.Value
                            End With

                            If blnNomC Then
                                ' Added after the With block; the order does not matter because
                                ' parameters are matched by name.
                                mCmd.Parameters.Add("@PdvCdx_NomC", SqlDbType.Text).Value = strNomC
                            Else
                                mCmd.Parameters.Add("@PdvCdx_NomC", SqlDbType.Text).Value = DBNull.Value
                            End If

                            ' The connection is opened only for the first row and stays open for
                            ' the remaining rows.
                            If mCon.State <> ConnectionState.Open Then
                                Await mCon.OpenAsync()
                            End If
                            Await mCmd.ExecuteNonQueryAsync()
                            ' Without this Clear, the next row would add a second set of
                            ' parameters with the same names to the reused command.
                            mCmd.Parameters.Clear()
                        Next

                        mCon.Close()
                        mDllMsg = "Cardex Actualizado Correctamente"
                    End Using
                End Using

            Catch ex As Exception
                ' Code 4402. The header row inserted above stays in the table.
                mDllMsg = "Error al capturar cardex //> " & ex.ToString
                mDllStatus = "4402"
                WriteErrorLog(mDllStatus & " - " & mDllMsg, False, Nothing)
                Return mInfo
            End Try

            'INSERTAR PAGO

            Try

                strInsert = vbCrLf & "INSERT INTO PdvPag (PdvPag_Ptr, PdvPag_Hor, PdvPag_Fec, PdvPag_Pos, PdvPag_Cta, PdvPag_Not, PdvPag_StaEnv, PdvPag_Abr, PdvPag_Ord, PdvPag_Loc, PdvPag_Plu, PdvPag_NomL," & _
                    vbCrLf & "PdvPag_NomC, PdvPag_Imp, PdvPag_Pro, PdvPag_Tca, PdvPag_Nota, PdvPag_Ext)" & _
                    vbCrLf & "VALUES (@PdvPag_Ptr, @PdvPag_Hor, @PdvPag_Fec, @PdvPag_Pos, @PdvPag_Cta, @PdvPag_Not, @PdvPag_StaEnv, @PdvPag_Abr, @PdvPag_Ord, @PdvPag_Loc, @PdvPag_Plu, @PdvPag_NomL," & _
                    vbCrLf & "@PdvPag_NomC, @PdvPag_Imp, @PdvPag_Pro, @PdvPag_Tca, @PdvPag_Nota, @PdvPag_Ext);" & vbCrLf

                Using mCon As SqlConnection = New SqlConnection(mStrBDPdvConn)
                    Using mCmd As New SqlCommand

                        ' One payment row is written per row of dtaPagos, each linked to the
                        ' header through strPtr.
                        For Each mRow As DataRow In dtaPagos.Rows
                            Dim strPag As String = String.Empty
                            Dim strPagNomL As String = String.Empty
                            Dim strPagNomC As String = String.Empty
                            Dim decImpPag As Decimal

                            If mRow.Table.Columns.Contains("plu") Then strPag = CStr(mRow("plu"))
                            If mRow.Table.Columns.Contains("unitario") Then decImpPag = CDec(mRow("unitario"))

                            ' The payment's long and short names come from columns 1 and 2 of the
                            ' PLU catalog row, or are empty when the PLU is unknown.
                            If idxPlu.TryGetValue(strPag, rwPlu) Then strPagNomL = CStr(rwPlu(1)) Else strPagNomL = ""
                            If idxPlu.TryGetValue(strPag, rwPlu) Then strPagNomC = CStr(rwPlu(2)) Else strPagNomC = ""

                            With mCmd
                                .Connection = mCon
                                .CommandType = CommandType.Text
                                .CommandText = strInsert

                                .Parameters.Add("@PdvPag_Ptr", SqlDbType.Int).Value = strPtr
                                .Parameters.Add("@PdvPag_Hor", SqlDbType.Char).Value = strHorCta
                                .Parameters.Add("@PdvPag_Fec", SqlDbType.DateTime).Value = dtmFecCta
                                .Parameters.Add("@PdvPag_Pos", SqlDbType.Char).Value = strPos
                                .Parameters.Add("@PdvPag_Cta", SqlDbType.Char).Value = strGteCob
                                .Parameters.Add("@PdvPag_Not", SqlDbType.Int).Value = intTipCli
                                .Parameters.Add("@PdvPag_StaEnv", SqlDbType.Char).Value = "s"
                                .Parameters.Add("@PdvPag_Abr", SqlDbType.Char).Value = strPersona
                                .Parameters.Add("@PdvPag_Ord", SqlDbType.Char).Value = strOrden
                                .Parameters.Add("@PdvPag_Loc", SqlDbType.Char).Value = strLocal
                                .Parameters.Add("@PdvPag_Plu", SqlDbType.Char).Value = strPag
                                .Parameters.Add("@PdvPag_NomL", SqlDbType.Char).Value = strPagNomL
                                .Parameters.Add("@PdvPag_NomC", SqlDbType.Char).Value = strPagNomC
                                .Parameters.Add("@PdvPag_Imp", SqlDbType.Decimal).Value = decImpPag
                                .Parameters.Add("@PdvPag_Pro", SqlDbType.Decimal).Value = 0
                                ' The exchange rate from the parameter table, or 0 when the column
                                ' is absent.
                                .Parameters.Add("@PdvPag_Tca", SqlDbType.Decimal).Value = decPdvPrm_Tca
                                .Parameters.Add("@PdvPag_Nota", SqlDbType.Char).Value = intTipCli.ToString()
                                ' The negated amount formatted with two decimals in the current
                                ' culture. For example, 150 becomes "-150.00" under a culture that
                                ' uses a dot as the decimal separator.
                                .Parameters.Add("@PdvPag_Ext", SqlDbType.Char).Value = (decImpPag * -1).ToString("N2")
                            End With

                            Await mCon.OpenAsync()
                            Await mCmd.ExecuteNonQueryAsync()
                            mCmd.Parameters.Clear()
                        Next

                        mCon.Close()
                        mDllMsg = "Pagos Actualizados Correctamente"
                    End Using
                End Using

            Catch ex As Exception
                ' Code 4403. The header and cardex rows stay in place.
                mDllMsg = "Error al capturar pagos //> " & ex.ToString
                mDllStatus = "4403"
                WriteErrorLog(mDllStatus & " - " & mDllMsg, False, Nothing)
                Return mInfo
            End Try

            Try
                ' Position 47 is the 48th character. "1" enables the command steps below. A vector
                ' that is too short logs the error and leaves mStaTS False, so those steps are
                ' skipped.
                If strPdvPrm_VecPdv.Substring(47, 1) = "1" Then
                    mStaTS = True
                Else
                    mStaTS = False
                End If
            Catch ex As Exception
                WriteErrorLog("strPdvPrm_VecPdv //> " & ex.Message, False, Nothing)
            End Try

            If mStaTS = True Then

                'FOLIO COMANDA
                Try
                    ' The stored procedure's scalar result becomes mPtrFolCmd, the key (Cve)
                    ' shared by the PdvCdxTab and PdvCtaTab rows written next.
                    strInsert = "EXEC dbo.sp_FolioCmd"
                    Using mCon As SqlConnection = New SqlConnection(mStrBDPdvConn)
                        Using mCmd As New SqlCommand(strInsert, mCon)
                            With mCmd
                                .CommandType = CommandType.Text

                                Await mCon.OpenAsync()
                                mPtrFolCmd = Await mCmd.ExecuteScalarAsync()

                            End With
                        End Using
                    End Using


                Catch ex As Exception
                    ' Code 4400. Header, cardex and payments are already written.
                    mDllMsg = "Error al generar folioCmd"
                    mDllStatus = "4400"
                    WriteErrorLog(mDllStatus & " - " & mDllMsg, False, Nothing)
                    Return mInfo
                End Try

                Try
                    'insertar cardex tab para las comandas
                    Using mCon As New SqlConnection(mStrBDPdvConn)
                        Await mCon.OpenAsync()

                        ' One PdvCdxTab row per order line, all on a single open connection, with
                        ' a fresh command for each row.
                        For Each mRow As DataRow In dtaOrden.Rows
                            Dim strPluTab As String = New String(String.Empty)
                            Dim strNLar As String = New String(String.Empty)
                            Dim strObser As String = New String(String.Empty)
                            Dim decCantTab As Decimal

                            If mRow.Table.Columns.Contains("plu") Then strPluTab = CStr(mRow("plu"))
                            If mRow.Table.Columns.Contains("cantidad") Then decCantTab = CDec(mRow("cantidad"))

                            If idxPlu.TryGetValue(strPluTab, rwPlu) Then strNLar = CStr(rwPlu(1)) Else strNLar = ""
                            ' The catalog lookup above is replaced by strPlu, so every command
                            ' line carries the name "Cer " & strid.
                            strNLar = strPlu
                            ' Convert.ToInt32 rounds halves to even, so 2.5 would become 2. The
                            ' certificate line's quantity is 1.
                            Dim intCantidad As Integer = Convert.ToInt32(decCantTab)
                            strObser = "."

                            'no insertar las lineas del folio paypal
                            If strPluTab = "88992" Then Continue For

                            strInsert = "INSERT INTO PdvCdxTab (PdvCdxTab_Cve, PdvCdxTab_Plu, PdvCdxTab_Can, PdvCdxTab_NomL, PdvCdxTab_Vod, PdvCdxTab_Not) VALUES
                     (@PdvCdxTab_Cve, @PdvCdxTab_Plu, @PdvCdxTab_Can, @PdvCdxTab_NomL, @PdvCdxTab_Vod, @PdvCdxTab_Not)"

                            Using mCmd As New SqlCommand(strInsert, mCon)
                                ' AddWithValue infers each SQL type from the .NET value, which is
                                ' why the numeric values below are passed through CStr.
                                mCmd.Parameters.AddWithValue("@PdvCdxTab_Cve", mPtrFolCmd)
                                mCmd.Parameters.AddWithValue("@PdvCdxTab_Plu", strPluTab)
                                mCmd.Parameters.AddWithValue("@PdvCdxTab_Can", CStr(intCantidad))
                                mCmd.Parameters.AddWithValue("@PdvCdxTab_NomL", strNLar)
                                mCmd.Parameters.AddWithValue("@PdvCdxTab_Vod", strObser)
                                mCmd.Parameters.AddWithValue("@PdvCdxTab_Not", CStr(intTipCli))
                                Await mCmd.ExecuteNonQueryAsync()
                            End Using
                        Next
                        mCon.Close()
                    End Using

                Catch ex As Exception
                    ' Code 4407. The folio drawn from sp_FolioCmd has been used even if some lines
                    ' were not inserted.
                    mDllMsg = "Error al insertar cardex //> " & ex.ToString
                    mDllStatus = "4407"
                    WriteErrorLog(mDllStatus & " - " & mDllMsg, False, Nothing)
                    Return mInfo
                End Try


                Try
                    'insertar tabla auxiliar de cuentas para comandas
                    strInsert = "INSERT INTO PdvCtaTab (PdvCtaTab_Cve, PdvCtaTab_Cta, PdvCtaTab_Emp, PdvCtaTab_Per, PdvCtaTab_Not, PdvCtaTab_Pos, PdvCtaTab_Tip, PdvCtaTab_Sta, PdvCtaTab_Vta) VALUES
                                        (@PdvCtaTab_Cve, @PdvCtaTab_Cta, @PdvCtaTab_Emp, @PdvCtaTab_Per, @PdvCtaTab_Not, @PdvCtaTab_Pos, @PdvCtaTab_Tip, @PdvCtaTab_Sta, @PdvCtaTab_Vta);
                      SELECT SCOPE_IDENTITY();"
                    ' This inner catch handles any failure of the insert with code 4408. The outer
                    ' catch with code 4409 handles only an exception thrown by this inner handler
                    ' itself.
                    Try
                        Using mCon As New SqlConnection(mStrBDPdvConn)
                            Await mCon.OpenAsync()
                            Using mCmd As New SqlCommand(strInsert, mCon)
                                ' Links the account to the same command folio as the PdvCdxTab
                                ' lines, using the account number strGteCob.
                                mCmd.Parameters.AddWithValue("@PdvCtaTab_Cve", mPtrFolCmd)
                                mCmd.Parameters.AddWithValue("@PdvCtaTab_Cta", strGteCob)
                                mCmd.Parameters.AddWithValue("@PdvCtaTab_Emp", strPersona)
                                mCmd.Parameters.AddWithValue("@PdvCtaTab_Per", CStr(intTipVta))
                                mCmd.Parameters.AddWithValue("@PdvCtaTab_Not", CStr(intTipCli))
                                mCmd.Parameters.AddWithValue("@PdvCtaTab_Pos", strPos)
                                mCmd.Parameters.AddWithValue("@PdvCtaTab_Tip", CStr(intTipo))
                                mCmd.Parameters.AddWithValue("@PdvCtaTab_Sta", tipoCliente)
                                mCmd.Parameters.AddWithValue("@PdvCtaTab_Vta", strVeces)
                                Await mCmd.ExecuteNonQueryAsync()
                            End Using
                            mCon.Close()
                        End Using
                    Catch ex As Exception
                        mDllMsg = "Error al insertar cuenta //> " & ex.ToString
                        mDllStatus = "4408"
                        WriteErrorLog(mDllStatus & " - " & mDllMsg, False, Nothing)
                        Return mInfo
                    End Try
                Catch ex As Exception
                    mDllMsg = "Error al insertar cuenta //> " & ex.ToString
                    mDllStatus = "4409"
                    WriteErrorLog(mDllStatus & " - " & mDllMsg, False, Nothing)
                    Return mInfo
                End Try

            End If

            ' Reached only when every enabled step succeeded. The caller gets the six-digit
            ' account number, the fixed folio text "Certif" and the cashier.
            mInfo.cta = strGteCob
            mInfo.folio = "Certif"
            mInfo.status = True
            mInfo.caj = strOrden

        Catch ex As Exception
            ' No status code is set here, so mDllStatus keeps whatever value it held before this
            ' call.
            mDllMsg = "Error //> " & ex.ToString
            WriteErrorLog(mDllMsg, False, Nothing)
        End Try

        ' Returned on both paths: status True after the success block, or False after the outer
        ' catch.
        Return mInfo

    End Function


End Class
