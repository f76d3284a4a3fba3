Imports System.Data.SqlClient

Partial Public Class Pdv_CertRec

    ''' <summary>
    ''' The gift cards of BDCer whose number contains strId (all of them for an empty id), each
    ''' with its balance and movements.
    ''' </summary>
    Public Shared Async Function QueryGiftCardsInfo(ByVal strId As String, strIP As String, strGUID As String) As Task(Of GiftCardsResponse)
        Dim objResp As New GiftCardsResponse With {.number = If(String.IsNullOrEmpty(strId), "%", strId), .request = strId, .giftcards = New List(Of GiftCard)}
        mIp = strIP
        mStrGUID = strGUID
        Try
            Dim dtCards As New DataTable
            Using cn As New SqlConnection(mStrBDCerConn)
                Using cmd As New SqlCommand("SELECT CerCer_Cve FROM CerCer WHERE CerCer_Cve LIKE '%' + @id + '%' ORDER BY CerCer_Cve", cn)
                    cmd.Parameters.AddWithValue("@id", If(strId, "").Trim)
                    Using da As New SqlDataAdapter(cmd)
                        Await Task.Run(Function() da.Fill(dtCards))
                    End Using
                End Using
            End Using
            Dim n As Integer = 0
            For Each rw As DataRow In dtCards.Rows
                n += 1
                objResp.giftcards.Add(Await GetGiftCardData(CStr(rw(0)).Trim, n, True))
            Next
            objResp.count = objResp.giftcards.Count
            objResp.status = True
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
        Dim objCard As New GiftCard With {.id = intI, .cardNumber = strID.Trim, .history = New List(Of GiftCardHistory)}
        Try
            Dim dtCer As New DataTable
            Dim dtCdx As New DataTable
            Using cn As New SqlConnection(mStrBDCerConn)
                Using cmd As New SqlCommand("SELECT * FROM CerCer WHERE CerCer_Cve = @cve; SELECT * FROM CerCdx WHERE CerCdx_Cve = @cve ORDER BY CerCdx_Fec DESC", cn)
                    cmd.Parameters.AddWithValue("@cve", strID.Trim)
                    Using da As New SqlDataAdapter(cmd)
                        Dim ds As New DataSet
                        Await Task.Run(Function() da.Fill(ds))
                        dtCer = Trim_Datatable(ds.Tables(0))
                        If ds.Tables.Count > 1 Then dtCdx = Trim_Datatable(ds.Tables(1))
                    End Using
                End Using
            End Using
            If dtCer.Rows.Count = 0 Then Return objCard
            Dim rw As DataRow = dtCer.Rows(0)
            If dtCer.Columns.Contains("CerCer_Nom") Then objCard.name = rw("CerCer_Nom").ToString
            If dtCer.Columns.Contains("CerCer_Nip") Then objCard.nip = rw("CerCer_Nip").ToString
            If dtCer.Columns.Contains("CerCer_Ema") Then objCard.email = rw("CerCer_Ema").ToString
            If dtCer.Columns.Contains("CerCer_FecAlt") AndAlso Not IsDBNull(rw("CerCer_FecAlt")) Then objCard.activationDate = CDate(rw("CerCer_FecAlt"))
            Dim car As Object = If(dtCdx.Rows.Count > 0, dtCdx.Compute("Sum(CerCdx_Car)", ""), DBNull.Value)
            Dim abo As Object = If(dtCdx.Rows.Count > 0, dtCdx.Compute("Sum(CerCdx_Abo)", ""), DBNull.Value)
            objCard.balance = If(IsDBNull(car), 0D, CDec(car)) - If(IsDBNull(abo), 0D, CDec(abo))
            If bolHistory Then
                For Each h As DataRow In dtCdx.Rows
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
            WriteErrorLog("GetGiftCardData " & strID & " - " & ex.Message, False, ex)
        End Try
        Return objCard
    End Function

End Class
