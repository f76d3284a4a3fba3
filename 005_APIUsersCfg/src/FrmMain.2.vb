' Manages configuration for a web API and the users in a SQLite database, through form controls
' that share module-level globals. ReadCFGData loads a JSON settings file into those globals, or
' writes a default file and loads that, then resets the user grids and editors. SaveJWTJsonCFG
' copies the web-config fields into globals, writes a JWT parameters JSON file, updates the single
' params row, and reloads settings. The user grid's click handler copies a selected row into the
' editor by column position. Clrdata, ClearData and TxbSta recursively clear or enable the
' editor's controls, and SQLiteSaveUser inserts a new user.
Imports Newtonsoft.Json
Imports System.Data.SQLite
Imports System.IO
Imports System.Net

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Returns True when the settings file parses. If the file is missing, it writes defaults and
    ''' calls itself once to load them, and that second call cannot recurse again because the file
    ''' now exists. Both branches then unbind the grids and clear the user groups.
    ''' </summary>
    Public Function ReadCFGData() As Boolean

        If IO.File.Exists(strCfgFile) = True Then
            Try
                ' A read or parse error throws before any global below is assigned, so the Catch
                ' returns False and the earlier values stay as they were.
                AppCfgData = JsonConvert.DeserializeObject(Of CfgData)(System.IO.File.ReadAllText(strCfgFile))

                strPath = AppCfgData.Path
                strDBFile = AppCfgData.DBFile
                strPassword = AppCfgData.Password
                lstRoles = AppCfgData.Roles
                strLastUser = AppCfgData.LastUser
                datetimeLastRun = AppCfgData.LastRun

                ' The web-config text boxes are blanked after every load, so values shown before
                ' the load do not survive it.
                TxbSQLitePassword.Text = String.Empty
                TxbAudienceToken.Text = String.Empty
                TxbExpireMinutes.Text = String.Empty
                TxbIssuerToken.Text = String.Empty
                TxbSecretKey.Text = String.Empty
                TxbSQLServer.Text = String.Empty
                TxbBDSvcSQL.Text = String.Empty
                TxbApiKey.Text = String.Empty
                TxbBDPdvSQL.Text = String.Empty
                TxbSQLTimeout.Text = String.Empty

                ' mPathWEBAPI is joined to "Cfg" and "Data" by plain concatenation elsewhere in
                ' this class, so the stored path must end with a separator.
                mPathWEBAPI = strPath

                ReadCFGData = True

            Catch e As Exception
                ReadCFGData = False
            End Try
        Else
            Try
                ' The list is cleared first so the defaults are not appended to existing entries,
                ' and the roles are stored in the order added here.
                lstRoles.Clear()
                lstRoles.Add("readonly")
                lstRoles.Add("users")
                lstRoles.Add("reports")
                lstRoles.Add("mods")
                lstRoles.Add("admins")

                AppCfgData.Path = mPathWEBAPI
                AppCfgData.DBFile = mStrSQLiteDBFileName
                ' The default password is stored as the SHA256 hash returned by SimpleHash, not as
                ' plain text.
                AppCfgData.Password = SimpleHash.ComputeHash("123456", "SHA256", Nothing)
                AppCfgData.LastRun = Date.Now
                AppCfgData.Roles = lstRoles
                AppCfgData.LastUser = "admin"

                Dim newJson As String = JsonConvert.SerializeObject(AppCfgData, Formatting.Indented).ToString
                ' Passing False to StreamWriter overwrites any existing file instead of appending.
                Using MyFile As New StreamWriter(strCfgFile, False)
                    MyFile.WriteLine(newJson)
                End Using

                ' The result is that of the reload, so a successful write followed by a failed
                ' parse still returns False.
                ReadCFGData = ReadCFGData()
            Catch ex As Exception
                ReadCFGData = False
                ' If the default file cannot be written or reloaded, the application is asked to
                ' exit.
                Application.Exit()
            End Try
            ' This branch returns the result of the recursive call above that loaded the freshly
            ' written defaults.
        End If

        DgvUsers.DataSource = Nothing : DgvUsersSw.DataSource = Nothing

        Clrdata(GrpBoxUsers.Controls)
        Clrdata(GrpSwaggerUsers.Controls)

    End Function

    ''' <summary>
    ''' Every keystroke keeps both path globals equal to the typed text.
    ''' </summary>
    Private Sub TxbPath_TextChanged(sender As Object, e As EventArgs) Handles TxbPath.TextChanged
        strPath = TxbPath.Text
        mPathWEBAPI = strPath
    End Sub

    Private Sub FrmMain_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Settings are saved on every close of the form, whatever started the close.
        SaveCFGData()
    End Sub

    ''' <summary>
    ''' Turns editing of the web-config group on or off. Only text boxes and buttons placed directly
    ''' in GrpBoxWebConfig are affected, plus the three check boxes. The secret fields show clear
    ''' text while editing and are masked otherwise.
    ''' </summary>
    Sub GrpWebCfgEnabled(bolV As Boolean)

        For Each Ctrl As Control In GrpBoxWebConfig.Controls
            If TypeOf (Ctrl) Is TextBox Then ' el valor del control es el texto
                Ctrl.Enabled = bolV
            ElseIf TypeOf (Ctrl) Is Button Then
                Ctrl.Enabled = bolV
            End If
        Next

        ChkDebug.Enabled = bolV
        ChkUsers.Enabled = bolV
        ChkDebugLog.Enabled = bolV

        If bolV = True Then
            TxbSecretKey.UseSystemPasswordChar = False
            TxbSQLitePassword.UseSystemPasswordChar = False
            TxbApiKey.UseSystemPasswordChar = False
        Else
            TxbSecretKey.UseSystemPasswordChar = True
            TxbSQLitePassword.UseSystemPasswordChar = True
            TxbApiKey.UseSystemPasswordChar = True
        End If

        ' The defaults button follows only bolJWTConfigFile and ignores bolV, so it stays disabled
        ' whenever that flag is set.
        BtnDefaultJWT.Enabled = Not bolJWTConfigFile

    End Sub

    ''' <summary>
    ''' The steps run in this order: form values go into globals, JwtCfgData is written to the JSON
    ''' file, ChkWebCfg is unchecked, settings are reloaded, and row 1 of params is updated. A
    ''' conversion error in the first steps reaches the outer Catch before anything is written.
    ''' </summary>
    Sub SaveJWTJsonCFG()
        Try

            ' CBool maps CheckState Unchecked (0) to False, and both Checked (1) and Indeterminate
            ' (2) to True.
            mBolDebugWebApi = CBool(ChkDebug.CheckState)
            mBolAuthUsers = CBool(ChkUsers.CheckState)
            mBolDebugLog = CBool(ChkDebugLog.CheckState)
            mStrSvcSQL = TxbBDSvcSQL.Text.Trim
            mStrPdvSQL = TxbBDPdvSQL.Text.Trim
            ' CInt throws on text such as "abc", and the outer Catch then shows the message, so
            ' neither the file nor the database is touched.
            wAPISQLTimeout = CInt(TxbSQLTimeout.Text.Trim)

            JWT_SQLITE_PASSWORD = TxbSQLitePassword.Text
            JWT_AUDIENCE_TOKEN = TxbAudienceToken.Text
            JWT_EXPIRE_MINUTES = TxbExpireMinutes.Text
            JWT_ISSUER_TOKEN = TxbIssuerToken.Text
            JWT_SECRET_KEY = TxbSecretKey.Text
            JWT_SQL_SERVER = TxbSQLServer.Text
            API_KEY = TxbApiKey.Text

            JwtCfgData.JWT_AUDIENCE_TOKEN = JWT_AUDIENCE_TOKEN
            ' The expire minutes are stored in the JSON as a number, so "5" is written as 5.
            ' Non-numeric text throws here, before the file write.
            JwtCfgData.JWT_EXPIRE_MINUTES = CInt(JWT_EXPIRE_MINUTES)
            JwtCfgData.JWT_ISSUER_TOKEN = JWT_ISSUER_TOKEN
            JwtCfgData.JWT_SECRET_KEY = JWT_SECRET_KEY
            JwtCfgData.JWT_SQLITE_PASSWORD = JWT_SQLITE_PASSWORD
            JwtCfgData.JWT_SQL_SERVER = JWT_SQL_SERVER
            JwtCfgData.API_KEY = API_KEY

            Dim newJson As String = JsonConvert.SerializeObject(JwtCfgData, Formatting.Indented).ToString

            Try
                ' CreateDirectory does nothing if the folder already exists, so repeated saves do
                ' not fail here.
                System.IO.Directory.CreateDirectory(mPathWEBAPI & "Cfg")

                Using MyFile As New StreamWriter(mStrJWTParametersFile, False)
                    MyFile.WriteLine(newJson)
                End Using

                ' Unchecking raises ChkWebCfg_CheckedChanged, which disables and masks the
                ' web-config group again.
                ChkWebCfg.Checked = False

                ' ReadCFGData blanks the web-config text boxes, so after a save the fields look
                ' empty although the globals still hold the values.
                ReadCFGData()
            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
            Try
                Try

                    Using CmdSql As New SQLiteCommand, ConnSql As New SQLiteConnection With {
                        .ConnectionString = strSQLiteConnString
                    }
                    ConnSql.Open()
                    CmdSql.Connection = ConnSql

                    ' Only the row with id 1 is updated. If that row is absent, zero rows change
                    ' and nothing reports it.
                    CmdSql.CommandText = "UPDATE params Set debug = @bol, userAuth = @auth, debugLog = @debugLog,
                               BDSvcSQL = @BDSvcSQL, BDPdvSQL = @BDPdvSQL, SqlTimeOut = @SqlTimeOut
                               WHERE id = 1;"

                    ' The three Boolean flags are sent through Int32-typed parameters.
                    CmdSql.Parameters.Add("@bol", DbType.Int32)
                    CmdSql.Parameters("@bol").Value = mBolDebugWebApi

                    CmdSql.Parameters.Add("@auth", DbType.Int32)
                    CmdSql.Parameters("@auth").Value = mBolAuthUsers

                    CmdSql.Parameters.Add("@debugLog", DbType.Int32)
                    CmdSql.Parameters("@debugLog").Value = mBolDebugLog

                    CmdSql.Parameters.Add("@BDSvcSQL", DbType.String)
                    CmdSql.Parameters("@BDSvcSQL").Value = mStrSvcSQL

                    CmdSql.Parameters.Add("@BDPdvSQL", DbType.String)
                    CmdSql.Parameters("@BDPdvSQL").Value = mStrPdvSQL

                    CmdSql.Parameters.Add("@SqlTimeOut", DbType.Int32)
                    CmdSql.Parameters("@SqlTimeOut").Value = wAPISQLTimeout

                    CmdSql.ExecuteNonQuery()
                    ConnSql.Close()
                    End Using

                Catch ex As Exception
                    ' A database failure is reported on its own, so the JSON file written above is
                    ' kept.
                    MsgBox(ex.Message)
                End Try
            Catch ex As Exception
            End Try

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Values go out as raw text, so JWT_EXPIRE_MINUTES is not checked as a number here. Any
    ''' failure is shown in a message.
    ''' </summary>
    Sub SaveWebConfig()
        Try

            ' This copies the same text boxes into globals as SaveJWTJsonCFG does, but without any
            ' numeric conversion.
            JWT_SQLITE_PASSWORD = TxbSQLitePassword.Text
            JWT_AUDIENCE_TOKEN = TxbAudienceToken.Text
            JWT_EXPIRE_MINUTES = TxbExpireMinutes.Text
            JWT_ISSUER_TOKEN = TxbIssuerToken.Text
            JWT_SECRET_KEY = TxbSecretKey.Text
            JWT_SQL_SERVER = TxbSQLServer.Text
            API_KEY = TxbApiKey.Text

            ' The keys are written one at a time in this order. An exception stops the remaining
            ' keys, and those already written stay changed.
            SetWebConfigValue("JWT_SQLITE_PASSWORD", JWT_SQLITE_PASSWORD)
            SetWebConfigValue("JWT_AUDIENCE_TOKEN", JWT_AUDIENCE_TOKEN)
            SetWebConfigValue("JWT_EXPIRE_MINUTES", JWT_EXPIRE_MINUTES)
            SetWebConfigValue("JWT_ISSUER_TOKEN", JWT_ISSUER_TOKEN)
            SetWebConfigValue("JWT_SECRET_KEY", JWT_SECRET_KEY)
            SetWebConfigValue("JWT_SQL_SERVER", JWT_SQL_SERVER)
            SetWebConfigValue("API_KEY", API_KEY)

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub ChkWebCfg_CheckedChanged(sender As Object, e As EventArgs) Handles ChkWebCfg.CheckedChanged
        GrpWebCfgEnabled(ChkWebCfg.Checked)
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles BtnSaveJwt.Click
        SaveJWTJsonCFG()
    End Sub

    ''' <summary>
    ''' Makes the grid read-only with single full-row selection, fixed 20-pixel rows, Consolas 8
    ''' text and green-yellow alternate rows. Columns are then sized, renamed or hidden by
    ''' lower-cased name. Any exception is swallowed, which can leave the formatting partly applied.
    ''' </summary>
    Sub dgvFormat(dgv As DataGridView)
        Try
            dgv.ReadOnly = True

            ' Disabling user's ability to add new rows.
            dgv.AllowUserToAddRows = False
            dgv.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            dgv.MultiSelect = False
            dgv.AllowUserToResizeColumns = True

            ' Disabling user's ability to resize rows.
            dgv.AllowUserToResizeRows = False

            dgv.AdvancedCellBorderStyle.Left = DataGridViewAdvancedCellBorderStyle.Single
            dgv.AdvancedCellBorderStyle.Right = DataGridViewAdvancedCellBorderStyle.Single
            dgv.AdvancedCellBorderStyle.Bottom = DataGridViewAdvancedCellBorderStyle.None
            dgv.AdvancedCellBorderStyle.Top = DataGridViewAdvancedCellBorderStyle.None

            dgv.RowTemplate.ReadOnly = False
            dgv.RowTemplate.Height = 20
            ' Disabling user's ability to resize rows.
            dgv.RowTemplate.Resizable = DataGridViewTriState.[False]

            dgv.RowsDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            dgv.RowsDefaultCellStyle.Font = New Font("Consolas", 8, FontStyle.Regular)

            dgv.RowHeadersDefaultCellStyle.Font = New Font("Consolas", 8, FontStyle.Regular)
            dgv.RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            dgv.RowHeadersVisible = False
            dgv.RowHeadersWidth = "55"

            ' Modifyng Columns
            dgv.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

            ' Disabling user's ability to resize column heights.
            dgv.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing

            ' Visible column headers
            dgv.ColumnHeadersVisible = True


            ' Set the alternate rows default style to the DataGridView.AlternatingRowsDefaultCellStyle property.
            Dim dgvStyle As New DataGridViewCellStyle With {
                .BackColor = Color.GreenYellow
            }
            dgv.AlternatingRowsDefaultCellStyle = dgvStyle

            ' Only columns that already exist are adjusted, so this must run after the DataSource
            ' is set.
            For Each ColmnHeader As DataGridViewColumn In dgv.Columns
                If ColmnHeader.Name.ToLower = "id" Then
                    ColmnHeader.Width = 30
                End If
                If ColmnHeader.Name.ToLower = "username" Then
                    ColmnHeader.Width = 85
                End If
                ' Email receives a width here but is hidden further down, so in practice the
                ' hidden state applies.
                If ColmnHeader.Name.ToLower = "email" Then
                    ColmnHeader.Width = 120
                End If
                If ColmnHeader.Name.ToLower = "status" Then
                    ColmnHeader.Width = 20
                End If
                If ColmnHeader.Name.ToLower = "status" Then
                    ColmnHeader.HeaderText = "st"
                End If
                If ColmnHeader.Name.ToLower = "password" Then
                    ColmnHeader.Visible = False
                End If
                If ColmnHeader.Name.ToLower = "email" Then
                    ColmnHeader.Visible = False
                End If
                If ColmnHeader.Name.ToLower = "role" Then
                    ColmnHeader.Visible = False
                End If
                If ColmnHeader.Name.ToLower = "lastaccess" Then
                    ColmnHeader.Visible = False
                End If
                If ColmnHeader.Name.ToLower = "laststatus" Then
                    ColmnHeader.Visible = False
                End If
                If ColmnHeader.Name.ToLower = "lastipaddr" Then
                    ColmnHeader.Visible = False
                End If
                If ColmnHeader.Name.ToLower = "roleid" Then
                    ColmnHeader.Visible = False
                End If
                If ColmnHeader.Name.ToLower = "emailconfirmed" Then
                    ColmnHeader.Visible = False
                End If
                If ColmnHeader.Name.ToLower = "clientslist" Then
                    ColmnHeader.Visible = False
                End If

            Next
            dgv.ClearSelection()
            dgv.Refresh()
        Catch ex As Exception

        End Try
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles BtnDefaultJWT.Click
        CreateDefaultJWTParameters()
    End Sub

    Sub CreateDefaultJWTParameters()
        Try
            System.IO.Directory.CreateDirectory(mPathWEBAPI & "Cfg")
            System.IO.Directory.CreateDirectory(mPathWEBAPI & "Data")

            JwtCfgData.JWT_AUDIENCE_TOKEN = "https://localhost"
            JwtCfgData.JWT_ISSUER_TOKEN = "https://localhost"
            JwtCfgData.JWT_SECRET_KEY = GenerateRandomBytesToHex(64)
            JwtCfgData.JWT_SQLITE_PASSWORD = "YOUR_SQLITE_PASSWORD"
            JwtCfgData.JWT_SQL_SERVER = Dns.GetHostName.ToString & "\SQLExpress,1433"
            JwtCfgData.JWT_EXPIRE_MINUTES = 5
            JwtCfgData.API_KEY = GenerateRandomBytesToHex(40)

            Dim newJson As String = JsonConvert.SerializeObject(JwtCfgData, Formatting.Indented).ToString

            Using MyFile As New StreamWriter(mStrJWTParametersFile, False)
                MyFile.Write(newJson)
            End Using

            ReadCFGData()

            Getusers()

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' A header click (RowIndex -1) clears and disables the editor. Otherwise the cells are read by
    ''' fixed index, so the bound table's column order must match the positions used below.
    ''' </summary>
    Private Sub DgvUsers_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles DgvUsers.CellClick
        If e.RowIndex = -1 Then
            Clrdata(GrpBoxUsers.Controls)
            DgvUsers.ClearSelection()
            TxbSta(GrpBoxUsers.Controls, False)
            DgvUsers.ClearSelection()
            Exit Sub
        End If

        If DgvUsers.CurrentCell.RowIndex < 0 Then
            Exit Sub
        End If

        ' The id is zero-padded to five characters, so 42 is shown as "00042".
        TxbUserID.Text = DgvUsers.Rows(e.RowIndex).Cells(0).Value.ToString.PadLeft(5, "0")
        TxbUserName.Text = DgvUsers.Rows(e.RowIndex).Cells(1).Value.ToString
        TxbName.Text = DgvUsers.Rows(e.RowIndex).Cells(2).Value.ToString
        TxbEmail.Text = DgvUsers.Rows(e.RowIndex).Cells(4).Value.ToString
        Dim lastAccess As Date = DgvUsers.Rows(e.RowIndex).Cells(7).Value

        LblLast.Text = "Ultimo Acceso: " & lastAccess.ToString("yyyy/MM/dd HH:mm:ss")
        LblStatus.Text = "Ultimo Tkn Status: " & DgvUsers.Rows(e.RowIndex).Cells(8).Value.ToString
        LblIpAddr.Text = "Ultimo IpAddr: " & DgvUsers.Rows(e.RowIndex).Cells(9).Value.ToString

        CboRoles.Text = DgvUsers.Rows(e.RowIndex).Cells(5).Value.ToString

        ' The cell text becomes a CheckState: "1" gives Checked, "0" gives Unchecked, and "2"
        ' gives Indeterminate.
        ChkStatus.CheckState = CInt(DgvUsers.Rows(e.RowIndex).Cells(6).Value.ToString)
        ChkEmailConfirmed.CheckState = CInt(DgvUsers.Rows(e.RowIndex).Cells(11).Value.ToString)
        mClientsList = DgvUsers.Rows(e.RowIndex).Cells(12).Value.ToString
        ' Any non-empty client list checks ChkClientsList, and an empty one leaves it unchecked.
        If String.IsNullOrEmpty(mClientsList) = True Then
            ChkClientsList.Checked = False
        Else
            ChkClientsList.Checked = True
        End If
        TxbRolId.Text = DgvUsers.Rows(e.RowIndex).Cells(10).Value.ToString

        ' The editors are enabled first, and then the username is locked because it identifies the
        ' user being edited. mStrUsername keeps its trimmed value for later actions.
        TxbSta(GrpBoxUsers.Controls, True)
        TxbUserName.Enabled = False
        BtnUpdate.Enabled = True
        BtnResetPass.Enabled = True
        BtnSaveUsr.Enabled = False
        BtnDel.Enabled = True
        BtnTokens.Enabled = True
        BtnChangePass.Enabled = True
        BtnClientsList.Enabled = True

        ErrorProvider1.Clear()
        mStrUsername = TxbUserName.Text.Trim
        TxbName.Select()

    End Sub

    ''' <summary>
    ''' Resets the buttons to the no-selection state, leaving only Add New enabled, and blanks the
    ''' status labels before clearing the controls.
    ''' </summary>
    Public Sub Clrdata(ctlcol As Control.ControlCollection)
        ErrorProvider1.Clear()

        BtnAddNew.Enabled = True
        BtnUpdate.Enabled = False
        BtnResetPass.Enabled = False
        BtnSaveUsr.Enabled = False
        BtnDel.Enabled = False
        BtnTokens.Enabled = False
        BtnChangePass.Enabled = False
        LblLast.Text = String.Empty
        LblIpAddr.Text = String.Empty
        LblStatus.Text = String.Empty
        BtnClientsList.Enabled = False

        ClearData(ctlcol)
    End Sub

    ''' <summary>
    ''' Recursively clears text boxes and unchecks check boxes, and descends into any other control.
    ''' Combo boxes are left as they are. The four excluded names are compared case-sensitively. The
    ''' grid selection is cleared again at every level of recursion.
    ''' </summary>
    Sub ClearData(ctlcol As Control.ControlCollection)
        For Each Ctrl As Control In ctlcol
            If TypeOf (Ctrl) Is TextBox Then ' el valor del control es el texto
                If CType(Ctrl, TextBox).Name <> "txbOldPass" And CType(Ctrl, TextBox).Name <> "txbNewPass" And CType(Ctrl, TextBox).Name <> "txbRetypePass" And CType(Ctrl, TextBox).Name <> "TxbCurrentUser" Then
                    CType(Ctrl, TextBox).Clear()
                End If
            ElseIf TypeOf (Ctrl) Is CheckBox Then
                CType(Ctrl, CheckBox).Checked = False
            ElseIf Not Ctrl.Controls Is Nothing OrElse Ctrl.Controls.Count <> 0 Then
                ClearData(Ctrl.Controls)
            End If
        Next Ctrl
        DgvUsers.ClearSelection()
    End Sub

    ''' <summary>
    ''' Enables or disables text boxes, combo boxes and check boxes recursively. The text-box
    ''' exclusions differ from ClearData: TxbPass is skipped here, and TxbCurrentUser is not.
    ''' </summary>
    Sub TxbSta(ctlcol As Control.ControlCollection, bol As Boolean)
        For Each Ctrl As Control In ctlcol
            If TypeOf (Ctrl) Is TextBox Then ' el valor del control es el texto
                If CType(Ctrl, TextBox).Name <> "txbOldPass" And CType(Ctrl, TextBox).Name <> "txbNewPass" And CType(Ctrl, TextBox).Name <> "txbRetypePass" And CType(Ctrl, TextBox).Name <> "TxbPass" Then
                    CType(Ctrl, TextBox).Enabled = bol
                End If
            ElseIf TypeOf (Ctrl) Is ComboBox Then
                CType(Ctrl, ComboBox).Enabled = bol
            ElseIf TypeOf (Ctrl) Is CheckBox Then
                If CType(Ctrl, CheckBox).Name <> "ChkAccessControl" And CType(Ctrl, CheckBox).Name <> "ChkSwagModels" Then
                    CType(Ctrl, CheckBox).Enabled = bol
                End If
            ElseIf Not Ctrl.Controls Is Nothing OrElse Ctrl.Controls.Count <> 0 Then
                TxbSta(Ctrl.Controls, bol)
            End If
        Next Ctrl
    End Sub

    Private Sub BtnClear_Click(sender As Object, e As EventArgs) Handles BtnClear.Click
        Clrdata(GrpBoxUsers.Controls)
    End Sub

    Private Sub BtnAddNew_Click(sender As Object, e As EventArgs) Handles BtnAddNew.Click
        ' The controls are enabled before they are cleared. The defaults below then preselect an
        ' active user with the first role and role id 1.
        TxbSta(GrpBoxUsers.Controls, True)
        ClearData(GrpBoxUsers.Controls)
        BtnUpdate.Enabled = False
        BtnSaveUsr.Enabled = True
        BtnDel.Enabled = False
        BtnResetPass.Enabled = False
        BtnTokens.Enabled = False
        BtnChangePass.Enabled = False
        BtnClientsList.Enabled = False
        LblLast.Text = String.Empty
        LblIpAddr.Text = String.Empty
        LblStatus.Text = String.Empty
        ChkStatus.Checked = True
        CboRoles.SelectedIndex = 0
        TxbRolId.Text = "1"
        TxbUserName.Focus()
    End Sub

    Private Sub BtnSave_Click(sender As Object, e As EventArgs) Handles BtnSaveUsr.Click
        ' The editor is reset, locked and the grid reloaded only after a successful insert. On
        ' failure the entries stay so they can be corrected.
        If SQLiteSaveUser() Then
            Clrdata(GrpBoxUsers.Controls)
            TxbSta(GrpBoxUsers.Controls, False)
            Getusers()
        End If
    End Sub

    ''' <summary>
    ''' Inserts the user and selects last_insert_rowid in one batch, so ExecuteScalar returns the
    ''' new row id and a nonzero value counts as success. Any exception is shown and returns False.
    ''' </summary>
    Function SQLiteSaveUser() As Boolean

        SQLiteSaveUser = False

        Try

            Dim ConnString As New SQLiteConnection
            Dim Cmd As New SQLiteCommand
            ConnString = New SQLiteConnection With {
                .ConnectionString = strSQLiteConnString
            }
            Using Cmd
            Using ConnString
            ConnString.Open()
            Cmd.Connection = ConnString

            Cmd.CommandText = "
