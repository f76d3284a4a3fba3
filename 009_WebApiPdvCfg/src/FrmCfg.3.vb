' Holds the behaviour of the configuration form: grid formatting, branch-list editing, Windows
' Task Scheduler jobs, the report selection string, the CFDI version list, database setup and an
' HTTP check of the Tomcat service. Event handlers mostly route into a few shared routines.
' chkSucReps drives both the branch grid and the branch tab. SaveData and SaveSucursales run on
' tab leave and on closing, gated by whether BtnSaveData is enabled. Task routines share the
' form's ts scheduler object and strNombreTarea, so List_task shows the trigger that Create_task
' just registered. VerificaServicioFRC keeps tomcatURL between calls and clears it after any
' failure, so the next call asks for the URL again.
Partial Public Class FrmCfg
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' User id appended to the /api/testdb/ path in VerificaServicioFRC; shown only while
    ''' ChkUsuario_Rec is checked, and filled with "1" when left blank.
    ''' </summary>
    Private WithEvents TxbUserId As TextBox
    'Requerido por el Diseñador de Windows Forms

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' The Finally block makes sure the base form is disposed even if disposing the component
        ' container throws.
        Try
            ' Owned components are released only on an explicit dispose, not when called from
            ' finalization with disposing False.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    ''' <summary>
    ''' Applies one look to a grid: a single full-row selection, no added rows, fixed 20-pixel rows,
    ''' Consolas 8 text and green-yellow alternate rows. Column tweaks match on the lower-cased
    ''' column name, so "ID" and "id" are treated alike. Any exception is swallowed, so a grid that
    ''' fails partway keeps whatever settings were already applied.
    ''' </summary>
    Public Sub dgvFormat(ByVal dgv As DataGridView)
        Try
            dgv.ReadOnly = False
            dgv.AllowUserToAddRows = False
            dgv.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            ' With multi-select off, SelectedRows holds at most one row, which the
            ' SelectionChanged handler relies on when it reads SelectedRows(0).
            dgv.MultiSelect = False
            dgv.AllowUserToResizeColumns = True
            dgv.AllowUserToResizeRows = False

            dgv.AdvancedCellBorderStyle.Left = DataGridViewAdvancedCellBorderStyle.Single
            dgv.AdvancedCellBorderStyle.Right = DataGridViewAdvancedCellBorderStyle.Single
            dgv.AdvancedCellBorderStyle.Bottom = DataGridViewAdvancedCellBorderStyle.None
            dgv.AdvancedCellBorderStyle.Top = DataGridViewAdvancedCellBorderStyle.None

            dgv.RowTemplate.ReadOnly = False
            dgv.RowTemplate.Height = 20
            dgv.RowTemplate.Resizable = DataGridViewTriState.False

            dgv.RowsDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            dgv.RowsDefaultCellStyle.Font = New Font("Consolas", 8, FontStyle.Regular)
            dgv.RowHeadersDefaultCellStyle.Font = New Font("Consolas", 8, FontStyle.Regular)
            dgv.RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            dgv.RowHeadersVisible = False
            dgv.RowHeadersWidth = "55"

            dgv.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            dgv.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
            dgv.ColumnHeadersVisible = True

            Dim altStyle As New DataGridViewCellStyle() With {.BackColor = Color.GreenYellow}
            dgv.AlternatingRowsDefaultCellStyle = altStyle

            ' Set column width, visibility and header text.
            For Each dcCol As DataGridViewColumn In dgv.Columns

                ' The id column is sized here and then hidden below, so its width only matters if
                ' it is later made visible.
                If dcCol.Name.ToLower() = "id" Then
                    dcCol.Width = 30
                End If

                If dcCol.Name.ToLower() = "sucursal" Then
                    dcCol.Width = 35
                End If

                If dcCol.Name.ToLower() = "descripcion" Then
                    dcCol.Width = 180
                End If

                If dcCol.Name.ToLower() = "url" Then
                    dcCol.Width = 290
                End If

                If dcCol.Name.ToLower() = "sucursal" Then
                    dcCol.HeaderText = "suc"
                End If

                If dcCol.Name.ToLower() = "id" Then
                    dcCol.Visible = False
                End If
                If dcCol.Name.ToLower() = "date" Then
                    dcCol.Visible = False
                End If

                '---Reportes --
                If dcCol.Name.ToLower() = "sistema" Then
                    dcCol.HeaderText = "sis"
                End If

                If dcCol.Name.ToLower() = "sistema" Then
                    dcCol.Width = 20
                End If

                If dcCol.Name.ToLower() = "generar" Then
                    dcCol.HeaderText = "gen"
                End If

                If dcCol.Name.ToLower() = "generar" Then
                    dcCol.Width = 30
                End If

                ' The report name column is made read-only so that only the sistema/generar flags
                ' of a report row can be edited.
                If dcCol.Name.ToLower() = "reporte" Then
                    dcCol.Width = 195
                End If

                If dcCol.Name.ToLower() = "reporte" Then
                    dcCol.ReadOnly = True
                End If
            Next dcCol

            ' Clearing the selection raises SelectionChanged with no rows, which disables the
            ' delete and modify buttons until the user picks a row.
            dgv.ClearSelection()
            dgv.Refresh()

        Catch ex As Exception
            'Means there aren't row in the view ...
        End Try
    End Sub

    Private Sub DGVSucursales_ColumnWidthChanged(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewColumnEventArgs) Handles DGVSucursales.ColumnWidthChanged
    End Sub

    ''' <summary>
    ''' Keeps buttons and LblId in step with the selected branch row: with none selected the grid
    ''' goes read-only and the label is emptied, otherwise LblId shows the "id" cell of the single
    ''' selected row.
    ''' </summary>
    Private Sub DGVSucursales_SelectionChanged(sender As Object, e As EventArgs) Handles DGVSucursales.SelectionChanged
        If DGVSucursales.SelectedRows.Count = 0 Then
            Me.BtnDelSuc.Enabled = False
            Me.BtnModSuc.Enabled = False
            DGVSucursales.ReadOnly = True
            LblId.Text = String.Empty
            Exit Sub
        End If

        Me.BtnDelSuc.Enabled = True
        Me.BtnModSuc.Enabled = True
        DGVSucursales.ReadOnly = False
        LblId.Text = DGVSucursales.SelectedRows(0).Cells("id").Value
    End Sub


    Private Sub BtnModSuc_Click(sender As Object, e As EventArgs) Handles BtnModSuc.Click
        SaveSucursales()
    End Sub

    Private Sub TxbGCPref_LostFocus(sender As Object, e As EventArgs) Handles TxbGCPref.LostFocus
        ' Pads the prefix on the right with zeros to six characters, e.g. "12" becomes "120000";
        ' text of six or more characters is left unchanged.
        TxbGCPref.Text = TxbGCPref.Text.PadRight(6, "0")
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim vent As FrmPdvData
        vent = New FrmPdvData(0)
        vent.Show()
    End Sub

    ''' <summary>
    ''' Looks in the scheduler's root folder for a task named strNombreTarea and shows the text of
    ''' its first trigger. ExistTareaDiario stays "1" when no match is found, which selects the "not
    ''' found" message. Scheduler errors show their message in the same text box.
    ''' </summary>
    Public Sub List_task()
        TxbTask.Clear()
        Try
            Dim ExistTareaDiario As String = "1"
            Dim taskName As String = strNombreTarea
            Dim folder As Microsoft.Win32.TaskScheduler.TaskFolder = ts.GetFolder("\")
            For Each task As Microsoft.Win32.TaskScheduler.Task In folder.Tasks
                If task.Name.ToString = taskName Then
                    ' The text is assigned, not appended, so if several tasks match, only the last
                    ' one scanned is shown.
                    TxbTask.Text = task.Definition.Triggers(0).ToString & vbCrLf
                    ExistTareaDiario = String.Empty
                End If
            Next task


            If ExistTareaDiario = "1" Then
                TxbTask.Text = "No se encuentra tarea programada."
            End If
        Catch ex As Exception
            TxbTask.Text = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Registers the recurring task under strNombreTarea. The first run is NUpDw minutes from now,
    ''' and it repeats at that same interval. For example, 15 starts in 15 minutes and then runs
    ''' every 15 minutes. Success and errors go both to LblMsg and to a message box.
    ''' </summary>
    Public Sub Create_task()
        Try
            Dim frecmin As Int32 = Convert.ToInt32(Me.NUpDw.Value)
            taskStartTime = DateTime.Now.AddMinutes(frecmin)

            Dim taskName As String = strNombreTarea
            Dim td As Microsoft.Win32.TaskScheduler.TaskDefinition = ts.NewTask
            Dim myLocation As String = System.Reflection.Assembly.GetExecutingAssembly().Location
            myLocation = CurrentDir & "\" & "VtaxSuc.exe"
            ' This last assignment is the one used: the task runs this same executable, with
            ' CurrentDir as its working folder.
            myLocation = Application.ExecutablePath
            td.RegistrationInfo.Description = "Generacion de reportes por sucursal."

            Dim dt As New Microsoft.Win32.TaskScheduler.TimeTrigger

            dt.Enabled = True
            dt.StartBoundary = DateTime.Now.AddMinutes(frecmin)

            ' ----------------------------------------------------------------------
            With dt
                .Repetition.Interval = TimeSpan.FromMinutes(frecmin)
            End With
            ' ----------------------------------------------------------------------

            td.Triggers.Add(dt)
            'Add an action that will launch the application 
            td.Actions.Add(New Microsoft.Win32.TaskScheduler.ExecAction(myLocation, Nothing, CurrentDir))
            td.Settings.Enabled = True
            td.Settings.WakeToRun = True
            ' A zero time limit tells Task Scheduler not to stop the task after a fixed run time.
            td.Settings.ExecutionTimeLimit = New TimeSpan(0)
            td.Settings.StartWhenAvailable = True
            td.Settings.AllowDemandStart = True
            td.Principal.RunLevel = Microsoft.Win32.TaskScheduler.TaskRunLevel.Highest


            'Register the task in the root folder of the local machine
            ts.RootFolder.RegisterTaskDefinition(taskName, td)

            LblMsg.Text = "Tarea Creada Correctamente!!"
            MsgBox(LblMsg.Text)
        Catch ex As Exception
            LblMsg.Text = ex.Message
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Registers the daily "RotacionBitacoras" task with the same settings as Create_task. Unlike
    ''' Create_task, it reports only through LblMsg and shows no message box.
    ''' </summary>
    Public Sub Create_task_logRotate()
        Try
            Dim taskName As String = "RotacionBitacoras"
            Dim td As Microsoft.Win32.TaskScheduler.TaskDefinition = ts.NewTask
            Dim myLocation As String = "notepad.exe"
            td.RegistrationInfo.Description = "Rotacion de bitacora."

            Dim dt As Microsoft.Win32.TaskScheduler.DailyTrigger
            Dim tomorrow As DateTime = DateTime.Now.AddDays(1)

            dt = New Microsoft.Win32.TaskScheduler.DailyTrigger
            dt.Enabled = True
            dt.DaysInterval = 1
            ' The first run is the day after today at 00:00:15, and it repeats every day
            ' (DaysInterval 1) from then on.
            dt.StartBoundary = New DateTime(tomorrow.Year, tomorrow.Month, tomorrow.Day, 0, 0, 15)

            td.Triggers.Add(dt)
            'Add an action that will launch the application 
            td.Actions.Add(New Microsoft.Win32.TaskScheduler.ExecAction(myLocation, Nothing, CurrentDir))
            td.Settings.Enabled = True
            td.Settings.WakeToRun = True
            td.Settings.ExecutionTimeLimit = New TimeSpan(0)
            td.Settings.StartWhenAvailable = True
            td.Settings.AllowDemandStart = True
            td.Principal.RunLevel = Microsoft.Win32.TaskScheduler.TaskRunLevel.Highest


            'Register the task in the root folder of the local machine
            ts.RootFolder.RegisterTaskDefinition(taskName, td)

            LblMsg.Text = "Tarea Bitacora Creada Correctamente!!"
        Catch ex As Exception
            LblMsg.Text = ex.Message
        End Try
    End Sub


    Private Sub Label29_DoubleClick(sender As Object, e As EventArgs) Handles Label29.DoubleClick
        ' Opens the Windows Task Scheduler management console, the same action as Button3.
        ts.StartSystemTaskSchedulerManager()
    End Sub

    Private Sub Label30_DoubleClick(sender As Object, e As EventArgs) Handles Label30.DoubleClick
        ' Process.Start on a folder path opens it in the shell's file browser.
        Process.Start("C:\SierraDocs\WebApi_Pdv\Reps\Pdf\0001")
    End Sub

    Private Sub ChkSucBDPdv_CheckedChanged(sender As Object, e As EventArgs) Handles ChkReportsSucBDPdv.CheckedChanged
        chkSucReps()

    End Sub

    Private Sub TabPage5_Enter(sender As Object, e As EventArgs) Handles TabPage5.Enter
        chkSucReps()
    End Sub

    ''' <summary>
    ''' While branch reports come from the PDV database (checkbox checked), manual branch editing is
    ''' switched off. The grid and its three buttons are disabled, and TabPage7 is removed if a tab
    ''' titled "sucursales" exists. Unchecking re-enables them and puts TabPage7 back as the third
    ''' tab (index 2) when it is missing.
    ''' </summary>
    Public Sub chkSucReps()
        If ChkReportsSucBDPdv.Checked Then
            Me.DGVSucursales.ClearSelection()
            Me.DGVSucursales.Enabled = False
            Me.BtnAddSuc.Enabled = False
            Me.BtnDelSuc.Enabled = False
            Me.BtnModSuc.Enabled = False
            For Each tb As TabPage In TabControl1.TabPages
                If tb.Text.ToLower = "sucursales" Then
                    TabControl1.TabPages.Remove(TabPage7)
                End If
            Next
        Else
            Me.DGVSucursales.Enabled = True
            Me.BtnAddSuc.Enabled = True
            Me.BtnDelSuc.Enabled = True
            Me.BtnModSuc.Enabled = True
            If Not TabControl1.TabPages.Contains(TabPage7) Then
                TabControl1.TabPages.Insert(2, TabPage7)
            End If
        End If
    End Sub

    Private Sub TabPage1_Leave(sender As Object, e As EventArgs) Handles TabPage1.Leave
    End Sub

    Private Sub TabPage2_Leave(sender As Object, e As EventArgs) Handles TabPage2.Leave

    End Sub

    Private Sub TabPage3_Leave(sender As Object, e As EventArgs) Handles TabPage3.Leave

    End Sub

    Private Sub TabPage4_Leave(sender As Object, e As EventArgs) Handles TabPage4.Leave

    End Sub

    Private Sub TabPage5_Leave(sender As Object, e As EventArgs) Handles TabPage5.Leave
        ' The enabled state of BtnSaveData is the condition for saving branches when leaving this
        ' tab.
        If BtnSaveData.Enabled Then
            SaveSucursales()
        End If
    End Sub

    Private Sub TabPage6_Leave(sender As Object, e As EventArgs) Handles TabPage6.Leave

    End Sub

    ''' <summary>
    ''' Saves pending data and branches on close when BtnSaveData is enabled.
    ''' </summary>
    Private Sub FrmCfg_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        If BtnSaveData.Enabled Then
            SaveData()
        End If
        ' The button state is read again after SaveData, so SaveSucursales runs only if the button
        ' is still enabled at that point.
        If BtnSaveData.Enabled Then
            SaveSucursales()
        End If
    End Sub

    Private Sub BtnCrear_Click_1(sender As Object, e As EventArgs) Handles BtnCrear.Click
        ' Listing right after creation shows the newly registered trigger in TxbTask.
        Create_task()
        List_task()
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        ts.StartSystemTaskSchedulerManager()
    End Sub

    ''' <summary>
    ''' Builds the report on/off string from the saved Vars.mStrReportsVector by overwriting one
    ''' character per row of dtReps. Column 0 (id) gives the zero-based position and column 1 gives
    ''' the flag. For example, a row with id 5 and True sets character 5 to "1". Positions without a
    ''' row keep their saved value.
    ''' </summary>
    Public Function GenerateReportsVector() As String
        Dim ve As String = Vars.mStrReportsVector
        Try
            Dim dtTemp As DataTable = New DataTable()
            ' The sort is done on a copy, so dtReps and its default view are left as they are.
            dtTemp = dtReps.Copy
            dtTemp.DefaultView.Sort = "id ASC"
            dtTemp = dtTemp.DefaultView.ToTable

            For Each rw In dtTemp.Rows
                Dim strTemp As String
                If CBool(rw(1)) Then
                    strTemp = "1"
                Else
                    strTemp = "0"
                End If
                ve = ve.Remove(CInt(rw(0)), 1).Insert(CInt(rw(0)), strTemp)
            Next
        Catch ex As Exception
            ' Any failure, such as an id beyond the string's length or a non-boolean flag,
            ' discards all changes and returns 257 zeros.
            ve = StrDup(257, "0")
        End Try

        Return ve
    End Function

    Private Sub ChkCloudReportServer_CheckedChanged(sender As Object, e As EventArgs) Handles ChkCloudReportServer.CheckedChanged
        ' A checked cloud report server disables the local branch sales group, and unchecking
        ' enables it again.
        If ChkCloudReportServer.Checked Then
            Me.gpbVtasSuc.Enabled = False
        Else
            Me.gpbVtasSuc.Enabled = True
        End If
    End Sub

    Private Sub BtnPdv_Cer_Click(sender As Object, e As EventArgs) Handles BtnPdv_Cer.Click
        Dim vent As FrmPdvData
        vent = New FrmPdvData(0)
        vent.Show()
    End Sub

    Private Sub BtnPdv_Ord_Click(sender As Object, e As EventArgs) Handles BtnPdv_Ord.Click
        Dim vent As FrmPdvData
        vent = New FrmPdvData(0)
        vent.Show()
    End Sub

    ''' <summary>
    ''' Binds CboCfdiVer to a two-row table. The shown text comes from "desc" and the value from
    ''' "ver" (33 for v3.3, 40 for v4.0). Errors are ignored and leave the combo as it was.
    ''' </summary>
    Public Sub PrepCboCFDIVer()
        Try
            dtCFDIVer = New DataTable
            dtCFDIVer.Columns.Add("ver", GetType(Int32))
            dtCFDIVer.Columns.Add("desc", GetType(String))
            dtCFDIVer.Rows.Add(33, "v3.3")
            dtCFDIVer.Rows.Add(40, "v4.0")
            If dtCFDIVer.Rows.Count > 0 Then
                ' Clearing DataSource first drops the old binding before the new table is
                ' attached.
                CboCfdiVer.DataSource = Nothing
                CboCfdiVer.DataSource = dtCFDIVer
                CboCfdiVer.DisplayMember = dtCFDIVer.Columns("desc").ToString
                CboCfdiVer.ValueMember = dtCFDIVer.Columns("ver").ToString
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        ' The version is saved before the modal RFC dialog and restored after it, so any change
        ' the dialog makes to Vars.mIntCfdiVer does not last past it.
        Dim OldVer As Int32 = Vars.mIntCfdiVer

        Dim vfrc As FrmRFC
        vfrc = New FrmRFC
        vfrc.ShowDialog()

        Vars.mIntCfdiVer = OldVer
    End Sub

    Private Sub BtnBDAppCer_Click(sender As Object, e As EventArgs) Handles BtnBDAppCer.Click
        InstalarBDApp()
    End Sub

    Private Sub BtnTomcatCer_Click(sender As Object, e As EventArgs) Handles BtnTomcatCer.Click
        VerificaServicioFRC()
    End Sub

    ''' <summary>
    ''' Checks for BDApp on the instance in Vars.mStrAppSvrSQL and verifies it when found. Otherwise
    ''' it offers to create it. After a Yes, VerificaDBApp runs whether or not creation succeeded. A
    ''' No does nothing.
    ''' </summary>
    Public Sub InstalarBDApp()
        If SubsFunc_Generic.CheckDatabaseExists(Vars.mStrAppSvrSQL, "BDApp") Then
            VerificaDBApp()
        Else
            Dim resp As DialogResult = MessageBox.Show("No se encuentra la base de datos BDApp en la instancia indicada, desea crear una nueva?", "", MessageBoxButtons.YesNo)
            If resp = DialogResult.Yes Then
                If CreateBDApp() Then
                    MsgBox("Base de datos creada correctamente.", MsgBoxStyle.Information)
                Else
                    MsgBox("Error en creacion de BDApp", MsgBoxStyle.Critical)
                End If
                VerificaDBApp()
            End If
        End If
    End Sub

