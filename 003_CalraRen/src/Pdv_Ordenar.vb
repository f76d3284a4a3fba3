' Receives a JSON order, checks it and records it in the point-of-sale tables, then answers with a
' JSON status. PostOrder parses the request and copies its values into instance fields. It loads
' configuration, upserts the clients and hands the parsed object to InsertOrder, which writes the
' account, its lines, payments and ticket rows. Both methods share instance fields such as the
' order lists, strNotaOrden, strPdvCta, intPdvCtaPtr and bolRegPago, and report their outcome
' through mDllStatus and mDllMsg rather than their return values. On every path PostOrder then
' logs the order and the call before building the response. Option Compare Text makes each string
' = comparison here case-insensitive, including the checks against "1", "88992" and "200".
Option Compare Text

Imports System.Data.SqlClient
Imports Newtonsoft.Json

''' <summary>
''' Holds one order's state in instance fields that PostOrder fills and InsertOrder reads and
''' overwrites, so concurrent calls on the same instance would mix their values.
''' </summary>
Public Class Pdv_Ordenar
#Region "Declaraciones"

    ''' <summary>
    ''' Order values copied from the request by PostOrder. strNotaOrden and strFolioPaypal feed the
    ''' order cardex and the response, and strFolioPaypal also becomes the long name of the second
    ''' Paypal marker line in PdvCdx.
    ''' </summary>
    Dim strNotaOrden As String
    Dim strMesero As String
    Dim strCajero As String
    Dim strStaAbi As String
    Dim strFolioPaypal As String


    ''' <summary>
    ''' Request amounts copied by PostOrder; InsertOrder takes the amounts it writes from its own
    ''' OrdenarNota, not from these fields.
    ''' </summary>
    Dim decSubTotal As Decimal
    Dim decIva As Decimal
    Dim decCreditos As Decimal
    Dim decCambio As Decimal

    ''' <summary>
    ''' Client rows built in PostOrder for InsertUpdateClientes; InsertOrder builds its own table
    ''' from the same list.
    ''' </summary>
    Dim dtCliente As DataTable
    Dim intTipoVta As Integer
    ''' <summary>
    ''' Replaced by PostOrder from the parsed request and again by InsertOrder from the object it
    ''' receives, so the initial empty lists only matter before the first call.
    ''' </summary>
    Dim lstPlus As New List(Of PluOrden)
    Dim lstPagos As New List(Of PagoOrden)
    Dim lstClientes As New List(Of ClienteOrden)

    ''' <summary>
    ''' Unpadded account number from sp_FolioCta or from the open-account lookup, returned as folio
    ''' and written to the order cardex. It is not cleared between calls, so a call that fails
    ''' before the lookup reports the previous value or Nothing.
    ''' </summary>
    Dim strPdvCta As String
    ''' <summary>
    ''' Copied from ptrCta by PostOrder. When it is above zero, InsertOrder attaches the products to
    ''' the open PdvCta row whose PdvCta_Con equals it instead of creating a new account.
    ''' </summary>
    Dim intPdvCtaPtr As Integer

    ''' <summary>
    ''' UTC time taken when PostOrder starts, before parsing, and passed to AddOrderToCardex.
    ''' </summary>
    Dim webOrderDate As DateTime
#End Region
#Region "Post"

    ''' <summary>
    ''' Shared between PostOrder and InsertOrder; InsertOrder sets it from the number of payment
    ''' rows.
    ''' </summary>
    Dim bolRegPago As Boolean

    ''' <summary>
    ''' Always answers with a JSON status built from mDllStatus and mDllMsg, not from the Boolean
    ''' that InsertOrder returns. The codes are 5000 for config, 4042 for clients, 4043 for an
    ''' exception thrown out of InsertOrder and 4044 for any other error. Otherwise the code is
    ''' whatever InsertOrder set; for apiPdv (v2) its "200" is answered as "201". With ptrCta the
    ''' products go to that open account (its PdvCta_Con) instead of a new one.
    ''' </summary>
    Public Async Function PostOrder(strJSON As String, strGUID As String, ip As String,
                                    uri As String, userid As String, username As String,
                                    method As String, Optional apiPdv As Boolean = False, Optional ptrCta As Integer = 0) As Task(Of String)

        bolRegPago = False
        ' Taken on every call, so an open-account pointer from an earlier call never carries over
        ' into this one.
        intPdvCtaPtr = ptrCta
        Dim objRes As New OrdenarResponse

        ' Request context kept in the m-prefixed members; mStrUri, mStrUserid and mStrUsername are
        ' later passed to AddOrderToCardex and AddToCardex.
        mStrGUID = strGUID
        mIp = ip
        mGC = "PostOrder"
        mStrUri = uri
        mStrUserid = userid
        mStrUsername = username

        webOrderDate = DateTime.UtcNow


        Try

            ' JSONDecimalSettings governs how the numeric fields are read. Malformed JSON throws
            ' here and is reported as 4044. A body of null deserializes to Nothing and fails on
            ' the next line with the same code.
            Dim objNtaOrd As OrdenarNota = JsonConvert.DeserializeObject(Of OrdenarNota)(strJSON, JSONDecimalSettings)

            ' These copies are what the cardex entries and the response use after the Try, even
            ' when a later step fails.
            strNotaOrden = objNtaOrd.nota
            strMesero = objNtaOrd.mesero
            strCajero = objNtaOrd.cajero

            decSubTotal = objNtaOrd.subtotal
            decIva = objNtaOrd.iva
            decCreditos = objNtaOrd.creditos
            decCambio = objNtaOrd.cambio

            lstPlus = objNtaOrd.plus
            lstPagos = objNtaOrd.pagos

            lstClientes = objNtaOrd.cliente

            intTipoVta = objNtaOrd.tipoVenta
            strStaAbi = objNtaOrd.staAbierto

            strFolioPaypal = objNtaOrd.folioPaypal

            'Inserta tablas PDV
            '--Obtiene los parametros de configuracion
            Dim blnGetCfg = Await ReadCFGJSONFile(False, "", False)

            ' Configuration must load before clients or the order are touched. The status and
            ' message present at this point are logged, then the status becomes 5000 while the
            ' message is kept for the response.
            If blnGetCfg = False Then
                WriteErrorLog(mDllStatus & " - " & mDllMsg, False, Nothing)

                mDllStatus = "5000"
                Exit Try
            End If

            'Hace update de clientes
            dtCliente = ListOfToDatatable(lstClientes)

            ' Clients are upserted before the order, in a separate step, so their changes remain
            ' when InsertOrder later fails. On failure the current status is logged and then
            ' replaced with 4042.
            If Not InsertUpdateClientes(dtCliente) Then
                WriteErrorLog(mDllStatus & " - " & mDllMsg, False, Nothing)
                mDllStatus = "4042"
                Exit Try
            End If

            ' InsertOrder's Boolean is ignored, because the outcome travels in mDllStatus and
            ' mDllMsg. Exceptions it does not catch itself, such as failures while loading its
            ' catalogs or casting the request, come out here as 4043.
            Try
                Await InsertOrder(objNtaOrd)
            Catch ex As Exception
                mDllStatus = "4043"
                mDllMsg = "Error al Insertar Orden //> " & ex.Message
                WriteErrorLog(mDllStatus & " - " & mDllMsg, False, Nothing)
            End Try

        Catch ex As Exception
            ' Catches what escapes the inner handlers: a parse failure, or an exception from
            ' ReadCFGJSONFile, ListOfToDatatable or InsertUpdateClientes.
            mDllStatus = "4044"
            mDllMsg = "Error General //> " & ex.Message
            WriteErrorLog(mDllStatus & " - " & mDllMsg, False, Nothing)
        End Try

        ' Runs on every path, because each branch above only leaves the Try. This UTC time
        ' replaces the local order time that InsertOrder stored in mDatFecOrdenarNota, and it is
        ' the time returned to the caller.
        mDatFecOrdenarNota = DateTime.UtcNow
        ' Both cardex entries receive the raw request JSON; the second also records the final
        ' status and message.
        AddOrderToCardex(webOrderDate, strNotaOrden, strPdvCta, strJSON, strFolioPaypal, mStrUserid, mStrUsername)
        'add to log
        AddToCardex(mStrUri, method, mDllStatus, mDllMsg, mStrUserid, mStrUsername, strJSON)

        ' Error codes from InsertOrder pass through unchanged even for apiPdv, for example 404 for
        ' a missing open account or 4410 for an order without products.
        objRes.status = If(apiPdv AndAlso mDllStatus = "200", "201", mDllStatus)
        objRes.msg = mDllMsg

        ' folio is the unpadded strPdvCta, e.g. "123" rather than the "000123" stored in
        ' PdvCta_Cta.
        objRes.folio = strPdvCta
        objRes.nota = strNotaOrden
        objRes.time = mDatFecOrdenarNota

        Return JsonConvert.SerializeObject(objRes, Formatting.Indented).ToString()
        Exit Function

    End Function

    ''' <summary>
    ''' Writes one order as PdvCta, then PdvCdx, PdvPag, the ticket number, PdvCdxTab and PdvCtaTab.
    ''' PdvPag rows and the account's amounts are written only when the order carries payments.
    ''' Each step opens its own connection with no transaction, so rows from earlier steps stay when
    ''' a later step fails. On the first failure it sets mDllStatus and mDllMsg and returns False.
    ''' On success the status is "200". strData must hold an OrdenarNota, or the assignment below
    ''' throws.
    ''' </summary>
    Public Async Function InsertOrder(strData As Object) As Task(Of Boolean)
        ' Reset here as well because InsertOrder is public and can be called without PostOrder; it
        ' is set again from the payment rows below.
        bolRegPago = False
        Dim blnRes As Boolean = False

        ' Indexes 1 to 9 receive the payment sums for plu prefixes 91 to 99.
        Dim dblBono(10) As Decimal

        Dim dtTemp As New DataTable
        Dim dtPdvCatPlu As New DataTable

        Dim dtTemp2 As New DataTable
        Dim dtParams As New DataTable
        Dim dtTemp3 As DataTable

        ' These loads run outside any Try, so an exception from them escapes InsertOrder, and
        ' PostOrder reports it as 4043.
        dtPdvCatPlu = Await PluCatDataTable()

        dtTemp2 = Await EmpCatDataTable()
        dtTemp3 = Await PosCatDataTable()

        dtParams = Await ParamsDatatable()

        Dim dtPlus As DataTable
        Dim dtPagos As DataTable
        Dim dtClientes As DataTable

        Dim objOrden As New OrdenarNota
        objOrden = strData

        lstPlus = objOrden.plus
        lstPagos = objOrden.pagos
        lstClientes = objOrden.cliente

        dtPlus = ListOfToDatatable(lstPlus)
        dtPagos = ListOfToDatatable(lstPagos)
        dtClientes = ListOfToDatatable(lstClientes)
        ' An empty dtPagos marks an order without payments. From here on the flag decides the
        ' cashier check, whether the amounts are zeroed and whether PdvPag rows are written.
        bolRegPago = dtPagos.Rows.Count > 0

        Dim datHorNota As DateTime
        Dim pdvCta_Hor As String
        Dim pdvCta_Fec As DateTime
        Dim pdvCta_Pos As String
        Dim pdvCta_Cta As String
        ' Per and Not stay 1 and are written unchanged to PdvCta, PdvCdx, PdvPag and PdvCtaTab;
        ' Not also goes as text to PdvPag_Nota and PdvCdxTab_Not.
        Dim pdvCta_Per As Integer = 1
        Dim pdvCta_Not As Integer = 1
        Dim pdvCta_Abr As String
        Dim pdvCta_Cla As String
        Dim pdvCta_Cli As String = ""
        Dim pdvCta_Sub As Decimal
        Dim pdvCta_Iva As Decimal
        Dim pdvCta_Cre As Decimal
        Dim pdvCta_Cam As Decimal
        Dim pdvCta_Fol As Integer = 0
        Dim pdvCta_Loc As String
        Dim pdvCta_Hrc As String
        Dim pdvCta_Sta As String
        Dim pdvCta_Env As Integer = 1
        Dim pdvCta_NomCta As String
        Dim pdvCta_NumImp As Integer
        Dim pdvCta_TipVxt As String
        Dim pdvCta_TipTxt As String
        Dim pdvCta_StaAbi As String = "0"
        Dim pdvCta_Pro As Decimal = 0
        Dim pdvCta_91 As Decimal
        Dim pdvCta_92 As Decimal
        Dim pdvCta_93 As Decimal
        Dim pdvCta_94 As Decimal
        Dim pdvCta_95 As Decimal
        Dim pdvCta_96 As Decimal
        Dim pdvCta_97 As Decimal
        Dim pdvCta_98 As Decimal
        Dim pdvCta_99 As Decimal
        Dim pdvCta_Dia As Integer
        Dim pdvCta_Tip As Integer
        Dim pdvCta_Hom As Integer = 1
        Dim pdvCta_Fwd As String = "0"
        Dim pdvCta_Nota As String = "1"
        Dim pdvCta_StaEsEfe As String = "0"
        Dim pdvCta_NumPro As String = ""
        Dim pdvCta_StaWeb As Integer = 1
        Dim pdvCta_Ptr As String
        Dim Ordenarnota_Pag As String
        Dim ClaCliente As String

        'INICIO TRANSACCION PDV
        Try

            ' One local timestamp serves every row of this order: Hor keeps only hours and
            ' minutes, e.g. "14:05", while Fec keeps the full DateTime.
            datHorNota = DateTime.Now
            pdvCta_Hor = datHorNota.ToString("HH:mm")
            pdvCta_Fec = datHorNota
            pdvCta_Pos = mStrPdvTerminal

            strNotaOrden = objOrden.nota

            ' Rejected before any database work, so an order without products leaves no rows
            ' behind.
            If dtPlus.Rows.Count = 0 Then
                mDllMsg = "Cuenta Sin Plus!!"
                mDllStatus = "4410"
                WriteErrorLog(mDllStatus & " - " & mDllMsg, False, Nothing)
                Return False
            End If

            ' A missing mesero falls back to mStrPdvMesero, which must then be in idxEmp like any
            ' other waiter, or the order stops with 4411.
            If IsNothing(objOrden.mesero) Then
                pdvCta_Abr = mStrPdvMesero
            Else
                pdvCta_Abr = objOrden.mesero
            End If

            If Not idxEmp.TryGetValue(pdvCta_Abr, rwPlu) Then
                mDllMsg = "Mesero " & pdvCta_Abr & " no se encuentra"
                mDllStatus = "4411"
                WriteErrorLog(mDllStatus & " - " & mDllMsg, False, Nothing)
                Return False
            End If

            ' rwPlu is reused by every lookup in this method and holds whichever row the latest
            ' TryGetValue found; column 4 of the employee row becomes PdvCta_Cla.
            If idxEmp.TryGetValue(pdvCta_Abr, rwPlu) Then
                pdvCta_Cla = rwPlu(4)
            Else
                pdvCta_Cla = "8" 'Default A Ventas
            End If

            Ordenarnota_Pag = String.Empty
            ' A cashier is only required when there are payments. It falls back to mStrPdvCajero
            ' and is written to PdvPag_Ord on each payment row.
            If Me.bolRegPago Then
                If IsNothing(objOrden.cajero) Then
                    Ordenarnota_Pag = mStrPdvCajero
                Else
                    Ordenarnota_Pag = objOrden.cajero
                End If
                If Not idxEmp.TryGetValue(Ordenarnota_Pag, rwPlu) Then
                    mDllMsg = "Cajero  " & Ordenarnota_Pag & " no se encuentra"
                    mDllStatus = "4412"
                    WriteErrorLog(mDllStatus & " - " & mDllMsg, False, Nothing)
                    Return False
                End If
            End If

            Try
                Dim strSql As String
                ' Only failures inside this block, including a DBNull result, report 4400. A
                ' Nothing result passes here and then fails at PadLeft below, coming out as 441.
                ' An order for an existing open account (intPdvCtaPtr, its PdvCta_Con) takes that
                ' account's number instead of a new one.
                strSql = "EXEC dbo.sp_FolioCta"
                If intPdvCtaPtr > 0 Then strSql = "SELECT PdvCta_Cta FROM PdvCta WHERE PdvCta_Con = @Con AND PdvCta_StaAbi = '0'"
                Using sqlCon As New SqlConnection(mStrBDPdvConn)

                    Using sqlCmd As New SqlCommand(strSql, sqlCon)
                        sqlCmd.CommandType = CommandType.Text
                        If intPdvCtaPtr > 0 Then sqlCmd.Parameters.AddWithValue("@Con", intPdvCtaPtr)

                        sqlCon.Open()
                        strPdvCta = sqlCmd.ExecuteScalar()

                    End Using
                End Using
            Catch ex As Exception
                mDllMsg = "Error al generar folio"
                mDllStatus = "4400"
                WriteErrorLog(mDllStatus & " - " & mDllMsg, False, Nothing)
                Return False
            End Try
            ' The lookup also filters on PdvCta_StaAbi = '0', so an account that exists with any
            ' other status is reported as not found. ExecuteScalar gives Nothing when no row
            ' matches.
            If intPdvCtaPtr > 0 AndAlso IsNothing(strPdvCta) Then
                mDllMsg = "El registro de cuenta abierta " & intPdvCtaPtr & " no fue encontrado"
                mDllStatus = "404"
                WriteErrorLog(mDllStatus & " - " & mDllMsg, False, Nothing)
                Return False
            End If

            ' Pads the number to six digits, e.g. "123" becomes "000123"; a number already six or
            ' more characters long is kept as it is.
            pdvCta_Cta = strPdvCta.PadLeft(6, "0")

            ClaCliente = String.Empty
            ' If several client rows carry a clave, the last one wins; with no client rows the key
            ' stays empty.
            For Each dcl As DataRow In dtClientes.Rows
                If dcl.Table.Columns.Contains("clave") Then : ClaCliente = dcl("clave") : End If
            Next
            pdvCta_Cli = ClaCliente

            pdvCta_TipVxt = mStrPdvTipoVta
            pdvCta_Sub = objOrden.subtotal
            pdvCta_Iva = objOrden.iva
            pdvCta_Cre = objOrden.creditos
            pdvCta_Cam = objOrden.cambio

            ' The location comes from column 5 of the terminal's row in idxPos, or is "1" when the
            ' terminal is not indexed.
            If idxPos.TryGetValue(pdvCta_Pos, rwPlu) Then
                pdvCta_Loc = rwPlu(5)
            Else
                pdvCta_Loc = "1"
            End If

            'pdvCta_Hrc
            pdvCta_Hrc = DateTime.Now.ToString("HH:mm")
            pdvCta_Sta = "0"
            pdvCta_Env = 1
            ' Joins the configured prefix and the client key, e.g. prefix P and key 45 give "P
            ' 45". Without a client it is the prefix followed by a space.
            pdvCta_NomCta = mStrPdvPrefNomCta & " " & ClaCliente

            'pdvCta_StaAbi
            If objOrden.staAbierto = "1" Then
                pdvCta_StaAbi = "0"
            Else
                pdvCta_StaAbi = "1" 'INDEFINIDO
            End If
            ' Each account and line written here carries StaAbi "0", the status the open-account
            ' query filters on, so a later call that passes this account's PdvCta_Con as ptrCta
            ' can find it.
            pdvCta_StaAbi = "0"

            pdvCta_Tip = objOrden.tipoVenta
            pdvCta_StaEsEfe = "0"
            pdvCta_NumPro = ""
            pdvCta_Pro = 0
        Catch ex As Exception
            mDllMsg = "Error //> " & ex.Message
            mDllStatus = "441"
            WriteErrorLog(mDllStatus & " - " & mDllMsg, False, Nothing)
            Return False
        End Try
        'REGISTRO FOLIO PAYPAL

        If mIntFolPaypal = 1 Then
            ' When mIntFolPaypal is 1, two marker lines with plu 88992 are appended. Quantity 9998
            ' later gets the long name "*Folio Paypal" and 9999 gets strFolioPaypal. Their zero
            ' amounts leave the totals computed below unchanged. Setting a column the table lacks
            ' throws and stops the order with 4413.
            Try
                'plu 88992
                'cantidad 9998 sin folio asignado, y 9999 con el folio de paypal
                'precio,subtotal,iva en 0

                Dim drPdvOrdenar As DataRow = dtPlus.NewRow
                drPdvOrdenar("plu") = "88992"
                drPdvOrdenar("cantidad") = 9998
                drPdvOrdenar("unitario") = 0
                drPdvOrdenar("subtotal") = 0
                drPdvOrdenar("iva") = 0
                drPdvOrdenar("tablaIva") = 0
                dtPlus.Rows.Add(drPdvOrdenar)

                drPdvOrdenar = dtPlus.NewRow
                drPdvOrdenar("plu") = "88992"
                drPdvOrdenar("cantidad") = 9999
                drPdvOrdenar("unitario") = 0
                drPdvOrdenar("subtotal") = 0
                drPdvOrdenar("iva") = 0
                drPdvOrdenar("tablaIva") = 0

                dtPlus.Rows.Add(drPdvOrdenar)
            Catch ex As Exception
                mDllMsg = "Error //> " & ex.Message
                mDllStatus = "4413"
                WriteErrorLog(mDllStatus & " - " & mDllMsg, False, Nothing)
                Return False
            End Try
        End If

        'SUMATORIA DE BONOS
        For fila As Integer = 1 To 9
            Dim Suma As Object
            ' For fila 1 the filter is "PLU like '91%'", so payments with plu 9102 for 50 and 9105
            ' for 30 give 80 in dblBono(1). Compute returns DBNull when no row matches, and that
            ' counts as 0.
            Suma = dtPagos.Compute("Sum(unitario)", "PLU like '" & "9" & fila & "%'")
            If IsDBNull(Suma) Then
                dblBono(fila) += 0
            Else
                dblBono(fila) += Suma
            End If
        Next
        pdvCta_91 = dblBono(1)
        pdvCta_92 = dblBono(2)
        pdvCta_93 = dblBono(3)
        pdvCta_94 = dblBono(4)
        pdvCta_95 = dblBono(5)
        pdvCta_96 = dblBono(6)
        pdvCta_97 = dblBono(7)
        pdvCta_98 = dblBono(8)
        pdvCta_99 = dblBono(9)

        Dim pdvCta_Cve As String = pdvCta_Fol.ToString.PadLeft(6, "0")
        ' Day of month as text, e.g. "07", converted implicitly to 7.
        pdvCta_Dia = DateTime.Now.ToString("dd")
        ' TryParse sets pdvCta_Tip to 0 when tipoVenta is not a whole number, overriding the value
        ' assigned earlier; pdvCta_TipTxt is that number as text.
        Integer.TryParse(objOrden.tipoVenta, pdvCta_Tip)
        pdvCta_TipTxt = pdvCta_Tip.ToString
        pdvCta_Hom = 1
        pdvCta_Fwd = "0"
        pdvCta_Nota = "1"
        pdvCta_StaEsEfe = "0"
        pdvCta_NumPro = ""

        Dim objCalc As Object
        ' Totals over every line in dtPlus, Paypal markers included. With no lines, Compute gives
        ' DBNull and the total is 0.
        objCalc = dtPlus.Compute("Sum(subTotal)", String.Empty)

        Dim decCalcPlu As Decimal
        If IsDBNull(objCalc) Then
            decCalcPlu = 0
        Else
            decCalcPlu = objCalc
        End If

        objCalc = dtPlus.Compute("Sum(iva)", String.Empty)

        Dim decCalcIva As Decimal
        If IsDBNull(objCalc) Then
            decCalcIva = 0
        Else
            decCalcIva = objCalc
        End If

        Dim decPdvPrm_Iva As Decimal = 0
        Dim decPdvCta_MontoSinIva As Decimal = 0
        Dim decPdvCta_IvaDesglosado As Decimal = 0
        Dim decPdvPrm_Tca As Decimal = 0
        Dim strPdvPrm_VecPdv As String = StrDup(250, "0")

        ' Values from the last parameter row win. When a column is missing, the defaults above
        ' stay, e.g. VecPdv as 250 zeros.
        For Each dr As DataRow In dtParams.Rows
            If dr.Table.Columns.Contains("PdvPrm_Iva") Then : decPdvPrm_Iva = dr("PdvPrm_Iva") : End If
            If dr.Table.Columns.Contains("PdvPrm_VecPdv") Then : strPdvPrm_VecPdv = CStr(dr("PdvPrm_VecPdv")) : End If
            If dr.Table.Columns.Contains("PdvPrm_Tca") Then : decPdvPrm_Tca = CDec(dr("PdvPrm_Tca")) : End If
        Next

        Try
            ' A VecPdv shorter than 38 characters makes Substring throw; the error is only logged
            ' and processing goes on.
            If strPdvPrm_VecPdv.Substring(37, 1) = "1" Then

            End If

        Catch ex As Exception
            WriteErrorLog("strPdvPrm_VecPdv //> " & ex.Message, False, Nothing)
        End Try

        Try
            ' The rate becomes a fraction once, here, and the cardex loop reuses that fraction.
            ' With PdvPrm_Iva 16, lines summing 100 plus 16 IVA give 116 / 1.16 = 100 without IVA
            ' and 100 × 0.16 = 16 IVA. A failure is only logged and leaves both results at 0.
            decPdvPrm_Iva = decPdvPrm_Iva / 100
            decPdvCta_MontoSinIva = (decCalcPlu + decCalcIva) / (1 + decPdvPrm_Iva)
            decPdvCta_IvaDesglosado = decPdvCta_MontoSinIva * decPdvPrm_Iva

        Catch ex As Exception
            WriteErrorLog("decPdvPrm_Iva //> " & ex.Message, False, Nothing)
        End Try

        ' Written as PdvCtaTab_Sta on the ticket row.
        Dim ordenarnota_StaEnv As String = "0"
        ' An order without payments is stored with zero amounts, payment sums and calculated
        ' totals, while its product lines still keep their own subtotal and IVA in PdvCdx.
        If Me.bolRegPago = False Then
            pdvCta_Sub = 0
            pdvCta_Iva = 0
            pdvCta_Cre = 0
            pdvCta_Cam = 0
            pdvCta_Fol = 0
            pdvCta_Pro = 0
            pdvCta_91 = 0
            pdvCta_92 = 0
            pdvCta_93 = 0
            pdvCta_94 = 0
            pdvCta_95 = 0
            pdvCta_96 = 0
            pdvCta_97 = 0
            pdvCta_98 = 0
            pdvCta_99 = 0
            decPdvCta_MontoSinIva = 0
            decPdvCta_IvaDesglosado = 0
        End If
        Try
            Dim strSql As String
            strSql = "
