Imports System.Data.SqlClient

Partial Public Class FrmCfg
    Inherits Form

    ''' <summary>
    ''' Loads the parameter row of PdvData.db and BDPdvCfg.json into Vars (ReadCFGJSONFile creates
    ''' either one when missing) and shows them on the form, with the branches and the scheduled
    ''' task. The buttons that work on these settings are enabled only after a successful read.
    ''' bolMsg reports the read in LblMsg; after a save it is False so the save message stays.
    ''' </summary>
    Public Async Sub ReadData(ByVal bolMsg As Boolean)
        ' When the read fails, the fields keep what they showed and the setting buttons keep their
        ' state. Neither the task list nor the branches are reloaded. The message carries the time
        ' and the text the read left in Vars.mDllMsg.
        If Not Await SubsFunc_Generic.ReadCFGJSONFile(False, "", False) Then
            LblMsg.Text = Date.Now.ToString("HH:mm:ss") + " - " + Vars.mDllMsg
            Exit Sub
        End If

        ' Each control below mirrors one Vars value, so a setting that should appear on the form
        ' needs its own line here.
        TxbPdvSvr.Text = Vars.mStrPdvSvrSQL
        TxbCerSvr.Text = Vars.mStrCerSvrSQL
        TxbVipSvr.Text = Vars.mStrVipSvrSQL
        TxbRfcSvr.Text = Vars.mStrRfcSvrSQL
        TxbRfcLic.Text = Vars.mStrRfcLic
        TxbAnvSvr.Text = Vars.mStrAnvSvrSQL
        TxbAnvLic.Text = Vars.mStrAnvLic
        TxbDelSvr.Text = Vars.mStrDelSvrSQL
        TxbOpeSvr.Text = Vars.mStrOpeSvrSQL
        TxbOpeLic.Text = Vars.mStrOpeLic
        TxbSegSvr.Text = Vars.mStrSegSvrSQL
        TxbWebSvr.Text = Vars.mStrWebSvrSQL
        TxbBDAppCer.Text = Vars.mStrAppSvrSQL
        ' The one year in Vars.mStrYear is shown beside each of the three licence servers.
        LblRfcYear.Text = Vars.mStrYear
        LblAnvYear.Text = Vars.mStrYear
        LblOpeYear.Text = Vars.mStrYear

        TxbAbr.Text = Vars.mStrPdvMesero
        TxbCaj.Text = Vars.mStrPdvCajero
        TxbPos.Text = Vars.mStrPdvTerminal
        TxbPrefNomCta.Text = Vars.mStrPdvPrefNomCta
        TxbSuc.Text = Vars.mStrPdvSucursal
        ' Integer settings map straight onto CheckState: 0 gives Unchecked and 1 gives Checked.
        ChkPaypal.CheckState = Vars.mIntFolPaypal
        ChkWebOrdersDemo.CheckState = Vars.mBolWebOrdersDemo
        TxbVta.Text = Vars.mStrPdvTipoVta
        TxbGCGroup.Text = Vars.mStrGiftCardGroup
        TxbGCName.Text = Vars.mStrGiftCardName
        TxbGCStore.Text = Vars.mStrGiftCardStore
        TxbRwNote.Text = Vars.mStrRewardNote
        TxbRwCashier.Text = Vars.mStrRewardCashier
        TxbRwCat.Text = Vars.mStrRewardCategory
        TxbRwFolio.Text = Vars.mStrRewardFolio
        TxbRwGroup.Text = Vars.mStrRewardGroup
        TxbRwStore.Text = Vars.mStrRewardStore
        ChkInstancias.CheckState = Vars.mIntInstanciasPdv
        ChkGCPOST.CheckState = Vars.mIntGiftCardPOST
        TxbGCPayPlu.Text = Vars.mStrGiftCardPayPlu
        TxbGCCashier.Text = Vars.mStrGiftCardCashier
        TxbGCCertPlu.Text = Vars.mStrGiftCardCertPlu
        ChkGCFolPayPal.CheckState = Vars.mIntGiftCardFolioPaypal
        TxbGCPos.Text = Vars.mStrGiftCardPos
        TxbGCPref.Text = Vars.mStrGiftCardPrefix
        TxbRepNomFiscal.Text = Vars.mStrNombreFiscal
        TxbRepImp.Text = Vars.mStrImpresorReportes
        ChkPDFReports.CheckState = Vars.mIntPDFReports
        ' Unchecked brings back the branches tab (chkSucReps).
        ChkReportsSucBDPdv.CheckState = Vars.mIntReportsSucBdPdv
        TxbBDSvc.Text = Vars.mStrSvcSvrSQL
        ChkCloudReportServer.CheckState = Vars.mBolCloudReportServer
        ChkPdfGen.CheckState = Vars.mBolRptPdfGen
        TxbRappiStoreId.Text = Vars.mStrRappiStoreId
        TxbRappiAbr.Text = Vars.mStrRappiPdvMesero
        TxbRappiCaj.Text = Vars.mStrRappiPdvCajero
        TxbRappiPos.Text = Vars.mStrRappiPdvTerminal
        TxbRappiPrefNomCta.Text = Vars.mStrRappiPdvPrefNomCta
        TxbRappiTpoVta.Text = Vars.mStrRappiPdvTipoVta
        TxbRappiPluCobro.Text = Vars.mStrRappiPagoPlu
        ChkRappiPayment.CheckState = Vars.mBolRappiPagarCta
        ' Numeric settings such as this TCP port and the SQL timeout become text by implicit
        ' conversion, so a port of 9000 shows as "9000".
        TxbRappiTermPtoTcp.Text = Vars.mIntRappiTermPuertoTcp
        TxbRfcImp.Text = Vars.mStrImpresorRfc
        ' SelectedValue picks the combo item whose value equals the stored CFDI version.
        CboCfdiVer.SelectedValue = Vars.mIntCfdiVer
        ChkUploadRepsFiles.CheckState = Vars.mBolSaveUploadRepsFiles
        ChkPdvApiServerSignOn.CheckState = Vars.mBolPdvApiServerSignOn
        TxbSQLTimeout.Text = Vars.mIntSQLTimeOut
        ChkDailyStats.CheckState = Vars.mBolSaveDailyStats
        ChkRfcErrorMsg.CheckState = Vars.mBolRfcOnlyErrorCode

        ' The setting buttons are enabled only on this path, after a read that succeeded.
        BtnSaveData.Enabled = True
        BtnCrear.Enabled = True
        BtnPdv_Cer.Enabled = True
        BtnPdv_Ord.Enabled = True
        BtnBDAppCer.Enabled = True
        BtnTomcatCer.Enabled = True
        ' The message reads, for example, "14:05:09 - Datos Leidos Correctamente".
        If bolMsg Then LblMsg.Text = Date.Now.ToString("HH:mm:ss") + " - Datos Leidos Correctamente"

        ' The task list is filled before the branches. Because ReadData is an Async Sub, its
        ' caller is not held until ReadSucursales finishes and cannot catch its exceptions.
        List_task()
        Await ReadSucursales()
    End Sub

    ''' <summary>
    ''' True when BDApp holds the default user, the one the FRC service test asks for (TxbUserId,
    ''' 1 unless changed). Any error counts as not found.
    ''' </summary>
    Public Async Function TestBDApp() As Task(Of Boolean)
        Try
            Using SqlConn As New SqlConnection(Vars.mStrBDAppConn)
                Using SqlCmd As New SqlCommand("SELECT COUNT(*) FROM users WHERE id = @id", SqlConn)
                    ' The id comes from TxbUserId, trimmed, so " 1 " asks for id 1. Text that is
                    ' not a whole number makes CInt throw, and the Catch turns that into False.
                    SqlCmd.Parameters.AddWithValue("@id", CInt(TxbUserId.Text.Trim))
                    Await SqlConn.OpenAsync()
                    ' COUNT(*) always yields one value, so the test is only whether it is above 0.
                    Return CInt(Await SqlCmd.ExecuteScalarAsync()) > 0
                End Using
            End Using
        Catch ex As Exception
            ' Both a connection failure and a missing user give False; only the log tells them
            ' apart.
            WriteErrorLog("Error TestBDApp. - " & ex.Message, False, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Creates BDApp on the BDApp server with the tables the app's screens read (users, giftcard,
    ''' rewards_card) and its default user, id 1. False on any error.
    ''' </summary>
    Public Function CreateBDApp() As Boolean
        Try
            ' The first connection goes to master with the shared SQL login, since BDApp may not
            ' exist yet. IF NOT EXISTS lets this step run again without error.
            Using SqlConn As New SqlConnection("Server=" & Vars.mStrAppSvrSQL & ";uid=" & Vars.uid & ";pwd=" & Vars.pwd & ";database=master;Connection Timeout=" & Vars.mIntSQLTimeOut)
                Using SqlCmd As New SqlCommand("IF NOT EXISTS (SELECT * FROM sys.databases WHERE name = 'BDApp') CREATE DATABASE [BDApp];", SqlConn)
                    SqlConn.Open()
                    SqlCmd.ExecuteNonQuery()
                End Using
            End Using
            ' The second connection uses Vars.mStrBDAppConn, which has to point at the BDApp just
            ' made on the same server.
            Using SqlConn As New SqlConnection(Vars.mStrBDAppConn)
                ' The tables and the first user are sent as one batch. On an empty users table,
                ' IDENTITY(1,1) gives admin id 1, the id TestBDApp asks for by default. If the
                ' tables already exist, SQL Server reports an error, ExecuteNonQuery throws and
                ' the function returns False.
                Using SqlCmd As New SqlCommand("
CREATE TABLE [dbo].[users]([id] [int] IDENTITY(1,1) NOT NULL, [email] [nvarchar](256) NULL, CONSTRAINT [PK_users] PRIMARY KEY CLUSTERED ([id] ASC));
CREATE TABLE [dbo].[giftcard]([card_number] [nvarchar](30) NOT NULL, CONSTRAINT [PK_giftcard] PRIMARY KEY CLUSTERED ([card_number] ASC));
CREATE TABLE [dbo].[rewards_card]([card_number] [nvarchar](30) NOT NULL, CONSTRAINT [PK_rewards_card] PRIMARY KEY CLUSTERED ([card_number] ASC));
INSERT INTO [dbo].[users] ([email]) VALUES ('admin');", SqlConn)
                    SqlConn.Open()
                    SqlCmd.ExecuteNonQuery()
                End Using
            End Using
            ' True is returned only after both the database step and the table step run without an
            ' exception.
            Return True
        Catch ex As Exception
            WriteErrorLog("Error CreateBDApp. - " & ex.Message, False, ex)
            Return False
        End Try
    End Function
End Class
