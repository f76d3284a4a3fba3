' A form that reads one of two sets of database tables into in-memory DataTables and shows them,
' one at a time, in the single grid DGVPdv. The constructor's type value decides the set. With 0,
' the Load event fills four point-of-sale tables (PdvPlu, PdvPos, PdvEmp, PdvTpo). With any other
' value, it fills the users, giftcard and rewards_card tables of BDApp. Each Load* method rebinds
' the grid to its field and restyles it through dgvFormat, and the visible buttons call only the
' Load* methods whose tables were filled.
Imports System.Data.SqlClient

Public Class FrmPdvData
    ''' <summary>
    ''' Each table receives the rows of one SELECT and stays in memory for the form's lifetime, so
    ''' switching views re-reads nothing from the database.
    ''' </summary>
    Private dtPOS As New DataTable
    Private dtEmp As New DataTable
    Private dtPlu As New DataTable
    Private dtTpo As New DataTable
    Private dtUsers As New DataTable
    Private dtGiftcards As New DataTable
    Private dtRewards As New DataTable

    ''' <summary>
    ''' 0 selects the point-of-sale tables and any other value selects BDApp; it is fixed by the
    ''' constructor and read only in the Load event.
    ''' </summary>
    Private ReadOnly intType As Integer

    Public Sub New(Optional ByVal type As Integer = 0)
        InitializeComponent()
        Me.intType = type
    End Sub

    Public Sub LoadPlus()
        ' Unbinding and formatting first drops the previous table's generated columns, so the
        ' second dgvFormat call sizes only the new table's columns.
        DGVPdv.DataSource = Nothing
        dgvFormat(DGVPdv)

        ' The field is read at call time, so this binds the table that Trim_Datatable assigned
        ' after loading, not the one created at construction.
        DGVPdv.DataSource = dtPlu
        dgvFormat(DGVPdv)
    End Sub

    Public Sub LoadPOS()
        DGVPdv.DataSource = Nothing
        dgvFormat(DGVPdv)

        DGVPdv.DataSource = dtPOS
        dgvFormat(DGVPdv)
    End Sub

    Public Sub LoadEmp()
        DGVPdv.DataSource = Nothing
        dgvFormat(DGVPdv)

        DGVPdv.DataSource = dtEmp
        dgvFormat(DGVPdv)
    End Sub

    Public Sub LoadTpo()
        DGVPdv.DataSource = Nothing
        dgvFormat(DGVPdv)

        DGVPdv.DataSource = dtTpo
        dgvFormat(DGVPdv)
    End Sub

    Public Sub LoadUsers()
        DGVPdv.DataSource = Nothing
        dgvFormat(DGVPdv)

        DGVPdv.DataSource = dtUsers
        dgvFormat(DGVPdv)
    End Sub

    Public Sub LoadGiftcards()
        DGVPdv.DataSource = Nothing
        dgvFormat(DGVPdv)

        DGVPdv.DataSource = dtGiftcards
        dgvFormat(DGVPdv)
    End Sub

    Public Sub LoadRewards()
        DGVPdv.DataSource = Nothing
        dgvFormat(DGVPdv)

        DGVPdv.DataSource = dtRewards
        dgvFormat(DGVPdv)
    End Sub

    ''' <summary>
    ''' Applied after every rebind because AutoResizeColumns must run once the new columns exist.
    ''' Any exception raised while styling is caught and ignored, so a failure leaves the grid as it
    ''' was.
    ''' </summary>
    Public Sub dgvFormat(ByVal dgv As DataGridView)
        Try
            dgv.ReadOnly = True
            dgv.AllowUserToAddRows = False
            dgv.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            dgv.MultiSelect = False
            dgv.AllowUserToResizeColumns = True
            dgv.AllowUserToResizeRows = False
            dgv.AdvancedCellBorderStyle.Left = DataGridViewAdvancedCellBorderStyle.Single
            dgv.AdvancedCellBorderStyle.Right = DataGridViewAdvancedCellBorderStyle.Single
            dgv.AdvancedCellBorderStyle.Bottom = DataGridViewAdvancedCellBorderStyle.None
            dgv.AdvancedCellBorderStyle.Top = DataGridViewAdvancedCellBorderStyle.None
            dgv.RowTemplate.ReadOnly = True
            dgv.RowTemplate.Height = 20
            dgv.RowTemplate.Resizable = DataGridViewTriState.[False]

            dgv.RowsDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            dgv.RowsDefaultCellStyle.Font = New Font("Consolas", 8.0!, FontStyle.Regular)
            dgv.RowHeadersDefaultCellStyle.Font = New Font("Consolas", 8.0!, FontStyle.Regular)
            dgv.RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

            dgv.RowHeadersVisible = False
            ' A string assigned to an Integer property compiles only with implicit conversion, and
            ' yields 55.
            dgv.RowHeadersWidth = "55"
            dgv.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            dgv.ColumnHeadersVisible = True

            Dim st1 As New DataGridViewCellStyle With {
                    .BackColor = Color.GreenYellow
            }
            Dim st2 As New DataGridViewCellStyle With {
                    .BackColor = Color.White
            }
            ' Rows default to GreenYellow and st2 paints every other row White, giving striped
            ' rows.
            dgv.RowsDefaultCellStyle.BackColor = Color.GreenYellow
            dgv.AlternatingRowsDefaultCellStyle = st2
            ' AllCells sizes each column to its widest header or cell, so long values widen the
            ' grid instead of being cut off.
            dgv.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells

            dgv.AutoResizeColumns()
            dgv.ClearSelection()
            dgv.Refresh()

        Catch ex As Exception
        End Try
    End Sub

    Private Sub BtnPlu_Click(sender As Object, e As EventArgs) Handles BtnPlu.Click
        LoadPlus()
    End Sub

    Private Sub BtnEmp_Click(sender As Object, e As EventArgs) Handles BtnEmp.Click
        LoadEmp()
    End Sub

    Private Sub BtnPOS_Click(sender As Object, e As EventArgs) Handles BtnPOS.Click
        LoadPOS()
    End Sub

    Private Sub BtnTpo_Click(sender As Object, e As EventArgs) Handles BtnTpo.Click
        LoadTpo()
    End Sub

    Private Sub BtnUsuarios_Click(sender As Object, e As EventArgs) Handles BtnUsuarios.Click
        LoadUsers()
    End Sub

    Private Sub BtnGiftcards_Click(sender As Object, e As EventArgs) Handles BtnGiftcards.Click
        LoadGiftcards()
    End Sub

    Private Sub BtnRewards_Click(sender As Object, e As EventArgs) Handles BtnRewards.Click
        LoadRewards()
    End Sub

    Private Async Sub FrmPdvData_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Hiding every button first means that, if loading throws, no button points at an unfilled
        ' table before the branch below chooses which ones to show.
        For Each btn As Control In {BtnPOS, BtnEmp, BtnPlu, BtnTpo, BtnUsuarios, BtnGiftcards, BtnRewards}
            btn.Visible = False
        Next
        If Me.intType = 0 Then
            ' The await runs before LoadPlus binds the grid, so the table is complete by then. The
            ' form stays responsive meanwhile because the fills run off the UI thread.
            Await LoadDataPdv()
            LoadPlus()

            Me.BtnPOS.Visible = True
            Me.BtnEmp.Visible = True
            Me.BtnPlu.Visible = True
            Me.BtnTpo.Visible = True
            Me.BtnUsuarios.Visible = False
            Me.BtnGiftcards.Visible = False
            Me.BtnRewards.Visible = False
        Else
            Await LoadBDApp()
            LoadUsers()

            Me.BtnPOS.Visible = False
            Me.BtnEmp.Visible = False
            Me.BtnPlu.Visible = False
            Me.BtnTpo.Visible = False
            Me.BtnUsuarios.Visible = True
            Me.BtnGiftcards.Visible = True
            Me.BtnRewards.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' The four fills run one after another, each on its own connection. If one throws, the later
    ''' tables stay empty and none of the tables is trimmed, but the caller still binds whatever was
    ''' read.
    ''' </summary>
    Public Async Function LoadDataPdv() As Task(Of Boolean)
        Dim Result As Boolean = False
        Try
            Dim DbConn As SqlConnection
            Dim SqlCmd As String

            ' Select PLUs
            SqlCmd = "SELECT * from PdvPlu;"
            ' The adapter opens this closed connection for Fill and closes it afterwards. Using
            ' disposes it only after the awaited fill finishes.
            DbConn = New SqlConnection(mStrBDPdvConn)
            Using (DbConn)
                Dim Adp = New SqlDataAdapter(SqlCmd, DbConn)
                ' Fill runs on a thread-pool thread so the query does not block the UI thread.
                Await Task.Run(Function() Adp.Fill(dtPlu))
            End Using

            ' Select POS
            SqlCmd = "SELECT * from PdvPos;"
            DbConn = New SqlConnection(mStrBDPdvConn)
            Using (DbConn)
                Dim Adp = New SqlDataAdapter(SqlCmd, DbConn)
                Await Task.Run(Function() Adp.Fill(dtPOS))
            End Using


            ' Select Emp
            SqlCmd = "SELECT * from PdvEmp;"
            DbConn = New SqlConnection(mStrBDPdvConn)
            Using (DbConn)
                Dim Adp = New SqlDataAdapter(SqlCmd, DbConn)
                Await Task.Run(Function() Adp.Fill(dtEmp))
            End Using

            ' Select Tipo
            SqlCmd = "SELECT * from PdvTpo;"
            DbConn = New SqlConnection(mStrBDPdvConn)
            Using (DbConn)
                Dim Adp = New SqlDataAdapter(SqlCmd, DbConn)
                Await Task.Run(Function() Adp.Fill(dtTpo))
            End Using

            ' The results replace the fields, so Load* binds the returned tables and not the ones
            ' that Fill wrote into.
            Me.dtEmp = SubsFunc_Generic.Trim_Datatable(Me.dtEmp)
            Me.dtPOS = SubsFunc_Generic.Trim_Datatable(Me.dtPOS)
            Me.dtPlu = SubsFunc_Generic.Trim_Datatable(Me.dtPlu)
            Me.dtTpo = SubsFunc_Generic.Trim_Datatable(Me.dtTpo)

        Catch ex As Exception
            ' The error is shown to the user and not rethrown, so the Load event carries on and
            ' binds an empty or partly filled table.
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return Result
    End Function

    Public Async Function LoadBDApp() As Task(Of Boolean)
        Dim Result As Boolean = False
        Try
            Dim DbConn As SqlConnection
            Dim SqlCmd As String

            ' When BDApp does not exist on that server, nothing is read and no message is shown,
            ' so the grid binds an empty users table.
            If SubsFunc_Generic.CheckDatabaseExists(mStrAppSvrSQL, "BDApp") Then
                ' Select db_users
                SqlCmd = "SELECT * from users;"
                ' The server checked above is given by mStrAppSvrSQL, but the queries use the
                ' separate mStrBDAppConn connection string.
                DbConn = New SqlConnection(mStrBDAppConn)
                Using (DbConn)
                    Dim Adp = New SqlDataAdapter(SqlCmd, DbConn)
                    Await Task.Run(Function() Adp.Fill(dtUsers))
                End Using

                ' Select db_giftcard
                SqlCmd = "SELECT * from giftcard;"
                DbConn = New SqlConnection(mStrBDAppConn)
                Using (DbConn)
                    Dim Adp = New SqlDataAdapter(SqlCmd, DbConn)
                    Await Task.Run(Function() Adp.Fill(dtGiftcards))
                End Using

                ' Select db_rewards_card
                SqlCmd = "SELECT * from rewards_card;"
                DbConn = New SqlConnection(mStrBDAppConn)
                Using (DbConn)
                    Dim Adp = New SqlDataAdapter(SqlCmd, DbConn)
                    Await Task.Run(Function() Adp.Fill(dtRewards))
                End Using


                ' The trim runs only inside the existence check and only after all three fills
                ' succeed.
                Me.dtUsers = SubsFunc_Generic.Trim_Datatable(Me.dtUsers)
                Me.dtGiftcards = SubsFunc_Generic.Trim_Datatable(Me.dtGiftcards)
                Me.dtRewards = SubsFunc_Generic.Trim_Datatable(Me.dtRewards)

            End If
        Catch ex As Exception
            MessageBox.Show(ex.Message, Me.Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try

        Return Result
    End Function

End Class