INSERT INTO PdvCta (PdvCta_Hor, PdvCta_Fec, PdvCta_Pos, PdvCta_Cta, PdvCta_Per, PdvCta_Not, PdvCta_Abr, PdvCta_Cla, PdvCta_Cli, PdvCta_Sub, PdvCta_Iva, PdvCta_Cre,
PdvCta_Cam, PdvCta_Caj, PdvCta_Fol, PdvCta_Loc, PdvCta_Hrc, PdvCta_Sta, PdvCta_Env, PdvCta_NomCta, PdvCta_NumImp, PdvCta_TipVxt, PdvCta_StaAbi, PdvCta_Pro,
PdvCta_91, PdvCta_92, PdvCta_93, PdvCta_94, PdvCta_95, PdvCta_96, PdvCta_97, PdvCta_98, PdvCta_99, PdvCta_FolTxt, PdvCta_Dia, PdvCta_Tip, PdvCta_Hom,
PdvCta_Fwd, PdvCta_Nota, PdvCta_StaEsEfe, PdvCta_SubCalc, PdvCta_IvaCalc, PdvCta_StaWeb)
VALUES (@PdvCta_Hor, @PdvCta_Fec, @PdvCta_Pos, @PdvCta_Cta, @PdvCta_Per, @PdvCta_Not, @PdvCta_Abr, @PdvCta_Cla, @PdvCta_Cli, @PdvCta_Sub, @PdvCta_Iva,
@PdvCta_Cre, @PdvCta_Cam, @PdvCta_Caj, @PdvCta_Fol, @PdvCta_Loc, @PdvCta_Hrc, @PdvCta_Sta, @PdvCta_Env, @PdvCta_NomCta, @PdvCta_NumImp, @PdvCta_TipVxt,
@PdvCta_StaAbi, @PdvCta_Pro, @PdvCta_91, @PdvCta_92, @PdvCta_93, @PdvCta_94, @PdvCta_95, @PdvCta_96, @PdvCta_97, @PdvCta_98, @PdvCta_99, @PdvCta_FolTxt,
@PdvCta_Dia, @PdvCta_Tip, @PdvCta_Hom, @PdvCta_Fwd, @PdvCta_Nota, @PdvCta_StaEsEfe, @PdvCta_SubCalc, @PdvCta_IvaCalc), @PdvCta_StaWeb;
SELECT SCOPE_IDENTITY()
"

            ' SCOPE_IDENTITY returns the identity of the row just inserted, which becomes
            ' pdvCta_Ptr and ties the PdvCdx and PdvPag rows to this account.
            strSql = "
