' Reads a point-of-sale rewards configuration and registers new reward-card clients, reporting
' each outcome through a response object and the shared Vars status fields.
' QueryRewardsDetailsInfo loads four result sets from BDPdv and picks one of three redeem tables
' by the configured redeem method. InsertNewReward parses a JSON request, validates it, inserts
' the client into VipCli in BDVip unless the card key already exists, reloads that row into
' Vars.dtVipCli and builds the response from GetRewardCardData. Both functions call
' SubsFunc.GetPdvSqlServerDataAsync first and only touch the databases when it returns True.
Imports System.Data.SqlClient
Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Newtonsoft.Json
Imports System.Threading
Imports System.Drawing
Imports System.Drawing.Image
Imports System.Drawing.Printing
Imports System.Windows.Forms
Partial Public Class Pdv_CertRec

#Region "Rewards"

    ''' <summary>
    ''' Builds the rewards configuration: the accumulate and redeem method codes with Spanish
    ''' descriptions, the required points, and the rows of whichever redeem table matches the redeem
    ''' method. Failures are returned with status False and logged, never thrown.
    ''' </summary>
    Public Shared Async Function QueryRewardsDetailsInfo(strIP As String, strGUID As String) As Task(Of RewardsDetails)

        Dim dsData As New DataSet

        ' The request context goes into shared Vars fields, so every call overwrites whatever a
        ' previous call left there.
        Vars.mIp = strIP
        Vars.mGC = ""
        Vars.mStrGUID = strGUID

        Dim objRewardDetails As New RewardsDetails

        Const mFunctName As String = "QueryRewardsDetailsInfo"

        Dim mRedeemMethod As Integer
        Dim mAccumMethod As Integer
        Dim mRequiredPoints As Integer
        Dim mAccumDescription As String
        Dim mRedeemDescription As String

        dsData = New DataSet

        Dim mQuery As String

        ' Each SELECT becomes one DataTable, indexed 0 to 3 in this order. The last three alias
        ' their columns to Cve, Pun and Val so the loop below can read any of them by position;
        ' PdvPor has no points column, so it gets a constant 0.
        mQuery =
"
SELECT PdvPrm_PunReq AS PunReq, PdvPrm_MetCanjPun AS MetCanjPun, PdvPrm_MetAcumPun AS MetAcumPun FROM PdvPrm WHERE PdvPrm_Cve LIKE '0001';
SELECT CAST(PdvPor_Cve AS varchar) AS Cve, CAST(0 AS int) AS Pun, PdvPor_Por AS Val FROM PdvPor;
SELECT CAST(PdvPun_Cve AS varchar) AS Cve, PdvPun_Pun AS Pun, PdvPun_Imp AS Val FROM PdvPun;
SELECT CAST(PdvPunPor_Cve AS varchar) AS Cve, PdvPunPor_Pun AS Pun, PdvPunPor_Por AS Val FROM PdvPunPor;
"

        If Await SubsFunc.GetPdvSqlServerDataAsync() Then

            Try
                Using mConn As New SqlConnection("Server=" & Vars.mStrPdvSvrSQL & ";uid=" & Vars.uid & ";pwd=" & Vars.pwd & ";database=" & "BDPdv" & ";Connection Timeout=" & Vars.mIntSQLTimeOut)

                    Using mCmd As New SqlCommand(mQuery, mConn)

                        With mCmd

                            .CommandType = CommandType.Text

                            Using objAdapter As New SqlDataAdapter(mCmd)
                                ' Fill runs on the thread pool, and it opens and closes the
                                ' still-closed connection by itself.
                                Await Task.Run(Function() objAdapter.Fill(dsData))
                            End Using

                        End With

                    End Using

                End Using

                Dim rewards As New List(Of RewardsDetailsData)

                Dim dtCategorias = dsData.Tables.Item(0)

                Dim dtRedeemDesc_CatePor = dsData.Tables.Item(1)
                Dim dtRedeemDesc_PunImp = dsData.Tables.Item(2)
                Dim dtRedeemDesc_PunPor = dsData.Tables.Item(3)
                Dim dtAccumDesc As DataTable = New DataTable()

                ' Every row overwrites the three values, so the last row wins. With no matching
                ' row they stay 0, which selects the "Categoria - Porcentaje" table below.
                For Each dr As DataRow In dtCategorias.Rows
                    mRedeemMethod = CInt(dr("MetCanjPun"))
                    mAccumMethod = CInt(dr("MetAcumPun"))
                    mRequiredPoints = CInt(dr("PunReq"))
                Next

                ' A redeem code outside 0 to 2 leaves dtAccumDesc as an empty table and the
                ' description as Nothing, so data comes back as an empty list with status True.
                Select Case mRedeemMethod
                    Case 0
                        dtAccumDesc = dtRedeemDesc_CatePor.Copy()
                        mRedeemDescription = "Categoria - Porcentaje"
                    Case 1
                        dtAccumDesc = dtRedeemDesc_PunImp.Copy()
                        mRedeemDescription = "Puntos - Importe"
                    Case 2
                        dtAccumDesc = dtRedeemDesc_PunPor.Copy()
                        mRedeemDescription = "Puntos - Porcentaje"
                End Select

                Select Case mAccumMethod
                    Case 0
                        mAccumDescription = "En base al importe"
                    Case 1
                        mAccumDescription = "Puntos por plu"
                End Select

                ' Columns are read by position (Cve, Pun, Val), which relies on the aliases in the
                ' query.
                For Each dr As DataRow In dtAccumDesc.Rows
                    Dim reward As New RewardsDetailsData With
                    {.cve = dr(0), .pun = dr(1), .val = dr(2)}
                    rewards.Add(reward)
                Next

                Vars.mDllMsg = "Ok."
                Vars.mDllStatus = "200"

                objRewardDetails.status = True
                objRewardDetails.msg = Vars.mDllMsg
                objRewardDetails.accumulatePointsMethod = mAccumMethod
                objRewardDetails.accumulatePointsMethodDescription = mAccumDescription
                objRewardDetails.redeemPointsMethod = mRedeemMethod
                objRewardDetails.redeemPointsMethodDescription = mRedeemDescription
                objRewardDetails.requiredPoints = mRequiredPoints
                objRewardDetails.data = rewards

            Catch ex As Exception
                Vars.mDllMsg = ex.Message
                Vars.mDllStatus = "500"
                objRewardDetails.status = False
                objRewardDetails.msg = Vars.mDllMsg
                SubsFunc_Generic.WriteErrorLog(mFunctName & " Error!!", False, ex)

            End Try
        Else
            ' Reached when the server lookup fails; the databases are never contacted on this
            ' path.
            Vars.mDllMsg = "BDPdv Error!!."
            Vars.mDllStatus = "500"
            objRewardDetails.msg = Vars.mDllMsg
            objRewardDetails.status = False
            SubsFunc_Generic.WriteErrorLog(Vars.mDllMsg, False, Nothing)
        End If

        Return objRewardDetails

    End Function

    ''' <summary>
    ''' Registers a reward-card client from JSON. It returns 400 for unparsable input, a missing
    ''' client or non-numeric codes, 201 for a new card, 303 when the card key already exists, 4401
    ''' for any database or lookup error, and 4402 when the server lookup fails.
    ''' </summary>
    Private Async Function InsertNewReward(strJSON As String, strIP As String, strGUID As String) As Task(Of RewardsResponse)

        Vars.mIp = strIP
        Vars.mStrGUID = strGUID
        Vars.mGC = strJSON

        Dim strCardNumber2 As String = Nothing

        Dim mZeros As String = "0000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000000"

        Const mFunctName As String = "InsertNewReward"

        Dim objReward As New Reward_Post

        Dim mRewardsResponse As New RewardsResponse

        Dim objClient As New RewardClientData

        ' The card number is parsed before the server check so the 4402 message can still include
        ' it; errors here are ignored because the JSON is parsed again below.
        Try

            '01 --> Get JSON String to Object

            objReward = JsonConvert.DeserializeObject(Of Reward_Post)(strJSON, Vars.JSONDecimalSettings)
            strCardNumber2 = objReward.cardNumber

        Catch ex As Exception

        End Try

        If Await SubsFunc.GetPdvSqlServerDataAsync() Then

            ' Malformed JSON or a missing client object returns status 400 as a response.
            Try
                objReward = JsonConvert.DeserializeObject(Of Reward_Post)(strJSON, Vars.JSONDecimalSettings)
                strCardNumber2 = objReward.cardNumber

                objClient = objReward.client
                If objClient Is Nothing Then Throw New ArgumentNullException("client")
            Catch ex As Exception
                Vars.mDllMsg = "Error al capturar reward //> " & ex.Message
                Vars.mDllStatus = "400"
                SubsFunc_Generic.WriteErrorLog(Vars.mDllStatus & " - " & Vars.mDllMsg, False, Nothing)
                mRewardsResponse.status = False
                mRewardsResponse.msg = Vars.mDllMsg

                Return mRewardsResponse
            End Try

            ' sexo, estadoCivil and categoria go into Char columns but must be numeric strings;
            ' any one that fails stops the request with 400 before the database is opened.
            If Not IsNumeric(objClient.sexo) OrElse
                    Not IsNumeric(objClient.estadoCivil) OrElse
                    Not IsNumeric(objClient.categoria) Then

                Vars.mDllMsg = "Error al capturar reward //> sexo, dato incorrecto."
                Vars.mDllStatus = "400"
                SubsFunc_Generic.WriteErrorLog(Vars.mDllStatus & " - " & Vars.mDllMsg, False, Nothing)
                mRewardsResponse.status = False
                mRewardsResponse.msg = Vars.mDllMsg

                Return mRewardsResponse

            End If

            Vars.strSQLQuery =
