' Removes gift certificate records from the CerCer table and records gift certificate balance
' movements in the CerCdx table of SQL Server. RemoveGiftcard stores the caller's IP, GUID and
' certificate key in shared fields before awaiting GetPdvSqlServerDataAsync, and deletes only when
' that call returns True. Its outcome is reported both in the returned response and in the shared
' mDllMsg and mDllStatus fields. AddMoneyGiftCard can first register a payment through
' InsertPayment, then inserts one movement row whose amount sign decides whether it is a charge or
' a credit.
Imports System.Data.SqlClient
Imports System.Net.Http
Imports System.ServiceModel
Imports System.Xml.Serialization
Imports Newtonsoft.Json

Partial Public Class Pdv_CertRec

    Private Async Function RemoveGiftcard(strid As String, strIP As String, strGUID As String) As Task(Of GiftCardsResponse)
        Dim ResponseGiftCard As New GiftCardsResponse
        mIp = strIP
        mStrGUID = strGUID
        mGC = strid
        ' When this returns False the delete is skipped and a fresh response is returned with
        ' nothing set, and mDllMsg and mDllStatus are left as they were.
        Dim blnLocal = Await GetPdvSqlServerDataAsync()
        If blnLocal Then
            Try
                Using cn As New SqlConnection(mStrBDCerConn)
                    Using cmd As New SqlCommand("DELETE FROM CerCer WHERE CerCer_Cve = @CerCer_Cve", cn)
                        cmd.Parameters.AddWithValue("@CerCer_Cve", strid)
                        cmd.CommandType = CommandType.Text
                        Await cn.OpenAsync()
                        Await cmd.ExecuteNonQueryAsync()
                        cn.Close()
                    End Using
                End Using
                ResponseGiftCard.number = strid
                ResponseGiftCard.count = 1
                mDllMsg = "Movimiento Exitoso. N:" & strid
                mDllStatus = "200"
                ResponseGiftCard.status = True
            Catch ex As Exception
                ' A failed delete is logged, and the caller sees status False with code 4406 in
                ' mDllStatus.
                WriteErrorLog("Error buscando Cer N:" & strid & " " & ex.Message, False, Nothing)
                ResponseGiftCard.status = False
                mDllMsg = "Error buscando Cer N:" & strid & " " & ex.Message
                mDllStatus = "4406"
            End Try
        End If
        Return ResponseGiftCard
    End Function

    Private Async Function AddMoneyGiftCard(strid As String, strSuc As String, decAmount As Decimal, strFolioPaypal As String) As Task(Of Boolean)
        Dim blnRet As Boolean = Nothing
        Dim IsGiftCardPaymentResponse As New GiftCard_InsertPayInfo
        Dim intAbo As Decimal
        Dim intCar As Decimal

        ' When mIntGiftCardPOST is 1, the payment is registered first. A failed registration
        ' returns False before any CerCdx row is written.
        If mIntGiftCardPOST = 1 Then
            IsGiftCardPaymentResponse = Await InsertPayment(strid, decAmount, strFolioPaypal)
            If IsGiftCardPaymentResponse.status = False Then
                Return False
            End If
        End If

        ' Positive amounts go to the charge column and all others to the credit column. For
        ' example, 150 gives Car 150 and Abo 0, while -80 gives Car 0 and Abo 80.
        If decAmount > 0 Then
            intCar = Math.Abs(decAmount)
        Else
            intAbo = Math.Abs(decAmount)
        End If

        Try
            strSQLQuery = "INSERT INTO CerCdx (CerCdx_Cve, CerCdx_Fec, CerCdx_Suc, CerCdx_Car, CerCdx_Abo, CerCdx_StaMan)
                                        VALUES (@CerCdx_Cve, @CerCdx_Fec, @CerCdx_Suc, @CerCdx_Car, @CerCdx_Abo, @CerCdx_StaMan)"
            ' This column list also stores the account, cashier and folio returned by
            ' InsertPayment. It must stay in step with the parameters added below under the same
            ' condition.
            If mIntGiftCardPOST = 1 Then
                strSQLQuery = "INSERT INTO CerCdx (CerCdx_Cve, CerCdx_Fec, CerCdx_Suc, CerCdx_Car, CerCdx_Abo, CerCdx_StaMan, CerCdx_Cta, CerCdx_Caj, CerCdx_Fol)
                                        VALUES (@CerCdx_Cve, @CerCdx_Fec, @CerCdx_Suc, @CerCdx_Car, @CerCdx_Abo, @CerCdx_StaMan, @CerCdx_Cta, @CerCdx_Caj, @CerCdx_Fol)"
            End If
            Using cn = New SqlConnection("Server=" & mStrCerSvrSQL & ";uid=" & uid & ";pwd=" & pwd & ";database=BDCer;Connection Timeout=" & mIntSQLTimeOut)
                Using cmd = New SqlCommand()
                    With cmd
                        .Connection = cn
                        .CommandType = CommandType.Text
                        .CommandText = strSQLQuery
                        .Parameters.Add("@CerCdx_Cve", SqlDbType.Text).Value = strid
                        .Parameters.Add("@CerCdx_Fec", SqlDbType.DateTime).Value = Date.Now
                        ' The branch code is left-padded with zeros to three characters, so "7"
                        ' becomes "007".
                        .Parameters.Add("@CerCdx_Suc", SqlDbType.Text).Value = strSuc.PadLeft(3, "0"c)
                        .Parameters.Add("@CerCdx_Car", SqlDbType.Decimal).Value = intCar
                        .Parameters.Add("@CerCdx_Abo", SqlDbType.Decimal).Value = intAbo
                        .Parameters.Add("@CerCdx_StaMan", SqlDbType.Text).Value = "1"
                        If mIntGiftCardPOST = 1 Then
                            .Parameters.Add("@CerCdx_Cta", SqlDbType.Decimal).Value = IsGiftCardPaymentResponse.cta
                            .Parameters.Add("@CerCdx_Caj", SqlDbType.Decimal).Value = IsGiftCardPaymentResponse.caj
                            .Parameters.Add("@CerCdx_Fol", SqlDbType.Text).Value = IsGiftCardPaymentResponse.folio
                        End If
                    End With
                    Await cn.OpenAsync()
                    Await cmd.ExecuteNonQueryAsync()
                    cn.Close()
                    blnRet = True
                End Using
            End Using
        Catch ex As Exception
            ' Any connection or insert error returns False and leaves the exception text in
            ' strExMsg for the caller.
            blnRet = False
            strExMsg = ex.Message
        End Try
        Return blnRet
    End Function

End Class
