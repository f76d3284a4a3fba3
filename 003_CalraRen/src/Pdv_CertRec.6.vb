' Records and deletes reward movements in the BDVip database for a customer id, and passes state
' through the shared Vars module. UpdateReward parses a JSON request and fills missing fields from
' Vars defaults. It skips the write when the folio is already in VipCdx; otherwise it inserts a
' movement for an existing VipCli customer, reloads that customer into Vars.dtCerCer and builds
' the reply card with GetRewardCardData. RemoveReward deletes the VipCli rows for the id. Both
' methods store the caller's IP, GUID and id in Vars first, go on only when
' GetPdvSqlServerDataAsync returns True, and report the outcome through Vars.mDllMsg and
' Vars.mDllStatus as well as the returned RewardsResponse.
Option Compare Text
Option Strict Off

Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Data.SqlTypes
Imports Newtonsoft.Json


Partial Public Class Pdv_CertRec

    ''' <summary>
    ''' Applies one signed amount to the customer strid and returns that customer's refreshed card.
    ''' When nothing is written, the response comes back without a card.
    ''' </summary>
    Private Async Function UpdateReward(strid As String, strJSON As String, strIP As String, strGUID As String) As Task(Of RewardsResponse)

        Dim stuRewardsResponse As New RewardsResponse
        Dim lstAudits As New List(Of RewardHistory)
        ' These Vars fields are shared, so they are set before the server data call that follows
        ' and before any logging.
        Vars.mIp = strIP
        Vars.mStrGUID = strGUID
        Vars.mGC = strid

        Dim dblBalance As Decimal

        ' When this returns False, the JSON is never parsed and an empty RewardsResponse is
        ' returned.
        If Await SubsFunc.GetPdvSqlServerDataAsync() Then
            ' Parsing happens before the Try below, so an exception here reaches the caller
            ' instead of setting a 4405 status.
            Dim reward_put As Reward_Put = Newtonsoft.Json.JsonConvert.DeserializeObject(Of Reward_Put)(strJSON, Vars.JSONDecimalSettings)
            Dim decAmount As Decimal = reward_put.amount
            Dim strStore As String = reward_put.store
            Dim strCashier As String = reward_put.cashier
            Dim strFolio As String = reward_put.folio
            Dim strNote As String = reward_put.note
            Dim strGroup As String = Vars.mStrRewardGroup
            Dim strCategory As String = Vars.mStrRewardCategory

            ' Comparing a String with Nothing in VB is also True for an empty string, so both
            ' missing and blank fields take the Vars default.
            If strStore = Nothing Then
                strStore = Vars.mStrRewardStore
            End If

            If strCashier = Nothing Then
                strCashier = Vars.mStrRewardCashier
            End If
            If strFolio = Nothing Then
                strFolio = Vars.mStrRewardFolio
            End If

            If strNote = Nothing Then
                strNote = Vars.mStrRewardNote
            End If

            Dim decAbono As Decimal = 0
            Dim decCargo As Decimal = 0

            ' The sign picks the column and the stored value is always non-negative: 25 gives
            ' decAbono 25 and decCargo 0, -25 gives decAbono 0 and decCargo 25, and 0 leaves both
            ' at 0.
            If decAmount > 0 Then
                decAbono = Math.Abs(decAmount)
            Else
                decCargo = Math.Abs(decAmount)
            End If

            Try
                ' A table of this call's own, so that rows from another call cannot count as a match.
                Dim dtVipCli As New DataTable
                ' With Option Strict Off the folio string is converted to a number for this
                ' comparison. A folio of "0" skips the lookup, and a non-numeric folio fails the
                ' conversion and ends in the outer Catch.
                If strFolio <> 0 Then
                    Using sqlConFolio As New SqlConnection("Server=" & Vars.mStrVipSvrSQL & ";uid=" & Vars.uid & ";pwd=" & Vars.pwd & ";" +
                                                    "database=BDVip;Connection Timeout=" & Vars.mIntSQLTimeOut)
                        ' EscapeLikeValue makes the folio match literally, so a folio holding % or
                        ' _ cannot match other folios.
                        Using sqlCmdFolio As New SqlCommand("SELECT * FROM VipCdx WHERE VipCdx_Fol LIKE @VipCdx_Fol", sqlConFolio)
                            sqlCmdFolio.CommandType = Data.CommandType.Text
                            sqlCmdFolio.Parameters.AddWithValue("@VipCdx_Fol", EscapeLikeValue(strFolio))
                            Using sqlDaFolio As New SqlDataAdapter(sqlCmdFolio)
                                Await Task.Run(Function() sqlDaFolio.Fill(dtVipCli))

                            End Using
                        End Using
                    End Using

                End If
                ' A folio already present in VipCdx stops the whole update, so a repeated request
                ' with the same folio writes no second movement and sets no status here.
                If dtVipCli.Rows.Count <= 0 Then
                    dtVipCli = New DataTable
                    Using ssConVipCli As New SqlConnection("Server=" & Vars.mStrVipSvrSQL & ";uid=" & Vars.uid & ";pwd=" & Vars.pwd & ";" +
                                                    "database=BDVip;Connection Timeout=" & Vars.mIntSQLTimeOut)

                        Using sqlCmdVipCli As New SqlCommand("SELECT * FROM VipCli WHERE VipCli_Cve LIKE @VipCli_Cve", ssConVipCli)
                            sqlCmdVipCli.CommandType = Data.CommandType.Text
                            sqlCmdVipCli.Parameters.AddWithValue("@VipCli_Cve", EscapeLikeValue(strid))

                            Using sqlDa As New SqlDataAdapter(sqlCmdVipCli)
                                Await Task.Run(Function() sqlDa.Fill(dtVipCli))

                            End Using
                        End Using
                    End Using

                    ' Rows are trimmed before counting, and the customer must exist in VipCli
                    ' before any movement is inserted.
                    dtVipCli = SubsFunc_Generic.Trim_Datatable(dtVipCli)

                    If dtVipCli.Rows.Count > 0 Then
                        Try
                            Vars.strSQLQuery =
                                "INSERT INTO VipCdx (VipCdx_Cve, VipCdx_Fec, VipCdx_Suc, VipCdx_Cta, VipCdx_Caj, VipCdx_Fol, VipCdx_Car, VipCdx_Abo, VipCdx_StaMan)
                                        VALUES (@VipCdx_Cve, @VipCdx_Fec, @VipCdx_Suc, @VipCdx_Cta, @VipCdx_Caj, @VipCdx_Fol, @VipCdx_Car, @VipCdx_Abo, @VipCdx_StaMan)"

                            Using sqlConMov As New SqlConnection("Server=" & Vars.mStrVipSvrSQL & ";uid=" & Vars.uid & ";pwd=" & Vars.pwd & ";" +
                                                  "database=BDVip;Connection Timeout=" & Vars.mIntSQLTimeOut)

                                Using sqlCmd As New SqlCommand()
                                    With sqlCmd
                                        .Connection = sqlConMov
                                        .CommandType = CommandType.Text
                                        .CommandText = Vars.strSQLQuery
                                        .Parameters.Add("@VipCdx_Cve", SqlDbType.Text).Value = strid
                                        .Parameters.Add("@VipCdx_Fec", SqlDbType.DateTime).Value = Date.Now()
                                        ' Store codes are zero-filled to three characters, so "7"
                                        ' becomes "007", and "1234" stays as it is.
                                        .Parameters.Add("@VipCdx_Suc", SqlDbType.Text).Value = strStore.PadLeft(3, "0")
                                        .Parameters.Add("@VipCdx_Cta", SqlDbType.Text).Value = strNote
                                        .Parameters.Add("@VipCdx_Caj", SqlDbType.Text).Value = strCashier
                                        .Parameters.Add("@VipCdx_Fol", SqlDbType.Text).Value = strFolio
                                        .Parameters.Add("@VipCdx_Car", SqlDbType.Decimal).Value = decAbono
                                        .Parameters.Add("@VipCdx_Abo", SqlDbType.Decimal).Value = decCargo
                                        ' Every movement written by this method is stored with
                                        ' VipCdx_StaMan set to "1".
                                        .Parameters.Add("@VipCdx_StaMan", SqlDbType.Text).Value = "1"

                                        'Abrir conexion
                                        Await sqlConMov.OpenAsync()
                                        'Ejecutar consulta()
                                        Dim intResult As Integer = Await .ExecuteScalarAsync()
                                        ' The same command and open connection are reused for the
                                        ' reload, so the insert parameters are removed first.
                                        .Parameters.Clear()

                                        'LOS GRABA
                                        Vars.dtCerCer = New DataTable
                                        .CommandText = "SELECT * FROM VipCli WHERE VipCli_Cve LIKE @VipCli_Cve"
                                        .Parameters.AddWithValue("@VipCli_Cve", EscapeLikeValue(strid))

                                        Using sqlDa As New SqlDataAdapter(sqlCmd)
                                            ' The connection is already open, so Fill leaves it
                                            ' open until the Close below. Vars.dtCerCer is shared
                                            ' state, replaced on each successful update.
                                            Await Task.Run(Function() sqlDa.Fill(Vars.dtCerCer))

                                        End Using
                                    End With

                                    'CIERRA CONEXIÓN CON DB DE MOVIMIENTOS
                                    sqlConMov.Close()

                                    Vars.dtCerCer = SubsFunc_Generic.Trim_Datatable(Vars.dtCerCer)

                                    Dim lstRewardCards As New List(Of RewardCard)
                                    ' The reply always holds exactly one card, so count is 1 on
                                    ' success.
                                    lstRewardCards.Add(Await GetRewardCardData(strid, 1))

                                    Dim reward As List(Of RewardCard) = lstRewardCards

                                    stuRewardsResponse.request = strid
                                    stuRewardsResponse.rewards = reward
                                    stuRewardsResponse.count = reward.Count

                                    ' N2 follows the current culture; under en-US an amount of
                                    ' 1234.5 is shown as 1,234.50, and a negative amount keeps its
                                    ' minus sign.
                                    Vars.mDllMsg = "Movimiento Exitoso N: " & strid & " $" & decAmount.ToString("N2") & " ."
                                    Vars.mDllStatus = "200"
                                    stuRewardsResponse.status = True

                                End Using
                            End Using

                        Catch Exfc As Exception
                            ' Status 4403 covers failures after the customer was found: the
                            ' insert, the reload or the card build. The insert may already be
                            ' committed when a later step fails.
                            SubsFunc_Generic.WriteErrorLog("Error recarga Cer N: " & strid & " " & Exfc.Message)
                            stuRewardsResponse.status = False
                            Vars.mDllMsg = "Error recarga Cer N: " & strid & " " & Exfc.Message
                            Vars.mDllStatus = "4403"
                        End Try

                    Else
                        'SI NO EXISTE
                        stuRewardsResponse.status = False
                    End If
                End If

            Catch Exfc As Exception
                ' Status 4405 covers failures in the folio or customer lookups, including a folio
                ' that cannot be converted to a number.
                SubsFunc_Generic.WriteErrorLog("Error buscando Cer N: " & strid & " " & Exfc.Message)
                stuRewardsResponse.status = False
                Vars.mDllMsg = "Error buscando Cer N: " & strid & " " & Exfc.Message
                Vars.mDllStatus = "4405"
            End Try

        End If

        Return stuRewardsResponse
    End Function

    ''' <summary>
    ''' Deletes every VipCli row whose key matches strid literally and reports the result in the
    ''' same response shape UpdateReward uses.
    ''' </summary>
    Private Async Function RemoveReward(strid As String, strIP As String, strGUID As String) As Task(Of RewardsResponse)

        Dim stuRewardsResponse As New RewardsResponse

        Vars.mIp = strIP
        Vars.mStrGUID = strGUID
        Vars.mGC = strid

        If Await SubsFunc.GetPdvSqlServerDataAsync() Then
            'SE BORRAN

            Try

                Using sqlConVip As New SqlConnection("Server=" & Vars.mStrVipSvrSQL & ";uid=" & Vars.uid & ";pwd=" & Vars.pwd & ";" +
                                    "database=BDVip;Connection Timeout=" & Vars.mIntSQLTimeOut)

                    Using sqlCmdVip As New SqlCommand("DELETE FROM VipCli WHERE VipCli_Cve LIKE @VipCli_Cve", sqlConVip)

                        sqlCmdVip.CommandType = CommandType.Text
                        sqlCmdVip.Parameters.AddWithValue("@VipCli_Cve", EscapeLikeValue(strid))
                        Await sqlConVip.OpenAsync()

                        Await sqlCmdVip.ExecuteNonQueryAsync()
                        sqlConVip.Close()

                    End Using
                End Using

                ' count is set to 1 whatever the number of rows deleted, so an id with no rows
                ' still reports success.
                stuRewardsResponse.number = strid
                stuRewardsResponse.count = 1
                Vars.mDllMsg = "Movimiento Exitoso. N: " & strid
                Vars.mDllStatus = "200"
                stuRewardsResponse.status = True
            Catch Exfc As Exception
                ' Any connection or delete failure is logged and reported with status 4406.
                SubsFunc_Generic.WriteErrorLog("Error buscando Rw N: " & strid & " " & Exfc.Message)
                stuRewardsResponse.status = False
                Vars.mDllMsg = "Error buscando Rw N: " & strid & " " & Exfc.Message
                Vars.mDllStatus = "4406"

            End Try
        End If
        Return stuRewardsResponse
    End Function

    ''' <summary>
    ''' Turns a value into a LIKE pattern that matches only itself. For example, "A_1%" becomes
    ''' "A[_]1[%]" and "[x" becomes "[[]x".
    ''' </summary>
    Private Shared Function EscapeLikeValue(value As String) As String
        If value Is Nothing Then Return ""
        ' "[" is replaced first so that the brackets added around % and _ are not escaped a second
        ' time.
        Return value.Replace("[", "[[]").Replace("%", "[%]").Replace("_", "[_]")
    End Function

End Class