#Disable Warning IDE1006 ' Naming Styles
    Public Sub VerificaServicioFRC()
        Try
            If String.IsNullOrEmpty(tomcatURL) Then
                tomcatURL = InputBox("", "URL Servicio Tomcat", "http://localhost:8090")
            End If


            Dim uri_param As String = "/api/test"
            If String.IsNullOrEmpty(TxbUserId.Text.Trim) Then
                TxbUserId.Text = "1"
            End If
            If Me.ChkUsuario_Rec.Checked Then
                uri_param = "/api/testdb/" + TxbUserId.Text.Trim()
            End If

            Dim client As New System.Net.Http.HttpClient()
            ' The full URL is set as BaseAddress, so the request below uses an empty relative path
            ' to hit it as is.
            client.BaseAddress = New Uri(tomcatURL + uri_param)
            With client
                .DefaultRequestHeaders.Clear()
                .DefaultRequestHeaders.Accept.Clear()
                .DefaultRequestHeaders.Accept.Add(
                    New System.Net.Http.Headers.MediaTypeWithQualityHeaderValue("application/json"))
                .Timeout = New TimeSpan(0, 0, 160)
                ' These ServicePointManager settings are process-wide and stay in effect for every
                ' later connection in the application, not just this client.
                System.Net.ServicePointManager.SecurityProtocol = Net.SecurityProtocolType.Tls12
                System.Net.ServicePointManager.Expect100Continue = True
                System.Net.ServicePointManager.DefaultConnectionLimit = 9999

            End With

            Dim response As New System.Net.Http.HttpResponseMessage

            Try
                Try
                    ' .Result blocks the UI thread until the response arrives or the 160-second
                    ' timeout expires.
                    response = client.GetAsync("").Result

                Catch ex As System.Net.WebException
                    WriteErrorLog("Error VerificaServicioFRC /api/test webexception. - " & ex.Message, False, Nothing)
                    MsgBox("Error en servicio Tomcat - " & ex.Message)
                    tomcatURL = String.Empty
                End Try
                ' The response body is shown in both outcomes, so an error page from the server is
                ' visible to the user.
                If IsNothing(response.Content) = False Then
                    Dim jsonContent As Object
                    jsonContent = response.Content.ReadAsStringAsync.Result       ' obtiene el resultado de la consulta
                    If response.IsSuccessStatusCode Then
                        MsgBox("Servicio esta ejecutandose correctamente." & vbCrLf & vbCrLf & jsonContent)
                    Else
                        MsgBox("Error, servicio no se encuentra." & vbCrLf & vbCrLf & jsonContent)
                    End If
                End If

            Catch ex As Exception
                WriteErrorLog("Error VerificaServicioFRC /api/test Exception. - " & ex.Message, False, Nothing)
                MsgBox("Error en servicio Tomcat - " & ex.InnerException.Message)
                tomcatURL = String.Empty
            Finally
                ' The client is disposed in Finally, so it is released whether the request
                ' succeeds or fails.
                client.Dispose()
            End Try

        Catch ex As Exception
            WriteErrorLog("Error VerificaServicioFRC. - " & ex.Message, False, Nothing)
            MsgBox("Error en servicio Tomcat - " & ex.Message)
            tomcatURL = String.Empty
        End Try
    End Sub