"
INSERT INTO CerCer (CerCer_Cve, CerCer_Nom, CerCer_FecAlt, CerCer_Gpo)
VALUES (@CerCer_Cve, @CerCer_Nom, @CerCer_FecAlt, @CerCer_Gpo);"

            ' The insert is guarded by the card key, and the SELECT returns 1 after inserting or 0
            ' when the row already exists; ExecuteScalar reads this value to choose between 201
            ' and 303.
            Vars.strSQLQuery =
"
IF NOT EXISTS (select * from VipCli where VipCli_Cve = @VipCli_Cve)
BEGIN
    INSERT INTO VipCli (VipCli_Cve,VipCli_Cat,VipCli_Nom,VipCli_Dom,VipCli_Col,VipCli_Cp,VipCli_Ciu,VipCli_Edo,VipCli_Tel,VipCli_Cel,VipCli_Ema,VipCli_Gpo,VipCli_Sex,VipCli_EdoCiv,VipCli_FecNac,VipCli_FecAlt,VipCli_Vec)
    VALUES (@VipCli_Cve,@VipCli_Cat,@VipCli_Nom,@VipCli_Dom,@VipCli_Col,@VipCli_Cp,@VipCli_Ciu,@VipCli_Edo,@VipCli_Tel,@VipCli_Cel,@VipCli_Ema,@VipCli_Gpo,@VipCli_Sex,@VipCli_EdoCiv,@VipCli_FecNac,@VipCli_FecAlt,@VipCli_Vec)
    SELECT 1;
