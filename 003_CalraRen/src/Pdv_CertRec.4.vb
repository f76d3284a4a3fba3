' Looks up gift cards and rewards accounts, turning SQL Server rows into response objects.
' GetGiftCards awaits a gift-card query, tags the response with the calling method, records the
' call through AddToCardex and returns indented JSON. QueryRewardsInfo finds each client key in
' VipCli that contains the requested id, then calls GetRewardCardData once per key to build a card
' with client details and its VipCdx movements. Status and message travel through shared fields
' such as mDllStatus and mDllMsg, so all calls use the same copies. Option Compare Text makes
' string comparisons here case-insensitive.
Option Compare Text
Imports System.Web
Imports System.Web.HttpUtility
Imports System.Xml
Imports System.Xml.Serialization
Imports System.ServiceModel.Channels
Imports System.ServiceModel
Imports System.Data.SqlClient
Imports System.Security.Cryptography.X509Certificates
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports CalraRen.Crypto
Imports OtpNet
Imports System.Threading
Imports log4net
Imports System.ServiceModel.Description

Partial Public Class Pdv_CertRec
#Region "Giftcards"

    Public Async Function GetGiftCards(ByVal GCNum As String, ByVal GUID As String, ByVal ip As String, ByVal uri As String, ByVal userid As String, ByVal username As String, ByVal method As String) As Task(Of String)
        Dim objResponse As GiftCardsResponse = Await QueryGiftCardsInfo(GCNum, ip, GUID)
        objResponse.request = method
        ' Runs after the query, so it records whatever status and message the shared fields hold
        ' once the lookup has finished.
        AddToCardex(uri, method, mDllStatus, mDllMsg, userid, username, GCNum)
        Return JsonConvert.SerializeObject(objResponse,
                                Newtonsoft.Json.Formatting.Indented).ToString()

    End Function
#End Region