INSERT INTO users (username, name, password, email, role, status, roleId) VALUES
(@username, @name, @password, @email, @role, @status, @roleId);
select last_insert_rowid();"

            ' The username is trimmed and lower-cased, so " Admin " is stored as "admin".
            Cmd.Parameters.AddWithValue("@username", TxbUserName.Text.Trim.ToLower)
            Cmd.Parameters.AddWithValue("@name", TxbName.Text.Trim)
            ' Every new user gets the SHA256 hash of the same initial password.
            Cmd.Parameters.AddWithValue("@password", SimpleHash.ComputeHash("123456", "SHA256", Nothing))
            Cmd.Parameters.AddWithValue("@email", TxbEmail.Text.Trim)
            Cmd.Parameters.AddWithValue("@role", CboRoles.Text)
            ' CheckState converts to its number, so Checked is stored as 1 and Unchecked as 0.
            Cmd.Parameters.AddWithValue("@status", CInt(ChkStatus.CheckState))
            ' Non-numeric role id text makes CInt throw, and the Catch then reports it and returns
            ' False.
            Cmd.Parameters.AddWithValue("@roleId", CInt(TxbRolId.Text))

            Dim nRegs As Integer = CInt(Cmd.ExecuteScalar)

            If Not nRegs = 0 Then
                SQLiteSaveUser = True
            End If
            ConnString.Close()
            End Using
            End Using

        Catch ex As Exception
            SQLiteSaveUser = False
            MsgBox(ex.Message)
        End Try

    End Function

End Class