INSERT INTO PdvCta (PdvCta_Hor, PdvCta_Fec, PdvCta_Pos, PdvCta_Cta, PdvCta_Per, PdvCta_Not, PdvCta_Abr, PdvCta_Cla, PdvCta_Cli, PdvCta_Sub, PdvCta_Iva, PdvCta_Cre,
PdvCta_Cam, PdvCta_Fol, PdvCta_Loc, PdvCta_Sta, PdvCta_Env, PdvCta_NomCta, PdvCta_NumImp, PdvCta_TipVxt, PdvCta_StaAbi, PdvCta_Pro,
PdvCta_91, PdvCta_92, PdvCta_93, PdvCta_94, PdvCta_95, PdvCta_96, PdvCta_97, PdvCta_98, PdvCta_99, PdvCta_Dia, PdvCta_Tip, PdvCta_Hom,
PdvCta_Fwd, PdvCta_Nota, PdvCta_StaEsEfe, PdvCta_SubCalc, PdvCta_IvaCalc, PdvCta_StaWeb)
VALUES (@PdvCta_Hor, @PdvCta_Fec, @PdvCta_Pos, @PdvCta_Cta, @PdvCta_Per, @PdvCta_Not, @PdvCta_Abr, @PdvCta_Cla, @PdvCta_Cli, @PdvCta_Sub, @PdvCta_Iva,
@PdvCta_Cre, @PdvCta_Cam, @PdvCta_Fol, @PdvCta_Loc, @PdvCta_Sta, @PdvCta_Env, @PdvCta_NomCta, @PdvCta_NumImp, @PdvCta_TipVxt,
@PdvCta_StaAbi, @PdvCta_Pro, @PdvCta_91, @PdvCta_92, @PdvCta_93, @PdvCta_94, @PdvCta_95, @PdvCta_96, @PdvCta_97, @PdvCta_98, @PdvCta_99,
@PdvCta_Dia, @PdvCta_Tip, @PdvCta_Hom, @PdvCta_Fwd, @PdvCta_Nota, @PdvCta_StaEsEfe, @PdvCta_SubCalc, @PdvCta_IvaCalc, @PdvCta_StaWeb);
SELECT SCOPE_IDENTITY()
"

            Using sqlCon As New SqlConnection(mStrBDPdvConn)
                Using sqlCmd As New SqlCommand()

                    sqlCmd.Connection = sqlCon

                    sqlCmd.CommandType = CommandType.Text

                    sqlCmd.CommandText = strSql
                    With sqlCmd
                        .Parameters.Add("@PdvCta_Hor", SqlDbType.Char).Value = pdvCta_Hor
                        .Parameters.Add("@PdvCta_Fec", SqlDbType.DateTime).Value = pdvCta_Fec
                        .Parameters.Add("@PdvCta_Pos", SqlDbType.Char).Value = pdvCta_Pos
                        .Parameters.Add("@PdvCta_Cta", SqlDbType.Char).Value = pdvCta_Cta
                        .Parameters.Add("@PdvCta_Per", SqlDbType.Int).Value = pdvCta_Per
                        .Parameters.Add("@PdvCta_Not", SqlDbType.Int).Value = pdvCta_Not
                        .Parameters.Add("@PdvCta_Abr", SqlDbType.Char).Value = pdvCta_Abr
                        .Parameters.Add("@PdvCta_Cla", SqlDbType.Char).Value = pdvCta_Cla
                        .Parameters.Add("@PdvCta_Cli", SqlDbType.Char).Value = pdvCta_Cli
                        .Parameters.Add("@PdvCta_Sub", SqlDbType.Decimal).Value = pdvCta_Sub
                        .Parameters.Add("@PdvCta_Iva", SqlDbType.Decimal).Value = pdvCta_Iva
                        .Parameters.Add("@PdvCta_Cre", SqlDbType.Decimal).Value = pdvCta_Cre
                        .Parameters.Add("@PdvCta_Cam", SqlDbType.Decimal).Value = pdvCta_Cam
                        .Parameters.Add("@PdvCta_Fol", SqlDbType.Int).Value = pdvCta_Fol
                        .Parameters.Add("@PdvCta_Loc", SqlDbType.Char).Value = pdvCta_Loc
                        .Parameters.Add("@PdvCta_Sta", SqlDbType.Char).Value = pdvCta_Sta
                        .Parameters.Add("@PdvCta_Env", SqlDbType.Int).Value = pdvCta_Env
                        .Parameters.Add("@PdvCta_NomCta", SqlDbType.Char).Value = pdvCta_NomCta
                        .Parameters.Add("@PdvCta_NumImp", SqlDbType.Int).Value = pdvCta_NumImp
                        ' The TipVxt column receives pdvCta_TipTxt, the parsed tipoVenta as text;
                        ' mStrPdvTipoVta, held in pdvCta_TipVxt, is written only to PdvCtaTab_Vta.
                        .Parameters.Add("@PdvCta_TipVxt", SqlDbType.Char).Value = pdvCta_TipTxt
                        .Parameters.Add("@PdvCta_StaAbi", SqlDbType.Char).Value = pdvCta_StaAbi
                        .Parameters.Add("@PdvCta_Pro", SqlDbType.Decimal).Value = pdvCta_Pro
                        .Parameters.Add("@PdvCta_91", SqlDbType.Decimal).Value = pdvCta_91
                        .Parameters.Add("@PdvCta_92", SqlDbType.Decimal).Value = pdvCta_92
                        .Parameters.Add("@PdvCta_93", SqlDbType.Decimal).Value = pdvCta_93
                        .Parameters.Add("@PdvCta_94", SqlDbType.Decimal).Value = pdvCta_94
                        .Parameters.Add("@PdvCta_95", SqlDbType.Decimal).Value = pdvCta_95
                        .Parameters.Add("@PdvCta_96", SqlDbType.Decimal).Value = pdvCta_96
                        .Parameters.Add("@PdvCta_97", SqlDbType.Decimal).Value = pdvCta_97
                        .Parameters.Add("@PdvCta_98", SqlDbType.Decimal).Value = pdvCta_98
                        .Parameters.Add("@PdvCta_99", SqlDbType.Decimal).Value = pdvCta_99
                        .Parameters.Add("@PdvCta_Dia", SqlDbType.Int).Value = pdvCta_Dia
                        .Parameters.Add("@PdvCta_Tip", SqlDbType.Int).Value = pdvCta_Tip
                        .Parameters.Add("@PdvCta_Hom", SqlDbType.Int).Value = pdvCta_Hom
                        .Parameters.Add("@PdvCta_Fwd", SqlDbType.Char).Value = pdvCta_Fwd
                        .Parameters.Add("@PdvCta_Nota", SqlDbType.Char).Value = pdvCta_Nota
                        .Parameters.Add("@PdvCta_StaEsEfe", SqlDbType.Char).Value = pdvCta_StaEsEfe
                        .Parameters.Add("@PdvCta_NumPro", SqlDbType.Char).Value = pdvCta_NumPro
                        .Parameters.Add("@PdvCta_SubCalc", SqlDbType.Decimal).Value = decPdvCta_MontoSinIva
                        .Parameters.Add("@PdvCta_IvaCalc", SqlDbType.Decimal).Value = decPdvCta_IvaDesglosado
                        .Parameters.Add("@PdvCta_StaWeb", SqlDbType.Int).Value = pdvCta_StaWeb
                        sqlCon.Open()
                        ' With an open-account pointer the INSERT is not executed at all. No new
                        ' PdvCta row is created and the existing account keeps its amounts, while
                        ' the new lines and payments are attached to that pointer.
                        If intPdvCtaPtr > 0 Then pdvCta_Ptr = intPdvCtaPtr Else pdvCta_Ptr = sqlCmd.ExecuteScalar()
                        sqlCmd.Parameters.Clear()

                        mDllMsg = "Cuenta Actualizada Correctamente"

                    End With
                End Using
            End Using
        Catch ex As Exception
            ' mDllMsg gets the full exception text from ex.ToString, and PostOrder returns it as
            ' msg. No order rows exist yet at this point.
            mDllMsg = "Error al capturar cuenta  //> " & ex.ToString
            mDllStatus = "4401"
            WriteErrorLog(mDllStatus & " - " & mDllMsg, False, Nothing)

            Return False
        End Try

        'PDVCDX
        Try
            Dim strSql As String
            strSql = "
