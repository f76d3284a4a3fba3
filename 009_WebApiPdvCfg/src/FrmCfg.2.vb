' A Windows form that edits the settings of a point-of-sale web API and saves them. SaveData
' copies text boxes and check boxes into shared Vars fields, writes those fields into the SQLite
' table WebAPI_Pdv_Prm, and then writes a JSON config file in which the API credentials are
' encrypted. The Vars fields are the state shared between the controls, the database and the file,
' so each control must be copied into Vars before the command parameters read from Vars. Fields
' not set from a control here, such as the Pdv, Vip and Cer licenses, are saved with whatever
' value Vars already held. The constructor builds the data holders and a Task Scheduler service,
' and Load sets the starting state of the controls.
Imports System.Data.SQLite
Imports System.IO
Imports Newtonsoft.Json
Imports System.Text
Imports Microsoft.Win32.TaskScheduler


Partial Public Class FrmCfg
    Inherits Form

    ''' <summary>
    ''' Creates the binding source, both data tables and the TaskService before InitializeComponent
    ''' runs, so they are not Nothing if designer-wired code or later handlers use them. TaskService
    ''' from Microsoft.Win32.TaskScheduler connects to the local Task Scheduler, and strNombreTarea
    ''' keeps the task name "VtaxSuc" for the code that uses it.
    ''' </summary>
    Public Sub New()
        bsSucTkt = New BindingSource()
        dtReps = New DataTable()
        dtCFDIVer = New DataTable()
        ts = New TaskService()
        strNombreTarea = "VtaxSuc"
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Runs once when the form first loads. It resolves the folder of the running assembly into
    ''' CurrentDir, sets the starting state of the controls, and fills the CFDI version combo
    ''' through PrepCboCFDIVer.
    ''' </summary>
    Private Sub FrmCfg_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' CodeBase is a file URI; LocalPath turns it into a plain path and resolves escapes such as
        ' %20, so GetDirectoryName returns a form like "C:\App".
        CurrentDir = Path.GetDirectoryName(New Uri(System.Reflection.Assembly.GetExecutingAssembly().CodeBase).LocalPath)
        ' The value is already a local path, so wrapping it in a Uri again and reading LocalPath
        ' gives the same path back, for example "C:\App" stays "C:\App".
        CurrentDir = New Uri(CurrentDir).LocalPath 'incase you want local path
        Vars.mBolOwin = True
        ' The save, branch and connection-test buttons start disabled, so a save cannot run with
        ' empty boxes straight after the form opens.
        BtnSaveData.Enabled = False
        BtnAddSuc.Enabled = False
        BtnDelSuc.Enabled = False
        BtnModSuc.Enabled = False
        BtnCrear.Enabled = False
        ' The numeric up-down starts at 5.
        NUpDw.Value = 5
        ' Removing the tab pages only takes them out of the TabControl. The page objects and their
        ' controls still exist, so code that reads or writes those controls keeps working.
        TabControl1.TabPages.Remove(TabPage6)
        TabControl1.TabPages.Remove(TabPage8)
        ' The check box is hidden but checked, so SaveData stores the Checked state in
        ' mIntReportsSucBdPdv unless other code changes it.
        ChkReportsSucBDPdv.Visible = False
        ChkReportsSucBDPdv.Checked = True
        BtnPdv_Cer.Enabled = False
        BtnPdv_Ord.Enabled = False
        BtnBDAppCer.Enabled = False
        BtnTomcatCer.Enabled = False
        PrepCboCFDIVer()
        TxbUserId.Visible = False
        ' Text is a String, so VB converts the integer 1 to "1". The box is hidden, so the user
        ' cannot edit this value.
        TxbUserId.Text = 1
    End Sub

    Private Sub BtnCardex_Click(sender As Object, e As EventArgs) Handles BtnCardex.Click
        ' Each click opens a new modeless FrmCardex with argument 0. Button1 does the same with
        ' argument 1, so several card forms can be open at once.
        Dim mFrmCardex As FrmCardex = New FrmCardex(0)
        mFrmCardex.Show()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim mFrmCardex As FrmCardex = New FrmCardex(1)
        mFrmCardex.Show()
    End Sub

    Private Sub ChkPaypal_CheckedChanged(sender As Object, e As EventArgs) Handles ChkPaypal.CheckedChanged
        ' Copies the check state into Vars as soon as the box is toggled, before any save.
        ' CheckState is stored as its enum value: Unchecked 0, Checked 1, Indeterminate 2.
        Vars.mIntFolPaypal = ChkPaypal.CheckState
    End Sub

    Private Sub BtnReadData_Click(sender As Object, e As EventArgs) Handles BtnReadData.Click
        ReadData(True)
    End Sub

    Private Sub BtnSaveData_Click(sender As Object, e As EventArgs) Handles BtnSaveData.Click
        ' Saves first and then calls ReadData(False), so the form is filled again from the stored
        ' values and shows what the save actually kept.
        SaveData()
        ReadData(False)
    End Sub

    ''' <summary>
    ''' Order matters in this routine: controls go into Vars, Vars goes into command parameters, one
    ''' UPDATE runs, and then the JSON file is rewritten. If the UPDATE throws, the outer Catch
    ''' skips the file write and shows the error in LblMsg with the time.
    ''' </summary>
    Sub SaveData()
        TxbGCPref.Text = TxbGCPref.Text.PadRight(6, "0")
        ' The server boxes are always copied, so a cleared box stores an empty string. Trim also
        ' turns a box holding only spaces into an empty string.
        Vars.mStrPdvSvrSQL = TxbPdvSvr.Text.Trim
        Vars.mStrCerSvrSQL = TxbCerSvr.Text.Trim
        Vars.mStrVipSvrSQL = TxbVipSvr.Text.Trim
        Vars.mStrRfcSvrSQL = TxbRfcSvr.Text.Trim
        Vars.mStrRfcLic = TxbRfcLic.Text.Trim
        Vars.mStrAnvSvrSQL = TxbAnvSvr.Text.Trim
        Vars.mStrAnvLic = TxbAnvLic.Text.Trim
        Vars.mStrDelSvrSQL = TxbDelSvr.Text.Trim
        Vars.mStrOpeSvrSQL = TxbOpeSvr.Text.Trim
        Vars.mStrOpeLic = TxbOpeLic.Text.Trim
        Vars.mStrSegSvrSQL = TxbSegSvr.Text.Trim
        Vars.mStrWebSvrSQL = TxbWebSvr.Text.Trim
        Vars.mStrAppSvrSQL = TxbBDAppCer.Text.Trim
        ' Called before the UPDATE opens the SQLite connection, with False as its argument.
        SubsFunc_Generic.CreateSQLiteDatabase(False)
        ' The UPDATE filters on suc = @Cve, so setting intCve to 0 means only the row with suc 0
        ' is changed. If no such row exists, ExecuteNonQuery changes nothing and raises no error.
        intCve = 0
        ' These guarded copies run only when a box is not empty. A cleared box leaves the earlier
        ' Vars value in place, and that value is written back, so clearing one of these boxes
        ' never clears the stored setting. A box holding only spaces passes the test and saves an
        ' empty string after Trim.
        If TxbAbr.Text <> String.Empty Then Vars.mStrPdvMesero = TxbAbr.Text.Trim
        If TxbCaj.Text <> String.Empty Then Vars.mStrPdvCajero = TxbCaj.Text.Trim
        If TxbPos.Text <> String.Empty Then Vars.mStrPdvTerminal = TxbPos.Text.Trim
        If TxbPrefNomCta.Text <> String.Empty Then Vars.mStrPdvPrefNomCta = TxbPrefNomCta.Text.Trim
        If TxbSuc.Text <> String.Empty Then Vars.mStrPdvSucursal = TxbSuc.Text.Trim
        ' Each check box is stored as its CheckState value, 0, 1 or 2, and those values are bound
        ' to Int32 parameters below.
        Vars.mIntFolPaypal = ChkPaypal.CheckState
        Vars.mBolWebOrdersDemo = ChkWebOrdersDemo.CheckState
        If TxbVta.Text <> String.Empty Then Vars.mStrPdvTipoVta = TxbVta.Text.Trim
        If TxbGCGroup.Text <> String.Empty Then Vars.mStrGiftCardGroup = TxbGCGroup.Text.Trim
        If TxbGCName.Text <> String.Empty Then Vars.mStrGiftCardName = TxbGCName.Text.Trim
        If TxbGCStore.Text <> String.Empty Then Vars.mStrGiftCardStore = TxbGCStore.Text.Trim
        If TxbRwNote.Text <> String.Empty Then Vars.mStrRewardNote = TxbRwNote.Text.Trim
        If TxbRwCashier.Text <> String.Empty Then Vars.mStrRewardCashier = TxbRwCashier.Text.Trim
        If TxbRwCat.Text <> String.Empty Then Vars.mStrRewardCategory = TxbRwCat.Text.Trim
        If TxbRwFolio.Text <> String.Empty Then Vars.mStrRewardFolio = TxbRwFolio.Text.Trim
        If TxbRwGroup.Text <> String.Empty Then Vars.mStrRewardGroup = TxbRwGroup.Text.Trim
        If TxbRwStore.Text <> String.Empty Then Vars.mStrRewardStore = TxbRwStore.Text.Trim
        Vars.mIntInstanciasPdv = ChkInstancias.CheckState
        Vars.mIntGiftCardPOST = ChkGCPOST.CheckState
        If TxbGCPayPlu.Text <> String.Empty Then Vars.mStrGiftCardPayPlu = TxbGCPayPlu.Text.Trim
        If TxbGCCashier.Text <> String.Empty Then Vars.mStrGiftCardCashier = TxbGCCashier.Text.Trim
        If TxbGCCertPlu.Text <> String.Empty Then Vars.mStrGiftCardCertPlu = TxbGCCertPlu.Text.Trim
        Vars.mIntGiftCardFolioPaypal = ChkGCFolPayPal.CheckState
        If TxbGCPos.Text <> String.Empty Then Vars.mStrGiftCardPos = TxbGCPos.Text.Trim
        If TxbGCPref.Text <> String.Empty Then Vars.mStrGiftCardPrefix = TxbGCPref.Text.Trim
        If TxbRepNomFiscal.Text <> String.Empty Then Vars.mStrNombreFiscal = TxbRepNomFiscal.Text.Trim
        If TxbRepImp.Text <> String.Empty Then Vars.mStrImpresorReportes = TxbRepImp.Text.Trim
        Vars.mIntPDFReports = ChkPDFReports.CheckState
        Vars.mIntReportsSucBdPdv = ChkReportsSucBDPdv.CheckState
        ' The reports vector is built by GenerateReportsVector from the form's report options, and
        ' the resulting string is saved to the ReportsVector column.
        Vars.mStrReportsVector = GenerateReportsVector()
        If TxbBDSvc.Text <> String.Empty Then Vars.mStrSvcSvrSQL = TxbBDSvc.Text.Trim
        Vars.mBolCloudReportServer = ChkCloudReportServer.CheckState
        Vars.mBolRptPdfGen = ChkPdfGen.CheckState
        If TxbRappiStoreId.Text <> String.Empty Then Vars.mStrRappiStoreId = TxbRappiStoreId.Text.Trim
        If TxbRappiAbr.Text <> String.Empty Then Vars.mStrRappiPdvMesero = TxbRappiAbr.Text.Trim
        If TxbRappiCaj.Text <> String.Empty Then Vars.mStrRappiPdvCajero = TxbRappiCaj.Text.Trim
        If TxbRappiPos.Text <> String.Empty Then Vars.mStrRappiPdvTerminal = TxbRappiPos.Text.Trim
        If TxbRappiPrefNomCta.Text <> String.Empty Then Vars.mStrRappiPdvPrefNomCta = TxbRappiPrefNomCta.Text.Trim
        If TxbRappiTpoVta.Text <> String.Empty Then Vars.mStrRappiPdvTipoVta = TxbRappiTpoVta.Text.Trim
        If TxbRappiPluCobro.Text <> String.Empty Then Vars.mStrRappiPagoPlu = TxbRappiPluCobro.Text.Trim
        Vars.mBolRappiPagarCta = ChkRappiPayment.CheckState
        ' Integer.TryParse sets its output to 0 when parsing fails, so a blank or non-numeric port
        ' box stores 0. The SQL timeout below behaves differently and keeps its old value on bad
        ' input.
        Integer.TryParse(TxbRappiTermPtoTcp.Text, Vars.mIntRappiTermPuertoTcp)
        Vars.mStrImpresorRfc = TxbRfcImp.Text.Trim
        ' CInt of Nothing gives 0 in VB, so with nothing selected in the combo the CFDI version is
        ' saved as 0.
        Vars.mIntCfdiVer = CInt(CboCfdiVer.SelectedValue)
        Vars.mBolSaveUploadRepsFiles = ChkUploadRepsFiles.CheckState
        Vars.mBolPdvApiServerSignOn = ChkPdvApiServerSignOn.CheckState
        ' The text is parsed as Integer, so "30" stores 30 while a blank or non-numeric box
        ' keeps the previous value.
        Dim intSQLTimeOut As Integer
        If Integer.TryParse(TxbSQLTimeout.Text.Trim, intSQLTimeOut) Then Vars.mIntSQLTimeOut = intSQLTimeOut
        Vars.mBolSaveDailyStats = ChkDailyStats.CheckState
        Vars.mBolRfcOnlyErrorCode = ChkRfcErrorMsg.CheckState


        ' One row update that writes every setting column at once. Every @name in the text must
        ' have a matching parameter added below. The parameters are matched by name, so the order
        ' of the Add calls does not matter.
        Dim strSQLUpdate As String =
            "UPDATE WebAPI_Pdv_Prm SET sqlServer = @sql, license = @lic, caj = @Caj, abr = @Abr, pos = @Pos, nomCta = @NomCta,
                                    folPaypal = @folPaypal, tipoVta = @tipoVta, GiftCardGroup = @GiftCardGroup, GiftCardStore = @GiftCardStore,
                                    GiftCardName = @GiftCardName, RewardGroup = @RewardGroup, RewardCategory = @RewardCategory, RewardStore = @RewardStore,
                                    RewardCashier = @RewardCashier, RewardFolio = @RewardFolio, RewardNote = @RewardNote, Sucursal = @Sucursal, vipServer = @vipServer,
                                    cerServer = @cerServer, rfcServer = @rfcServer, vipLic = @vipLic, cerLic = @cerLic, rfcLic = @rfcLic,
                                    instanciasPdv = @instanciasPdv, GiftCardPOST = @GiftCardPOST, GiftCardCashier = @GiftCardCashier, GiftCardPayPlu = @GiftCardPayPlu,
                                    GiftCardPos = @GiftCardPos, GiftCardPrefix = @GiftCardPrefix, GiftCardFolioPaypal = @GiftCardFolioPayPal,
                                    GiftCardCertPlu = @GiftCardCertPlu, NombreFiscal = @NombreFiscal, ImpresorReportes = @ImpresorReportes,
                                    PDFReports = @PDFReports, ReportsSucBDPdv = @ReportsSucBDPdv, anvServer = @anvServer, anvLic = @anvLic,
                                    ReportsVector = @ReportsVector, svcServer = @svcServer, bolCloudReportServer = @bolCloudReportServer, pdfGen = @pdfGen,
                                    delServer = @delServer, rappiStoreId = @rappiStoreId, rappiPagoPlu = @rappiPagoPlu, rappiPagarCta = @rappiPagarCta,
                                    rappiAbr = @rappiAbr, rappiCaj = @rappiCaj, rappiPos = @rappiPos, rappiNomCta = @rappiNomCta, rappiTipoVta = @rappiTipoVta,
                                    rappiTermPuertoTcp = @rappiTermPuertoTcp, cfdiVer = @cfdiVer, impresorRFC = @impresorRFC, opeServer = @opeServer,
                                    opeLic = @opeLic, segServer = @segServer, webServer = @webServer, saveUploadRepsFiles = @saveUploadRepsFiles, appServer = @appServer,
                                    webOrdersDemo = @webOrdersDemo, pdvApiServerSignOn = @pdvApiServerSignOn, SQLTimeOut = @SQLTimeOut, bolSaveDailyStats = @bolSaveDailyStats,
                                    bolRfcOnlyErrorCode = @bolRfcOnlyErrorCode
                                    WHERE suc = @Cve;"

        ' The outer Try covers the database write and the JSON build. The inner Try covers only
        ' the file write, so a file error cannot undo a database update that has already been
        ' committed.
        Try
            ' The Using blocks dispose of the command and the connection even when an exception
            ' leaves the block early.
            Using cnn As SQLiteConnection = New SQLiteConnection(Vars.mStrSQLiteDataDBConnString)
                Using mySQLiteUpdateCommand As SQLiteCommand = New SQLiteCommand(strSQLUpdate, cnn)
                    With mySQLiteUpdateCommand
                        .CommandType = CommandType.Text
                        ' Each parameter is added with a DbType and then given its value from
                        ' Vars. Parameters are looked up by name, so a mistyped name throws
                        ' instead of binding silently.
                        .Parameters.Add("@Cve", DbType.Int32)
                        .Parameters("@Cve").Value = intCve
                        .Parameters.Add("@sql", DbType.String)
                        .Parameters("@sql").Value = Vars.mStrPdvSvrSQL
                        .Parameters.Add("@lic", DbType.String)
                        .Parameters("@lic").Value = Vars.mStrPdvLic
                        .Parameters.Add("@Caj", DbType.String)
                        .Parameters("@Caj").Value = Vars.mStrPdvCajero
                        .Parameters.Add("@Abr", DbType.String)
                        .Parameters("@Abr").Value = Vars.mStrPdvMesero
                        .Parameters.Add("@Pos", DbType.String)
                        .Parameters("@Pos").Value = Vars.mStrPdvTerminal
                        .Parameters.Add("@NomCta", DbType.String)
                        .Parameters("@NomCta").Value = Vars.mStrPdvPrefNomCta
                        .Parameters.Add("@folPaypal", DbType.Int32)
                        .Parameters("@folPaypal").Value = Vars.mIntFolPaypal
                        .Parameters.Add("@tipoVta", DbType.Int32)
                        .Parameters("@tipoVta").Value = Vars.mStrPdvTipoVta
                        .Parameters.Add("@GiftCardGroup", DbType.String)
                        .Parameters("@GiftCardGroup").Value = Vars.mStrGiftCardGroup
                        .Parameters.Add("@GiftCardStore", DbType.String)
                        .Parameters("@GiftCardStore").Value = Vars.mStrGiftCardStore
                        .Parameters.Add("@GiftCardName", DbType.String)
                        .Parameters("@GiftCardName").Value = Vars.mStrGiftCardName
                        .Parameters.Add("@RewardGroup", DbType.String)
                        .Parameters("@RewardGroup").Value = Vars.mStrRewardGroup
                        .Parameters.Add("@RewardCategory", DbType.String)
                        .Parameters("@RewardCategory").Value = Vars.mStrRewardCategory
                        .Parameters.Add("@RewardStore", DbType.String)
                        .Parameters("@RewardStore").Value = Vars.mStrRewardStore
                        .Parameters.Add("@RewardCashier", DbType.String)
                        .Parameters("@RewardCashier").Value = Vars.mStrRewardCashier
                        .Parameters.Add("@RewardFolio", DbType.String)
                        .Parameters("@RewardFolio").Value = Vars.mStrRewardFolio
                        .Parameters.Add("@RewardNote", DbType.String)
                        .Parameters("@RewardNote").Value = Vars.mStrRewardNote
                        .Parameters.Add("@Sucursal", DbType.String)
                        .Parameters("@Sucursal").Value = Vars.mStrPdvSucursal
                        .Parameters.Add("@vipServer", DbType.String)
                        .Parameters("@vipServer").Value = Vars.mStrVipSvrSQL
                        .Parameters.Add("@vipLic", DbType.String)
                        .Parameters("@vipLic").Value = Vars.mStrVipLic
                        .Parameters.Add("@cerServer", DbType.String)
                        .Parameters("@cerServer").Value = Vars.mStrCerSvrSQL
                        .Parameters.Add("@cerLic", DbType.String)
                        .Parameters("@cerLic").Value = Vars.mStrCerLic
                        .Parameters.Add("@rfcServer", DbType.String)
                        .Parameters("@rfcServer").Value = Vars.mStrRfcSvrSQL
                        .Parameters.Add("@rfcLic", DbType.String)
                        .Parameters("@rfcLic").Value = Vars.mStrRfcLic
                        .Parameters.Add("@instanciasPdv", DbType.Int32)
                        .Parameters("@instanciasPdv").Value = Vars.mIntInstanciasPdv
                        .Parameters.Add("@GiftCardPOST", DbType.Int32)
                        .Parameters("@GiftCardPOST").Value = Vars.mIntGiftCardPOST
                        .Parameters.Add("@GiftCardCashier", DbType.String)
                        .Parameters("@GiftCardCashier").Value = Vars.mStrGiftCardCashier
                        .Parameters.Add("@GiftCardPayPlu", DbType.String)
                        .Parameters("@GiftCardPayPlu").Value = Vars.mStrGiftCardPayPlu
                        .Parameters.Add("@GiftCardFolioPayPal", DbType.Int32)
                        .Parameters("@GiftCardFolioPayPal").Value = Vars.mIntGiftCardFolioPaypal
                        .Parameters.Add("@GiftCardPos", DbType.String)
                        .Parameters("@GiftCardPos").Value = Vars.mStrGiftCardPos
                        .Parameters.Add("@GiftCardPrefix", DbType.String)
                        .Parameters("@GiftCardPrefix").Value = Vars.mStrGiftCardPrefix
                        .Parameters.Add("@GiftCardCertPlu", DbType.String)
                        .Parameters("@GiftCardCertPlu").Value = Vars.mStrGiftCardCertPlu
                        .Parameters.Add("@NombreFiscal", DbType.String)
                        .Parameters("@NombreFiscal").Value = Vars.mStrNombreFiscal
                        .Parameters.Add("@ImpresorReportes", DbType.String)
                        .Parameters("@ImpresorReportes").Value = Vars.mStrImpresorReportes
                        .Parameters.Add("@PDFReports", DbType.String)
                        .Parameters("@PDFReports").Value = Vars.mIntPDFReports
                        .Parameters.Add("@ReportsSucBDPdv", DbType.String)
                        .Parameters("@ReportsSucBDPdv").Value = Vars.mIntReportsSucBdPdv
                        .Parameters.Add("@anvServer", DbType.String)
                        .Parameters("@anvServer").Value = Vars.mStrAnvSvrSQL
                        .Parameters.Add("@anvLic", DbType.String)
                        .Parameters("@anvLic").Value = Vars.mStrAnvLic
                        .Parameters.Add("@ReportsVector", DbType.String)
                        .Parameters("@ReportsVector").Value = Vars.mStrReportsVector
                        .Parameters.Add("@svcServer", DbType.String)
                        .Parameters("@svcServer").Value = Vars.mStrSvcSvrSQL
                        .Parameters.Add("@bolCloudReportServer", DbType.Int32)
                        .Parameters("@bolCloudReportServer").Value = Vars.mBolCloudReportServer
                        .Parameters.Add("@pdfGen", DbType.Int32)
                        .Parameters("@pdfGen").Value = Vars.mBolRptPdfGen
                        .Parameters.Add("@delServer", DbType.String)
                        .Parameters("@delServer").Value = Vars.mStrDelSvrSQL
                        .Parameters.Add("@rappiStoreId", DbType.String)
                        .Parameters("@rappiStoreId").Value = Vars.mStrRappiStoreId
                        .Parameters.Add("@rappiPagoPlu", DbType.String)
                        .Parameters("@rappiPagoPlu").Value = Vars.mStrRappiPagoPlu
                        .Parameters.Add("@rappiPagarCta", DbType.Int32)
                        .Parameters("@rappiPagarCta").Value = Vars.mBolRappiPagarCta
                        .Parameters.Add("@rappiAbr", DbType.String)
                        .Parameters("@rappiAbr").Value = Vars.mStrRappiPdvMesero
                        .Parameters.Add("@rappiCaj", DbType.String)
                        .Parameters("@rappiCaj").Value = Vars.mStrRappiPdvCajero
                        .Parameters.Add("@rappiPos", DbType.String)
                        .Parameters("@rappiPos").Value = Vars.mStrRappiPdvTerminal
                        .Parameters.Add("@rappiNomCta", DbType.String)
                        .Parameters("@rappiNomCta").Value = Vars.mStrRappiPdvPrefNomCta
                        .Parameters.Add("@rappiTipoVta", DbType.String)
                        .Parameters("@rappiTipoVta").Value = Vars.mStrRappiPdvTipoVta
                        .Parameters.Add("@rappiTermPuertoTcp", DbType.Int32)
                        .Parameters("@rappiTermPuertoTcp").Value = Vars.mIntRappiTermPuertoTcp
                        .Parameters.Add("@cfdiVer", DbType.Int32)
                        .Parameters("@cfdiVer").Value = Vars.mIntCfdiVer
                        .Parameters.Add("@impresorRFC", DbType.String)
                        .Parameters("@impresorRFC").Value = Vars.mStrImpresorRfc
                        .Parameters.Add("@opeServer", DbType.String)
                        .Parameters("@opeServer").Value = Vars.mStrOpeSvrSQL
                        .Parameters.Add("@opeLic", DbType.String)
                        .Parameters("@opeLic").Value = Vars.mStrOpeLic
                        .Parameters.Add("@segServer", DbType.String)
                        .Parameters("@segServer").Value = Vars.mStrSegSvrSQL
                        .Parameters.Add("@webServer", DbType.String)
                        .Parameters("@webServer").Value = Vars.mStrWebSvrSQL
                        .Parameters.Add("@saveUploadRepsFiles", DbType.Int32)
                        .Parameters("@saveUploadRepsFiles").Value = Vars.mBolSaveUploadRepsFiles
                        .Parameters.Add("@appServer", DbType.String)
                        .Parameters("@appServer").Value = Vars.mStrAppSvrSQL
                        .Parameters.Add("@webOrdersDemo", DbType.Int32)
                        .Parameters("@webOrdersDemo").Value = Vars.mBolWebOrdersDemo
                        .Parameters.Add("@pdvApiServerSignOn", DbType.Int32)
                        .Parameters("@pdvApiServerSignOn").Value = Vars.mBolPdvApiServerSignOn
                        .Parameters.Add("@SQLTimeOut", DbType.Int32)
                        .Parameters("@SQLTimeOut").Value = Vars.mIntSQLTimeOut
                        .Parameters.Add("@bolSaveDailyStats", DbType.Int32)
                        .Parameters("@bolSaveDailyStats").Value = Vars.mBolSaveDailyStats
                        .Parameters.Add("@bolRfcOnlyErrorCode", DbType.Int32)
                        .Parameters("@bolRfcOnlyErrorCode").Value = Vars.mBolRfcOnlyErrorCode

                        ' The connection opens only after every parameter is bound, which keeps it
                        ' open just for the single ExecuteNonQuery.
                        cnn.Open()
                        .ExecuteNonQuery()
                        cnn.Close()
                        ' The success message starts with the time in 24-hour form, for example
                        ' "14:05:09 - Datos Actualizados Correctamente".
                        LblMsg.Text = Date.Now.ToString("HH:mm:ss").ToString + " - Datos Actualizados Correctamente"
                    End With
                End Using
            End Using
            ' Builds the JSON from Vars after the database update. The license and the PDV SQL
            ' server are stored as plain text, while the API password, server URL and username
            ' each go through Vars.AesEncryption.Encrypt_CBC. Formatting.Indented writes one
            ' property per line.
            Dim mJsonCfg As String = JsonConvert.SerializeObject(New CfgJSONData With {
                                                                 .licencia = Vars.mStrPdvLic,
                                                                 .pdvsqlserver = Vars.mStrPdvSvrSQL,
                                                                 .APIPassword = Vars.AesEncryption.Encrypt_CBC(Vars.mStrApiPasswd),
                                                                 .APISvrUrl = Vars.AesEncryption.Encrypt_CBC(Vars.mStrApiServer),
                                                                 .APIUsername = Vars.AesEncryption.Encrypt_CBC(Vars.mStrApiUser)
                                                             },
                                                             Formatting.Indented).ToString

            Try
                ' Passing False as the append argument overwrites the whole file at
                ' Vars.mPathCfgFile each time. StreamWriter with Encoding.UTF8 writes a UTF-8 byte
                ' order mark at the start of the file.
                Using outputFile As New StreamWriter(Vars.mPathCfgFile, False, Encoding.[UTF8])
                    outputFile.WriteLine(mJsonCfg)
                End Using
            Catch ex As Exception
                ' A file error is shown in a message box, while database errors go to LblMsg. So a
                ' failed file write can follow a database save that did succeed, and the label may
                ' already read "Datos Actualizados Correctamente".
                MsgBox(ex.Message)
            End Try
        Catch ex As Exception
            ' Reaching this point means the update, or building the JSON, failed. In that case the
            ' config file was not rewritten, and the label shows the time and the exception
            ' message.
            LblMsg.Text = Date.Now.ToString("HH:mm:ss").ToString + " - " + ex.Message
        End Try
    End Sub
End Class
