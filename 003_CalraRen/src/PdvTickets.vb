Imports System.IO

Public Class PdvTickets

    ''' <summary>
    ''' Copies caller context into shared fields before querying. The query must run before
    ''' AddToCardex, because its failure paths set the mDllStatus and mDllMsg values that get
    ''' logged.
    ''' </summary>
    Public Function GetTicket(folio As String, GUID As String, ip As String, uri As String, userid As String, username As String, method As String) As String
        mIp = ip
        mStrGUID = GUID
        mStrUri = uri
        mStrUserid = userid
        mStrUsername = username

        Dim ticket As TicketsResponse
        ticket = QueryTicketInfo(folio, ip, GUID)
        ' Set after the query, since QueryTicketInfo builds a fresh response object.
        ticket.request = method
        AddToCardex(uri, method, mDllStatus, mDllMsg, userid, username, folio)
        Return Newtonsoft.Json.JsonConvert.SerializeObject(ticket, Newtonsoft.Json.Formatting.Indented).ToString

    End Function


    ''' <summary>
    ''' Ticket number layout is branch (3 chars), folio (6), date as MMDDYY (6), then the check
    ''' digit as the last character. Shorter input is left-padded with zeros, e.g. "12345" becomes
    ''' "0000000000012345".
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


        If GetPdvSqlServerData() = False Then
            WriteErrorLog("BDPdv Error!!", False, Nothing)
            mDllMsg = "Error Datos Cfg"
            mDllStatus = "402"
            aTicket.code = mDllStatus
            aTicket.msg = mDllMsg
            aTicket.status = False
        End If

        'si no venia con 16/17 posiciones le completo los ceros del inicio
        strId = strId.PadLeft(16, "0")
        ' Sucursal
        strTienda = strId.Substring(0, 3)

        ' With an empty branch table the branch code is not checked at all. Quotes are doubled so
        ' the code cannot break the Select filter expression.
        If dtPdvSuc.Rows.Count > 0 Then
            Try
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
            strFolio = strId.Substring(3, 6)
            ' OrElse short-circuits, so CInt only runs on text that IsNumeric accepted.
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
            strnFolio = strId.Substring(9, 6)
            If Not (IsNumeric(strnFolio)) OrElse CInt(strnFolio) = 0 Then
                aTicket.code = "400"
                aTicket.msg = "Fecha Invalido."
                mDllMsg = aTicket.msg
                mDllStatus = aTicket.code
                Return aTicket
            End If
            ' Digits are month, day, two-digit year. DateSerial picks the century itself and moves
            ' an out-of-range month or day into a neighbouring month rather than failing.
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

        ' The checksum over the 12 folio and date digits must equal the final character of the
        ' number.
        Dim lchk As Integer = Rfc_Facturar.ChecksumEAN13(strFolio & strnFolio)
        ' Checa Digito de control del Ticket
        Dim chkDgt As Integer = CInt(strId.Substring(strId.Length - 1, 1))
        If lchk <> chkDgt Then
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

            ' For a note day yyyyMMdd the database is BDPdv<yyyyMMdd>_MP, restored from <backup
            ' path>\<yyyy>\BK<yyyyMMdd>.zip.
            strFechaDB = dFechaNota.ToString("yyyyMMdd")
            DBfileName = "BDPdv" & strFechaDB & "_MP"
            BKfileName = "BK" & strFechaDB & ".zip"

            'Restaurar el archivo de Respaldo del dia
            Dim strPathDBfile As String = mStrSierraBDBakPath & dFechaNota.Year.ToString & "\BK" & strFechaDB & ".zip"

            ' The current day is never restored; earlier days only when their archive exists.
            If dFechaNota <> Date.Today Then
                If File.Exists(strPathDBfile) Then
                    ' CreateDirectory does nothing when the folder already exists.
                    Directory.CreateDirectory(mPathDocsPdv & "tmpBD\")
                    ' The chain stops at the first failure: extraction only follows a successful
                    ' drop, and attaching only follows a successful extraction.
                    If SQLCmdDrop(DBfileName) Then
                        'Extraer Archivo a restaurar
                        If Extract7z(strPathDBfile, mPathDocsPdv & "tmpBD\" & DBfileName, "") Then
                            SQLCmdAttach(DBfileName)
                        End If
                    End If
                End If
            End If
            Return aTicket
        End If
    End Function
End Class
