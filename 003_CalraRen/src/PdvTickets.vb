' Looks up a point-of-sale note from a coded ticket number and returns it as JSON. GetTicket
' copies the caller's context into shared module fields, calls QueryTicketInfo, logs the call
' through AddToCardex with the status and message the lookup leaves in mDllStatus and mDllMsg, and
' serializes the result. QueryTicketInfo first loads configuration, then splits the number into
' branch, folio, date and check digit and validates each part. It then reads either the live
' database for today or a day database restored from its zip backup, and builds one ticket from
' the account, its lines, payments, customer and exchange rate.
Imports System.IO

Public Class PdvTickets

    ''' <summary>
    ''' The parameters are stored in shared fields before the lookup so that later helpers can read
    ''' them, and method is echoed back in the response's request field.
    ''' </summary>
    Public Function GetTicket(folio As String, GUID As String, ip As String, uri As String, userid As String, username As String, method As String) As String
        mIp = ip
        mStrGUID = GUID
        mStrUri = uri
        mStrUserid = userid
        mStrUsername = username

        Dim ticket As TicketsResponse
        ticket = QueryTicketInfo(folio, ip, GUID)
        ticket.request = method
        ' Runs on every call, found or not, and records uri, method, folio and user together with
        ' the current mDllStatus and mDllMsg.
        AddToCardex(uri, method, mDllStatus, mDllMsg, userid, username, folio)
        ' The whole envelope is serialized, including a null ticket list when the lookup returned
        ' early.
        Return Newtonsoft.Json.JsonConvert.SerializeObject(ticket, Newtonsoft.Json.Formatting.Indented).ToString

    End Function


    ''' <summary>
    ''' Returns at the first failed check with code 400, 402, 404 or 500; status stays True for the
    ''' 400 and 404 answers and is set False only on the 402 and 500 paths.
    ''' </summary>
    Private Function QueryTicketInfo(strId As String, strIP As String, strGUID As String) As TicketsResponse
        mIp = strIP
        mGC = strId
        mStrGUID = strGUID
        Dim aTicket As New TicketsResponse
        aTicket.status = True
        aTicket.number = strId
        aTicket.count = 0


        Dim strExtract As String = ""
        Dim strFecha As String = ""
        Dim strYear As String = ""
        Dim strTienda As String = String.Empty
        Dim aTienda As String = String.Empty
        Dim strUrlPdv As String = String.Empty
        Dim strFolio As String = String.Empty
        Dim strnFolio As String = String.Empty
        Dim strChkDgt As String = String.Empty
        Dim aSubTotal As String = String.Empty
        Dim aIVA As String = String.Empty
        Dim aTotal As Decimal = 0
        Dim aCambio As Decimal = 0
        Dim aDescuento As Decimal = 0
        Dim aTipoCambio As Decimal = 0
        Dim dFechaNota As Date


        ' Configuration has to load before anything is decoded; on failure the answer is 402.
        If GetPdvSqlServerData() = False Then
            WriteErrorLog("BDPdv Error!!", False, Nothing)
            mDllMsg = "Error Datos Cfg"
            mDllStatus = "402"
            aTicket.code = mDllStatus
            aTicket.msg = mDllMsg
            aTicket.status = False
            Return aTicket
        End If

        'si no venia con 16/17 posiciones le completo los ceros del inicio
        strId = strId.PadLeft(16, "0")
        ' Sucursal
        strTienda = strId.Substring(0, 3)

        ' When the branch table has no rows, the branch check is skipped and the branch name stays
        ' empty; otherwise the first matching row supplies the name.
        If dtPdvSuc.Rows.Count > 0 Then
            Try
                ' Single quotes are doubled so the branch code stays a single literal inside the
                ' filter expression.
                Dim rowsReturn() As DataRow = dtPdvSuc.Select("PdvSuc_Cve Like'" & strTienda.Replace("'", "''") & "'")
                If rowsReturn.Count > 0 Then
                    aTienda = rowsReturn(0).Item("PdvSuc_Des").ToString.Trim()
                    strUrlPdv = rowsReturn(0).Item("PdvSuc_Url").ToString.Trim()
                Else
                    aTicket.code = "400"
                    aTicket.msg = "Sucursal Invalida."
                    Return aTicket
                End If
            Catch ex As Exception
                aTicket.code = "500"
                aTicket.msg = "sucursal - " & ex.Message
                aTicket.status = False
                mDllMsg = aTicket.msg
                mDllStatus = aTicket.code
                WriteErrorLog("sucursal - " & ex.Message, False, Nothing)
                Return aTicket
            End Try
        End If

        Try
            ' After padding to 16, positions 0-2 hold the branch, 3-8 the folio, 9-14 the date and
            ' the last position the check digit. A 17-character id is not padded, so its position
            ' 15 is never read. A short id such as "12345" pads to an all-zero folio and fails
            ' here.
            strFolio = strId.Substring(3, 6)
            ' OrElse short-circuits, so CInt only runs on text that IsNumeric accepted, and an
            ' all-zero folio is rejected.
            If Not (IsNumeric(strFolio)) OrElse CInt(strFolio) = 0 Then
                aTicket.code = "400"
                aTicket.msg = "Folio Invalido."
                mDllMsg = aTicket.msg
                mDllStatus = aTicket.code
                Return aTicket
            End If
        Catch ex As Exception
            aTicket.code = "500"
            aTicket.msg = "folio - " & ex.Message
            aTicket.status = False
            mDllMsg = aTicket.msg
            mDllStatus = aTicket.code
            WriteErrorLog("folio - " & ex.Message, False, Nothing)
            Return aTicket
        End Try


        Try
            ' The next six digits are the note date as MMddyy, and an all-zero value is rejected
            ' in the same way as the folio.
            strnFolio = strId.Substring(9, 6)
            If Not (IsNumeric(strnFolio)) OrElse CInt(strnFolio) = 0 Then
                aTicket.code = "400"
                aTicket.msg = "Fecha Invalido."
                mDllMsg = aTicket.msg
                mDllStatus = aTicket.code
                Return aTicket
            End If
            ' The MMddyy pieces are reordered into DateSerial's year, month, day order. DateSerial
            ' rolls an out-of-range month or day into a neighbouring date instead of raising an
            ' error.
            dFechaNota = DateSerial(CInt(strnFolio.Substring(4, 2)), CInt(strnFolio.Substring(0, 2)), CInt(strnFolio.Substring(2, 2)))
        Catch ex As Exception
            mDllMsg = aTicket.msg
            mDllStatus = aTicket.code
            aTicket.code = "500"
            aTicket.msg = "fecha - " & ex.Message
            aTicket.status = False
            WriteErrorLog("fecha - " & ex.Message, False, Nothing)
            Return aTicket
        End Try

        ' The check digit covers only the 12 folio and date digits, so the branch prefix has no
        ' effect on it.
        Dim lchk As Integer = Rfc_Facturar.ChecksumEAN13(strFolio & strnFolio)
        ' Checa Digito de control del Ticket
        Dim chkDgt As Integer
        ' A non-digit final character fails TryParse and is handled like a wrong check digit.
        If Not Integer.TryParse(strId.Substring(strId.Length - 1, 1), chkDgt) OrElse lchk <> chkDgt Then
            aTicket.code = "400"
            aTicket.msg = "Numero de Nota Invalido."
            mDllMsg = aTicket.msg
            mDllStatus = aTicket.code
            Return aTicket
        Else
            'Los numeros aparentan ser correctos... Vamos a leer los datos.
            Dim DBfileName As String = String.Empty
            Dim BKfileName As String = String.Empty
            Dim strFechaDB As String = String.Empty

            ' The yyyyMMdd stamp names both the day database and its archive, which sits in a
            ' per-year subfolder of mStrSierraBDBakPath.
            strFechaDB = dFechaNota.ToString("yyyyMMdd")
            DBfileName = "BDPdv" & strFechaDB & "_MP"
            BKfileName = "BK" & strFechaDB & ".zip"

            'Restaurar el archivo de Respaldo del dia
            Dim strPathDBfile As String = mStrSierraBDBakPath & dFechaNota.Year.ToString & "\BK" & strFechaDB & ".zip"

            ' The current day is read from BDPdv and never restored; earlier days only when their
            ' archive exists, from the database it is attached as.
            Dim strCnnDia As String = mStrBDPdvConn
            ' DateSerial gives a date with no time part, so the equality test picks the live
            ' database only for today; any other day, future ones included, needs an archive.
            If dFechaNota <> Date.Today Then
                If Not File.Exists(strPathDBfile) Then
                    aTicket.code = "404"
                    aTicket.msg = "No existe respaldo del dia " & dFechaNota.ToString("yyyy-MM-dd") & "."
                    mDllMsg = aTicket.msg
                    mDllStatus = aTicket.code
                    Return aTicket
                End If
                ' Cleared so that a failure anywhere in the restore chain leaves it empty and is
                ' answered below with 500.
                strCnnDia = String.Empty
                Directory.CreateDirectory(mPathDocsPdv & "tmpBD\")
                ' SQLCmdDrop, Extract7z and SQLCmdAttach run in that order, each only after the
                ' previous one returned True, and all use the same day database name; the archive
                ' is extracted into tmpBD under that name.
                If SQLCmdDrop(DBfileName) Then
                    'Extraer Archivo a restaurar
                    If Extract7z(strPathDBfile, mPathDocsPdv & "tmpBD\" & DBfileName, "") Then
                        If SQLCmdAttach(DBfileName) Then
                            ' The connection points at the attached day database and uses the
                            ' configured server, credentials and timeout.
                            strCnnDia = "Server=" & mStrPdvSvrSQL & ";uid=" & uid & ";pwd=" & pwd & ";database=" & DBfileName & ";Connection Timeout=" & mIntSQLTimeOut
                        End If
                    End If
                End If
                If strCnnDia = String.Empty Then
                    aTicket.code = "500"
                    aTicket.msg = "Error restaurando respaldo " & BKfileName & "."
                    aTicket.status = False
                    mDllMsg = aTicket.msg
                    mDllStatus = aTicket.code
                    Return aTicket
                End If
            End If

            ' The note is the day's account with this folio: its lines (voided ones left out), its
            ' payments and its customer. As in the ticket codes of a restored day, the subtotal is
            ' the calculated one less the discount, and the total adds the calculated IVA.
            Try
                Dim dtCta As New DataTable
                Dim dtPlus As New DataTable
                Dim dtPagos As New DataTable
                Dim dtCli As New DataTable
                Dim dtPrm As New DataTable
                ' All five queries share one connection, and returning from inside the Using
                ' blocks still closes it.
                Using cnn As New SqlClient.SqlConnection(strCnnDia)
                    Using cmd As New SqlClient.SqlCommand("SELECT * FROM PdvCta WHERE PdvCta_Fol = @fol", cnn)
                        ' The folio is compared as an integer, so the leading zeros it carries in
                        ' the ticket number do not matter.
                        cmd.Parameters.AddWithValue("@fol", CInt(strFolio))
                        Using da As New SqlClient.SqlDataAdapter(cmd)
                            da.Fill(dtCta)
                        End Using
                    End Using
                    If dtCta.Rows.Count = 0 Then
                        aTicket.code = "404"
                        aTicket.msg = "No existe la Nota."
                        mDllMsg = aTicket.msg
                        mDllStatus = aTicket.code
                        Return aTicket
                    End If
                    ' Rows are returned in PdvCdx_Cve order, and the aliases give the column names
                    ' that the list conversion receives.
                    Using cmd As New SqlClient.SqlCommand("SELECT RTRIM(PdvCdx_Plu) AS plu, PdvCdx_Can AS cantidad, PdvCdx_Uni AS unitario, PdvCdx_Sub AS subTotal, PdvCdx_Iva AS iva FROM PdvCdx WHERE PdvCdx_Ptr = @ptr AND PdvCdx_Vod = '.' ORDER BY PdvCdx_Cve", cnn)
                        ' PdvCta_Con from the first account row links both the lines and the
                        ' payments.
                        cmd.Parameters.AddWithValue("@ptr", dtCta.Rows(0)("PdvCta_Con"))
                        Using da As New SqlClient.SqlDataAdapter(cmd)
                            da.Fill(dtPlus)
                        End Using
                    End Using
                    Using cmd As New SqlClient.SqlCommand("SELECT RTRIM(PdvPag_Plu) AS plu, PdvPag_Imp AS unitario FROM PdvPag WHERE PdvPag_Ptr = @ptr ORDER BY PdvPag_Con", cnn)
                        cmd.Parameters.AddWithValue("@ptr", dtCta.Rows(0)("PdvCta_Con"))
                        Using da As New SqlClient.SqlDataAdapter(cmd)
                            da.Fill(dtPagos)
                        End Using
                    End Using
                    Using cmd As New SqlClient.SqlCommand("SELECT RTRIM(PdvCli_Cve) AS clave, RTRIM(PdvCli_Nom) AS nombre, RTRIM(PdvCli_Dom) AS domicilio, RTRIM(PdvCli_Col) AS colonia, RTRIM(PdvCli_Ciu) AS ciudad, RTRIM(PdvCli_Cp) AS cp, RTRIM(PdvCli_Email) AS correo, RTRIM(PdvCli_Tel) AS tel, RTRIM(PdvCli_Cel) AS cel, RTRIM(PdvCli_Lin1) AS memo1, RTRIM(PdvCli_Lin2) AS memo2, RTRIM(PdvCli_Lin3) AS memo3, RTRIM(PdvCli_Lin4) AS memo4 FROM PdvCli WHERE PdvCli_Cve = @cli", cnn)
                        cmd.Parameters.AddWithValue("@cli", dtCta.Rows(0)("PdvCta_Cli").ToString.Trim)
                        Using da As New SqlClient.SqlDataAdapter(cmd)
                            da.Fill(dtCli)
                        End Using
                    End Using
                    ' Only the first column of the first row is read below, as the exchange rate.
                    Using da As New SqlClient.SqlDataAdapter("SELECT PdvPrm_Tca FROM PdvPrm", cnn)
                        da.Fill(dtPrm)
                    End Using
                End Using

                Dim drCta As DataRow = dtCta.Rows(0)
                ' Null calculated amounts count as zero. For example, a discount of 10, a
                ' calculated subtotal of 110 and IVA of 16 give a subtotal of 100 and a total of
                ' 116.
                aDescuento = If(IsDBNull(drCta("PdvCta_DscCalc")), 0D, drCta("PdvCta_DscCalc"))
                aSubTotal = If(IsDBNull(drCta("PdvCta_SubCalc")), 0D, drCta("PdvCta_SubCalc")) - aDescuento
                aIVA = If(IsDBNull(drCta("PdvCta_IvaCalc")), 0D, drCta("PdvCta_IvaCalc"))
                ' aSubTotal and aIVA are declared as strings, so their values pass through text
                ' and CDec converts them back for the sum.
                aTotal = CDec(aSubTotal) + CDec(aIVA)
                aCambio = If(IsDBNull(drCta("PdvCta_Cam")), 0D, drCta("PdvCta_Cam"))
                ' With no parameter row, or a null value, the exchange rate stays 0.
                If dtPrm.Rows.Count > 0 AndAlso Not IsDBNull(dtPrm.Rows(0)(0)) Then aTipoCambio = dtPrm.Rows(0)(0)

                ' fecha joins the decoded date with the stored hour text, while personas and notas
                ' keep their untrimmed text.
                Dim aNota As New ticket With {
                    .folio = strFolio,
                    .sucursalId = strTienda,
                    .sucursal = aTienda,
                    .cuenta = drCta("PdvCta_Cta").ToString.Trim,
                    .fecha = dFechaNota.ToString("yyyy-MM-dd") & " " & drCta("PdvCta_Hor").ToString.Trim,
                    .mesero = drCta("PdvCta_Abr").ToString.Trim,
                    .pos = drCta("PdvCta_Pos").ToString.Trim,
                    .cajero = drCta("PdvCta_Caj").ToString.Trim,
                    .personas = drCta("PdvCta_Per").ToString,
                    .notas = drCta("PdvCta_Not").ToString,
                    .subTotal = CDec(aSubTotal),
                    .iva = CDec(aIVA),
                    .total = aTotal,
                    .cambio = aCambio,
                    .tipoCambio = aTipoCambio,
                    .plus = DataTable_To_ListOf_v3(Of PluTicket)(dtPlus),
                    .pagos = DataTable_To_ListOf_v3(Of PagoTicket)(dtPagos),
                    .cliente = DataTable_To_ListOf_v3(Of ClienteOrden)(dtCli)
                }
                ' A found note is always the only item, so count is 1 on success and stays 0 on
                ' every early return.
                aTicket.ticket = New List(Of ticket) From {aNota}
                aTicket.count = 1
                aTicket.code = "200"
                aTicket.msg = "Nota Encontrada."
                mDllMsg = aTicket.msg
                mDllStatus = aTicket.code
            Catch ex As Exception
                aTicket.code = "500"
                aTicket.msg = "nota - " & ex.Message
                aTicket.status = False
                mDllMsg = aTicket.msg
                mDllStatus = aTicket.code
                WriteErrorLog("nota - " & ex.Message, False, ex)
            End Try
            Return aTicket
        End If
    End Function
End Class
