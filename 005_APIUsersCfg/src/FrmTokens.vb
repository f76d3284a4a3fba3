' Windows form that lists rows of the SQLite tokens table in a grid, lets the user narrow them by
' user id and active status, and can set the status of tokens to 0. GetTokens loads tokens and
' users on background threads and binds tokens through the shared BindingSource bsData. It also
' fills the user combo with an extra All row of id 0. The checkbox and combo handlers only rebuild
' bsData.Filter from the combo's text, while Reset_Tokens writes to the database and then calls
' GetTokens to reload. When the UTC box is checked, the cell formatting handler shows dates in
' local time.
Imports System.ComponentModel
Imports System.IO
Imports System.Data.SQLite

Public Class FrmTokens

    ''' <summary>
    ''' Sits between the token table and the grid, so filters apply to the loaded rows without a new
    ''' query; GetTokens replaces its data source on each load.
    ''' </summary>
    Private ReadOnly bsData As New BindingSource
    ''' <summary>
    ''' User list with the added All row, bound to CboUsers and replaced on each load.
    ''' </summary>
    Private dtUsers As New DataTable
    ''' <summary>
    ''' User id to preselect after each load; 0 means all users with no filter.
    ''' </summary>
    Private ReadOnly intUserID As Integer

    ''' <summary>
    ''' The type argument is stored as the user id to preselect.
    ''' </summary>
    Sub New(Optional ByVal type As Integer = 0)

        ' Esta llamada es exigida por el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        intUserID = type

    End Sub

    Private Sub FrmTokens_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' Setting these can raise their CheckedChanged handlers: ChkAll's does nothing while the
        ' combo is still empty, and ChkUtc's calls GetTokens if the box was unchecked, so
        ' GetTokens may run more than once here.
        ChkAll.Checked = True
        ChkUtc.Checked = True
        GetTokens()

    End Sub

    ''' <summary>
    ''' Applies grid layout and per-column widths, headers and formats by column name, so it only
    ''' affects columns that already exist; GetTokens calls it again after binding for that reason.
    ''' Any exception is swallowed.
    ''' </summary>
    Sub DGVTokensFormat()

        Try

            With DGVTokens
                .ReadOnly = True
                .AllowUserToAddRows = False
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                .MultiSelect = False
                .AllowUserToResizeColumns = True
                .AllowUserToResizeRows = False

                'Borders
                .AdvancedCellBorderStyle.Left = DataGridViewAdvancedCellBorderStyle.Single
                .AdvancedCellBorderStyle.Right = DataGridViewAdvancedCellBorderStyle.Single
                .AdvancedCellBorderStyle.Bottom = DataGridViewAdvancedCellBorderStyle.None
                .AdvancedCellBorderStyle.Top = DataGridViewAdvancedCellBorderStyle.None

                'Row default Style
                .RowTemplate.ReadOnly = False
                .RowTemplate.Height = 20 ' Compact or larger height
                .RowTemplate.Resizable = DataGridViewTriState.False

                .RowsDefaultCellStyle.Font = New Font("Consolas", 8, FontStyle.Regular)
                .RowHeadersDefaultCellStyle.Font = New Font("Consolas", 8, FontStyle.Regular)
                .RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                .RowHeadersVisible = False
                .RowHeadersWidth = "55"

                'Column Header Style
                .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

                .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
                .ColumnHeadersVisible = True

                ' Alternating Row Style
                Dim AlternateCellStyle As New DataGridViewCellStyle With {
                    .BackColor = Color.GreenYellow
                }
                .AlternatingRowsDefaultCellStyle = AlternateCellStyle

                ' Custom Column Style
                For Each c As DataGridViewColumn In .Columns

                    ' Columns are matched by name; a column whose name matches none of these keeps
                    ' the default style.
                    If c.Name = "id" Then
                        c.HeaderText = "#"
                    End If
                    If c.Name = "id" Then
                        c.Width = 54
                    End If
                    If c.Name = "id" Then
                        c.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    End If

                    If c.Name = "userid" Then
                        c.HeaderText = "id"
                    End If
                    If c.Name = "userid" Then
                        c.Width = 20
                    End If
                    If c.Name = "userid" Then
                        c.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    End If

                    If c.Name = "ipaddr" Then
                        c.Width = 100
                    End If
                    If c.Name = "ipaddr" Then
                        c.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    End If

                    If c.Name = "refresh_token" Then
                        c.Width = 220
                    End If

                    If c.Name = "status" Then
                        c.Width = 20
                    End If
                    If c.Name = "status" Then
                        c.HeaderText = "st"
                    End If
                    If c.Name = "status" Then
                        c.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                    End If

                    If c.Name = "date" Then
                        c.Width = 130
                    End If
                    If c.Name = "date" Then
                        ' The format string only applies to DateTime values, which the
                        ' CellFormatting handler may first convert to local time.
                        c.ValueType = GetType(System.DateTime)
                    End If
                    If c.Name = "date" Then
                        c.DefaultCellStyle.Format = "yyyy/MM/dd HH:mm:ss"
                    End If
                    If c.Name = "date" Then
                        c.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    End If

                Next

                ' Layout
                .ClearSelection()
                .Refresh()
            End With

        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' Rebuilds the filter from the id shown in the combo, as described in GetTokens; for the All
    ''' id 0 the result is "status = 1 " when checked, or an empty filter that shows every row when
    ''' unchecked.
    ''' </summary>
    Private Sub ChkAll_CheckedChanged(sender As Object, e As EventArgs) Handles ChkAll.CheckedChanged

        ' Skips filtering before GetTokens has filled the combo, as happens when Load sets ChkAll.
        If CboUsers.Items.Count > 0 Then

            Dim s_filter, s_and As String
            Dim userid As String = CboUsers.Text

            Select Case userid
                Case "0"
                    s_and = String.Empty
                Case Else
                    s_and = "AND userid = " & userid
            End Select

            If ChkAll.Checked Then
                s_filter = "status = 1 " & s_and
            Else
                s_filter = s_and.Replace("AND ", "")
            End If

            bsData.Filter = s_filter

        End If

    End Sub

    ''' <summary>
    ''' Same filter rules as the ChkAll handler, but first shows the selected username in
    ''' TxbUsername, because the combo's value is the username while its text is the id.
    ''' </summary>
    Private Sub CboUsers_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CboUsers.SelectedIndexChanged

        If CboUsers.Items.Count > 0 Then

            Dim s_filter, s_and As String
            Dim userid As String = CboUsers.SelectedValue.ToString

            TxbUsername.Text = userid

            userid = CboUsers.Text.ToString

            Select Case userid

                Case "0"
                    s_and = String.Empty
                Case Else
                    s_and = "AND userid = " & userid
            End Select

            If ChkAll.Checked Then
                s_filter = "status = 1 " & s_and
            Else
                s_filter = s_and.Replace("AND ", "")
            End If

            bsData.Filter = s_filter

        End If

    End Sub

    ''' <summary>
    ''' When ChkUtc is checked, dates are taken as UTC: an Unspecified value is stamped UTC and
    ''' converted, so a stored 12:00 shows as 14:00 in a UTC+2 zone; Local values are left as they
    ''' are. Only the displayed value changes.
    ''' </summary>
    Private Sub DGVTokens_CellFormatting(ByVal sender As System.Object, ByVal e As System.Windows.Forms.DataGridViewCellFormattingEventArgs) Handles DGVTokens.CellFormatting

        If ChkUtc.Checked Then
            If TypeOf e.Value Is Date Then
                Dim dte As Date = CDate(e.Value)
                Select Case dte.Kind
                    Case DateTimeKind.Unspecified
                        e.Value = DateTime.SpecifyKind(dte, DateTimeKind.Utc).ToLocalTime
                    Case DateTimeKind.Utc
                        e.Value = dte.ToLocalTime
                End Select
            End If
        End If

    End Sub

    Private Sub BtnDel_Click(sender As Object, e As EventArgs) Handles BtnDel.Click

        Reset_Tokens()

    End Sub

    ''' <summary>
    ''' Sets status to 0 on every token when All is selected, or only on the selected user's tokens,
    ''' then reloads.
    ''' </summary>
    Sub Reset_Tokens()

        Dim OraSQLite As SQLiteConnection = Nothing
        Dim OraQuery As New SQLiteCommand
        Dim OraSql As String = String.Empty

        Try

            OraSQLite = New SQLiteConnection With {
                .ConnectionString = Vars.strSQLiteConnString
            }

            OraSQLite.Open()

            OraQuery.Connection = OraSQLite

            If CboUsers.Text = "0" Then
                OraSql = "UPDATE tokens SET status = '0'"
            Else
                OraSql = "UPDATE tokens SET status = '0' WHERE userid = @userid"
            End If

            ' The parameter is added in both cases but only read by the WHERE form; CInt throws on
            ' non-numeric combo text, which lands in the Catch with the SQL shown.
            OraQuery.Parameters.Add("@userid", DbType.Int32)

            OraQuery.Parameters("@userid").Value = CInt(CboUsers.Text)

            OraQuery.CommandText = OraSql
            OraQuery.ExecuteNonQuery()

            OraSQLite.Close()

            ' Reloading makes the grid and the filter reflect the new statuses.
            GetTokens()

        Catch ex As Exception

            MsgBox("Error durante actualizacion de tablas" + vbCrLf + OraSql + vbCrLf + ex.Message)

        Finally

            OraQuery.Dispose()
            ' The connection is Nothing if creating it failed, hence the check.
            If OraSQLite IsNot Nothing Then OraSQLite.Dispose()

        End Try

    End Sub

    Private Sub ChkUtc_CheckedChanged(sender As Object, e As EventArgs) Handles ChkUtc.CheckedChanged

        GetTokens()

    End Sub

    ''' <summary>
    ''' Async Sub, so the fills run off the UI thread; after each Await the code resumes on the UI
    ''' thread, where the grid, combo and bindings are changed. Read errors show a message, other
    ''' errors are swallowed.
    ''' </summary>
    Async Sub GetTokens()

        Try
            ' The database file is checked by path, but the connection uses the separate
            ' connection string.
            If File.Exists(WebApi_VarsSubsFunc.mStrSQLiteDBFile) Then
                Try
                    Dim dtTokens As New DataTable
                    Dim strOraSql As String = "SELECT * from tokens ORDER By id ASC;"
                    Using OraSQLite As New SQLiteConnection(Vars.strSQLiteConnString)

                        Dim OraAdapter As New SQLiteDataAdapter(strOraSql, OraSQLite)
                        ' Fill opens and closes the connection itself, so no explicit Open is
                        ' needed.
                        Await Task.Run(Function() OraAdapter.Fill(dtTokens))

                        bsData.DataSource = Nothing
                        bsData.DataSource = dtTokens

                        ' Unbinding clears the old columns; the second format call after rebinding
                        ' styles the new ones.
                        DGVTokens.DataSource = Nothing
                        DGVTokensFormat()

                        DGVTokens.DataSource = bsData
                        DGVTokensFormat()

                        Dim dtNewUsers As New DataTable
                        strOraSql = "SELECT id, username from users ORDER by id;"

                        OraAdapter = New SQLiteDataAdapter(strOraSql, OraSQLite)
                        Await Task.Run(Function() OraAdapter.Fill(dtNewUsers))

                        ' The All row with id 0 is added last and moved first by the id sort when
                        ' real ids are above 0; ToTable copies that sorted order for the combo.
                        Dim Row As DataRow = dtNewUsers.NewRow()
                        Row("id") = 0
                        Row("username") = "All"
                        dtNewUsers.Rows.Add(Row)

                        dtNewUsers.DefaultView.Sort = "id ASC"
                        dtUsers = dtNewUsers.DefaultView.ToTable

                        ' The combo displays ids and holds usernames as values, so every filter
                        ' and update reads CboUsers.Text as the user id.
                        CboUsers.DisplayMember = "id"
                        CboUsers.ValueMember = "username"
                        CboUsers.DataSource = dtUsers
                        CboUsers.SelectedIndex = 0

                        TxbUsername.Text = CboUsers.SelectedValue.ToString

                        ' Text is set to the requested id and read back below to build the filter.
                        CboUsers.Text = intUserID
                        Dim strUser As String = CboUsers.Text

                        ' With id 0 each reload unchecks ChkAll and clears the filter, so every
                        ' token of every user is shown.
                        If intUserID = 0 Then
                            ChkAll.Checked = False
                            bsData.Filter = Nothing
                        Else
                            ' For user 3 this gives "status = 1 AND userid = 3" when checked and
                            ' "userid = 3" when unchecked, as in the checkbox handlers.
                            bsData.Filter = If(ChkAll.Checked, "status = 1 AND ", "") & "userid = " & strUser
                        End If

                    End Using
                Catch ex As Exception
                    MsgBox("Error durante lectura de tablas" + vbCrLf + ex.Message)
                End Try
            End If
        Catch ex As Exception
        End Try

    End Sub

End Class