#Region "Rewards"
    ''' <summary>
    ''' Returns the card list together with a status flag and a count. When the server check fails,
    ''' the list and count are not set.
    ''' </summary>
    Public Shared Async Function QueryRewardsInfo(ByVal strId As String, strIP As String, strGUID As String) As Threading.Tasks.Task(Of RewardsResponse)

        Dim dtRewardsCli As New DataTable
        ' The caller's IP, id and GUID are kept in shared fields before the server check runs, so
        ' the last caller's values stay there.
        mIp = strIP
        mGC = strId
        mStrGUID = strGUID
        Dim objRewardsResp As New RewardsResponse With {.number = strId}
        ' Under VB string rules, a Nothing string compares equal to Nothing and to an empty
        ' string, so both cases report the number as "%".
        If strId = Nothing Then
            objRewardsResp.number = "%"
        Else
            objRewardsResp.number = strId
        End If

        If Await GetPdvSqlServerDataAsync() Then
            dtVipCli = New DataTable
            ' A new list is used so that cards from an earlier call are not returned with this
            ' one.
            Dim lstCards As New List(Of RewardCard)
            Using scnVipFunc As New SqlClient.SqlConnection(
                "Server=" + mStrVipSvrSQL +
                ";uid=" + uid + ";pwd=" + pwd +
                ";database=BDVip;Connection Timeout=" & mIntSQLTimeOut)
                Using cmdVipFunc As New SqlClient.SqlCommand("SELECT VipCli_Cve as Cve FROM VipCli " &
                                                             "WHERE VipCli_Cve LIKE '%' + @id + '%'", scnVipFunc)
                    cmdVipFunc.CommandType = CommandType.Text
                    ' A null id becomes an empty string, which gives the pattern '%%' and so
                    ' matches every client key.
                    cmdVipFunc.Parameters.AddWithValue("@id", If(strId, String.Empty))
                    Using adpVipFunc As New SqlClient.SqlDataAdapter(cmdVipFunc)
                        Await Task.Run(Function() adpVipFunc.Fill(dtRewardsCli))
                    End Using
                End Using
            End Using
            'sacar los clientes y filtrar la BD Vip
            Dim n As Integer = 1
            ' Cards are built one at a time, each with its own three queries. n gives a 1-based
            ' position, so three matching keys get ids 1, 2 and 3.
            For Each drVip As DataRow In dtRewardsCli.Rows
                Dim value As String = drVip.Item("Cve")
                lstCards.Add(Await GetRewardCardData(value, n))
                n += 1
            Next
            objRewardsResp.rewards = lstCards
            objRewardsResp.status = True
            ' The count is the number of matched keys, even for cards whose own lookup failed and
            ' came back with success = False.
            objRewardsResp.count = dtRewardsCli.Rows.Count
            mDllMsg = "Ok. N:" + objRewardsResp.number
            mDllStatus = "200"
        Else
            mDllMsg = "BDPdv Error!!. N:" + objRewardsResp.number
            mDllStatus = "500"
            objRewardsResp.status = False
            WriteErrorLog(mDllMsg, False, Nothing)
        End If
        Return objRewardsResp
    End Function
    ''' <summary>
    ''' Builds one card from an exact key: client details from VipCli, then totals and history from
    ''' VipCdx. Any exception ends the work early and returns the partly filled card.
    ''' </summary>
    Public Shared Async Function GetRewardCardData(ByVal strID As String, ByVal intI As Integer) As Task(Of RewardCard)
        Dim objRewardCard As New RewardCard
        Dim historyObj As New List(Of RewardHistory)
        Dim clientHistory As New RewardClientData
        Try
            objRewardCard.id = intI
            objRewardCard.number = strID.Trim()
            Dim dtCli As New DataTable
            Using scnVip As New SqlClient.SqlConnection(
               "Server=" + mStrVipSvrSQL +
               ";uid=" + uid + ";pwd=" + pwd +
               ";database=BDVip;Connection Timeout=" & mIntSQLTimeOut)
                ' LIKE is given the key with no wildcards, so it matches only that key, apart from
                ' any % or _ characters the key itself contains.
                Using cmdVip As New SqlClient.SqlCommand("SELECT * FROM VipCli WHERE VipCli_Cve LIKE @cve", scnVip)
                    cmdVip.CommandType = CommandType.Text
                    cmdVip.Parameters.AddWithValue("@cve", strID.Trim)
                    Using adpVip As New SqlClient.SqlDataAdapter(cmdVip)
                        Await Task.Run(Function() adpVip.Fill(dtCli))
                    End Using
                End Using
            End Using
            dtCli = Trim_Datatable(dtCli)
            ' If several rows match, each row overwrites the same object, so the last row wins.
            ' Field(Of Date) throws on a DBNull date, which sends control to the Catch.
            For Each drVip As DataRow In dtCli.Rows
                clientHistory.categoria = drVip.Field(Of String)("VipCli_Cat")
                clientHistory.celular = drVip.Field(Of String)("VipCli_Cel")
                clientHistory.ciudad = drVip.Field(Of String)("VipCli_Ciu")
                clientHistory.codigoPostal = drVip.Field(Of String)("VipCli_Cp")
                clientHistory.colonia = drVip.Field(Of String)("VipCli_Col")
                clientHistory.domicilio = drVip.Field(Of String)("VipCli_Dom")
                clientHistory.email = drVip.Field(Of String)("VipCli_Ema")
                clientHistory.estado = drVip.Field(Of String)("VipCli_Edo")
                clientHistory.estadoCivil = drVip.Field(Of String)("VipCli_EdoCiv")
                clientHistory.fecAlta = drVip.Field(Of Date)("VipCli_FecAlt")
                clientHistory.fecNacimiento = drVip.Field(Of Date)("VipCli_FecNac")
                clientHistory.grupo = drVip.Field(Of String)("VipCli_Gpo")
                clientHistory.nombre = drVip.Field(Of String)("VipCli_Nom")
                clientHistory.sexo = drVip.Field(Of String)("VipCli_Sex")
                clientHistory.telefono = drVip.Field(Of String)("VipCli_Tel")
            Next
            objRewardCard.client = clientHistory
            Dim dtVipCdx As New DataTable
            Using scnVipCdx As New SqlClient.SqlConnection(
                   "Server=" + mStrVipSvrSQL +
                   ";uid=" + uid + ";pwd=" + pwd +
                   ";database=BDVip;Connection Timeout=" & mIntSQLTimeOut)
                ' History is read newest first, so the history list keeps that order.
                Using cmdVipCdx As New SqlClient.SqlCommand("SELECT * FROM VipCdx WHERE VipCdx_Cve LIKE @cve ORDER BY VipCdx_Fec DESC", scnVipCdx)
                    cmdVipCdx.CommandType = CommandType.Text
                    cmdVipCdx.Parameters.AddWithValue("@cve", strID)
                    Using adpVipCdx As New SqlClient.SqlDataAdapter(cmdVipCdx)
                        Await Task.Run(Function() adpVipCdx.Fill(dtVipCdx))
                    End Using
                End Using
            End Using
            dtVipCdx = Trim_Datatable(dtVipCdx)
            ' With no movements, sales, redemptions, balance and history are not assigned.
            If dtVipCdx.Rows.Count > 0 Then
                ' The column is removed before the prefix is stripped, so the history rows never
                ' carry it.
                dtVipCdx.Columns.Remove("VipCdx_Con")
                Dim credits As Decimal
                Dim redeem As Decimal
                Dim Balance As Decimal
                ' Sum returns DBNull when no value in the column is set, hence the zero fallback.
                ' For example, charges of 100 and 50 with one payment of 30 give sales 150,
                ' redemptions 30 and balance 120.
                Dim obj As Object = dtVipCdx.Compute("Sum(VipCdx_Car)", "")
                If IsDBNull(obj) Then
                    credits = 0
                Else
                    credits = CDec(obj)
                End If
                obj = dtVipCdx.Compute("Sum(VipCdx_Abo)", "")
                If IsDBNull(obj) Then
                    redeem = 0
                Else
                    redeem = CDec(obj)
                End If
                Balance = credits - redeem
                objRewardCard.sales = credits
                objRewardCard.redemptions = redeem
                objRewardCard.balance = Balance
                Try
                    ' Stripping the "VipCdx_" prefix lets the loop below read short names such as
                    ' "Abo". Any rename error is ignored, and the columns after it keep their
                    ' prefixed names.
                    For Each clm As DataColumn In dtVipCdx.Columns
                        clm.ColumnName = clm.ColumnName.Replace("VipCdx_", "")
                    Next
                Catch ex As Exception
                End Try
                For Each drVip As DataRow In dtVipCdx.Rows
                    historyObj.Add(New RewardHistory With {
                               .Abo = drVip.Field(Of Decimal)("Abo"),
                               .Caj = drVip.Field(Of String)("Caj"),
                               .Car = drVip.Field(Of Decimal)("Car"),
                               .Cta = drVip.Field(Of String)("Cta"),
                               .Fec = drVip.Field(Of Date)("Fec"),
                               .Fol = drVip.Field(Of String)("Fol"),
                               .Suc = drVip.Field(Of String)("Suc"),
                               .StaMan = drVip.Field(Of String)("StaMan")
                               })
                Next
                objRewardCard.history = historyObj
            End If
            objRewardCard.success = True
        Catch ex As Exception
            ' The card is still returned and added by the caller, so one bad account marks only
            ' its own card as failed, not the whole response.
            objRewardCard.success = False
            WriteErrorLog("Rewards N:" + strID + " Error!!", False, Nothing)
            Return objRewardCard
        End Try
        Return objRewardCard
    End Function
#End Region
End Class
