' Handles gift card PIN changes and the rewards operations of this partial class.
' ChangeGiftcardPin looks up the card's gift cards and compares the supplied PIN with each stored
' nip, decrypting both first. On a match it calls UpdateGiftcardPin to write the new PIN, then
' looks the card up again to return its current state. Each rewards function awaits one helper,
' sets the request method on the helper's result, and records the call with AddToCardex. It then
' returns the result as indented JSON. AddToCardex receives mDllStatus and mDllMsg exactly as they
' stand after that awaited helper.
Option Compare Text

Imports Namespace_DLL_CRIPTO
Imports Newtonsoft.Json

Partial Public Class Pdv_CertRec



    ''' <summary>
    ''' Changes the pin of a GiftCard
    ''' </summary>
    ''' <param name="cardNumber">GiftCard Number</param>
    ''' <param name="pin">OldPin</param>
    ''' <param name="newPin">NewPin</param>
    ''' <param name="strIP">IP</param>
    ''' <param name="strGUID">GUID</param>
    Public Async Function ChangeGiftcardPin(ByVal cardNumber As String, ByVal pin As String, ByVal newPin As String, ByVal strIP As String, ByVal strGUID As String) As Task(Of List(Of GiftCard))

        ' An empty list is returned when no card matches, when the update fails, or when an
        ' exception occurs.
        Dim queryResponse As New List(Of GiftCard)

        Try

            Dim cardinfo As GiftCardsResponse


            queryResponse = New List(Of GiftCard)


            cardinfo = Await QueryGiftCardsInfo(cardNumber, strIP, strGUID)

            ' These are the default outcome. They change only when a match, a successful update
            ' and a non-empty re-query all happen, so a wrong PIN returns an empty list with 204.
            mDllStatus = 204
            mDllMsg = "NoContent"

            Dim giftcard As GiftCard

            For Each giftcard In cardinfo.giftcards
                ' Under Option Compare Text this = is a case-insensitive text comparison of the
                ' two decrypted PINs.
                If AesEncryption.Decrypt_CBC(pin) = AesEncryption.Decrypt_CBC(giftcard.nip) Then
                    If Await UpdateGiftcardPin(giftcard.cardNumber, newPin) Then
                        ' The lookup runs again with the matched card's number, so the caller gets
                        ' the record as it stands after the update.
                        cardinfo = Await QueryGiftCardsInfo(giftcard.cardNumber, strIP, strGUID)
                        If cardinfo.giftcards.Count > 0 Then
                            queryResponse = cardinfo.giftcards
                            mDllStatus = 200
                            mDllMsg = "Ok."
                            WriteDebugLog("Ok ChangeGiftcardPin - cardnumber:" & cardNumber)
                            ' The loop stops after the first successful change. If the re-query
                            ' returns no cards, the loop continues with the remaining cards.
                            Exit For
                        End If
                    Else
                        WriteDebugLog("Error in ChangeGiftcardPin - cardnumber:" & cardNumber)
                    End If
                Else
                    WriteDebugLog("Error in ChangeGiftcardPin - cardnumber:" & cardNumber)
                End If
            Next


        Catch exc As Exception
            WriteErrorLog("ChangeGiftcardPin - " & exc.Message, False, exc)
            ' 500 and the exception message replace the 204 default.
            mDllStatus = 500
            mDllMsg = exc.Message
        End Try

        Return queryResponse

    End Function


    Public Async Function UpdateGiftcardPin(ByVal cardnumber As String, ByVal newPin As String) As Task(Of Boolean)

        Try


            strSQLQuery = "UPDATE CerCer SET CerCer_Nip = @pin WHERE CerCer_Cve = @cardnumber"

            Using _connection As New SqlClient.SqlConnection(mStrBDCerConn)

                Using sqlCommand As New SqlClient.SqlCommand(strSQLQuery, _connection)

                    sqlCommand.CommandType = CommandType.Text
                    ' The DbType given here is only an initial value; the next line replaces it
                    ' with the card number.
                    sqlCommand.Parameters.AddWithValue("@cardnumber", DbType.String)
                    sqlCommand.Parameters("@cardnumber").Value = cardnumber
                    sqlCommand.Parameters.AddWithValue("@pin", DbType.String)
                    ' Stored encrypted, the form ChangeGiftcardPin decrypts the stored nip from.
                    sqlCommand.Parameters("@pin").Value = AesEncryption.Encrypt_CBC(newPin)
                    Await _connection.OpenAsync
                    Await sqlCommand.ExecuteNonQueryAsync
                    _connection.Close()

                End Using

            End Using

            ' True means the statement ran without an exception; it does not check how many rows
            ' were affected.
            Return True

        Catch exc As Exception
            WriteErrorLog("UpdateGiftcardPin - " & exc.Message, False, exc)
            ' False makes ChangeGiftcardPin log an error and keep its 204 status.
            Return False
        End Try

    End Function


    Public Async Function GetRewards(ByVal GCNum As String, ByVal GUID As String, ByVal ip As String, ByVal uri As String, userid As String, username As String, method As String) As Task(Of String)


        Dim rewardsr = Await QueryRewardsInfo(GCNum, ip, GUID)

        ' The method is set before serialization, so it appears in the returned JSON.
        rewardsr.request = method


        ' The card number recorded comes from the query result, not from GCNum.
        AddToCardex(uri, method, mDllStatus, mDllMsg, userid, username, rewardsr.number)


        Return (JsonConvert.SerializeObject(rewardsr, Formatting.Indented)).ToString

    End Function

    Public Async Function GetRewardsDetails(ByVal GUID As String, ByVal ip As String, ByVal uri As String, userid As String, username As String, method As String) As Task(Of String)


        Dim rewardsdetails = Await QueryRewardsDetailsInfo(ip, GUID)

        rewardsdetails.request = method


        ' No card is involved, so an empty string is recorded in its place.
        AddToCardex(uri, method, mDllStatus, mDllMsg, userid, username, "")


        Return (JsonConvert.SerializeObject(rewardsdetails, Formatting.Indented)).ToString

    End Function

    Public Async Function PostRewards(strJSON As String, GUID As String, ByVal ip As String, ByVal uri As String, userid As String, username As String, method As String) As Task(Of String)


        Dim rewardsr = Await InsertNewReward(strJSON, ip, GUID)

        rewardsr.request = method


        ' The raw request JSON is recorded as the reference for this insert.
        AddToCardex(uri, method, mDllStatus, mDllMsg, userid, username, strJSON)


        Return (JsonConvert.SerializeObject(rewardsr, Formatting.Indented)).ToString


    End Function

    Public Async Function PutRewards(GCNum As String, strJSON As String, GUID As String, ByVal ip As String, ByVal uri As String, userid As String, username As String, method As String) As Task(Of String)


        Dim rewardsr = Await UpdateReward(GCNum, strJSON, ip, GUID)

        rewardsr.request = method


        ' The update is recorded under the card number, not the JSON body.
        AddToCardex(uri, method, mDllStatus, mDllMsg, userid, username, GCNum)


        Return (JsonConvert.SerializeObject(rewardsr, Formatting.Indented)).ToString

    End Function

    Public Async Function DeleteRewards(ByVal GCNum As String, ByVal GUID As String, ByVal ip As String, ByVal uri As String, userid As String, username As String, method As String) As Task(Of String)


        Dim rewardsr = Await RemoveReward(GCNum, ip, GUID)

        rewardsr.request = method


        ' Like PutRewards, the removal is recorded under GCNum.
        AddToCardex(uri, method, mDllStatus, mDllMsg, userid, username, GCNum)


        Return (JsonConvert.SerializeObject(rewardsr, Formatting.Indented)).ToString


    End Function

End Class