INSERT INTO PdvCdx (PdvCdx_Ptr, PdvCdx_Hor, PdvCdx_Fec, PdvCdx_Pos, PdvCdx_Cta, PdvCdx_Not, PdvCdx_StaEnv, PdvCdx_Can, PdvCdx_Uni, PdvCdx_Sub, PdvCdx_Vod, PdvCdx_GteCanc,
PdvCdx_HorCanc, PdvCdx_Plu, PdvCdx_Iva, PdvCdx_Abr, PdvCdx_Ord, PdvCdx_Loc, PdvCdx_Mca, Pdvcdx_Reo, PdvCdx_NomL, PdvCdx_NomC, PdvCdx_VodImp,PdvCdx_StaAbi, PdvCdx_Fwd,
PdvCdx_Bono, PdvCdx_StaCort, PdvCdx_TabIva, PdvCdx_SubCalc, PdvCdx_IvaCalc, PdvCdx_DscCalc, PdvCdx_DscPlu, PdvCdx_AutDsc)
VALUES (@PdvCdx_Ptr, @PdvCdx_Hor, @PdvCdx_Fec, @PdvCdx_Pos, @PdvCdx_Cta, @PdvCdx_Not, @PdvCdx_StaEnv, @PdvCdx_Can, @PdvCdx_Uni, @PdvCdx_Sub, @PdvCdx_Vod, @PdvCdx_GteCanc,
@PdvCdx_HorCanc, @PdvCdx_Plu, @PdvCdx_Iva, @PdvCdx_Abr, @PdvCdx_Ord, @PdvCdx_Loc, @PdvCdx_Mca, @PdvCdx_Reo, @PdvCdx_NomL, @PdvCdx_NomC, @PdvCdx_VodImp, @PdvCdx_StaAbi,
@PdvCdx_Fwd, @PdvCdx_Bono, @PdvCdx_StaCort, @PdvCdx_TabIva, @PdvCdx_SubCalc, @PdvCdx_IvaCalc, @PdvCdx_DscCalc, @PdvCdx_DscPlu, @PdvCdx_AutDsc);
"
            ' One connection serves all lines. If a line fails, the lines already inserted for
            ' this order stay, along with the PdvCta row.
            Using sqlCon As New SqlConnection(mStrBDPdvConn)
                Using sqlCmd As New SqlCommand
                    sqlCon.Open()
                    For Each dr As DataRow In dtPlus.Rows
                        Dim PdvCdx_Can As Decimal
                        Dim PdvCdx_Uni As Decimal
                        Dim PdvCdx_Sub As Decimal
                        Dim PdvCdx_Iva As Decimal

                        Dim cdxPlu As String = String.Empty
                        Dim cdxNomLargo As String = String.Empty
                        Dim cdxNomCorto As String = String.Empty
                        Dim cdxTablaIva As String = String.Empty

                        ' Columns are read only if present, so a missing column leaves that value
                        ' at its default of 0 or an empty string.
                        If dr.Table.Columns.Contains("plu") Then : cdxPlu = dr("plu") : End If
                        If dr.Table.Columns.Contains("cantidad") Then : PdvCdx_Can = dr("cantidad") : End If
                        If dr.Table.Columns.Contains("unitario") Then : PdvCdx_Uni = dr("unitario") : End If
                        If dr.Table.Columns.Contains("subtotal") Then : PdvCdx_Sub = dr("subtotal") : End If
                        If dr.Table.Columns.Contains("iva") Then : PdvCdx_Iva = dr("iva") : End If

                        If dr.Table.Columns.Contains("tablaIva") Then : cdxTablaIva = dr("tablaIva") : End If

                        Dim decSubPlu As Decimal
                        ' The same breakdown as the account total, done per line: subtotal 50 and
                        ' IVA 8 at a rate of 0.16 give 58 / 1.16 = 50 and 50 × 0.16 = 8.
                        decSubPlu = (PdvCdx_Sub + PdvCdx_Iva) / (1 + decPdvPrm_Iva)
                        Dim decSubIva As Decimal
                        decSubIva = decSubPlu * decPdvPrm_Iva

                        ' Names come from columns 1 and 2 of the catalog row in idxPlu; a plu
                        ' missing from the index gets empty names instead of failing.
                        If idxPlu.TryGetValue(cdxPlu, rwPlu) Then
                            cdxNomLargo = rwPlu(1)
                        Else
                            cdxNomLargo = ""
                        End If

                        If idxPlu.TryGetValue(cdxPlu, rwPlu) Then
                            cdxNomCorto = rwPlu(2)
                        Else
                            cdxNomCorto = ""
                        End If

                        If Not Me.bolRegPago Then
                            decSubIva = 0
                            decSubPlu = 0
                        End If

                        Dim bolUseNomCorto As Boolean = True

                        ' Paypal markers are recognized by plu, and their quantity picks the long
                        ' name. The quantity is then written as 0 and the short name as NULL.
                        If cdxPlu = "88992" Then
                            Dim decCtaPaypal As Decimal = PdvCdx_Can

                            Select Case decCtaPaypal
                                Case 9998
                                    cdxNomLargo = "*Folio Paypal"
                                Case 9999
                                    cdxNomLargo = "*" & strFolioPaypal
                            End Select

                            PdvCdx_Can = 0
                            bolUseNomCorto = False
                        End If


                        ' The command is reused for every line, so Parameters.Clear after each
                        ' insert matters; without it the next row would send the same parameter
                        ' names twice.
                        With sqlCmd
                            .Connection = sqlCon
                            .CommandType = CommandType.Text
                            .CommandText = strSql
                            .Parameters.Add("@PdvCdx_Ptr", SqlDbType.Int).Value = pdvCta_Ptr
                            .Parameters.Add("@PdvCdx_Hor", SqlDbType.Char).Value = pdvCta_Hor
                            .Parameters.Add("@PdvCdx_Fec", SqlDbType.DateTime).Value = pdvCta_Fec
                            .Parameters.Add("@PdvCdx_Pos", SqlDbType.Char).Value = pdvCta_Pos
                            .Parameters.Add("@PdvCdx_Cta", SqlDbType.Char).Value = pdvCta_Cta
                            .Parameters.Add("@PdvCdx_Not", SqlDbType.Int).Value = pdvCta_Not
                            .Parameters.Add("@PdvCdx_StaEnv", SqlDbType.Char).Value = "s"
                            .Parameters.Add("@PdvCdx_Can", SqlDbType.Decimal).Value = PdvCdx_Can
                            .Parameters.Add("@PdvCdx_Uni", SqlDbType.Decimal).Value = PdvCdx_Uni
                            .Parameters.Add("@PdvCdx_Sub", SqlDbType.Decimal).Value = PdvCdx_Sub
                            .Parameters.Add("@PdvCdx_Vod", SqlDbType.Char).Value = "."
                            .Parameters.Add("@PdvCdx_GteCanc", SqlDbType.Char).Value = "."
                            .Parameters.Add("@PdvCdx_HorCanc", SqlDbType.Char).Value = "."
                            .Parameters.Add("@PdvCdx_Plu", SqlDbType.Char).Value = cdxPlu
                            .Parameters.Add("@PdvCdx_Iva", SqlDbType.Decimal).Value = PdvCdx_Iva
                            .Parameters.Add("@PdvCdx_Abr", SqlDbType.Char).Value = pdvCta_Abr
                            .Parameters.Add("@PdvCdx_Ord", SqlDbType.Char).Value = pdvCta_Abr
                            .Parameters.Add("@PdvCdx_Loc", SqlDbType.Char).Value = pdvCta_Loc
                            .Parameters.Add("@PdvCdx_Mca", SqlDbType.Char).Value = "."
                            .Parameters.Add("@Pdvcdx_Reo", SqlDbType.Char).Value = "1"
                            .Parameters.Add("@PdvCdx_NomL", SqlDbType.Text).Value = cdxNomLargo
                            .Parameters.Add("@PdvCdx_VodImp", SqlDbType.Char).Value = "0"
                            .Parameters.Add("@PdvCdx_StaAbi", SqlDbType.Char).Value = pdvCta_StaAbi
                            .Parameters.Add("@PdvCdx_Fwd", SqlDbType.Char).Value = "0"
                            .Parameters.Add("@PdvCdx_Bono", SqlDbType.Decimal).Value = 0
                            .Parameters.Add("@PdvCdx_StaCort", SqlDbType.Char).Value = "0"
                            .Parameters.Add("@PdvCdx_TabIva", SqlDbType.Char).Value = cdxTablaIva
                            .Parameters.Add("@PdvCdx_SubCalc", SqlDbType.Decimal).Value = decSubPlu
                            .Parameters.Add("@PdvCdx_IvaCalc", SqlDbType.Decimal).Value = decSubIva
                            .Parameters.Add("@PdvCdx_DscCalc", SqlDbType.Decimal).Value = 0
                            .Parameters.Add("@PdvCdx_DscPlu", SqlDbType.Int).Value = 0
                            .Parameters.Add("@PdvCdx_AutDsc", SqlDbType.Char).Value = DBNull.Value
                            If bolUseNomCorto Then
                                .Parameters.Add("@PdvCdx_NomC", SqlDbType.Text).Value = cdxNomCorto
                            Else
                                .Parameters.Add("@PdvCdx_NomC", SqlDbType.Text).Value = DBNull.Value
                            End If
                            .ExecuteNonQuery()
                            .Parameters.Clear()
                        End With
                    Next

                    sqlCon.Close()
                    mDllMsg = "Cardex Actualizado Correctamente"

                End Using
            End Using

        Catch ex As Exception
            mDllMsg = "Error al capturar cardex //> " & ex.ToString
            mDllStatus = "4402"
            WriteErrorLog(mDllStatus & " - " & mDllMsg, False, Nothing)

            Return False
        End Try

        'PDVPAG
        If Me.bolRegPago Then
            ' Each payment row becomes one PdvPag row tied to the same pointer and account number,
            ' with the waiter in Abr and the cashier in Ord.
            Try
                Dim strSql As String

                strSql = "
