Imports System.Data.SQLite
Imports System.IO
Imports System.Net
Imports System.Net.Http
Imports System.Text
Imports System.Threading
Imports System.Windows.Forms
Imports Microsoft.Owin.Hosting
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Xunit
Imports API_Users_Cfg
Imports SimpleHash = IxmeLin.SimpleHash
Imports Startup = IxmeLin.Startup
Imports IxmeLin.WebApi_VarsSubsFunc

''' <summary>
''' Runs the form tests on one thread with the Windows Forms synchronization context, so the tool's
''' Async Subs come back to the form, and answers the modal dialogs the tool opens (its login,
''' message boxes and other dialogs) from a timer on that thread.
''' </summary>
Friend Class Ui
    ''' <summary>
    ''' Each visible FrmLogin takes one entry per tick. While the queue is empty, login forms are
    ''' not typed into, and if OnDialog is set, a visible login form falls through to the OnDialog
    ''' branch like any other dialog.
    ''' </summary>
    Public ReadOnly Passwords As New Queue(Of String)
    ''' <summary>
    ''' Holds the text of every message box answered, in the order they were shown. Tests check both
    ''' the count and the wording, so an extra box in the tool changes what they see.
    ''' </summary>
    Public ReadOnly Messages As New List(Of String)
    ''' <summary>
    ''' Counts the passwords submitted. A value of 2 with two queued passwords means the first was
    ''' refused and the login was shown again.
    ''' </summary>
    Public Logins As Integer
    ''' <summary>
    ''' This result is given to every message box. The default Yes lets confirmation prompts go
    ''' ahead.
    ''' </summary>
    Public Answer As DialogResult = DialogResult.Yes
    ''' <summary>Called once for each other dialog the tool opens (FrmChgPassWd, FrmClientsLst, ...).</summary>
    Public OnDialog As Action(Of Form)
    ''' <summary>
    ''' HashSet.Add returns False for a form already present, so a dialog that stays visible over
    ''' many ticks is handed to OnDialog only once.
    ''' </summary>
    Private ReadOnly seen As New HashSet(Of Form)
    ''' <summary>
    ''' The OnDialog callback runs inside the dialog's own message loop, where an exception would
    ''' not reach the test body. The first exception is kept here, and Run rethrows it after the
    ''' body returns.
    ''' </summary>
    Private Failure As Exception
    ''' <summary>
    ''' A Windows Forms timer fires on the thread that created it, and it keeps firing inside a
    ''' modal dialog's message loop. That is how dialogs opened with ShowDialog get answered while
    ''' the test's PerformClick call is blocked.
    ''' </summary>
    Private ReadOnly timer As New Windows.Forms.Timer With {.Interval = 100}

    ''' <summary>
    ''' The only caller is Run, on the worker thread, so the timer and its ticks belong to that
    ''' thread.
    ''' </summary>
    Private Sub New()
        AddHandler timer.Tick, AddressOf Tick
        timer.Start()
    End Sub

    ''' <summary>
    ''' Each form gets at most one branch per tick: login first, then message boxes, then other
    ''' dialogs. The list is copied with ToList because clicking OK or setting DialogResult closes
    ''' forms and would change OpenForms during the loop.
    ''' </summary>
    Private Sub Tick(sender As Object, e As EventArgs)
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList()
            If TypeOf f Is FrmLogin AndAlso f.Visible AndAlso Passwords.Count > 0 Then
                Logins += 1
                Dim login As FrmLogin = CType(f, FrmLogin)
                login.TxbPass.Text = Passwords.Dequeue()
                login.BtnOk.PerformClick()
            ElseIf f.GetType().Name = "MessageBoxForm" AndAlso f.Visible Then
                ' GetField returns Nothing when the private field does not exist. The
                ' null-conditional chain then falls back to the box's caption, so a message is
                ' still recorded.
                Dim text = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance)
                Messages.Add(If(text?.GetValue(f)?.ToString(), f.Text))
                ' Setting DialogResult on a modal form closes it and makes its ShowDialog return
                ' that value to the tool.
                f.DialogResult = Answer
            ElseIf OnDialog IsNot Nothing AndAlso Not TypeOf f Is FrmMain AndAlso f.Visible AndAlso seen.Add(f) Then
                ' Answered after this tick returns, so the dialog's own message boxes get answered too.
                Dim target As Form = f
                f.BeginInvoke(New MethodInvoker(Sub()
                                                    Try
                                                        OnDialog(target)
                                                    Catch ex As Exception
                                                        ' If(Failure, ex) keeps only the first exception, so
                                                        ' a later error cannot hide the one that started the
                                                        ' trouble.
                                                        Failure = If(Failure, ex)
                                                        ' Closing the dialog lets its ShowDialog return, so
                                                        ' the test body runs on to the point where Run
                                                        ' rethrows, instead of waiting out the 90 s limit.
                                                        target.Close()
                                                    End Try
                                                End Sub))
            End If
        Next
    End Sub

    ' Mono's Windows Forms posts every Async continuation to the thread that first made a
    ' WindowsFormsSynchronizationContext, so all form tests run on this one thread.
    Private Shared ReadOnly Work As New Concurrent.BlockingCollection(Of Action)
    ''' <summary>
    ''' The worker starts when Ui's shared members are first used. It then serves every later Run.
    ''' As a background thread it does not keep the test process alive.
    ''' </summary>
    Private Shared ReadOnly Worker As Thread = StartWorker()

    Private Shared Function StartWorker() As Thread
        Dim t As New Thread(Sub()
                                ' The context is set before any form is made on this thread, so
                                ' Await continuations in the tool's code are posted back here.
                                SynchronizationContext.SetSynchronizationContext(New WindowsFormsSynchronizationContext())
                                While True
                                    Dim a As Action = Nothing
                                    ' TryTake waits up to 50 ms for the next test body. When none
                                    ' arrives, DoEvents keeps posted continuations and timer
                                    ' messages moving between tests.
                                    If Work.TryTake(a, 50) Then a() Else Application.DoEvents()
                                End While
                            End Sub) With {.IsBackground = True}
        ' Windows Forms dialogs and the clipboard need a single-threaded apartment. The apartment
        ' must be set before Start, because it cannot be changed once the thread runs.
        t.SetApartmentState(ApartmentState.STA)
        t.Start()
        Return t
    End Function

    ''' <summary>
    ''' The calling test thread queues the body and blocks. The worker runs queued bodies one after
    ''' another, so form tests never overlap on the form thread.
    ''' </summary>
    Public Shared Sub Run(body As Action(Of Ui))
        Dim err As Exception = Nothing
        Dim done As New ManualResetEventSlim()
        Work.Add(Sub()
                     Dim dlg As New Ui
                     Try
                         body(dlg)
                         ' A failure recorded from a dialog callback fails the test even when the
                         ' body's own asserts all passed.
                         If dlg.Failure IsNot Nothing Then Throw dlg.Failure
                     Catch ex As Exception
                         err = ex
                     Finally
                         ' Disposing the timer stops this Ui from answering dialogs that belong to
                         ' the next test's Ui.
                         dlg.timer.Dispose()
                         done.Set()
                     End Try
                 End Sub)
        ' On timeout the body may still be running on the worker. Bodies queued later wait behind
        ' it.
        If Not done.Wait(TimeSpan.FromSeconds(90)) Then Throw New TimeoutException("The form test did not end.")
        ' ExceptionDispatchInfo rethrows on the test thread while keeping the worker's stack
        ' trace, so the report points at the failing assert.
        If err IsNot Nothing Then Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(err).Throw()
    End Sub

    ''' <summary>
    ''' This must be called on the worker thread. It checks cond every 20 ms and runs DoEvents in
    ''' between, so async continuations and Ui's timer ticks can complete what cond waits for. It
    ''' throws TimeoutException after the given seconds, 20 by default.
    ''' </summary>
    Public Shared Sub PumpUntil(cond As Func(Of Boolean), Optional seconds As Integer = 20)
        Dim sw = Stopwatch.StartNew()
        While Not cond()
            If sw.Elapsed.TotalSeconds > seconds Then Throw New TimeoutException("Condition not met in " & seconds & " s.")
            Application.DoEvents()
            Thread.Sleep(20)
        End While
    End Sub
End Class

Public Class FrmMainTests

    ''' <summary>
    ''' These names are written as the Roles entry of the settings file by WriteToolCfg.
    ''' </summary>
    Private Shared ReadOnly Roles As New List(Of String) From {"readonly", "users", "reports", "mods", "admins"}

    ''' <summary>
    ''' A GUID in "N" format gives 32 hex digits with no dashes, so each call makes a new empty
    ''' folder. The trailing separator is needed: OpenTool compares it with a node path plus "/",
    ''' and tests append "Data/..." and "Cfg/..." directly.
    ''' </summary>
    Private Shared Function FreshFolder() As String
        Dim dir As String = Path.Combine(Path.GetTempPath(), "apiusers-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(dir)
        Return dir & Path.DirectorySeparatorChar
    End Function

    ''' <summary>Writes the tool's settings file: its own folder as the API folder, and its password hash.</summary>
    Private Shared Sub WriteToolCfg(passwordHash As String)
        ' Vars.strCfgFile is written with backslashes. Swapping them for the platform separator
        ' makes the path work on Unix. The folder is created first because WriteAllText does not
        ' create folders.
        Dim cfgFile As String = Vars.strCfgFile.Replace("\"c, Path.DirectorySeparatorChar)
        Directory.CreateDirectory(Path.GetDirectoryName(cfgFile))
        ' The test output folder becomes the settings' API Path. LastUser "admin" is what
        ' ToolPassword_Change expects in the change-password dialog.
        File.WriteAllText(cfgFile, JsonConvert.SerializeObject(New CfgData With {
            .Path = AppDomain.CurrentDomain.BaseDirectory, .DBFile = mStrSQLiteDBFileName, .Password = passwordHash, .Roles = Roles, .LastRun = Date.Now, .LastUser = "admin"}))
    End Sub

    ''' <summary>
    ''' The tool on a folder: its settings hold the hash of an empty password, which skips the login;
    ''' Ruta API picks the folder in the folder dialog's tree, then OK; Abrir on a fresh folder finds
    ''' no JWT file, Nuevo writes one, Abrir again loads it.
    ''' </summary>
    Private Shared Function OpenTool(folder As String, dlg As Ui) As FrmMain
        WriteToolCfg(SimpleHash.ComputeHash("", "SHA256", Nothing))
        Dim frm As New FrmMain
        frm.Show()
        ' The dialog's tree is opened node by node down to the folder, which is then selected.
        dlg.OnDialog = Sub(f)
                           ' Single throws unless the folder dialog has exactly one TreeView. The
                           ' throw is caught in Ui and recorded as the test's failure.
                           Dim tree As TreeView = f.Controls.OfType(Of TreeView)().Single()
                           ' RealPath is read by reflection from each node's runtime type. Nodes
                           ' without one give Nothing, and the child search skips them.
                           Dim realPath = Function(n As TreeNode) CStr(n.GetType().GetProperty("RealPath").GetValue(n))
                           Dim node As TreeNode = tree.Nodes(0)
                           ' Each pass expands the node and moves to the child whose path plus "/"
                           ' starts the folder. For "/tmp/apiusers-x/", it goes from the root to
                           ' "/tmp", then to "/tmp/apiusers-x", which ends the loop. TrimEnd keeps
                           ' the root "/" from becoming "//". First throws if no child fits.
                           Do Until realPath(node) & "/" = folder
                               node.Expand()
                               node = node.Nodes.Cast(Of TreeNode)().First(Function(c) realPath(c) IsNot Nothing AndAlso folder.StartsWith(realPath(c).TrimEnd("/"c) & "/"))
                           Loop
                           tree.SelectedNode = node
                           ' Clicking OK closes the folder dialog and returns control to
                           ' BtnGetPath's handler.
                           f.Controls.OfType(Of Button)().Single(Function(b) b.Text = "OK").PerformClick()
                       End Sub
        ' The folder dialog is modal, so PerformClick returns only after the OnDialog callback has
        ' picked the folder and clicked OK.
        frm.BtnGetPath.PerformClick()
        ' This is cleared so later dialogs in the same test are not treated as the folder dialog.
        dlg.OnDialog = Nothing
        ' The tool shows the folder ending in a backslash whatever the platform separator is. For
        ' example, "/tmp/apiusers-x/" is expected as "/tmp/apiusers-x\".
        Assert.Equal(folder.TrimEnd(Path.DirectorySeparatorChar) & "\", frm.TxbPath.Text)
        ' The task is pumped rather than waited on. Its continuations are posted to this same
        ' thread, so blocking here would stop them from ever running. On a fresh folder the task
        ' faults, and that fault is what starts the create path.
        Dim first As Task(Of Boolean) = frm.ReadJWTSQLiteCfg()
        Ui.PumpUntil(Function() first.IsCompleted)
        ' Only a faulted first read creates parameters. A folder whose JWT file already loads
        ' keeps its settings.
        If first.IsFaulted Then
            ' PerformClick raises Click only for a button that can be selected, and that requires
            ' its tab page to be the one showing.
            frm.TabControl2.SelectedTab = frm.TabPage2
            frm.BtnDefaultJWT.PerformClick()
            frm.TabControl2.SelectedTab = frm.TabPage1
            frm.TxbRead.PerformClick()
            ' The wait needs both results of the reread: the secret key filled in and the users
            ' grid bound.
            Ui.PumpUntil(Function() frm.TxbSecretKey.Text <> "" AndAlso frm.DgvUsers.DataSource IsNot Nothing)
        End If
        ' Nuevo and Abrir each start a grid load that nothing awaits; both end before the test goes on.
        Dim settle = Stopwatch.StartNew()
        Ui.PumpUntil(Function() settle.ElapsedMilliseconds > 500)
        Return frm
    End Function

    ''' <summary>
    ''' Each call opens its own connection with the tool's connection string, so it works only after
    ''' OpenTool has pointed the tool at a folder. For UPDATE statements the result is ignored.
    ''' ExecuteScalar gives Nothing when a query returns no row.
    ''' </summary>
    Private Shared Function Scalar(sql As String) As Object
        Using conn As New SQLiteConnection(mStrSQLiteConnString)
            Using cmd As New SQLiteCommand(sql, conn)
                conn.Open()
                Return cmd.ExecuteScalar()
            End Using
        End Using
    End Function

    ''' <summary>Nuevo, then Grabar Nuevo Usuario: the user's row, with the default password's hash.</summary>
    Private Shared Sub AddUser(frm As FrmMain, user As String, Optional dlg As Ui = Nothing)
        ' The row count taken before saving sets the wait target: exactly one more grid row than
        ' the table had.
        Dim rows As Integer = CInt(Scalar("SELECT count(*) FROM users"))
        frm.TabControl2.SelectedTab = frm.TabPage1
        frm.BtnAddNew.PerformClick()
        frm.TxbUserName.Text = user
        frm.TxbName.Text = "Nombre " & user
        frm.TxbEmail.Text = user & "@example.com"
        frm.BtnSaveUsr.PerformClick()
        ' The wait also ends on any message box when dlg is given, so a refused save returns at
        ' once. Without dlg, a refusal would run until the 20 s timeout.
        Ui.PumpUntil(Function() frm.DgvUsers.Rows.Count = rows + 1 OrElse (dlg IsNot Nothing AndAlso dlg.Messages.Count > 0))
    End Sub

    ''' <summary>A click on a row of the users grid, as the grid raises it.</summary>
    Private Shared Sub ClickUserRow(frm As FrmMain, user As String)
        ' Cells(1) holds the user name. The wait covers a grid that is still reloading after an
        ' earlier save or update.
        Ui.PumpUntil(Function() frm.DgvUsers.Rows.Cast(Of DataGridViewRow).Any(Function(r) r.Cells(1).Value.ToString() = user))
        Dim row As DataGridViewRow = frm.DgvUsers.Rows.Cast(Of DataGridViewRow).First(Function(r) r.Cells(1).Value.ToString() = user)
        ' The current cell is moved first, as a real click would do. Then the protected
        ' OnCellClick is called by reflection to raise CellClick for that row's index.
        frm.DgvUsers.CurrentCell = row.Cells(0)
        GetType(DataGridView).GetMethod("OnCellClick", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance) _
            .Invoke(frm.DgvUsers, {New DataGridViewCellEventArgs(0, row.Index)})
    End Sub

    <Fact>
    Public Sub SignIn_DefaultPassword_OpensTheTool()
        Ui.Run(Sub(dlg)
                   ' No settings file: the tool writes its defaults, whose password is 123456.
                   File.Delete(Vars.strCfgFile.Replace("\"c, Path.DirectorySeparatorChar))
                   ' One password is queued. FrmMain's Show blocks while its login is open, and
                   ' the timer answers the login during that time.
                   dlg.Passwords.Enqueue("123456")
                   Using frm As New FrmMain
                       frm.Show()
                       ' Exactly one login, with no message box, means the default password was
                       ' accepted on the first try.
                       Assert.Equal(1, dlg.Logins)
                       Assert.True(mBoolLoginData)
                       Assert.Empty(dlg.Messages)
                       Assert.True(frm.Visible)
                   End Using
               End Sub)
    End Sub

    <Fact>
    Public Sub SignIn_WrongPassword_IsRefusedAndAskedAgain()
        Ui.Run(Sub(dlg)
                   ' The first queued password does not match this hash, so it must be refused.
                   ' The second one does match.
                   WriteToolCfg(SimpleHash.ComputeHash("clave9", "SHA256", Nothing))
                   dlg.Passwords.Enqueue("123456")
                   dlg.Passwords.Enqueue("clave9")
                   Using frm As New FrmMain
                       frm.Show()
                       Assert.Equal(2, dlg.Logins)
                       ' The only message box is the refusal. Nothing else is shown between the
                       ' two logins.
                       Assert.Equal({"Error en contraseña!"}, dlg.Messages)
                   End Using
               End Sub)
    End Sub

    ' Abrir on a fresh folder creates Cfg, Data and the users store; Nuevo writes the JWT
    ' parameters with a random secret; Abrir then shows them.
    <Fact>
    Public Sub OpenFreshFolder_CreatesStoreAndJwtParameters()
        Ui.Run(Sub(dlg)
                   Dim folder As String = FreshFolder()
                   Using frm As FrmMain = OpenTool(folder, dlg)
                       ' The settings file's Path matches the shown path, so picking the folder
                       ' saved it.
                       Assert.Equal(frm.TxbPath.Text, JObject.Parse(File.ReadAllText(Vars.strCfgFile.Replace("\"c, Path.DirectorySeparatorChar)))("Path").ToString())
                       Assert.True(File.Exists(folder & "Data/ApiUsers.db"))
                       ' The IN list names six tables, so a count of 6 means every one of them
                       ' exists.
                       Assert.Equal(6L, CLng(Scalar("SELECT count(*) FROM sqlite_master WHERE type = 'table' AND name IN ('users','swagger','params','tokens','validations','cardex_swagger')")))
                       Dim jwt = JObject.Parse(File.ReadAllText(folder & "Cfg/JWT_Parameters.json"))
                       Assert.Equal(128, jwt("JWT_SECRET_KEY").ToString().Length)
                       Assert.Equal(jwt("JWT_SECRET_KEY").ToString(), frm.TxbSecretKey.Text)
                       Assert.Equal("5", frm.TxbExpireMinutes.Text)
                       ' The defaults button is disabled once the folder has JWT parameters.
                       Assert.False(frm.BtnDefaultJWT.Enabled)
                   End Using
               End Sub)
    End Sub

    ' Grabar writes JWT_Parameters.json and the params row; Abrir reads them back, and so does the
    ' web service's ReadJWTParameters.
    <Fact>
    Public Sub SaveJwtParameters_ReadBack()
        Ui.Run(Sub(dlg)
                   Dim folder As String = FreshFolder()
                   Using frm As FrmMain = OpenTool(folder, dlg)
                       frm.TabControl2.SelectedTab = frm.TabPage2
                       frm.ChkWebCfg.Checked = True
                       frm.TxbExpireMinutes.Text = "15"
                       frm.TxbIssuerToken.Text = "https://issuer.example"
                       ' This box is looked up by its Name key in the group box's Controls, not
                       ' through a form field.
                       frm.GrpBoxWebConfig.Controls("TxbSQLTimeout").Text = "45"
                       frm.TxbBDPdvSQL.Text = "127.0.0.1,1433"
                       frm.ChkDebugLog.Checked = True
                       frm.BtnSaveJwt.PerformClick()
                       ' Grabar clears the fields. So the values shown after the reread came from
                       ' storage and were not left over in the boxes.
                       Assert.Equal("", frm.TxbExpireMinutes.Text)
                       frm.TxbRead.PerformClick()
                       ' Abrir loads without blocking, so the test waits until the field is filled
                       ' again.
                       Ui.PumpUntil(Function() frm.TxbExpireMinutes.Text <> "")
                       Assert.Equal("15", frm.TxbExpireMinutes.Text)
                       Assert.Equal("https://issuer.example", frm.TxbIssuerToken.Text)
                       Assert.Equal("45", frm.GrpBoxWebConfig.Controls("TxbSQLTimeout").Text)
                       Assert.Equal("127.0.0.1,1433", frm.TxbBDPdvSQL.Text)
                       Assert.True(frm.ChkDebugLog.Checked)
                   End Using
                   ' Once the form is disposed, the service's ReadJWTParameters reads the same
                   ' files into its shared variables and returns True.
                   Assert.True(ReadJWTParameters(0))
                   Assert.Equal(15, mIntMinutes)
                   Assert.Equal("https://issuer.example", mStrIssuerURL)
                   Assert.Equal(45, wAPISQLTimeout)
                   Assert.True(mBolDebugLog)
               End Sub)
    End Sub

    ' Grabar Nuevo Usuario, Actualizar Usuario, Borrar Contraseña and Borrar Usuario on one user.
    <Fact>
    Public Sub User_AddUpdateResetDelete()
        Ui.Run(Sub(dlg)
                   Using frm As FrmMain = OpenTool(FreshFolder(), dlg)
                       ' The name is typed with a capital letter, but the queries below find it in
                       ' lower case, so the tool stores user names lowercased.
                       AddUser(frm, "Cajero1")
                       Dim hash As String = CStr(Scalar("SELECT password FROM users WHERE username = 'cajero1'"))
                       ' A new user starts with the hash of the default password.
                       Assert.True(SimpleHash.VerifyHash("123456", "SHA256", hash))

                       ClickUserRow(frm, "cajero1")
                       frm.TxbName.Text = "Cajero Uno"
                       frm.CboRoles.SelectedItem = "admins"
                       frm.BtnUpdate.PerformClick()
                       Ui.PumpUntil(Function() frm.DgvUsers.Rows.Count = 1 AndAlso frm.DgvUsers.Rows(0).Cells(2).Value.ToString() = "Cajero Uno")
                       ' role and roleId are joined into one string, so a single query checks both
                       ' values.
                       Assert.Equal("admins|9", CStr(Scalar("SELECT role || '|' || roleId FROM users WHERE username = 'cajero1'")))

                       ' A different hash is written directly to the table, so the reset's effect
                       ' can be seen.
                       Scalar("UPDATE users SET password = '" & SimpleHash.ComputeHash("otra", "SHA256", Nothing) & "' WHERE username = 'cajero1'")
                       ClickUserRow(frm, "cajero1")
                       frm.BtnResetPass.PerformClick()
                       ' Messages holds every box shown so far in this test. The second one names
                       ' the default password that the reset restored.
                       Assert.Equal(2, dlg.Messages.Count)
                       Assert.Contains("123456", dlg.Messages(1))
                       Assert.True(SimpleHash.VerifyHash("123456", "SHA256", CStr(Scalar("SELECT password FROM users WHERE username = 'cajero1'"))))

                       ClickUserRow(frm, "cajero1")
                       frm.BtnDel.PerformClick()
                       Ui.PumpUntil(Function() frm.DgvUsers.Rows.Count = 0)
                       Assert.Equal(0L, CLng(Scalar("SELECT count(*) FROM users")))
                   End Using
               End Sub)
    End Sub

    ' Names are matched whole: Borrar Contraseña and Borrar Usuario on cajero_1 leave cajero11.
    <Fact>
    Public Sub User_ResetAndDelete_TouchOnlyThatUser()
        Ui.Run(Sub(dlg)
                   Using frm As FrmMain = OpenTool(FreshFolder(), dlg)
                       ' In SQL LIKE, "_" matches any single character. If the name were used as a
                       ' pattern, "cajero_1" would match both "cajero_1" and "cajero11", so this
                       ' pair shows whether the tool matches names exactly.
                       AddUser(frm, "cajero11")
                       AddUser(frm, "cajero_1")
                       Dim other As String = SimpleHash.ComputeHash("otra", "SHA256", Nothing)
                       ' Having no WHERE clause, this gives both users the same other hash, so any
                       ' stray reset would show on cajero11.
                       Scalar("UPDATE users SET password = '" & other & "'")
                       ClickUserRow(frm, "cajero_1")
                       frm.BtnResetPass.PerformClick()
                       ClickUserRow(frm, "cajero_1")
                       frm.BtnDel.PerformClick()
                       Ui.PumpUntil(Function() frm.DgvUsers.Rows.Count = 1)
                       ' cajero11 still has the other hash and the grid has one row left, so both
                       ' the reset and the delete touched only cajero_1.
                       Assert.Equal(other, CStr(Scalar("SELECT password FROM users WHERE username = 'cajero11'")))
                   End Using
               End Sub)
    End Sub

    ' Grabar with an empty user name: the store refuses it, the message shows and the entry stays.
    <Fact>
    Public Sub User_EmptyName_IsRefused()
        Ui.Run(Sub(dlg)
                   Using frm As FrmMain = OpenTool(FreshFolder(), dlg)
                       ' A name of only spaces is saved. Passing dlg lets AddUser return when the
                       ' error box appears.
                       AddUser(frm, "   ", dlg)
                       Assert.Single(dlg.Messages)
                       Assert.Contains("constraint", dlg.Messages(0), StringComparison.OrdinalIgnoreCase)
                       Assert.Equal(0L, CLng(Scalar("SELECT count(*) FROM users")))
                       ' The save button stays enabled, so the entry can still be corrected and
                       ' saved again.
                       Assert.True(frm.BtnSaveUsr.Enabled)
                   End Using
               End Sub)
    End Sub

    ' Swagger users: Nuevo, then Grabar: a swagger row with the default password's hash.
    <Fact>
    Public Sub SwaggerUser_Add()
        Ui.Run(Sub(dlg)
                   Using frm As FrmMain = OpenTool(FreshFolder(), dlg)
                       frm.TabControl2.SelectedTab = frm.TabPage3
                       frm.BtnAddNewSwagger.PerformClick()
                       frm.TxbUserNameSwagger.Text = "Docs"
                       frm.BtnSaveSwagger.PerformClick()
                       Ui.PumpUntil(Function() frm.DgvUsersSw.Rows.Count = 1)
                       ' "Docs" is shown as "docs", so swagger user names are stored lowercased
                       ' too.
                       Assert.Equal("docs", frm.DgvUsersSw.Rows(0).Cells(1).Value.ToString())
                       Assert.True(SimpleHash.VerifyHash("123456", "SHA256", CStr(Scalar("SELECT password FROM swagger WHERE username = 'docs'"))))
                   End Using
               End Sub)
    End Sub

    ' Cambiar Contraseña (tool): FrmChgPassWd(1) checks the old password against the settings'
    ' hash and saves the new one's hash there.
    <Fact>
    Public Sub ToolPassword_Change()
        Ui.Run(Sub(dlg)
                   Using frm As FrmMain = OpenTool(FreshFolder(), dlg)
                       dlg.OnDialog = Sub(f)
                                          Dim chg As FrmChgPassWd = CType(f, FrmChgPassWd)
                                          Assert.Equal("admin", chg.TxbCurrentUser.Text)
                                          ' The old password is left empty because OpenTool wrote
                                          ' the hash of an empty password to the settings.
                                          chg.txbOldPass.Text = ""
                                          chg.txbNewPass.Text = "nueva1"
                                          chg.txbRetypePass.Text = "nueva1"
                                          chg.BtnChgPass.PerformClick()
                                      End Sub
                       ' The button opens FrmChgPassWd modally. The callback fills it in and
                       ' submits it, and any message boxes it opens are answered by the timer.
                       frm.BtnMainPassword.PerformClick()
                   End Using
                   ' The file is read after the form is disposed, so the test sees what the dialog
                   ' wrote to disk.
                   Dim cfg = JObject.Parse(File.ReadAllText(Vars.strCfgFile.Replace("\"c, Path.DirectorySeparatorChar)))
                   Assert.True(SimpleHash.VerifyHash("nueva1", "SHA256", cfg("Password").ToString()))
               End Sub)
    End Sub

    ' Cambiar Contraseña (user) and Clientes: FrmChgPassWd(0) and FrmClientsLst on the selected
    ' user; the service then signs the user in with the new password.
    <Fact>
    Public Sub UserPassword_Change_And_ClientsList()
        Ui.Run(Sub(dlg)
                   Using frm As FrmMain = OpenTool(FreshFolder(), dlg)
                       AddUser(frm, "cajero3")
                       ClickUserRow(frm, "cajero3")
                       dlg.OnDialog = Sub(f)
                                          Dim chg As FrmChgPassWd = CType(f, FrmChgPassWd)
                                          chg.txbOldPass.Text = "123456"
                                          chg.txbNewPass.Text = "clave7"
                                          chg.txbRetypePass.Text = "clave7"
                                          chg.BtnChgPass.PerformClick()
                                      End Sub
                       frm.BtnChangePass.PerformClick()
                       ' The change is confirmed by its success message before the stored hash is
                       ' checked.
                       Ui.PumpUntil(Function() dlg.Messages.Contains("Contraseña modificada con exito."))
                       Assert.True(SimpleHash.VerifyHash("clave7", "SHA256", CStr(Scalar("SELECT password FROM users WHERE username = 'cajero3'"))))

                       ClickUserRow(frm, "cajero3")
                       dlg.OnDialog = Sub(f)
                                          Dim lst As FrmClientsLst = CType(f, FrmClientsLst)
                                          ' The grid shows client 42 as "000042", padded to six
                                          ' digits, and that same text is stored in clientsList.
                                          lst.TxbUserClients.Text = "42"
                                          lst.BtnSucAdicionales.PerformClick()
                                          Assert.Equal("000042", lst.DgvUsers.Rows(0).Cells(0).Value.ToString())
                                          ' Closing the list lets BtnClientsList's handler return,
                                          ' so the test can carry on.
                                          lst.Close()
                                      End Sub
                       frm.BtnClientsList.PerformClick()
                       Assert.Equal("000042", CStr(Scalar("SELECT clientsList FROM users WHERE username = 'cajero3'")))
                   End Using
                   ' The service's QueryUserData reads the same store, so it sees the list that
                   ' the tool saved.
                   Assert.Equal("000042", QueryUserData("cajero3").Result.clientsList)
               End Sub)
    End Sub

    ' Swagger settings: Grabar Cfg writes the texts to params; the two check boxes write swagAuth
    ' and swagModel, which the service reads.
    <Fact>
    Public Sub SwaggerSettings_Save()
        Ui.Run(Sub(dlg)
                   Using frm As FrmMain = OpenTool(FreshFolder(), dlg)
                       frm.TabControl2.SelectedTab = frm.TabPage3
                       frm.TxbSwaggerTitle.Text = "Mi API"
                       frm.BtnSaveCfg.PerformClick()
                       ' Grabar Cfg shows exactly one message box.
                       Assert.Single(dlg.Messages)
                       ' The check boxes are only ticked here, with no further save click. The
                       ' service still reads their values below, so each box writes its setting
                       ' when it changes.
                       frm.ChkAccessControl.Checked = True
                       frm.ChkSwagModels.Checked = True
                   End Using
                   Assert.True(ReadJWTParameters(0))
                   Assert.Equal("Mi API", mStrSwaggerTitle)
                   Assert.True(mBolSwagAuth)
                   Assert.Equal(1, mIntSwagModel)
               End Sub)
    End Sub

    ' Reiniciar IIS: FrmIIS runs iisreset.exe (here the stand-in of stubs/bin, found through PATH),
    ' shows its output, counts down and closes itself.
    <Fact>
    Public Sub ResetIIS_RunsIisresetAndCloses()
        Ui.Run(Sub(dlg)
                   Dim stub As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "../../../../../stubs/bin/iisreset"))
                   ' The program's folder is put ahead of the existing PATH, so that name is found
                   ' first. The change holds for the rest of the process.
                   Environment.SetEnvironmentVariable("PATH", stub & Path.PathSeparator & Environment.GetEnvironmentVariable("PATH"))
                   Dim iis As FrmIIS = Nothing
                   Using frm As FrmMain = OpenTool(FreshFolder(), dlg)
                       ' The callback only keeps the form. FrmIIS closes itself, and PerformClick
                       ' returns after that.
                       dlg.OnDialog = Sub(f) iis = CType(f, FrmIIS)
                       frm.BtnResetIIS.PerformClick()
                   End Using
                   Assert.Contains("iisreset", iis.txtConsole.Text)
                   Assert.EndsWith(".10", iis.txtConsole.Text)
               End Sub)
    End Sub

    ' A user added in the tool signs in through the web service's authenticate; its call shows in
    ' the cardex (FrmValidaciones 0); Desactivar tokens
    ' on that user's tokens then retires its refresh token, which the service refuses.
    <Fact>
    Public Sub ToolUser_GetsTokenFromService_ThenTokensDeactivated()
        Ui.Run(Sub(dlg)
                   Using frm As FrmMain = OpenTool(FreshFolder(), dlg)
                       AddUser(frm, "cajero2")
                       ' The service runs in this process for the length of the Using block and
                       ' reads the same user store that the tool wrote to.
                       Using WebApp.Start(Of Startup)("http://127.0.0.1:9320")
                           Dim client As New HttpClient With {.BaseAddress = New Uri("http://127.0.0.1:9320")}
                           ' Each post blocks on Result and sends a JSON body to authenticate. The
                           ' same endpoint also takes the refresh_token grant further down.
                           Dim post = Function(body As String) client.PostAsync("authenticate", New StringContent(body, Encoding.UTF8, "application/json")).Result
                           Dim resp = post("{""username"":""cajero2"",""password"":""123456""}")
                           Assert.Equal(HttpStatusCode.OK, resp.StatusCode)
                           Dim token = JObject.Parse(resp.Content.ReadAsStringAsync().Result)
                           Assert.Equal("cajero2", ExtractTokenData(token("access_token").ToString()).username)
                           ' A wrong password for an existing user gives Unauthorized, not an
                           ' error.
                           Assert.Equal(HttpStatusCode.Unauthorized, post("{""username"":""cajero2"",""password"":""654321""}").StatusCode)

                           ' One authorised call with the access token gives the cardex a row to
                           ' show for this user.
                           Dim call1 As New HttpRequestMessage(HttpMethod.Get, "testget")
                           call1.Headers.TryAddWithoutValidation("Authorization", "Bearer " & token("access_token").ToString())
                           Assert.Equal(HttpStatusCode.OK, client.SendAsync(call1).Result.StatusCode)
                           Using cardex As New FrmValidaciones(0)
                               cardex.Show()
                               Ui.PumpUntil(Function() cardex.DGVTokens.Rows.Count > 0)
                               Assert.Equal("cajero2", cardex.DGVTokens.Rows(0).Cells("username").Value.ToString())
                           End Using

                           Dim userId As Integer = CInt(Scalar("SELECT id FROM users WHERE username = 'cajero2'"))
                           Using tokens As New FrmTokens(userId)
                               tokens.Show()
                               ' The wait covers the combo box loading and then showing the user's
                               ' id.
                               Ui.PumpUntil(Function() tokens.CboUsers.Items.Count > 0 AndAlso tokens.CboUsers.Text = userId.ToString())
                               tokens.BtnDel.PerformClick()
                           End Using
                           ' No token with status 1 is left after the delete.
                           Assert.Equal(0L, CLng(Scalar("SELECT count(*) FROM tokens WHERE status = 1")))
                           ' The refresh token from the first sign-in is now refused.
                           Dim refresh = post("{""grant_type"":""refresh_token"",""refresh_token"":""" & token("refresh_token").ToString() & """}")
                           Assert.Equal(HttpStatusCode.Unauthorized, refresh.StatusCode)
                       End Using
                   End Using
               End Sub)
    End Sub
End Class
