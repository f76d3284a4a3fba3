' Looks up point-of-sale accounts from QR data and charges one open note of an account to a gift
' certificate or a reward card, answering each request with indented JSON. A QR string starts with
' a six-character account pointer followed by an eight-digit ddMMyyyy ticket date, and both QR
' entry points load the account only when that date equals the sales date read from PdvPrm.
' GetTicketInfoList splits the account into one cuentaPos per note. PostPagoCard finds the
' requested note in that list, checks that it is open, checks that the card is not already stored
' on an open account and that its balance covers the charge, then writes the card onto the
' account. Text comparison mode makes the string comparisons in this file case-insensitive.
Option Compare Text

Imports System.Data.SqlClient
Imports System.Globalization
Imports Newtonsoft.Json


''' <summary>
''' Declares no fields of its own; request context, connection string, status and message are read
''' from and written to the Vars fields.
''' </summary>
Public Class Pdv_PagosCertRec

#Region "impSysCopy"

    ''' <summary>
    ''' Returns the notes of the account named by the QR data as JSON. The status is 200 when at
    ''' least one note was found, 404 when none was, and 5000 with the exception message when
    ''' parsing or loading throws. Every outcome is written to the cardex with the raw QR data as
    ''' its detail.
    ''' </summary>
    Public Async Function GetTicketInfo(ByVal qrdata As String, ByVal strGUID As String, ByVal ip As String, ByVal uri As String, ByVal userid As String, ByVal username As String, ByVal method As String) As Task(Of String)
        Dim strJSON As String = ""
        Dim ticketResponse As New TicketResponse()
        ticketResponse.status = 500

        ' Copies the caller's context into Vars before the config read, so these values are
        ' already set when the config read, the database calls and the cardex entry run.
        Vars.mStrGUID = strGUID
        Vars.mIp = ip
        Vars.mStrUri = uri
        Vars.mStrUserid = userid
        Vars.mStrUsername = username

        ' A failed config read is logged and reported as 5000, but the lookup still runs, and its
        ' own status replaces 5000 in the response and in Vars.
        If Await SubsFunc_Generic.ReadCFGJSONFile(False, "", False) = False Then
            SubsFunc_Generic.WriteErrorLog(Vars.mDllStatus & " - " & Vars.mDllMsg, False, Nothing)
            Vars.mDllStatus = "5000"
            ticketResponse.status = 5000
            ticketResponse.msg = Vars.mDllMsg
        End If

        Try
            ' Starts empty, so a ticket from another day, which skips the load below, ends as 404.
            Dim listcuentaPos As List(Of cuentaPos) = New List(Of cuentaPos)
            Dim ptr As String

            ' The first six characters are the account pointer; for example, QR data beginning
            ' "000123" gives "000123", which the queries convert to 123 with CInt.
            ptr = qrdata.Substring(0, 6)

            ' Characters 6 to 13 hold the ticket date as day, month and four-digit year; a shorter
            ' string or any other layout throws, and the catch turns that into 5000.
            Dim ticketDateFromQrData = DateTime.ParseExact(qrdata.Substring(6, 8), "ddMMyyyy", CultureInfo.InvariantCulture)
            Dim salesDate = Await GetBDPdvSalesDate()

            ' GetBDPdvSalesDate returns 1/1/2000 when it cannot read a date, so a read failure
            ' also ends in 404 unless the ticket carries that date.
            If ticketDateFromQrData = salesDate Then
                Dim strTicketJson As String = Await GetTicketInfoList(ptr)
                ' GetTicketInfoList returns "[]" when the pointer has no account row or when its
                ' load fails, so the deserialized list is never Nothing here.
                listcuentaPos = JsonConvert.DeserializeObject(Of List(Of cuentaPos))(strTicketJson)
            End If

            ' The list is sent even when empty, so a 404 response carries an empty ticket array.
            ticketResponse.ticket = listcuentaPos
            ticketResponse.status = -1

            ' The list holds one entry per note; any count above zero counts as found.
            If listcuentaPos.Count > 0 Then
                ticketResponse.msg = "Ok"
                ticketResponse.status = 200
                Vars.mDllMsg = " Found"
            Else
                ticketResponse.msg = "Not Found"
                ticketResponse.status = 404
                Vars.mDllMsg = ticketResponse.msg
            End If

            ' Stores the final numeric status in Vars, so the cardex entry below records 200 or
            ' 404.
            Vars.mDllStatus = ticketResponse.status

        Catch ex As Exception
            SubsFunc_Generic.WriteErrorLog("GetTicketInfo - " & ex.Message, False, ex)
            Vars.mDllStatus = "5000"
            ticketResponse.status = 5000
            ticketResponse.msg = ex.Message
        End Try

        ' This runs on every path, including the exception path, and it logs the QR data rather
        ' than the response.
        SubsFunc.AddToCardex(uri, method, Vars.mDllStatus, Vars.mDllMsg, userid, username, qrdata)
        strJSON = JsonConvert.SerializeObject(ticketResponse, Formatting.Indented).ToString()
        Return strJSON
    End Function

    ''' <summary>
    ''' Charges one note of the account named by the QR data to a card, with type 0 selecting a gift
    ''' certificate and type 1 a reward card, and answers with JSON holding status, message, account
    ''' and charge. The checks run in a fixed order and the first one that fails returns at once:
    ''' card already in use, sales date unreadable, ticket not from the sales day, note missing,
    ''' note closed, server data unavailable, balance too low, account update failed. Only when
    ''' every check passes is the card written to the account and "Autorizado." returned with status
    ''' 200.
    ''' </summary>
    Public Async Function PostPagoCard(ByVal card As String, ByVal qrdata As String, ByVal note As String, ByVal strGUID As String, ByVal type As Integer, ByVal ip As String, ByVal uri As String, ByVal userid As String, ByVal username As String, ByVal method As String) As Task(Of String)
        Dim pagoCRResponse As PagoCertRecResponse
        Dim salesDate As Date
        Dim qrdateTicket As Date
        Dim _note As String
        _note = note

        Vars.mStrGUID = strGUID
        Vars.mIp = ip
        Vars.mStrUri = uri
        Vars.mStrUserid = userid
        Vars.mStrUsername = username

        Dim _itemId As Integer
        Dim listCuenta As List(Of cuentaPos) = New List(Of cuentaPos)
        Dim tempCuentaPos As cuentaPos = New cuentaPos


        ' The operation name in Vars follows the card type; any other type value leaves the
        ' previous name in place.
        If type = 0 Then
            Vars.mGC = "PostPagoCertificado"
        ElseIf type = 1 Then
            Vars.mGC = "PostPagoRecompensa"
        End If

        ' A failed config read is only logged here; processing continues and the response status
        ' comes from the checks below.
        If Await SubsFunc_Generic.ReadCFGJSONFile(False, "", False) = False Then
            SubsFunc_Generic.WriteErrorLog(Vars.mDllStatus & " - " & Vars.mDllMsg, False, Nothing)
            Vars.mDllStatus = "5000"
        End If

        pagoCRResponse = New PagoCertRecResponse()
        pagoCRResponse.QRData = qrdata
        pagoCRResponse.card = card
        ' Every status change below is followed by a Return, so an exception raised by any check
        ' leaves 400 here, and the catch copies that 400 into Vars for the cardex.
        pagoCRResponse.status = "400"

        Try
            ' Assigning the note text to an Integer converts it, so a note that cannot be read as
            ' a number throws here and the request ends in the catch with status 400.
            _itemId = _note
            Dim saldo As Decimal
            ' The pointer is the first six QR characters, as in GetTicketInfo; a QR string shorter
            ' than 14 characters throws on these Substring calls.
            Dim tempPtr As String = qrdata.Substring(0, 6)

            qrdateTicket = DateTime.ParseExact(qrdata.Substring(6, 8), "ddMMyyyy", CultureInfo.InvariantCulture)
            salesDate = Await GetBDPdvSalesDate()

            Dim tempCertificado As New GiftCard
            Dim tempRecompensa As New RewardCard

            ' Refuses a card that is already stored on an open account row. CheckCardUse also
            ' answers True when its query fails, so a lookup error is refused in the same way.
            If Await CheckCardUse(card, type) = True Then
                pagoCRResponse.status = "404"
                pagoCRResponse.msg = "Tarjeta en proceso de transaccion."
                Return JsonConvert.SerializeObject(pagoCRResponse, Formatting.Indented).ToString()
            End If

            ' 1/1/2000 is what GetBDPdvSalesDate returns when it found no date in PdvPrm or could
            ' not read it, so it is treated as an internal error rather than as a real sales day.
            If salesDate = #1/1/2000# Then
                pagoCRResponse.status = "500"
                pagoCRResponse.msg = "Error Interno."
                Return JsonConvert.SerializeObject(pagoCRResponse, Formatting.Indented).ToString()
            End If

            ' Only tickets of the current sales day are loaded. In the note list that
            ' GetTicketInfoList builds, each note's subTotal and iva count only the detail lines
            ' marked '.'.
            If qrdateTicket = salesDate Then
                Dim strJson As String = Await GetTicketInfoList(tempPtr)
                listCuenta = JsonConvert.DeserializeObject(Of List(Of cuentaPos))(strJson)
            Else
                pagoCRResponse.status = "404"
                pagoCRResponse.msg = "Error en datos."

                Return JsonConvert.SerializeObject(pagoCRResponse, Formatting.Indented).ToString()
            End If

            ' Takes the first entry whose nota equals the note argument. The result is Nothing
            ' when the list is empty or the number is not one of the account's notes, and the next
            ' check answers "Nota no existe." in that case.
            tempCuentaPos = listCuenta.Find(Function(p) p.nota = _note)

            'Buscar y validar nota
            If IsNothing(tempCuentaPos) Then
                pagoCRResponse.status = "404"
                pagoCRResponse.msg = "Nota no existe."
                Return JsonConvert.SerializeObject(pagoCRResponse, Formatting.Indented).ToString()
            End If

            ' Three conditions count as closed: nothing left to charge on the note, a web status
            ' other than "0" together with a nonzero folio, or an open flag of "1". An earlier
            ' authorised payment writes 2 or 3 into the account's web status, so once the account
            ' also has a folio, every note of that account is reported closed.
            If tempCuentaPos.subTotal = 0 Then
                pagoCRResponse.status = "404"
                pagoCRResponse.msg = "Nota ya cerrada."
                Return JsonConvert.SerializeObject(pagoCRResponse, Formatting.Indented).ToString()
            ElseIf tempCuentaPos.statusWeb <> "0" AndAlso tempCuentaPos.folio <> 0 Then
                pagoCRResponse.status = "404"
                pagoCRResponse.msg = "Nota ya cerrada."
                Return JsonConvert.SerializeObject(pagoCRResponse, Formatting.Indented).ToString()
            ElseIf tempCuentaPos.statusAbierto = "1" Then
                pagoCRResponse.status = "404"
                pagoCRResponse.msg = "Nota ya cerrada."
                Return JsonConvert.SerializeObject(pagoCRResponse, Formatting.Indented).ToString()
            End If

            ' The card balance lookups below run only after this returns True; False stops the
            ' payment as an internal error.
            If Not Await SubsFunc.GetPdvSqlServerDataAsync() Then
                pagoCRResponse.status = "500"
                pagoCRResponse.msg = "Error Interno."
                Return JsonConvert.SerializeObject(pagoCRResponse, Formatting.Indented).ToString()
            End If

            ' Reads the card's balance according to type; for a type other than 0 or 1 neither
            ' lookup runs and saldo keeps its default of zero.
            If type = 0 Then
                tempCertificado = Await Pdv_CertRec.GetGiftCardData(card, 1, True)
                saldo = tempCertificado.balance
            ElseIf type = 1 Then
                tempRecompensa = Await Pdv_CertRec.GetRewardCardData(card, 1)
                saldo = tempRecompensa.balance
            End If

            'Verificar si alcanza el pago
            If saldo < tempCuentaPos.subTotal + tempCuentaPos.iva Then
                ' The charge is the note's subTotal plus iva. For example, a subTotal of 100 plus
                ' an iva of 16 needs a balance of at least 116, so a balance of 115.99 lands here
                ' and exactly 116 passes.
                pagoCRResponse.status = "400"
                pagoCRResponse.msg = "Saldo insuficiente."
                pagoCRResponse.account = tempCuentaPos.cuenta
                pagoCRResponse.charge = tempCuentaPos.subTotal + tempCuentaPos.iva
                Return JsonConvert.SerializeObject(pagoCRResponse, Formatting.Indented).ToString()
            End If

            ' No amount is taken from the card in this method; the update only stores the card on
            ' the whole account row and sets its web status, and CheckCardUse later finds that
            ' row. The six-character pointer text is converted to the Integer parameter, so
            ' "000123" becomes 123.
            Dim accounUpdateStatus As Boolean = Await UpdateAccountGiftCardReward(tempPtr, card, type)

            ' False means the update threw; the response still carries the account and the charge
            ' that was refused.
            If accounUpdateStatus = False Then
                pagoCRResponse.status = "500"
                pagoCRResponse.msg = "Error en trasaccion."
                pagoCRResponse.account = tempCuentaPos.cuenta
                pagoCRResponse.charge = tempCuentaPos.subTotal + tempCuentaPos.iva

                Return JsonConvert.SerializeObject(pagoCRResponse, Formatting.Indented).ToString()
            End If

            pagoCRResponse.status = "200"
            pagoCRResponse.msg = "Autorizado."
            pagoCRResponse.account = tempCuentaPos.cuenta
            ' The charge reported back is the same subTotal plus iva that was compared with the
            ' balance.
            pagoCRResponse.charge = tempCuentaPos.subTotal + tempCuentaPos.iva
            Vars.mDllStatus = pagoCRResponse.status
            Vars.mDllMsg = pagoCRResponse.msg

        Catch ex As Exception
            ' The returned JSON carries status 400 and no message, while Vars and therefore the
            ' cardex get the exception message.
            SubsFunc_Generic.WriteErrorLog("PostPagoCard - ", False, ex)
            Vars.mDllStatus = pagoCRResponse.status
            Vars.mDllMsg = ex.Message
        End Try

        ' Every earlier Return skips this, so only the authorised and exception paths reach the
        ' cardex. Both paths set Vars.mDllStatus and Vars.mDllMsg to this payment's outcome.
        SubsFunc.AddToCardex(uri, method, Vars.mDllStatus, Vars.mDllMsg, userid, username, JsonConvert.SerializeObject(pagoCRResponse, Formatting.Indented).ToString())
        Return JsonConvert.SerializeObject(pagoCRResponse, Formatting.Indented).ToString()

    End Function

    ''' <summary>
    ''' Loads one account by pointer as a single-element JSON list. Every detail line and payment of
    ''' the account is attached regardless of note, plus the matching customer rows when the account
    ''' has a customer number. Returns "[]" when no account row exists or when any query or the
    ''' pointer conversion fails, because the result is serialized only after all loads finish.
    ''' </summary>
    Public Async Function GetTicketInfo(ptr As String) As Task(Of String)

        Dim listcuentaPos As New List(Of cuentaPos)
        Dim listcardexPlus As New List(Of cardexPlus)
        Dim listcardexPagos As New List(Of cardexPagos)
        Dim listcardexClientes As New List(Of cardexClientes)

        Dim strSQL As String
        Dim dsMain As New DataTable
        Dim dsDetail As New DataTable
        Dim dsPagos As New DataTable
        Dim dsClientes As New DataTable
        Dim strJSON As String = JsonConvert.SerializeObject(listcuentaPos).ToString()

        Try
            strSQL = "
SELECT
    PdvCta.PdvCta_Con AS id,
    (RTRIM(PdvCta.PdvCta_Hor)) AS hora,
    PdvCta.PdvCta_Fec AS fecha,
    (RTRIM(PdvCta.PdvCta_Pos)) AS pos,
    (RTRIM(PdvCta.PdvCta_Cta)) AS cuenta,
    PdvCta.PdvCta_Per AS personas,
    PdvCta.PdvCta_Not AS notas,
    (RTRIM(PdvCta.PdvCta_Abr)) AS abre,
    (RTRIM(PdvCta.PdvCta_Cla)) AS clasificacion,
    (RTRIM(PdvCta.PdvCta_Cli)) AS numCliente,
    PdvCta.PdvCta_Sub AS subTotal,
    PdvCta.PdvCta_Iva AS iva,
    PdvCta.PdvCta_Cre AS credito,
    PdvCta.PdvCta_Cam AS cambio,
    (RTRIM(PdvCta.PdvCta_Caj)) AS cajero,
    PdvCta.PdvCta_Fol AS folio,
    (RTRIM(PdvCta.PdvCta_Loc)) AS localizacion,
    (RTRIM(PdvCta.PdvCta_Hrc)) AS horaCobro,
    (RTRIM(PdvCta.PdvCta_Sta)) AS status,
    PdvCta.PdvCta_Env AS envio,
    (RTRIM(PdvCta.PdvCta_NomCta)) AS nombreCuenta,
    PdvCta.PdvCta_NumImp AS numeroImpresiones,
    (RTRIM(PdvCta.PdvCta_TipVxt)) AS tipoVenta,
    (RTRIM(PdvCta.PdvCta_StaAbi)) AS statusAbierto,
    PdvCta.PdvCta_Pro AS propina,
    PdvCta.PdvCta_91 AS pagos91,
    PdvCta.PdvCta_92 AS pagos92,
    PdvCta.PdvCta_93 AS pagos93,
    PdvCta.PdvCta_94 AS pagos94,
    PdvCta.PdvCta_95 AS pagos95,
    PdvCta.PdvCta_96 AS pagos96,
    PdvCta.PdvCta_97 AS pagos97,
    PdvCta.PdvCta_98 AS pagos98,
    PdvCta.PdvCta_99 AS pagos99,
    (RTRIM(PdvCta.PdvCta_FolTxt)) AS folioTxt,
    PdvCta.PdvCta_Dia AS dia,
    PdvCta.PdvCta_Tip AS tipo,
    PdvCta.PdvCta_Hom AS hombres,
    (RTRIM(PdvCta.PdvCta_Fwd)) AS forward,
    (RTRIM(PdvCta.PdvCta_Nota)) AS nota,
    (RTRIM(PdvCta.PdvCta_StaEsEfe)) AS statusEntradasSalidasEfectivo,
    (RTRIM(PdvCta.PdvCta_NumPro)) AS numeroPromotor,
    PdvCta.PdvCta_SubCalc AS subCalculado,
    PdvCta.PdvCta_IvaCalc AS ivaCalculado,
    PdvCta.PdvCta_StaWeb AS statusWeb,
    PdvCta.PdvCta_FecImp AS fechaImpresion,
    (RTRIM(PdvCta.PdvCta_TarCer)) AS tarjetaCertificado,
    PdvCta.PdvCta_SalCer AS saldoCertificado,
    PdvCta.PdvCta_PagCer AS pagoCertificado,
    (RTRIM(PdvCta.PdvCta_TarPun)) AS tarjetaPuntos,
    PdvCta.PdvCta_SalPun AS saldoPuntos,
    (RTRIM(PdvCta.PdvCta_StaMan)) AS statusMPdv
FROM
    dbo.PdvCta
WHERE
    PdvCta.PdvCta_Con = @ptr"

            ' Each query opens its own connection. The adapter opens and closes that connection
            ' during Fill, and Fill runs on a worker thread through Task.Run because the adapter
            ' has no async fill.
            Using cnn = New SqlConnection(Vars.mStrBDPdvConn)

                Using cmd = New SqlCommand(strSQL, cnn)
                    cmd.CommandType = CommandType.Text
                    ' AddWithValue first creates the parameter with the enum as its value; the
                    ' next line replaces that value with the pointer as an integer, so a
                    ' non-numeric pointer throws into the catch.
                    cmd.Parameters.AddWithValue("@ptr", DbType.Int32)
                    cmd.Parameters("@ptr").Value = CInt(ptr)

                    Using adapter = New SqlDataAdapter(cmd)
                        Await Task.Run(Function() adapter.Fill(dsMain))
                    End Using

                End Using

            End Using

            ' Without an account row nothing else is queried and "[]" is returned.
            If dsMain.Rows.Count = 0 Then
                Return strJSON
            End If

            ' Detail lines are fetched by pointer alone, so the lines of all notes end up in one
            ' list.
            strSQL = "
SELECT
    PdvCdx.PdvCdx_Cve AS id,
    PdvCdx.PdvCdx_Ptr AS pointer,
    (RTRIM(PdvCdx.PdvCdx_Hor)) AS hora,
    PdvCdx.PdvCdx_Fec AS fecha,
    (RTRIM(PdvCdx.PdvCdx_Pos)) AS pos,
    (RTRIM(PdvCdx.PdvCdx_Cta)) AS cuenta,
    PdvCdx.PdvCdx_Not AS notas,
    (RTRIM(PdvCdx.PdvCdx_StaEnv)) AS statusEnviado,
    PdvCdx.PdvCdx_Can AS cantidad,
    PdvCdx.PdvCdx_Uni AS unitario,
    PdvCdx.PdvCdx_Sub AS subTotal,
    (RTRIM(PdvCdx.PdvCdx_Vod)) AS _void,
    (RTRIM(PdvCdx.PdvCdx_GteCanc)) AS gerenteCancela,
    (RTRIM(PdvCdx.PdvCdx_HorCanc)) AS horaCancela,
    (RTRIM(PdvCdx.PdvCdx_Plu)) AS plu,
    PdvCdx.PdvCdx_Iva AS iva,
    (RTRIM(PdvCdx.PdvCdx_Abr)) AS abre,
    (RTRIM(PdvCdx.PdvCdx_Ord)) AS ordena,
    (RTRIM(PdvCdx.PdvCdx_Loc)) AS localizacion,
    (RTRIM(PdvCdx.PdvCdx_Mca)) AS motivoCancelacion,
    (RTRIM(PdvCdx.Pdvcdx_Reo)) AS reordenar,
    PdvCdx.PdvCdx_NomL AS nombreLargo,
    (RTRIM(PdvCdx.PdvCdx_NomC)) AS nombreCorto,
    (RTRIM(PdvCdx.PdvCdx_VodImp)) AS impresionCancela,
    (RTRIM(PdvCdx.PdvCdx_StaAbi)) AS statusAbierto,
    (RTRIM(PdvCdx.PdvCdx_Fwd)) AS forward,
    (RTRIM(PdvCdx.PdvCdx_Sku)) AS sku,
    (RTRIM(PdvCdx.PdvCdx_NumVen)) AS numVendedor,
    PdvCdx.PdvCdx_Bono AS bono,
    (RTRIM(PdvCdx.PdvCdx_StaCort)) AS statusCorte,
    (RTRIM(PdvCdx.PdvCdx_TabIva)) AS tablaIva,
    PdvCdx.PdvCdx_SubCalc AS subCalculado,
    PdvCdx.PdvCdx_IvaCalc AS ivaCalculado,
    PdvCdx.PdvCdx_DscCalc AS dscCalculado
FROM
    dbo.PdvCdx
WHERE
    PdvCdx.PdvCdx_Ptr = @ptr"

            Using cnn = New SqlConnection(Vars.mStrBDPdvConn)

                Using cmd = New SqlCommand(strSQL, cnn)
                    cmd.CommandType = CommandType.Text

                    cmd.Parameters.AddWithValue("@ptr", DbType.Int32)
                    cmd.Parameters("@ptr").Value = CInt(ptr)

                    Using adapter = New SqlDataAdapter(cmd)
                        Await Task.Run(Function() adapter.Fill(dsDetail))
                    End Using

                End Using

            End Using

            ' ----------------------------------------------------------------------------------------------------------
            ' Llenar datatable ptrPagos
            ' ---------------------------------------------------------------------------------------------------------- 
            strSQL = "
SELECT
    PdvPag.PdvPag_Con AS id,
    PdvPag.PdvPag_Ptr AS pointer,
    (RTRIM(PdvPag.PdvPag_Hor)) AS hora,
    PdvPag.PdvPag_Fec AS fecha,
    (RTRIM(PdvPag.PdvPag_Pos)) AS pos,
    (RTRIM(PdvPag.PdvPag_Cta)) AS cuenta,
    PdvPag.PdvPag_Not AS notas,
    (RTRIM(PdvPag.PdvPag_StaEnv)) AS statusEnviado,
    (RTRIM(PdvPag.PdvPag_Abr)) AS abre,
    (RTRIM(PdvPag.PdvPag_Ord)) AS ordena,
    (RTRIM(PdvPag.PdvPag_Loc)) AS localizacion,
    (RTRIM(PdvPag.PdvPag_Plu)) AS plu,
    (RTRIM(PdvPag.PdvPag_NomL)) AS nombreLargo,
    (RTRIM(PdvPag.PdvPag_NomC)) AS nombreCorto,
    PdvPag.PdvPag_Imp AS importe,
    PdvPag.PdvPag_Pro AS propina,
    PdvPag.PdvPag_Tca AS tipoCambio,
    (RTRIM(PdvPag.PdvPag_Nota)) AS nota,
    (RTRIM(PdvPag.PdvPag_Ext)) AS ext
FROM
    dbo.PdvPag
WHERE
    PdvPag.PdvPag_Ptr = @ptr"

            Using cnn = New SqlConnection(Vars.mStrBDPdvConn)

                Using cmd = New SqlCommand(strSQL, cnn)
                    cmd.CommandType = CommandType.Text

                    cmd.Parameters.AddWithValue("@ptr", DbType.Int32)
                    cmd.Parameters("@ptr").Value = CInt(ptr)

                    Using adapter = New SqlDataAdapter(cmd)
                        Await Task.Run(Function() adapter.Fill(dsPagos))
                    End Using

                End Using

            End Using
            ' ---------------------------------------------------------------------------------------------------------- 

            Dim _nc As Object = dsMain.Rows(0)("numCliente")

            ' The customer number comes from the account row. The customer query runs only when
            ' that number is not NULL; otherwise the clientes list stays empty.
            If Not IsDBNull(_nc) Then

                strSQL = "
SELECT
    (RTRIM(PdvCli.PdvCli_Cve)) AS id,
    (RTRIM(PdvCli.PdvCli_Nom)) AS nombre,
    (RTRIM(PdvCli.PdvCli_Dom)) AS domicilio,
    (RTRIM(PdvCli.PdvCli_Col)) AS colonia,
    (RTRIM(PdvCli.PdvCli_Ciu)) AS ciudad,
    (RTRIM(PdvCli.PdvCli_Cp)) AS codigoPostal,
    (RTRIM(PdvCli.PdvCli_Email)) AS email,
    (RTRIM(PdvCli.PdvCli_Tel)) AS telefono,
    (RTRIM(PdvCli.PdvCli_Cel)) AS movil,
    (RTRIM(PdvCli.PdvCli_Vec)) AS vector,
    PdvCli.PdvCli_FecAlt AS fechaAlta,
    (RTRIM(PdvCli.PdvCli_Lin1)) AS linea1,
    (RTRIM(PdvCli.PdvCli_Lin2)) AS linea2,
    (RTRIM(PdvCli.PdvCli_Lin3)) AS linea3,
    (RTRIM(PdvCli.PdvCli_Lin4)) AS linea4,
    (RTRIM(PdvCli.PdvCli_StaCre)) AS statusCredito,
    PdvCli.PdvCli_MaxCreDia AS maxCreditoDia,
    PdvCli.PdvCli_MaxCreMes AS maxCreditoMes,
    PdvCli.PdvCli_MaxCreAno AS maxCreditoAnio
FROM
    dbo.PdvCli
WHERE
    PdvCli.PdvCli_Cve = @numCliente"

                Using cnn = New SqlConnection(Vars.mStrBDPdvConn)

                    Using cmd = New SqlCommand(strSQL, cnn)
                        cmd.CommandType = CommandType.Text

                        cmd.Parameters.AddWithValue("@numCliente", DbType.String)
                        cmd.Parameters("@numCliente").Value = _nc

                        Using adapter = New SqlDataAdapter(cmd)
                            Await Task.Run(Function() adapter.Fill(dsClientes))
                        End Using

                    End Using

                End Using

            End If

            ' Mapping happens only after every query has succeeded, so any failure leaves strJSON
            ' at "[]". All child lists are attached to the first account entry only.
            listcuentaPos = SubsFunc_Generic.DataTable_To_ListOf_v3(Of cuentaPos)(dsMain)
            listcardexPlus = SubsFunc_Generic.DataTable_To_ListOf_v3(Of cardexPlus)(dsDetail)
            listcardexPagos = SubsFunc_Generic.DataTable_To_ListOf_v3(Of cardexPagos)(dsPagos)
            listcardexClientes = SubsFunc_Generic.DataTable_To_ListOf_v3(Of cardexClientes)(dsClientes)

            listcuentaPos(0).pagos = listcardexPagos
            listcuentaPos(0).plus = listcardexPlus
            listcuentaPos(0).clientes = listcardexClientes

            strJSON = JsonConvert.SerializeObject(listcuentaPos).ToString()

        Catch ex As Exception
            SubsFunc_Generic.WriteErrorLog("GetTicketInfo //> " & ex.Message, False, ex)
        End Try

        Return strJSON
    End Function
    ''' <summary>
    ''' Loads one account by pointer and returns it as a JSON list with one cuentaPos per note. Each
    ''' entry carries the account's header fields, the detail lines and payments of that note alone,
    ''' and the account's customer rows. For each note, subTotal and iva are recomputed from the
    ''' detail lines marked '.' in the void column, replacing the account totals. Returns "[]" when
    ''' the account row is missing or when any query or conversion fails, because the list is
    ''' serialized only after the loop ends.
    ''' </summary>
    Public Async Function GetTicketInfoList(ptr As String) As Task(Of String)

        Dim listcardexPlus As New List(Of cardexPlus)
        Dim listcardexPagos As New List(Of cardexPagos)
        Dim listcardexClientes As New List(Of cardexClientes)

        Dim listCuenta As New List(Of cuentaPos)
        Dim tempCuenta As New cuentaPos

        Dim strSQL As String
        Dim dsMain As New DataTable
        Dim dsDetail As New DataTable
        Dim dsPagos As New DataTable
        Dim dsClientes As New DataTable
        Dim strJSON As String = JsonConvert.SerializeObject(listCuenta).ToString()
        Dim notaCount As Integer = 0
        Dim count As Integer = 0

        Try
            strSQL = "
SELECT
    PdvCta.PdvCta_Con AS id,
    (RTRIM(PdvCta.PdvCta_Hor)) AS hora,
    PdvCta.PdvCta_Fec AS fecha,
    (RTRIM(PdvCta.PdvCta_Pos)) AS pos,
    (RTRIM(PdvCta.PdvCta_Cta)) AS cuenta,
    PdvCta.PdvCta_Per AS personas,
    PdvCta.PdvCta_Not AS notas,
    (RTRIM(PdvCta.PdvCta_Abr)) AS abre,
    (RTRIM(PdvCta.PdvCta_Cla)) AS clasificacion,
    (RTRIM(PdvCta.PdvCta_Cli)) AS numCliente,
    PdvCta.PdvCta_Sub AS subTotal,
    PdvCta.PdvCta_Iva AS iva,
    PdvCta.PdvCta_Cre AS credito,
    PdvCta.PdvCta_Cam AS cambio,
    (RTRIM(PdvCta.PdvCta_Caj)) AS cajero,
    PdvCta.PdvCta_Fol AS folio,
    (RTRIM(PdvCta.PdvCta_Loc)) AS localizacion,
    (RTRIM(PdvCta.PdvCta_Hrc)) AS horaCobro,
    (RTRIM(PdvCta.PdvCta_Sta)) AS status,
    PdvCta.PdvCta_Env AS envio,
    (RTRIM(PdvCta.PdvCta_NomCta)) AS nombreCuenta,
    PdvCta.PdvCta_NumImp AS numeroImpresiones,
    (RTRIM(PdvCta.PdvCta_TipVxt)) AS tipoVenta,
    (RTRIM(PdvCta.PdvCta_StaAbi)) AS statusAbierto,
    PdvCta.PdvCta_Pro AS propina,
    PdvCta.PdvCta_91 AS pagos91,
    PdvCta.PdvCta_92 AS pagos92,
    PdvCta.PdvCta_93 AS pagos93,
    PdvCta.PdvCta_94 AS pagos94,
    PdvCta.PdvCta_95 AS pagos95,
    PdvCta.PdvCta_96 AS pagos96,
    PdvCta.PdvCta_97 AS pagos97,
    PdvCta.PdvCta_98 AS pagos98,
    PdvCta.PdvCta_99 AS pagos99,
    (RTRIM(PdvCta.PdvCta_FolTxt)) AS folioTxt,
    PdvCta.PdvCta_Dia AS dia,
    PdvCta.PdvCta_Tip AS tipo,
    PdvCta.PdvCta_Hom AS hombres,
    (RTRIM(PdvCta.PdvCta_Fwd)) AS forward,
    (RTRIM(PdvCta.PdvCta_Nota)) AS nota,
    (RTRIM(PdvCta.PdvCta_StaEsEfe)) AS statusEntradasSalidasEfectivo,
    (RTRIM(PdvCta.PdvCta_NumPro)) AS numeroPromotor,
    PdvCta.PdvCta_SubCalc AS subCalculado,
    PdvCta.PdvCta_IvaCalc AS ivaCalculado,
    PdvCta.PdvCta_StaWeb AS statusWeb,
    PdvCta.PdvCta_FecImp AS fechaImpresion,
    (RTRIM(PdvCta.PdvCta_TarCer)) AS tarjetaCertificado,
    PdvCta.PdvCta_SalCer AS saldoCertificado,
    PdvCta.PdvCta_PagCer AS pagoCertificado,
    (RTRIM(PdvCta.PdvCta_TarPun)) AS tarjetaPuntos,
    PdvCta.PdvCta_SalPun AS saldoPuntos,
    (RTRIM(PdvCta.PdvCta_StaMan)) AS statusMPdv
FROM
    dbo.PdvCta
WHERE
    PdvCta.PdvCta_Con = @ptr"

            ' Uses the same account query and Fill pattern as GetTicketInfo(ptr); a non-numeric
            ' pointer throws on CInt and the result is "[]".
            Using cnn = New SqlConnection(Vars.mStrBDPdvConn)

                Using cmd = New SqlCommand(strSQL, cnn)
                    cmd.CommandType = CommandType.Text
                    cmd.Parameters.AddWithValue("@ptr", DbType.Int32)
                    cmd.Parameters("@ptr").Value = CInt(ptr)

                    Using adapter = New SqlDataAdapter(cmd)
                        Await Task.Run(Function() adapter.Fill(dsMain))
                    End Using

                End Using

            End Using

            ' Without an account row no notes are built and "[]" is returned.
            If dsMain.Rows.Count = 0 Then
                Return strJSON
            End If

            ' Notas gives the number of notes the account is split into, and zero is treated as a
            ' single note. For example, Notas 3 gives notaCount 2, and the loop runs for notes 1,
            ' 2 and 3; Notas 0 gives one pass.
            Dim tempNotaCount As Integer = dsMain.Rows(0)("Notas")

            If tempNotaCount = 0 Then tempNotaCount = 1

            notaCount = tempNotaCount - 1

            While count <= notaCount
                Dim tempNota As Integer = count + 1

                ' When Notas is zero, that single pass uses the account's own Nota value instead
                ' of 1.
                If dsMain.Rows(0)("Notas") = 0 Then
                    tempNota = dsMain.Rows(0)("Nota")
                End If

                ' Fresh tables on each pass, because Fill appends to an existing table and would
                ' otherwise mix in rows of earlier notes.
                dsDetail = New DataTable()
                dsPagos = New DataTable()
                dsClientes = New DataTable()

                ' Each note gets its own cuentaPos, with the header fields of the single account
                ' row copied over and DBNull turned into Nothing.
                tempCuenta = New cuentaPos()

                If IsDBNull(dsMain.Rows(0)("abre")) Then tempCuenta.abre = Nothing Else tempCuenta.abre = dsMain.Rows(0)("abre")
                If IsDBNull(dsMain.Rows(0)("cajero")) Then tempCuenta.cajero = Nothing Else tempCuenta.cajero = dsMain.Rows(0)("cajero")
                If IsDBNull(dsMain.Rows(0)("cambio")) Then tempCuenta.cambio = Nothing Else tempCuenta.cambio = dsMain.Rows(0)("cambio")
                If IsDBNull(dsMain.Rows(0)("clasificacion")) Then tempCuenta.clasificacion = Nothing Else tempCuenta.clasificacion = dsMain.Rows(0)("clasificacion")
                If IsDBNull(dsMain.Rows(0)("credito")) Then tempCuenta.credito = Nothing Else tempCuenta.credito = dsMain.Rows(0)("credito")
                If IsDBNull(dsMain.Rows(0)("cuenta")) Then tempCuenta.cuenta = Nothing Else tempCuenta.cuenta = dsMain.Rows(0)("cuenta")
                If IsDBNull(dsMain.Rows(0)("propina")) Then tempCuenta.propina = Nothing Else tempCuenta.propina = dsMain.Rows(0)("propina")
                If IsDBNull(dsMain.Rows(0)("status")) Then tempCuenta.status = Nothing Else tempCuenta.status = dsMain.Rows(0)("status")

                If IsDBNull(dsMain.Rows(0)("dia")) Then tempCuenta.dia = Nothing Else tempCuenta.dia = dsMain.Rows(0)("dia")
                If IsDBNull(dsMain.Rows(0)("envio")) Then tempCuenta.envio = Nothing Else tempCuenta.envio = dsMain.Rows(0)("envio")
                If IsDBNull(dsMain.Rows(0)("fecha")) Then tempCuenta.fecha = Nothing Else tempCuenta.fecha = dsMain.Rows(0)("fecha")
                If IsDBNull(dsMain.Rows(0)("fechaImpresion")) Then tempCuenta.fechaImpresion = Nothing Else tempCuenta.fechaImpresion = dsMain.Rows(0)("fechaImpresion")
                If IsDBNull(dsMain.Rows(0)("folio")) Then tempCuenta.folio = Nothing Else tempCuenta.folio = dsMain.Rows(0)("folio")
                If IsDBNull(dsMain.Rows(0)("folioTxt")) Then tempCuenta.folioTxt = Nothing Else tempCuenta.folioTxt = dsMain.Rows(0)("folioTxt")
                If IsDBNull(dsMain.Rows(0)("forward")) Then tempCuenta.forward = Nothing Else tempCuenta.forward = dsMain.Rows(0)("forward")
                If IsDBNull(dsMain.Rows(0)("hombres")) Then tempCuenta.hombres = Nothing Else tempCuenta.hombres = dsMain.Rows(0)("hombres")
                If IsDBNull(dsMain.Rows(0)("hora")) Then tempCuenta.hora = Nothing Else tempCuenta.hora = dsMain.Rows(0)("hora")
                If IsDBNull(dsMain.Rows(0)("horaCobro")) Then tempCuenta.horaCobro = Nothing Else tempCuenta.horaCobro = dsMain.Rows(0)("horaCobro")
                If IsDBNull(dsMain.Rows(0)("id")) Then tempCuenta.id = Nothing Else tempCuenta.id = dsMain.Rows(0)("id")
                If IsDBNull(dsMain.Rows(0)("iva")) Then tempCuenta.iva = Nothing Else tempCuenta.iva = dsMain.Rows(0)("iva")

                If IsDBNull(dsMain.Rows(0)("ivaCalculado")) Then tempCuenta.ivaCalculado = Nothing Else tempCuenta.ivaCalculado = dsMain.Rows(0)("ivaCalculado")
                If IsDBNull(dsMain.Rows(0)("localizacion")) Then tempCuenta.localizacion = Nothing Else tempCuenta.localizacion = dsMain.Rows(0)("localizacion")
                If IsDBNull(dsMain.Rows(0)("nombreCuenta")) Then tempCuenta.nombreCuenta = Nothing Else tempCuenta.nombreCuenta = dsMain.Rows(0)("nombreCuenta")
                If IsDBNull(dsMain.Rows(0)("nota")) Then tempCuenta.nota = Nothing Else tempCuenta.nota = dsMain.Rows(0)("nota")
                If IsDBNull(dsMain.Rows(0)("notas")) Then tempCuenta.notas = Nothing Else tempCuenta.notas = dsMain.Rows(0)("notas")
                If IsDBNull(dsMain.Rows(0)("numCliente")) Then tempCuenta.numCliente = Nothing Else tempCuenta.numCliente = dsMain.Rows(0)("numCliente")
                If IsDBNull(dsMain.Rows(0)("numeroImpresiones")) Then tempCuenta.numeroImpresiones = Nothing Else tempCuenta.numeroImpresiones = dsMain.Rows(0)("numeroImpresiones")
                If IsDBNull(dsMain.Rows(0)("numeroPromotor")) Then tempCuenta.numeroPromotor = Nothing Else tempCuenta.numeroPromotor = dsMain.Rows(0)("numeroPromotor")

                If IsDBNull(dsMain.Rows(0)("pagoCertificado")) Then tempCuenta.pagoCertificado = Nothing Else tempCuenta.pagoCertificado = dsMain.Rows(0)("pagoCertificado")
                If IsDBNull(dsMain.Rows(0)("pagos91")) Then tempCuenta.pagos91 = Nothing Else tempCuenta.pagos91 = dsMain.Rows(0)("pagos91")
                If IsDBNull(dsMain.Rows(0)("pagos92")) Then tempCuenta.pagos92 = Nothing Else tempCuenta.pagos92 = dsMain.Rows(0)("pagos92")
                If IsDBNull(dsMain.Rows(0)("pagos93")) Then tempCuenta.pagos93 = Nothing Else tempCuenta.pagos93 = dsMain.Rows(0)("pagos93")
                If IsDBNull(dsMain.Rows(0)("pagos94")) Then tempCuenta.pagos94 = Nothing Else tempCuenta.pagos94 = dsMain.Rows(0)("pagos94")
                If IsDBNull(dsMain.Rows(0)("pagos95")) Then tempCuenta.pagos95 = Nothing Else tempCuenta.pagos95 = dsMain.Rows(0)("pagos95")
                If IsDBNull(dsMain.Rows(0)("pagos96")) Then tempCuenta.pagos96 = Nothing Else tempCuenta.pagos96 = dsMain.Rows(0)("pagos96")
                If IsDBNull(dsMain.Rows(0)("pagos97")) Then tempCuenta.pagos97 = Nothing Else tempCuenta.pagos97 = dsMain.Rows(0)("pagos97")
                If IsDBNull(dsMain.Rows(0)("pagos98")) Then tempCuenta.pagos98 = Nothing Else tempCuenta.pagos98 = dsMain.Rows(0)("pagos98")
                If IsDBNull(dsMain.Rows(0)("pagos99")) Then tempCuenta.pagos99 = Nothing Else tempCuenta.pagos99 = dsMain.Rows(0)("pagos99")

                If IsDBNull(dsMain.Rows(0)("personas")) Then tempCuenta.personas = Nothing Else tempCuenta.personas = dsMain.Rows(0)("personas")
                If IsDBNull(dsMain.Rows(0)("pos")) Then tempCuenta.pos = Nothing Else tempCuenta.pos = dsMain.Rows(0)("pos")
                If IsDBNull(dsMain.Rows(0)("propina")) Then tempCuenta.propina = Nothing Else tempCuenta.propina = dsMain.Rows(0)("propina")
                If IsDBNull(dsMain.Rows(0)("saldoCertificado")) Then tempCuenta.saldoCertificado = Nothing Else tempCuenta.saldoCertificado = dsMain.Rows(0)("saldoCertificado")
                If IsDBNull(dsMain.Rows(0)("saldoPuntos")) Then tempCuenta.saldoPuntos = Nothing Else tempCuenta.saldoPuntos = dsMain.Rows(0)("saldoPuntos")
                If IsDBNull(dsMain.Rows(0)("status")) Then tempCuenta.status = Nothing Else tempCuenta.status = dsMain.Rows(0)("status")
                If IsDBNull(dsMain.Rows(0)("statusAbierto")) Then tempCuenta.statusAbierto = Nothing Else tempCuenta.statusAbierto = dsMain.Rows(0)("statusAbierto")
                If IsDBNull(dsMain.Rows(0)("statusEntradasSalidasEfectivo")) Then tempCuenta.statusEntradasSalidasEfectivo = Nothing Else tempCuenta.statusEntradasSalidasEfectivo = dsMain.Rows(0)("statusEntradasSalidasEfectivo")
                If IsDBNull(dsMain.Rows(0)("statusMPdv")) Then tempCuenta.statusMPdv = Nothing Else tempCuenta.statusMPdv = dsMain.Rows(0)("statusMPdv")
                If IsDBNull(dsMain.Rows(0)("statusWeb")) Then tempCuenta.statusWeb = Nothing Else tempCuenta.statusWeb = dsMain.Rows(0)("statusWeb")
                If IsDBNull(dsMain.Rows(0)("subCalculado")) Then tempCuenta.subCalculado = Nothing Else tempCuenta.subCalculado = dsMain.Rows(0)("subCalculado")

                ' The account subTotal copied here is overwritten below by the note's own total.
                If IsDBNull(dsMain.Rows(0)("subTotal")) Then tempCuenta.subTotal = Nothing Else tempCuenta.subTotal = dsMain.Rows(0)("subTotal")
                If IsDBNull(dsMain.Rows(0)("tarjetaCertificado")) Then tempCuenta.tarjetaCertificado = Nothing Else tempCuenta.tarjetaCertificado = dsMain.Rows(0)("tarjetaCertificado")
                If IsDBNull(dsMain.Rows(0)("tarjetaPuntos")) Then tempCuenta.tarjetaPuntos = Nothing Else tempCuenta.tarjetaPuntos = dsMain.Rows(0)("tarjetaPuntos")
                If IsDBNull(dsMain.Rows(0)("tipo")) Then tempCuenta.tipo = Nothing Else tempCuenta.tipo = dsMain.Rows(0)("tipo")
                If IsDBNull(dsMain.Rows(0)("tipoVenta")) Then tempCuenta.tipoVenta = Nothing Else tempCuenta.tipoVenta = dsMain.Rows(0)("tipoVenta")

                ' The detail and payment queries filter by note as well as by pointer: detail
                ' lines match on PdvCdx_Not and payments on PdvPag_Nota.
                strSQL = "
SELECT
    PdvCdx.PdvCdx_Cve AS id,
    PdvCdx.PdvCdx_Ptr AS pointer,
    (RTRIM(PdvCdx.PdvCdx_Hor)) AS hora,
    PdvCdx.PdvCdx_Fec AS fecha,
    (RTRIM(PdvCdx.PdvCdx_Pos)) AS pos,
    (RTRIM(PdvCdx.PdvCdx_Cta)) AS cuenta,
    PdvCdx.PdvCdx_Not AS nota,
    (RTRIM(PdvCdx.PdvCdx_StaEnv)) AS statusEnviado,
    PdvCdx.PdvCdx_Can AS cantidad,
    PdvCdx.PdvCdx_Uni AS unitario,
    PdvCdx.PdvCdx_Sub AS subTotal,
    (RTRIM(PdvCdx.PdvCdx_Vod)) AS _void,
    (RTRIM(PdvCdx.PdvCdx_GteCanc)) AS gerenteCancela,
    (RTRIM(PdvCdx.PdvCdx_HorCanc)) AS horaCancela,
    (RTRIM(PdvCdx.PdvCdx_Plu)) AS plu,
    PdvCdx.PdvCdx_Iva AS iva,
    (RTRIM(PdvCdx.PdvCdx_Abr)) AS abre,
    (RTRIM(PdvCdx.PdvCdx_Ord)) AS ordena,
    (RTRIM(PdvCdx.PdvCdx_Loc)) AS localizacion,
    (RTRIM(PdvCdx.PdvCdx_Mca)) AS motivoCancelacion,
    (RTRIM(PdvCdx.Pdvcdx_Reo)) AS reordenar,
    PdvCdx.PdvCdx_NomL AS nombreLargo,
    (RTRIM(PdvCdx.PdvCdx_NomC)) AS nombreCorto,
    (RTRIM(PdvCdx.PdvCdx_VodImp)) AS impresionCancela,
    (RTRIM(PdvCdx.PdvCdx_StaAbi)) AS statusAbierto,
    (RTRIM(PdvCdx.PdvCdx_Fwd)) AS forward,
    (RTRIM(PdvCdx.PdvCdx_Sku)) AS sku,
    (RTRIM(PdvCdx.PdvCdx_NumVen)) AS numVendedor,
    PdvCdx.PdvCdx_Bono AS bono,
    (RTRIM(PdvCdx.PdvCdx_StaCort)) AS statusCorte,
    (RTRIM(PdvCdx.PdvCdx_TabIva)) AS tablaIva,
    PdvCdx.PdvCdx_SubCalc AS subCalculado,
    PdvCdx.PdvCdx_IvaCalc AS ivaCalculado,
    PdvCdx.PdvCdx_DscCalc AS dscCalculado
FROM
    dbo.PdvCdx
WHERE
    PdvCdx.PdvCdx_Ptr = @ptr AND PdvCdx.PdvCdx_Not = @nota"

                Using cnn = New SqlConnection(Vars.mStrBDPdvConn)

                    Using cmd = New SqlCommand(strSQL, cnn)
                        cmd.CommandType = CommandType.Text

                        cmd.Parameters.AddWithValue("@ptr", DbType.Int32)
                        cmd.Parameters("@ptr").Value = CInt(ptr)

                        cmd.Parameters.AddWithValue("@nota", DbType.Int32)
                        cmd.Parameters("@nota").Value = tempNota

                        Using adapter = New SqlDataAdapter(cmd)
                            Await Task.Run(Function() adapter.Fill(dsDetail))
                        End Using

                    End Using

                End Using

                ' ----------------------------------------------------------------------------------------------------------
                ' Llenar datatable ptrPagos
                ' ---------------------------------------------------------------------------------------------------------- 
                strSQL = "
SELECT
    PdvPag.PdvPag_Con AS id,
    PdvPag.PdvPag_Ptr AS pointer,
    (RTRIM(PdvPag.PdvPag_Hor)) AS hora,
    PdvPag.PdvPag_Fec AS fecha,
    (RTRIM(PdvPag.PdvPag_Pos)) AS pos,
    (RTRIM(PdvPag.PdvPag_Cta)) AS cuenta,
    PdvPag.PdvPag_Not AS notas,
    (RTRIM(PdvPag.PdvPag_StaEnv)) AS statusEnviado,
    (RTRIM(PdvPag.PdvPag_Abr)) AS abre,
    (RTRIM(PdvPag.PdvPag_Ord)) AS ordena,
    (RTRIM(PdvPag.PdvPag_Loc)) AS localizacion,
    (RTRIM(PdvPag.PdvPag_Plu)) AS plu,
    (RTRIM(PdvPag.PdvPag_NomL)) AS nombreLargo,
    (RTRIM(PdvPag.PdvPag_NomC)) AS nombreCorto,
    PdvPag.PdvPag_Imp AS importe,
    PdvPag.PdvPag_Pro AS propina,
    PdvPag.PdvPag_Tca AS tipoCambio,
    (RTRIM(PdvPag.PdvPag_Nota)) AS nota,
    (RTRIM(PdvPag.PdvPag_Ext)) AS ext
FROM
    dbo.PdvPag
WHERE
    PdvPag.PdvPag_Ptr = @ptr AND PdvPag.PdvPag_Nota = @nota"

                Using cnn = New SqlConnection(Vars.mStrBDPdvConn)

                    Using cmd = New SqlCommand(strSQL, cnn)
                        cmd.CommandType = CommandType.Text

                        cmd.Parameters.AddWithValue("@ptr", DbType.Int32)
                        cmd.Parameters("@ptr").Value = CInt(ptr)

                        cmd.Parameters.AddWithValue("@nota", DbType.Int32)
                        cmd.Parameters("@nota").Value = tempNota

                        Using adapter = New SqlDataAdapter(cmd)
                            Await Task.Run(Function() adapter.Fill(dsPagos))
                        End Using

                    End Using

                End Using
                ' ----------------------------------------------------------------------------------------------------------

                Dim _nc As Object = dsMain.Rows(0)("numCliente")

                ' Customer rows are reloaded on every pass, so each note carries its own copy of
                ' the same customer list.
                If Not IsDBNull(_nc) Then

                    strSQL = "
SELECT
    (RTRIM(PdvCli.PdvCli_Cve)) AS id,
    (RTRIM(PdvCli.PdvCli_Nom)) AS nombre,
    (RTRIM(PdvCli.PdvCli_Dom)) AS domicilio,
    (RTRIM(PdvCli.PdvCli_Col)) AS colonia,
    (RTRIM(PdvCli.PdvCli_Ciu)) AS ciudad,
    (RTRIM(PdvCli.PdvCli_Cp)) AS codigoPostal,
    (RTRIM(PdvCli.PdvCli_Email)) AS email,
    (RTRIM(PdvCli.PdvCli_Tel)) AS telefono,
    (RTRIM(PdvCli.PdvCli_Cel)) AS movil,
    (RTRIM(PdvCli.PdvCli_Vec)) AS vector,
    PdvCli.PdvCli_FecAlt AS fechaAlta,
    (RTRIM(PdvCli.PdvCli_Lin1)) AS linea1,
    (RTRIM(PdvCli.PdvCli_Lin2)) AS linea2,
    (RTRIM(PdvCli.PdvCli_Lin3)) AS linea3,
    (RTRIM(PdvCli.PdvCli_Lin4)) AS linea4,
    (RTRIM(PdvCli.PdvCli_StaCre)) AS statusCredito,
    PdvCli.PdvCli_MaxCreDia AS maxCreditoDia,
    PdvCli.PdvCli_MaxCreMes AS maxCreditoMes,
    PdvCli.PdvCli_MaxCreAno AS maxCreditoAnio
FROM
    dbo.PdvCli
WHERE
    PdvCli.PdvCli_Cve = @numCliente"

                    Using cnn = New SqlConnection(Vars.mStrBDPdvConn)

                        Using cmd = New SqlCommand(strSQL, cnn)
                            cmd.CommandType = CommandType.Text

                            cmd.Parameters.AddWithValue("@numCliente", DbType.String)
                            cmd.Parameters("@numCliente").Value = _nc

                            Using adapter = New SqlDataAdapter(cmd)
                                Await Task.Run(Function() adapter.Fill(dsClientes))
                            End Using

                        End Using

                    End Using

                End If

                listcardexPlus = New List(Of cardexPlus)
                listcardexPagos = New List(Of cardexPagos)
                listcardexClientes = New List(Of cardexClientes)

                Dim deleteSubTotal As Decimal
                Dim deleteIva As Decimal
                Dim deleteCalSubTotal As Decimal
                Dim deleteCalIva As Decimal
                Dim objAux As Object

                ' Compute sums only the detail rows whose _void text is '.', and returns DBNull
                ' when there are none, which is read as zero. For example, a line of 50 marked '.'
                ' and a line of 30 marked with anything else give a subTotal of 50.
                objAux = dsDetail.Compute("Sum(subTotal)", "_void like '.'")
                If IsDBNull(objAux) Then deleteSubTotal = 0 Else deleteSubTotal = objAux

                objAux = dsDetail.Compute("Sum(iva)", "_void like '.'")
                If IsDBNull(objAux) Then deleteIva = 0 Else deleteIva = objAux

                objAux = dsDetail.Compute("Sum(subCalculado)", "_void like '.'")
                If IsDBNull(objAux) Then deleteCalSubTotal = 0 Else deleteCalSubTotal = objAux

                objAux = dsDetail.Compute("Sum(ivaCalculado)", "_void like '.'")
                If IsDBNull(objAux) Then deleteCalIva = 0 Else deleteCalIva = objAux

                ' nota is set to the loop's note number, which is what PostPagoCard matches
                ' against. subTotal and iva become the sums above, so a note with no lines marked
                ' '.' has a subTotal of zero, and PostPagoCard reports such a note as closed.
                tempCuenta.nota = tempNota
                tempCuenta.subTotal = deleteSubTotal
                tempCuenta.iva = deleteIva

                ' Each note's lists come only from this pass's fresh tables.
                listcardexPlus = SubsFunc_Generic.DataTable_To_ListOf_v3(Of cardexPlus)(dsDetail)
                listcardexPagos = SubsFunc_Generic.DataTable_To_ListOf_v3(Of cardexPagos)(dsPagos)
                listcardexClientes = SubsFunc_Generic.DataTable_To_ListOf_v3(Of cardexClientes)(dsClientes)

                tempCuenta.pagos = listcardexPagos
                tempCuenta.plus = listcardexPlus
                tempCuenta.clientes = listcardexClientes

                listCuenta.Add(tempCuenta)
                count += 1
            End While

            ' Serialized only once every note has loaded; an exception inside the loop discards
            ' the notes already built and "[]" is returned.
            strJSON = JsonConvert.SerializeObject(listCuenta).ToString()
        Catch ex As Exception
            SubsFunc_Generic.WriteErrorLog("GetTicketInfo //> " & ex.Message, False, ex)
        End Try

        Return strJSON
    End Function

    ''' <summary>
    ''' Reads the current sales date from PdvPrm and returns 1/1/2000 when the table has no rows or
    ''' the read fails. PostPagoCard treats that value as an internal error, and both QR entry
    ''' points compare the ticket date against whatever is returned here.
    ''' </summary>
    Public Async Function GetBDPdvSalesDate() As Task(Of Date)
        Dim vfecvta As Date

        vfecvta = DateTime.ParseExact("01012000", "ddMMyyyy", CultureInfo.InvariantCulture)

        Try
            Using cnn = New SqlConnection(Vars.mStrBDPdvConn)

                ' Reads every row of PdvPrm and keeps the first column of the last row, so with
                ' several rows the last one read wins.
                Using cmd = New SqlCommand("SELECT PdvPrm_FecVta FROM PdvPrm", cnn)
                    cmd.CommandType = CommandType.Text

                    Await cnn.OpenAsync()

                    Using sdr = Await cmd.ExecuteReaderAsync()
                        If sdr.HasRows Then

                            While Await sdr.ReadAsync()
                                ' A NULL value makes this assignment throw; the catch logs it and
                                ' the date read so far, or the default, is returned.
                                vfecvta = sdr(0)
                            End While

                        End If

                    End Using

                End Using

            End Using

        Catch ex As Exception
            SubsFunc_Generic.WriteErrorLog("GetBDPdvSalesDate - " & ex.Message, False, Nothing)
        End Try

        Return vfecvta
    End Function
    ''' <summary>
    ''' Stores the card on the account row identified by pointer, in PdvCta_TarCer for type 0 or
    ''' PdvCta_TarPun for any other type, and sets PdvCta_StaWeb to type plus 2, so 0 gives 2 and 1
    ''' gives 3. Returns True once the update has executed, whether or not a row matched, and False
    ''' after logging when it throws.
    ''' </summary>
    Public Async Function UpdateAccountGiftCardReward(pointer As Integer, card As String, type As Integer) As Task(Of Boolean)
        Dim isClose As Boolean = False
        Dim tempCondictStr As String = String.Empty

        If type = 0 Then
            tempCondictStr = "PdvCta_TarCer"
        Else
            tempCondictStr = "PdvCta_TarPun"
        End If

        ' The column name comes from one of the two fixed choices above and never from caller
        ' text; the card and the pointer go in as parameters.
        Vars.strSQLQuery = "UPDATE PdvCta SET " & tempCondictStr & " = @card, PdvCta_StaWeb = @staWeb WHERE PdvCta_Con = @pointer"

        ' The shift happens after the column choice above, which still used the original type.
        type += 2

        Try
            ' 0 = Certificado ( 2 )
            ' 1 = Recompensa ( 3 )
            Using cnn = New SqlConnection(Vars.mStrBDPdvConn)

                Using cmd As SqlCommand = New SqlCommand(Vars.strSQLQuery, cnn)
                    cmd.CommandType = CommandType.Text

                    cmd.Parameters.AddWithValue("@card", DbType.String)
                    cmd.Parameters("@card").Value = card

                    cmd.Parameters.AddWithValue("@staWeb", DbType.Int32)
                    cmd.Parameters("@staWeb").Value = type

                    cmd.Parameters.AddWithValue("@pointer", DbType.Int32)
                    cmd.Parameters("@pointer").Value = pointer

                    Await cnn.OpenAsync()

                    Await cmd.ExecuteNonQueryAsync()
                    cnn.Close()
                    Return True
                End Using

            End Using

        Catch ex As Exception
            SubsFunc_Generic.WriteErrorLog("UpdateAccountGiftCardReward - " & ex.Message, False, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Answers True when the card is stored in the certificate column (type 0) or the reward column
    ''' (any other type) of an account row that has PdvCta_StaAbi '0' and a PdvCta_Nota other than
    ''' '0'. These are the same columns UpdateAccountGiftCardReward writes, so after an authorised
    ''' payment the same card is refused while that row stays open with a note other than '0'.
    ''' </summary>
    Public Async Function CheckCardUse(card As String, type As Integer) As Task(Of Boolean)
        Dim isClose As Boolean = False
        Dim tempCondictStr As String = String.Empty

        Try
            If type = 0 Then
                tempCondictStr = "PdvCta_TarCer"
            Else
                tempCondictStr = "PdvCta_TarPun"
            End If

            ' NOT LIKE with no wildcard excludes only the rows whose note text is exactly '0'.
            Vars.strSQLQuery = "SELECT PdvCta_Cta FROM PdvCta WHERE PdvCta_StaAbi = '0' AND " & tempCondictStr & " = @card AND PdvCta_Nota NOT LIKE '0';"

            ' 0 = Certificado ( 2 )
            ' 1 = Recompensa ( 3 )
            Using cnn = New SqlConnection(Vars.mStrBDPdvConn)

                Using cmd As SqlCommand = New SqlCommand(Vars.strSQLQuery, cnn)
                    cmd.CommandType = CommandType.Text

                    cmd.Parameters.AddWithValue("@card", DbType.String)
                    cmd.Parameters("@card").Value = card

                    Await cnn.OpenAsync()

                    Using sdr As SqlDataReader = Await cmd.ExecuteReaderAsync()
                        ' Only the existence of a matching row matters; the selected account
                        ' column is never read.
                        If sdr.HasRows Then
                            isClose = True
                        End If
                    End Using

                    cnn.Close()
                End Using

            End Using

        Catch ex As Exception
            SubsFunc_Generic.WriteErrorLog("CheckCardUse - " & ex.Message, False, ex)
            ' A failed lookup reports the card as in use, so PostPagoCard refuses the payment.
            isClose = True
        End Try

        Return isClose
    End Function

    ''' <summary>
    ''' Sets the request context under the PostPagoCertificado operation name and reads the config,
    ''' then runs Sft_Version.foo and loads four tables through SubsFunc. Returns the string "201"
    ''' both when the config read fails and when every load completes. An exception from any awaited
    ''' call is not caught here and reaches the caller.
    ''' </summary>
    Public Async Function PostPagoCertificado(ByVal qrdata As String, ByVal strGUID As String, ByVal ip As String, ByVal uri As String, ByVal userid As String, ByVal username As String, ByVal method As String) As Task(Of String)
        Dim pcResponse As PagoCertRecResponse = New PagoCertRecResponse()

        Vars.mStrGUID = strGUID
        Vars.mIp = ip
        Vars.mGC = "PostPagoCertificado"
        Vars.mStrUri = uri
        Vars.mStrUserid = userid
        Vars.mStrUsername = username

        If Await SubsFunc_Generic.ReadCFGJSONFile(False, "", False) = False Then
            SubsFunc_Generic.WriteErrorLog(Vars.mDllStatus & " - " & Vars.mDllMsg, False, Nothing)
            Vars.mDllStatus = "5000"
            ' Skips the loads below, but returns the same value as the normal end.
            Return "201"
        End If

        ''< Llenar la DB
        Await Sft_Version.foo()

        Dim dtFormasdePago As New DataTable
        Dim dtImp As New DataTable
        Dim dtCfig As New DataTable
        Dim dtFS As New DataTable

        ' Existencias, Impuestos, Familia , Catalogo PLUS
        dtImp = Await SubsFunc.PluCatDataTable()

        ' Meseros y Cajeros
        Dim dtEmpleado As DataTable = Await SubsFunc.EmpCatDataTable()

        '' Terminales POS
        Dim dtTerminal As DataTable = Await SubsFunc.PosCatDataTable()

        '' Agregar formatos, propinas y afectaciones
        Dim dtFinal As DataTable = Await SubsFunc.ParamsDatatable()

        Return "201"

    End Function

#End Region

End Class
