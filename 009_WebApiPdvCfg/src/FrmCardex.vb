''' <summary>
''' A Windows form that reads rows from a local SQLite database into a grid in one of two modes
''' chosen at construction: mode 0 shows the ordersRequest table and mode 1 shows the cardex table.
''' Load picks the mode, and GetRequests or GetLog fills a fresh DataTable on a worker thread, binds
''' it through its BindingSource, and styles the grid with DGVTokensFormat before and after binding.
''' While the grid paints, the CellFormatting handler shows date cells whose kind is Unspecified or
''' Utc as local time.
''' </summary>
Public Class FrmCardex
    Dim bsOrders As New BindingSource
    Dim bsCardex As New BindingSource
    Dim dtOrders As New DataTable
    Dim dtCardex As New DataTable
    ''' <summary>
    ''' Despite its name, this holds the mode passed to the constructor: 0 means orders, 1 means
    ''' cardex, and any other value leaves the grid empty because Load and CellFormatting match
    ''' neither case.
    ''' </summary>
    Dim intUserID As Integer
    ''' <summary>
    ''' The argument is stored as intUserID; the default of 0 opens the orders view.
    ''' </summary>
    Public Sub New(Optional type As Integer = 0)
        ' Llamada necesaria para el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        intUserID = type

    End Sub

    ''' <summary>
    ''' Only Load starts a query, so the mode must be set in the constructor and cannot change
    ''' later.
    ''' </summary>
    Private Sub FrmTokens_Load(sender As Object, e As EventArgs) Handles Me.Load
        Select Case intUserID
            Case 0
                Call GetRequests()
            Case 1
                Call GetLog()
        End Select
    End Sub

    ''' <summary>
    ''' Styles are set by column name, and the names match the SQL aliases of both queries; a name
    ''' not found in the current table is skipped.
    ''' </summary>
    Sub DGVTokensFormat()
        Try
            DGVTokens.ReadOnly = True
            DGVTokens.AllowUserToAddRows = False
            DGVTokens.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            DGVTokens.MultiSelect = False
            DGVTokens.AllowUserToResizeColumns = True
            DGVTokens.AllowUserToResizeRows = False

            DGVTokens.AdvancedCellBorderStyle.Left = DataGridViewAdvancedCellBorderStyle.[Single]
            DGVTokens.AdvancedCellBorderStyle.Right = DataGridViewAdvancedCellBorderStyle.[Single]
            DGVTokens.AdvancedCellBorderStyle.Bottom = DataGridViewAdvancedCellBorderStyle.None
            DGVTokens.AdvancedCellBorderStyle.Top = DataGridViewAdvancedCellBorderStyle.None


            ' Setting ReadOnly on the row template does not override the grid-level ReadOnly set
            ' above, so cells stay uneditable.
            DGVTokens.RowTemplate.ReadOnly = False
            DGVTokens.RowTemplate.Height = 20
            DGVTokens.RowTemplate.Resizable = DataGridViewTriState.False

            DGVTokens.RowsDefaultCellStyle.Font = New System.Drawing.Font("Consolas", 8.0!, System.Drawing.FontStyle.Regular)
            DGVTokens.RowHeadersDefaultCellStyle.Font = New System.Drawing.Font("Consolas", 8.0!, System.Drawing.FontStyle.Regular)
            DGVTokens.RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            DGVTokens.RowHeadersVisible = False
            DGVTokens.RowHeadersWidth = "55"

            DGVTokens.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            DGVTokens.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing

            DGVTokens.ColumnHeadersVisible = True

            Dim alternateCellStyle As New DataGridViewCellStyle()
            alternateCellStyle.BackColor = Color.GreenYellow
            DGVTokens.AlternatingRowsDefaultCellStyle = alternateCellStyle

            For Each col As DataGridViewColumn In DGVTokens.Columns
                If col.Name = "id" Then col.HeaderText = "#"
                If col.Name = "id" Then col.Width = 54
                If col.Name = "id" Then col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                If col.Name = "userid" Then col.HeaderText = "id"
                If col.Name = "userid" Then col.Width = 20
                If col.Name = "userid" Then col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                If col.Name = "username" Then col.Width = 60

                If col.Name = "ipaddr" Then col.Width = 100
                If col.Name = "ipaddr" Then col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                If col.Name = "status" Then col.Width = 40
                If col.Name = "status" Then col.HeaderText = "st"
                If col.Name = "status" Then col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

                If col.Name = "method" Then col.Width = 40
                If col.Name = "method" Then col.HeaderText = "meth"
                If col.Name = "method" Then col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

                If col.Name = "statusMsg" Then col.Width = 180

                If col.Name = "requestUri" Then col.Width = 220

                If col.Name = "body" Then col.Width = 300

                If col.Name = "ordenWeb" Then col.Width = 60
                If col.Name = "ordenWeb" Then col.HeaderText = "ordenWeb"
                If col.Name = "ordenWeb" Then col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                If col.Name = "ordenPdv" Then col.Width = 60
                If col.Name = "ordenPdv" Then col.HeaderText = "ordenPdv"
                If col.Name = "ordenPdv" Then col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                If col.Name = "folioPaypal" Then col.Width = 120

                ' ValueType and Format only take effect for real DateTime values; SQLite
                ' datetime() returns text, which would otherwise show as stored.
                If col.Name = "fecha" Then col.Width = 130
                If col.Name = "fecha" Then col.ValueType = GetType(Date)
                If col.Name = "fecha" Then col.DefaultCellStyle.Format = "yyyy/MM/dd HH:mm:ss"
                If col.Name = "fecha" Then col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                If col.Name = "fechaWeb" Then col.Width = 130
                If col.Name = "fechaWeb" Then col.ValueType = GetType(Date)
                If col.Name = "fechaWeb" Then col.DefaultCellStyle.Format = "yyyy/MM/dd HH:mm:ss"
                If col.Name = "fechaWeb" Then col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                If col.Name = "fechaPdv" Then col.Width = 130
                If col.Name = "fechaPdv" Then col.ValueType = GetType(Date)
                If col.Name = "fechaPdv" Then col.DefaultCellStyle.Format = "yyyy/MM/dd HH:mm:ss"
                If col.Name = "fechaPdv" Then col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                If col.Name = "msg" Then col.Width = 200
            Next
            ' Any exception in this block is caught and ignored, so a failed style setting leaves
            ' the grid partly formatted with no message.
            DGVTokens.ClearSelection()
            DGVTokens.Refresh()
        Catch ex As Exception
        Finally
        End Try
    End Sub

    Private Sub DGVTokens_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles DGVTokens.CellFormatting
        Select Case intUserID
            Case 0
                ' In mode 0, indexes 1, 3 and 5 are fecha, fechaWeb and fechaPdv; null and DBNull
                ' cells are skipped so CDate is not given them.
                If (e.ColumnIndex = 1 OrElse e.ColumnIndex = 3 OrElse e.ColumnIndex = 5) AndAlso e.Value IsNot Nothing AndAlso Not IsDBNull(e.Value) Then
                    Dim dt As DateTime = CDate(e.Value)
                    Select Case dt.Kind
                        Case DateTimeKind.Unspecified
                            ' A value with no kind is treated as UTC before conversion; in a zone
                            ' six hours behind UTC, 18:00 stored is shown as 12:00.
                            dt = DateTime.SpecifyKind(dt, DateTimeKind.Utc)
                            e.Value = dt.ToLocalTime
                        Case DateTimeKind.Utc
                            e.Value = dt.ToLocalTime
                    End Select
                End If
            Case 1
                ' In mode 1, only index 1 (fecha) is converted, and unlike mode 0 there is no null
                ' or DBNull check before CDate.
                If e.ColumnIndex = 1 Then
                    Dim dt As DateTime = CDate(e.Value)
                    Select Case dt.Kind
                        Case DateTimeKind.Unspecified
                            dt = DateTime.SpecifyKind(dt, DateTimeKind.Utc)
                            e.Value = dt.ToLocalTime
                        Case DateTimeKind.Utc
                            e.Value = dt.ToLocalTime
                    End Select
                End If
        End Select
        ' This catch-all converts any remaining DateTime value; values converted above already
        ' have Local kind and fall through both cases unchanged, so nothing is shifted twice.
        If TypeOf e.Value Is DateTime Then
            Dim dt As DateTime = CDate(e.Value)
            Select Case dt.Kind
                Case DateTimeKind.Unspecified
                    dt = DateTime.SpecifyKind(dt, DateTimeKind.Utc)
                    e.Value = dt.ToLocalTime
                Case DateTimeKind.Utc
                    e.Value = dt.ToLocalTime
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Async Sub means the caller does not wait; the code after Await runs back on the UI thread,
    ''' which allows the grid updates.
    ''' </summary>
    Public Async Sub GetRequests()
        ' A new table each time keeps a repeat call from appending rows to the previous result.
        Me.dtOrders = New DataTable
        Try
            ' If the database file is still missing after this call, the method exits without a
            ' message and the grid keeps whatever it showed before.
            Call CreateSQLiteDatabase(False)
            If Not System.IO.File.Exists(mStrSQLiteDataDBFile) Then
                Exit Sub
            End If
            Try
                ' webDate and pdvFec are read as Unix seconds and turned into UTC text by
                ' 'unixepoch'; rows come oldest first by date.
                Dim sql As String = "SELECT " & _
                    "request_id as id, " & _
                    "datetime(date) as fecha, " & _
                    "webOrder as ordenWeb, " & _
                    "datetime(webDate, 'unixepoch') as fechaWeb, " & _
                    "pdvCta as ordenPdv, " & _
                    "datetime(pdvFec, 'unixepoch') as fechaPdv, " & _
                    "status, " & _
                    "msg, " & _
                    "userid, " & _
                    "username, " & _
                    "ipaddr, " & _
                    "folioPaypal " & _
                    "from ordersRequest " & _
                    "ORDER By date ASC;"
                Using SQLiteConn As New SQLite.SQLiteConnection(mStrSQLiteDataDBConnString)
                    Dim da As New SQLite.SQLiteDataAdapter(sql, SQLiteConn)
                    ' Fill runs off the UI thread so the form stays responsive while the table
                    ' loads.
                    Await Task.Run(Function() da.Fill(Me.dtOrders))
                    ' Clearing the binding first makes the BindingSource rebind to the new table
                    ' instead of keeping state from the old one.
                    bsOrders.DataSource = Nothing
                    bsOrders.DataSource = Me.dtOrders
                    DGVTokens.DataSource = Nothing
                    Call DGVTokensFormat()
                    DGVTokens.DataSource = bsOrders
                    Call DGVTokensFormat()
                End Using
            Catch ex As Exception
                ' Query or binding errors are shown to the user; errors before this point reach
                ' the outer Catch and are ignored.
                MessageBox.Show(ex.Message)

            End Try
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Same flow as GetRequests, but it reads the cardex table into dtCardex and binds through
    ''' bsCardex.
    ''' </summary>
    Public Async Sub GetLog()
        Me.dtCardex = New DataTable
        Try
            Call CreateSQLiteDatabase(False)
            If Not System.IO.File.Exists(mStrSQLiteDataDBFile) Then

                Exit Sub

            End If
            Try
                ' Only fecha is converted by datetime(); the other columns are returned as stored.
                Dim sql As String = "SELECT " & _
                    "id, " & _
                    "datetime(date) as fecha, " & _
                    "requestUri, " & _
                    "method, " & _
                    "status, " & _
                    "statusMsg, " & _
                    "ipaddr, " & _
                    "userid, " & _
                    "username, " & _
                    "body " & _
                    "from cardex " & _
                    "ORDER By date ASC;"
                Using SQLiteConn As New SQLite.SQLiteConnection(mStrSQLiteDataDBConnString)
                    Dim da As New SQLite.SQLiteDataAdapter(sql, SQLiteConn)
                    ' The table is filled on a worker thread, then bound on the UI thread after
                    ' the Await, as in GetRequests.
                    Await Task.Run(Function() da.Fill(Me.dtCardex))
                    bsCardex.DataSource = Nothing
                    bsCardex.DataSource = Me.dtCardex
                    DGVTokens.DataSource = Nothing
                    Call DGVTokensFormat()
                    DGVTokens.DataSource = bsCardex
                    Call DGVTokensFormat()
                End Using
            Catch ex As Exception
                MessageBox.Show(ex.Message)

            End Try
        Catch ex As Exception

        End Try
    End Sub


End Class