INSERT INTO PdvPag (PdvPag_Ptr, PdvPag_Hor, PdvPag_Fec, PdvPag_Pos, PdvPag_Cta, PdvPag_Not, PdvPag_StaEnv, PdvPag_Abr, PdvPag_Ord, PdvPag_Loc, PdvPag_Plu, PdvPag_NomL,
PdvPag_NomC, PdvPag_Imp, PdvPag_Pro, PdvPag_Tca, PdvPag_Nota, PdvPag_Ext)
VALUES (@PdvPag_Ptr, @PdvPag_Hor, @PdvPag_Fec, @PdvPag_Pos, @PdvPag_Cta, @PdvPag_Not, @PdvPag_StaEnv, @PdvPag_Abr, @PdvPag_Ord, @PdvPag_Loc, @PdvPag_Plu, @PdvPag_NomL,
@PdvPag_NomC, @PdvPag_Imp, @PdvPag_Pro, @PdvPag_Tca, @PdvPag_Nota, @PdvPag_Ext);
"
                Using sqlCon As New SqlConnection(mStrBDPdvConn)
                    Using sqlCmd As New SqlCommand
                        sqlCon.Open()
                        For Each dr As DataRow In dtPagos.Rows
                            Dim PdvPag_Imp As Decimal
                            Dim plu As String = String.Empty
                            Dim nomLargo As String = String.Empty
                            Dim nomCorto As String = String.Empty

                            If dr.Table.Columns.Contains("plu") Then : plu = dr("plu") : End If
                            If dr.Table.Columns.Contains("unitario") Then : PdvPag_Imp = dr("unitario") : End If

                            If idxPlu.TryGetValue(plu, rwPlu) Then
                                nomLargo = rwPlu(1)
                            Else
                                nomLargo = ""
                            End If

                            If idxPlu.TryGetValue(plu, rwPlu) Then
                                nomCorto = rwPlu(2)
                            Else
                                nomCorto = ""
                            End If

                            With sqlCmd
                                .Connection = sqlCon
                                .CommandType = CommandType.Text
                                .CommandText = strSql
                                .Parameters.Add("@PdvPag_Ptr", SqlDbType.Int).Value = pdvCta_Ptr
                                .Parameters.Add("@PdvPag_Hor", SqlDbType.Char).Value = pdvCta_Hor
                                .Parameters.Add("@PdvPag_Fec", SqlDbType.DateTime).Value = pdvCta_Fec
                                .Parameters.Add("@PdvPag_Pos", SqlDbType.Char).Value = pdvCta_Pos
                                .Parameters.Add("@PdvPag_Cta", SqlDbType.Char).Value = pdvCta_Cta
                                .Parameters.Add("@PdvPag_Not", SqlDbType.Int).Value = pdvCta_Not
                                .Parameters.Add("@PdvPag_StaEnv", SqlDbType.Char).Value = "s"
                                .Parameters.Add("@PdvPag_Abr", SqlDbType.Char).Value = pdvCta_Abr
                                .Parameters.Add("@PdvPag_Ord", SqlDbType.Char).Value = Ordenarnota_Pag
                                .Parameters.Add("@PdvPag_Loc", SqlDbType.Char).Value = pdvCta_Loc
                                .Parameters.Add("@PdvPag_Plu", SqlDbType.Char).Value = plu
                                .Parameters.Add("@PdvPag_NomL", SqlDbType.Char).Value = nomLargo
                                .Parameters.Add("@PdvPag_NomC", SqlDbType.Char).Value = nomCorto
                                .Parameters.Add("@PdvPag_Imp", SqlDbType.Decimal).Value = PdvPag_Imp
                                .Parameters.Add("@PdvPag_Pro", SqlDbType.Decimal).Value = 0
                                ' Tca is the value read from dtParams, or 0 when that column is
                                ' missing.
                                .Parameters.Add("@PdvPag_Tca", SqlDbType.Decimal).Value = decPdvPrm_Tca
                                .Parameters.Add("@PdvPag_Nota", SqlDbType.Char).Value = pdvCta_Not.ToString
                                ' Ext holds the negated amount as text with two decimals in the
                                ' current culture, e.g. 150.5 becomes "-150.50".
                                .Parameters.Add("@PdvPag_Ext", SqlDbType.Char).Value = (PdvPag_Imp * -1).ToString("N2")
                                .ExecuteNonQuery()
                                .Parameters.Clear()

                            End With
                        Next
                        sqlCon.Close()
                        mDllMsg = "Pagos Actualizados Correctamente"

                    End Using
                End Using
            Catch ex As Exception
                mDllMsg = "Error al capturar pagos //> " & ex.ToString
                mDllStatus = "4403"
                WriteErrorLog(mDllStatus & " - " & mDllMsg, False, Nothing)
                Return False
            End Try
        End If

        Dim reubicado As Integer = 0
        Dim pdvCtaTab_Cve As Integer
        pdvCtaTab_Cve += 1
        'INSERT PDVCTATAB
        'PDVCTATAB -> PDVCTA -> PDVCDX -> PDVPAG

        'REGISTRA FOLIO DE COMANDA
        Try
            Dim strSql As String
            strSql = "EXEC dbo.sp_FolioCmd"

            Using sqlCon As New SqlConnection(mStrBDPdvConn)

                Using sqlCmd As New SqlCommand(strSql, sqlCon)
                    sqlCmd.CommandType = CommandType.Text

                    sqlCon.Open()
                    ' CInt throws on a DBNull or non-numeric result, which is reported as 4400,
                    ' the same code as a failed account number; only the message tells the two
                    ' apart. This number links the PdvCdxTab lines to the PdvCtaTab row written
                    ' next.
                    pdvCtaTab_Cve = CInt(sqlCmd.ExecuteScalar())

                End Using
            End Using
        Catch ex As Exception
            mDllMsg = "Error al generar folioCmd"
            mDllStatus = "4400"
            WriteErrorLog(mDllStatus & " - " & mDllMsg, False, Nothing)
            Return False
        End Try

        'INSERT PDVCDXTAB
        Try
            Dim strSql As String
            Using sqlCon As New SqlConnection(mStrBDPdvConn)
                sqlCon.Open()
                ' Every line of dtPlus is copied, including the Paypal markers. Their quantity was
                ' reset only in the PdvCdx loop's local variable, so here they are stored as 9998
                ' and 9999.
                For Each dr As DataRow In dtPlus.Rows
                    Dim PdvCdx_Can As Decimal
                    Dim cdxPlu As String = New String(String.Empty)
                    Dim cdxNomLargo As String = New String(String.Empty)
                    Dim cdxVod As String = New String(String.Empty)

                    If dr.Table.Columns.Contains("plu") Then : cdxPlu = dr("plu") : End If
                    If dr.Table.Columns.Contains("cantidad") Then : PdvCdx_Can = dr("cantidad") : End If

                    If idxPlu.TryGetValue(cdxPlu, rwPlu) Then
                        cdxNomLargo = rwPlu(1)
                    Else
                        cdxNomLargo = ""
                    End If

                    ' Convert.ToInt32 rounds halves to even: 2.5 gives 2, 3.5 gives 4 and 1.4
                    ' gives 1.
                    Dim pdvCdx_CanStr As Integer = Convert.ToInt32(PdvCdx_Can)
                    cdxVod = "."

                    strSql = "INSERT INTO PdvCdxTab (PdvCdxTab_Cve, PdvCdxTab_Plu, PdvCdxTab_Can, PdvCdxTab_NomL, PdvCdxTab_Vod, PdvCdxTab_Not) VALUES
                     (@Cve, @Plu, @Can, @NomL, @Vod, @Not)"


                    Using sqlCmd As New SqlCommand(strSql, sqlCon)
                        sqlCmd.Parameters.AddWithValue("@Cve", pdvCtaTab_Cve)
                        sqlCmd.Parameters.AddWithValue("@Plu", cdxPlu)
                        sqlCmd.Parameters.AddWithValue("@Can", pdvCdx_CanStr.ToString)
                        sqlCmd.Parameters.AddWithValue("@NomL", cdxNomLargo)
                        sqlCmd.Parameters.AddWithValue("@Vod", cdxVod)
                        sqlCmd.Parameters.AddWithValue("@Not", pdvCta_Not.ToString)
                        sqlCmd.ExecuteNonQuery()
                    End Using
                Next
                sqlCon.Close()
            End Using

        Catch ex As Exception
            mDllMsg = "Error al insertar cardex //> " & ex.ToString
            mDllStatus = "4407"
            WriteErrorLog(mDllStatus & " - " & mDllMsg, False, Nothing)
            Return False
        End Try

        Dim sqlQuery As String

        'INSERT PDVCTATAB
        Try
            ' With reubicado at 0, the statement that writes PdvCtaTab_Cve from sp_FolioCmd runs.
            If reubicado = 1 Then
                sqlQuery = "INSERT INTO PdvCtaTab (PdvCtaTab_Cta, PdvCtaTab_Emp, PdvCtaTab_Per, PdvCtaTab_Not, PdvCtaTab_Pos, PdvCtaTab_Tip, PdvCtaTab_Sta, PdvCtaTab_Cli, PdvCtaTab_Vta) VALUES
                                        (@Cta, @Emp, @Per, @Not, @Pos, @Tip, @Sta, @Cli, @Vta);
                      SELECT SCOPE_IDENTITY();"
            Else
                sqlQuery = "INSERT INTO PdvCtaTab (PdvCtaTab_Cve, PdvCtaTab_Cta, PdvCtaTab_Emp, PdvCtaTab_Per, PdvCtaTab_Not, PdvCtaTab_Pos, PdvCtaTab_Tip, PdvCtaTab_Sta, PdvCtaTab_Cli, PdvCtaTab_Vta) VALUES
                                        (@Cve, @Cta, @Emp, @Per, @Not, @Pos, @Tip, @Sta, @Cli, @Vta);
                      SELECT SCOPE_IDENTITY();"
            End If

            Try
                Using sqlCon As New SqlConnection(mStrBDPdvConn)
                    sqlCon.Open()
                    Using sqlCmd As New SqlCommand(sqlQuery, sqlCon)
                        sqlCmd.Parameters.AddWithValue("@Cve", pdvCtaTab_Cve)
                        sqlCmd.Parameters.AddWithValue("@Cta", pdvCta_Cta)
                        sqlCmd.Parameters.AddWithValue("@Emp", pdvCta_Abr)
                        sqlCmd.Parameters.AddWithValue("@Per", pdvCta_Per.ToString)
                        sqlCmd.Parameters.AddWithValue("@Not", pdvCta_Not.ToString)
                        sqlCmd.Parameters.AddWithValue("@Pos", pdvCta_Pos)
                        sqlCmd.Parameters.AddWithValue("@Tip", pdvCta_Tip.ToString)
                        sqlCmd.Parameters.AddWithValue("@Sta", ordenarnota_StaEnv)
                        sqlCmd.Parameters.AddWithValue("@Cli", ClaCliente)
                        ' A Nothing mStrPdvTipoVta is written as an empty string.
                        sqlCmd.Parameters.AddWithValue("@Vta", If(pdvCta_TipVxt, String.Empty))
                        ' The SCOPE_IDENTITY result is not read; ExecuteNonQuery only runs the
                        ' insert.
                        sqlCmd.ExecuteNonQuery()
                    End Using
                    sqlCon.Close()
                End Using

            Catch ex As Exception
                mDllMsg = "Error al insertar cuenta //> " & ex.ToString
                mDllStatus = "4408"
                WriteErrorLog(mDllStatus & " - " & mDllMsg, False, Nothing)
                Return False
            End Try

        Catch ex As Exception
            '  ERRO AL INSERTAR ORDEN
            mDllMsg = "Error al insertar cuenta //> " & ex.ToString
            ' The inner Catch already turns database errors into 4408, so this code is left for
            ' exceptions raised outside it.
            mDllStatus = "4409"
            WriteErrorLog(mDllStatus & " - " & mDllMsg, False, Nothing)
            Return False
        End Try

        ' Reached only after every step has succeeded. mDatFecOrdenarNota gets the local order
        ' time, which PostOrder replaces with UTC after this returns.
        blnRes = True
        mDllStatus = "200"
        mDllMsg = "Cuenta registrada correctamente"
        mDatFecOrdenarNota = datHorNota
        ' The success log line holds the status, the message, the request's note and the padded
        ' account number.
        WriteLog(mDllStatus & " - " & mDllMsg & " - " & strNotaOrden & " - " & pdvCta_Cta, 0, Nothing)
        Return blnRes
    End Function

#End Region


End Class
