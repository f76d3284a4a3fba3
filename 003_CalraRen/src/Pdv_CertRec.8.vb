Imports System.Data.SqlClient
Imports Newtonsoft.Json

Partial Public Class Pdv_CertRec

    ''' <summary>
    ''' The gift cards of BDCer whose number contains strId (all of them for an empty id), each
    ''' with its balance and movements.
    ''' </summary>
    Public Shared Async Function QueryGiftCardsInfo(ByVal strId As String, strIP As String, strGUID As String) As Task(Of GiftCardsResponse)
        ' number echoes the search pattern: "%" when no id is given, else the id itself, while
        ' request keeps the raw id, which may be Nothing.
        Dim objResp As New GiftCardsResponse With {.number = If(String.IsNullOrEmpty(strId), "%", strId), .request = strId, .giftcards = New List(Of GiftCard)}
        ' mIp, mStrGUID and mGC are shared fields, not locals, so they are set before any database
        ' work and hold this request's values only until another call overwrites them.
        mIp = strIP
        mStrGUID = strGUID
        mGC = strId
        Try
            ' Loads the settings that mStrBDCerConn is built from.
            If Not Await GetPdvSqlServerDataAsync() Then Throw New Exception("BDPdv Error!!. " & mDllMsg)
            Dim dtCards As New DataTable
            Using cn As New SqlConnection(mStrBDCerConn)
                ' The parameter sits between two wildcards, so "12" matches every number
                ' containing 12. An empty or Nothing id becomes "" on the next line, leaves '%%'
                ' and lists every card.
                Using cmd As New SqlCommand("SELECT CerCer_Cve FROM CerCer WHERE CerCer_Cve LIKE '%' + @id + '%' ORDER BY CerCer_Cve", cn)
                    cmd.Parameters.AddWithValue("@id", If(strId, "").Trim)
                    Using da As New SqlDataAdapter(cmd)
                        ' Fill runs on a pool thread because SqlDataAdapter has no async fill; it
                        ' opens and closes the connection itself.
                        Await Task.Run(Function() da.Fill(dtCards))
                    End Using
                End Using
            End Using
            ' n numbers the cards 1, 2, 3 in list order and becomes each GiftCard's id. Each card
            ' costs one more query in GetGiftCardData, with history included.
            Dim n As Integer = 0
            For Each rw As DataRow In dtCards.Rows
                n += 1
                objResp.giftcards.Add(Await GetGiftCardData(CStr(rw(0)).Trim, n, True))
            Next
            objResp.count = objResp.giftcards.Count
            objResp.status = True
            ' Zero matches still count as success (status True) but log 204. For example, 3 cards
            ' give count 3, status "200" and message "3 found".
            mDllStatus = If(objResp.count > 0, "200", "204")
            mDllMsg = objResp.count & " found"
        Catch ex As Exception
            objResp.status = False
            mDllStatus = "500"
            mDllMsg = "Error buscando Cer N:" & strId & " " & ex.Message
            WriteErrorLog(mDllMsg, False, ex)
        End Try
        Return objResp
    End Function

    ''' <summary>
    ''' One gift card of BDCer: holder data from CerCer, balance = charges (Car) less credits (Abo)
    ''' of its CerCdx movements, and with bolHistory the movements, newest first.
    ''' </summary>
    Public Shared Async Function GetGiftCardData(ByVal strID As String, ByVal intI As Integer, Optional ByVal bolHistory As Boolean = True) As Task(Of GiftCard)
        ' id is only the position the caller gives. The number is trimmed here and again in the
        ' query, so padded input still matches. success stays False until the end, and
        ' PutGiftcards reads that as a missing card.
        Dim objCard As New GiftCard With {.id = intI, .cardNumber = strID.Trim, .history = New List(Of GiftCardHistory)}
        Try
            Dim dtCer As New DataTable
            Dim dtCdx As New DataTable
            Using cn As New SqlConnection(mStrBDCerConn)
                ' Two result sets in one round trip, both keyed by the same @cve: the card row,
                ' then its movements newest first.
                Using cmd As New SqlCommand("SELECT * FROM CerCer WHERE CerCer_Cve = @cve; SELECT * FROM CerCdx WHERE CerCdx_Cve = @cve ORDER BY CerCdx_Fec DESC", cn)
                    cmd.Parameters.AddWithValue("@cve", strID.Trim)
                    Using da As New SqlDataAdapter(cmd)
                        Dim ds As New DataSet
                        Await Task.Run(Function() da.Fill(ds))
                        dtCer = Trim_Datatable(ds.Tables(0))
                        ' The movements table is read only when the batch returned a second result
                        ' set; otherwise dtCdx stays empty and the balance comes out 0.
                        If ds.Tables.Count > 1 Then dtCdx = Trim_Datatable(ds.Tables(1))
                    End Using
                End Using
            End Using
            ' An unknown number returns here with success False and no name or balance, which
            ' PutGiftcards turns into 404.
            If dtCer.Rows.Count = 0 Then Return objCard
            Dim rw As DataRow = dtCer.Rows(0)
            ' Each holder column is read only when the table has it, so a missing column leaves
            ' that field unset instead of failing.
            If dtCer.Columns.Contains("CerCer_Nom") Then objCard.name = rw("CerCer_Nom").ToString
            If dtCer.Columns.Contains("CerCer_Nip") Then objCard.nip = rw("CerCer_Nip").ToString
            If dtCer.Columns.Contains("CerCer_Ema") Then objCard.email = rw("CerCer_Ema").ToString
            If dtCer.Columns.Contains("CerCer_FecAlt") AndAlso Not IsDBNull(rw("CerCer_FecAlt")) Then objCard.activationDate = CDate(rw("CerCer_FecAlt"))
            ' Example: charges of 500 and 200 with one credit of 120 give Car 700 and Abo 120, so
            ' the balance is 580. With no movements both stay DBNull and count as 0.
            Dim car As Object = If(dtCdx.Rows.Count > 0, dtCdx.Compute("Sum(CerCdx_Car)", ""), DBNull.Value)
            Dim abo As Object = If(dtCdx.Rows.Count > 0, dtCdx.Compute("Sum(CerCdx_Abo)", ""), DBNull.Value)
            objCard.balance = If(IsDBNull(car), 0D, CDec(car)) - If(IsDBNull(abo), 0D, CDec(abo))
            If bolHistory Then
                For Each h As DataRow In dtCdx.Rows
                    ' Optional columns default to an empty string. A null date leaves Fec at its
                    ' default, and null amounts read as 0.
                    objCard.history.Add(New GiftCardHistory With {
                        .Fec = If(IsDBNull(h("CerCdx_Fec")), Nothing, CDate(h("CerCdx_Fec"))),
                        .Suc = If(dtCdx.Columns.Contains("CerCdx_Suc"), h("CerCdx_Suc").ToString, ""),
                        .Cta = If(dtCdx.Columns.Contains("CerCdx_Cta"), h("CerCdx_Cta").ToString, ""),
                        .Caj = If(dtCdx.Columns.Contains("CerCdx_Caj"), h("CerCdx_Caj").ToString, ""),
                        .Fol = If(dtCdx.Columns.Contains("CerCdx_Fol"), h("CerCdx_Fol").ToString, ""),
                        .Car = If(IsDBNull(h("CerCdx_Car")), 0D, CDec(h("CerCdx_Car"))),
                        .Abo = If(IsDBNull(h("CerCdx_Abo")), 0D, CDec(h("CerCdx_Abo")))})
                Next
            End If
            objCard.success = True
        Catch ex As Exception
            objCard.success = False
            ' The error is logged and the partly filled card is returned, so callers see success
            ' False rather than an exception.
            WriteErrorLog("GetGiftCardData " & strID & " - " & ex.Message, False, ex)
        End Try
        Return objCard
    End Function

    ''' <summary>
    ''' Registers a gift card in BDCer (name, group and store fall back to the gift card settings;
    ''' the PIN is kept encrypted, as ChangeGiftcardPin reads it) and loads its first amount. An
    ''' existing number is not changed and answers status False (303).
    ''' </summary>
    Public Async Function PostGiftCards(strJSON As String, GUID As String, ByVal ip As String, ByVal uri As String, userid As String, username As String, method As String) As Task(Of String)
        Dim objResp As New GiftCardsResponse With {.giftcards = New List(Of GiftCard)}
        mIp = ip
        mStrGUID = GUID
        Try
            ' Fields missing from the body deserialize with defaults: group and store 0 fall back
            ' to settings below, and amount 0 skips the first load.
            Dim objPost As GiftCard_Post = JsonConvert.DeserializeObject(Of GiftCard_Post)(strJSON, JSONDecimalSettings)
            objResp.number = objPost.cardNumber
            mGC = objPost.cardNumber
            ' Settings must load before BDCer is touched; on failure no card is written and 4402
            ' is recorded.
            If Not Await GetPdvSqlServerDataAsync() Then
                mDllStatus = "4402"
                mDllMsg = "Error Leer Cfg Data, N:" & objPost.cardNumber
            Else
                Dim intNew As Integer
                Using cn As New SqlConnection(mStrBDCerConn)
                    ' Check and insert run as one batch that answers 1 for a new row and 0 for an
                    ' existing number, which is left unchanged.
                    Using cmd As New SqlCommand("
IF NOT EXISTS (SELECT * FROM CerCer WHERE CerCer_Cve = @CerCer_Cve)
BEGIN
    INSERT INTO CerCer (CerCer_Cve, CerCer_Nom, CerCer_Ema, CerCer_Nip, CerCer_FecAlt, CerCer_Gpo)
    VALUES (@CerCer_Cve, @CerCer_Nom, @CerCer_Ema, @CerCer_Nip, @CerCer_FecAlt, @CerCer_Gpo)
    SELECT 1;
END
ELSE
SELECT 0", cn)
                        cmd.Parameters.AddWithValue("@CerCer_Cve", objPost.cardNumber.Trim)
                        cmd.Parameters.AddWithValue("@CerCer_Nom", If(String.IsNullOrEmpty(objPost.name), mStrGiftCardName, objPost.name))
                        cmd.Parameters.AddWithValue("@CerCer_Ema", If(objPost.email, ""))
                        cmd.Parameters.AddWithValue("@CerCer_Nip", AesEncryption.Encrypt_CBC(objPost.nip))
                        cmd.Parameters.AddWithValue("@CerCer_FecAlt", Date.Now)
                        ' The group is padded to three digits: group 7 gives "007", and group 0
                        ' takes mStrGiftCardGroup, padded the same way.
                        cmd.Parameters.AddWithValue("@CerCer_Gpo", If(objPost.group = 0, mStrGiftCardGroup, CStr(objPost.group)).PadLeft(3, "0"c))
                        Await cn.OpenAsync()
                        ' ExecuteScalar's Object result is narrowed to Integer by late conversion.
                        intNew = Await cmd.ExecuteScalarAsync()
                    End Using
                End Using
                ' Only a new card with a non-zero amount gets a first movement, and store 0 uses
                ' mStrGiftCardStore. If that load fails, the inserted card row stays with no
                ' balance and 4403 is reported with strExMsg.
                If intNew = 1 AndAlso objPost.amount <> 0 AndAlso Not Await AddMoneyGiftCard(objPost.cardNumber.Trim, If(objPost.store = 0, mStrGiftCardStore, CStr(objPost.store)), objPost.amount, objPost.paypal) Then
                    mDllStatus = "4403"
                    mDllMsg = "Error recarga Cer N: " & objPost.cardNumber & " " & strExMsg
                Else
                    ' Both a new card and an existing one are read back, so a 303 answer still
                    ' shows the stored card with its current balance.
                    objResp.giftcards.Add(Await GetGiftCardData(objPost.cardNumber, 1))
                    objResp.count = objResp.giftcards.Count
                    objResp.status = (intNew = 1)
                    mDllStatus = If(intNew = 1, "201", "303")
                    mDllMsg = If(intNew = 1, "Alta de Cuenta Exitosa. N:", "Cuenta ya existente. N:") & objPost.cardNumber
                End If
            End If
        Catch ex As Exception
            mDllStatus = "4401"
            mDllMsg = "Error al capturar giftcard N:" & objResp.number & "//> " & ex.Message
            WriteErrorLog(mDllMsg, False, ex)
        End Try
        ' request and the Cardex entry are filled on every path, the catch included, with whatever
        ' mDllStatus and mDllMsg were last set to.
        objResp.request = method
        AddToCardex(uri, method, mDllStatus, mDllMsg, userid, username, objResp.number)
        Return JsonConvert.SerializeObject(objResp, Formatting.Indented).ToString
    End Function

    ''' <summary>
    ''' Adds a movement of the given amount to an existing gift card (PUT and PATCH) and answers the
    ''' card with its new balance; an unknown card answers count 0.
    ''' </summary>
    Public Async Function PutGiftcards(GCNum As String, strJSON As String, GUID As String, ByVal ip As String, ByVal uri As String, userid As String, username As String, method As String) As Task(Of String)
        Dim objResp As New GiftCardsResponse With {.number = GCNum, .giftcards = New List(Of GiftCard)}
        mIp = ip
        mStrGUID = GUID
        mGC = GCNum
        Try
            Dim objPut As GiftCard_Put = JsonConvert.DeserializeObject(Of GiftCard_Put)(strJSON, JSONDecimalSettings)
            ' Checks run in order: settings, then card existence, then the movement, so an unknown
            ' card never gets a movement.
            If Not Await GetPdvSqlServerDataAsync() Then
                mDllStatus = "4402"
                mDllMsg = "Error Leer Cfg Data, N:" & GCNum
            ElseIf Not (Await GetGiftCardData(GCNum, 1, False)).success Then
                mDllStatus = "404"
                mDllMsg = "No existe Cer N:" & GCNum
            ElseIf Await AddMoneyGiftCard(GCNum, If(objPut.store = 0, mStrGiftCardStore, CStr(objPut.store)), objPut.amount, objPut.paypal) Then
                objResp.giftcards.Add(Await GetGiftCardData(GCNum, 1))
                objResp.count = objResp.giftcards.Count
                objResp.status = True
                mDllStatus = "200"
                mDllMsg = "Movimiento Exitoso N: " & GCNum & " $" & objPut.amount.ToString("N2") & " ."
            Else
                mDllStatus = "4403"
                mDllMsg = "Error recarga Cer N: " & GCNum & " " & strExMsg
            End If
        Catch ex As Exception
            mDllStatus = "4405"
            mDllMsg = "Error buscando Cer N: " & GCNum & " " & ex.Message
            WriteErrorLog(mDllMsg, False, ex)
        End Try
        objResp.request = method
        AddToCardex(uri, method, mDllStatus, mDllMsg, userid, username, GCNum)
        Return JsonConvert.SerializeObject(objResp, Formatting.Indented).ToString
    End Function

    Public Async Function DeleteGiftcards(ByVal GCNum As String, ByVal GUID As String, ByVal ip As String, ByVal uri As String, userid As String, username As String, method As String) As Task(Of String)
        ' The Cardex entry gets whatever mDllStatus and mDllMsg hold once RemoveGiftcard returns.
        Dim objResp As GiftCardsResponse = Await RemoveGiftcard(GCNum, ip, GUID)
        objResp.request = method
        AddToCardex(uri, method, mDllStatus, mDllMsg, userid, username, GCNum)
        Return JsonConvert.SerializeObject(objResp, Formatting.Indented).ToString
    End Function

    ''' <summary>
    ''' Changes a gift card's PIN (GiftCard_ChangePin: the old PIN in the form ChangeGiftcardPin
    ''' decrypts, the new one as typed); the card comes back only when the old PIN matched.
    ''' </summary>
    Public Async Function PutGiftcardChangePin(strJSON As String, GUID As String, ByVal ip As String, ByVal uri As String, userid As String, username As String, method As String) As Task(Of String)
        ' mIp and mStrGUID are not set here; ip and GUID go straight to ChangeGiftcardPin.
        Dim objResp As New GiftCardsResponse With {.giftcards = New List(Of GiftCard)}
        Try
            Dim objPin As GiftCard_ChangePin = JsonConvert.DeserializeObject(Of GiftCard_ChangePin)(strJSON, JSONDecimalSettings)
            objResp.number = objPin.cardnumber
            objResp.giftcards = Await ChangeGiftcardPin(objPin.cardnumber, objPin.anteriorPin, objPin.pin, ip, GUID)
            objResp.count = objResp.giftcards.Count
            ' status follows the list: an empty list from ChangeGiftcardPin gives count 0 and
            ' status False.
            objResp.status = objResp.count > 0
        Catch ex As Exception
            ' Only a failure to parse or to call ChangeGiftcardPin sets 500 here; otherwise Cardex
            ' receives the status left by the call.
            mDllStatus = "500"
            mDllMsg = "PutGiftcardChangePin - " & ex.Message
            WriteErrorLog(mDllMsg, False, ex)
        End Try
        objResp.request = method
        ' The card number only: the body carries the PINs.
        AddToCardex(uri, method, mDllStatus, mDllMsg, userid, username, objResp.number)
        Return JsonConvert.SerializeObject(objResp, Formatting.Indented).ToString
    End Function

End Class