#Enable Warning IDE1006 ' Naming Styles

    Private Sub BtnApp_Cer_Click(sender As Object, e As EventArgs) Handles BtnApp_Cer.Click


        Dim vent As FrmPdvData
        ' FrmPdvData is opened modelessly with argument 1 here, and with 0 from the PDV buttons.
        vent = New FrmPdvData(1)
        vent.Show()
    End Sub

    Private Sub ChkUsuario_Rec_CheckedChanged(sender As Object, e As EventArgs) Handles ChkUsuario_Rec.CheckedChanged
        If Me.ChkUsuario_Rec.Checked Then
            Me.TxbUserId.Visible = True
        Else
            Me.TxbUserId.Visible = False
        End If
    End Sub

    Private Sub BtnApp_Click(sender As Object, e As EventArgs) Handles BtnApp.Click
        Dim vent As FrmPdvData
        vent = New FrmPdvData(1)
        vent.Show()
    End Sub

    Private Sub BtnPdv_PdvApi_Click(sender As Object, e As EventArgs) Handles BtnPdv_PdvApi.Click
        Dim vent As FrmPdvData
        vent = New FrmPdvData(0)
        vent.Show()
    End Sub

    Private Sub TxbSQLTimeout_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TxbSQLTimeout.KeyPress
        ' Lets only digit keys and Backspace through, so a key such as "a" is dropped before it
        ' reaches the timeout box.
        If Not IsNumeric(e.KeyChar) And e.KeyChar <> ChrW(Keys.Back) Then
            e.Handled = True
        End If
    End Sub
End Class