END
ELSE
SELECT 0"

            ' Any exception from here on, including a null client field reaching PadLeft, ends up
            ' as status 4401 with the full exception text in the message.
            Try

                Dim mRegCardResult As Integer

                Using objConn As New SqlConnection("Server=" & Vars.mStrVipSvrSQL & ";uid=" & Vars.uid & ";pwd=" & Vars.pwd & ";database=" & "BDVip" & ";Connection Timeout=" & Vars.mIntSQLTimeOut)

                    Using objCmd As New SqlCommand

                        With objCmd

                            .Connection = objConn
                            .CommandType = CommandType.Text
                            .CommandText = Vars.strSQLQuery

                            .Parameters.Add("@VipCli_Cve", SqlDbType.Char).Value = strCardNumber2
                            .Parameters.Add("@VipCli_Cat", SqlDbType.Char).Value = objClient.categoria
                            .Parameters.Add("@VipCli_Nom", SqlDbType.Char).Value = objClient.nombre
                            .Parameters.Add("@VipCli_Dom", SqlDbType.Char).Value = objClient.domicilio
                            .Parameters.Add("@VipCli_Col", SqlDbType.Char).Value = objClient.colonia
                            .Parameters.Add("@VipCli_Cp", SqlDbType.Char).Value = objClient.codigoPostal
                            .Parameters.Add("@VipCli_Ciu", SqlDbType.Char).Value = objClient.ciudad
                            .Parameters.Add("@VipCli_Edo", SqlDbType.Char).Value = objClient.estado
                            .Parameters.Add("@VipCli_Tel", SqlDbType.Char).Value = objClient.telefono
                            .Parameters.Add("@VipCli_Cel", SqlDbType.Char).Value = objClient.celular
                            .Parameters.Add("@VipCli_Ema", SqlDbType.Char).Value = objClient.email
                            ' The group is left-padded to three characters, so "7" becomes "007";
                            ' values of three or more characters are passed unchanged.
                            .Parameters.Add("@VipCli_Gpo", SqlDbType.Char).Value = objClient.grupo.PadLeft(3, "0"c)
                            .Parameters.Add("@VipCli_Sex", SqlDbType.Char).Value = objClient.sexo
                            .Parameters.Add("@VipCli_EdoCiv", SqlDbType.Char).Value = objClient.estadoCivil
                            .Parameters.Add("@VipCli_FecNac", SqlDbType.DateTime).Value = objClient.fecNacimiento
                            .Parameters.Add("@VipCli_FecAlt", SqlDbType.DateTime).Value = Date.Now
                            ' The vector column is filled with a fixed run of '0' characters for
                            ' every new client.
                            .Parameters.Add("@VipCli_Vec", SqlDbType.Char).Value = mZeros

                            'Save Card Client Info On BDVip

                            Await objConn.OpenAsync()
                            ' ExecuteScalarAsync returns an Object that is converted to Integer on
                            ' assignment.
                            mRegCardResult = Await .ExecuteScalarAsync()

                            ' The same command and the still-open connection are reused to read
                            ' back the client row, whether it was just inserted or already
                            ' existed.
                            .Parameters.Clear()
                            Vars.dtVipCli = New DataTable()
                            .CommandText = "SELECT * FROM VipCli WHERE VipCli_Cve LIKE @VipCli_Cve"
                            .Parameters.Add("@VipCli_Cve", SqlDbType.Char).Value = strCardNumber2

                            ' Fill datatable vars.dtvipcli

                            Using dad As New SqlDataAdapter(objCmd)

                                ' The connection is already open here, so Fill leaves it open; it
                                ' is closed explicitly right after.
                                Await Task.Run(Function() dad.Fill(Vars.dtVipCli))

                            End Using

                            objConn.Close()

                            ' The reloaded row is trimmed and kept in Vars.dtVipCli, shared state
                            ' that later code in the class can read.
                            Vars.dtVipCli = SubsFunc_Generic.Trim_Datatable(Vars.dtVipCli)

                        End With

                    End Using

                End Using

                ' The response always carries exactly one card entry, so count is 1 on both the
                ' 201 and the 303 path.
                Dim objRewards As New List(Of RewardCard) From {(Await GetRewardCardData(strCardNumber2, 1))}

                mRewardsResponse.rewards = objRewards
                mRewardsResponse.count = mRewardsResponse.rewards.Count

                ' An existing card still returns its card data, but with status False and code
                ' 303.
                If mRegCardResult = 1 Then

                    Vars.mDllMsg = "Alta de Cuenta Exitosa. N:" & strCardNumber2
                    Vars.mDllStatus = "201"
                    mRewardsResponse.status = True

                Else ' 0 (Cuenta ya existente)

                    Vars.mDllMsg = "Cuenta ya existente. N:" & strCardNumber2
                    Vars.mDllStatus = "303"
                    mRewardsResponse.status = False

                End If

                mRewardsResponse.msg = Vars.mDllMsg

            Catch ex As Exception

                Vars.mDllMsg = "Error al capturar giftcard N:" & strCardNumber2 & "//> " & ex.ToString
                Vars.mDllStatus = "4401"
                SubsFunc_Generic.WriteErrorLog(Vars.mDllStatus & " - " & Vars.mDllMsg, False, Nothing)
                mRewardsResponse.msg = Vars.mDllMsg
                mRewardsResponse.status = False
                mRewardsResponse.count = 0

            End Try

        Else

            ' No database is contacted on this path; only the card number parsed earlier appears
            ' in the message.
            mRewardsResponse.count = 0
            mRewardsResponse.status = False
            Vars.mDllMsg = "Error Leer Cfg Data, N:" & strCardNumber2
            Vars.mDllStatus = "4402"
            mRewardsResponse.msg = Vars.mDllMsg

        End If

        Return mRewardsResponse

    End Function

#End Region

End Class
