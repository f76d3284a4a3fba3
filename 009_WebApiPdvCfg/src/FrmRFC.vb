' A form loads two catalog tables from a local SQLite database and shows one at a time in a single
' grid. On load, LoadData must finish before LoadRegimenFiscal binds the grid, so the field
' already holds the filled table. The two buttons then swap the grid's DataSource between the
' cached tables without querying again. Each swap rebinds the grid and runs dgvFormat, which
' styles it and adjusts columns by name.
Imports log4net
Imports Newtonsoft.Json
Imports System.Data.SQLite
Imports System.ComponentModel
Imports System.Runtime.CompilerServices

Public Class FrmRFC
    ''' <summary>
    ''' Both cache fields start as empty tables, so binding never receives Nothing even if LoadData
    ''' fails.
    ''' </summary>
    Dim _dtRegimenFiscal As DataTable = New DataTable
    Dim _dtUsoCfdi As DataTable = New DataTable
    ''' <summary>
    ''' The handler is Async Sub, so awaiting LoadData keeps the UI responsive while the queries
    ''' run. LoadData catches its own errors, so binding always happens afterward.
    ''' </summary>
    Private Async Sub FrmRFC_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Await LoadData()
        LoadRegimenFiscal()
    End Sub

    Public Sub LoadRegimenFiscal()
        ' The grid is cleared and formatted, then bound and formatted again. Only the second pass
        ' sees the columns generated from the table, so the per-column rules depend on it.
        Me.DGVPdv.DataSource = Nothing
        'mod Dgv
        Call dgvFormat(Me.DGVPdv)

        'relleno con datasource
        Me.DGVPdv.DataSource = _dtRegimenFiscal

        'mod Dgv
        Call dgvFormat(Me.DGVPdv)
    End Sub

    Public Sub LoadUsoCFDI()
        Me.DGVPdv.DataSource = Nothing
        'mod Dgv
        Call dgvFormat(Me.DGVPdv)
        'relleno con datasource
        Me.DGVPdv.DataSource = _dtUsoCfdi

        'mod Dgv
        Call dgvFormat(Me.DGVPdv)
    End Sub

    ''' <summary>
    ''' Column rules match on the lowercased column name, so "ID" and "id" are treated alike, and
    ''' names that match no rule keep their defaults. Any exception ends the method silently,
    ''' leaving the formatting partly applied.
    ''' </summary>
    Public Sub dgvFormat(ByVal dgv As DataGridView)
        'agregados los formatos a los controles DataGridView
        Try
            dgv.ReadOnly = True
            dgv.AllowUserToAddRows = False

            'seleccionar fila completa
            dgv.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            'seleccion simple de fila
            dgv.MultiSelect = False
            dgv.AllowUserToResizeColumns = True
            dgv.AllowUserToResizeRows = False

            dgv.AdvancedCellBorderStyle.Left = DataGridViewAdvancedCellBorderStyle.Single
            dgv.AdvancedCellBorderStyle.Right = DataGridViewAdvancedCellBorderStyle.Single

            dgv.AdvancedCellBorderStyle.Bottom = DataGridViewAdvancedCellBorderStyle.None
            dgv.AdvancedCellBorderStyle.Top = DataGridViewAdvancedCellBorderStyle.None

            dgv.RowTemplate.ReadOnly = True
            dgv.RowTemplate.Height = 20
            dgv.RowTemplate.Resizable = DataGridViewTriState.False

            'modificacion fuente
            dgv.RowsDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            dgv.RowsDefaultCellStyle.Font = New Font("Consolas", 8, FontStyle.Regular)

            'modificacion encabezado de fila
            dgv.RowHeadersDefaultCellStyle.Font = New Font("Consolas", 8, FontStyle.Regular)
            dgv.RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            dgv.RowHeadersVisible = False '//  se oculta la cabecera de las filas //
            dgv.RowHeadersWidth = "55"

            'modificacion encabezado principal
            dgv.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            dgv.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
            dgv.ColumnHeadersVisible = True

            'agregamos estilo alterno
            Dim style As New DataGridViewCellStyle()
            style.BackColor = Color.GreenYellow
            dgv.AlternatingRowsDefaultCellStyle = style

            'modificamos los encabezados de las columnas
            For Each col As DataGridViewColumn In dgv.Columns
                ' For example, a column named "Id" first gets width 30 and is then hidden by the
                ' later "id" check.
                If col.Name.ToLower() = "id" Then
                    col.Width = 30
                End If

                If col.Name.ToLower() = "sucursal" Then
                    col.Width = 35
                End If

                If col.Name.ToLower() = "descripcion" Then
                    col.Width = 180
                End If

                If col.Name.ToLower() = "url" Then
                    col.Width = 290
                End If

                If col.Name.ToLower() = "sucursal" Then
                    col.HeaderText = "suc"
                End If

                If col.Name.ToLower() = "id" Then
                    col.Visible = False
                End If

                If col.Name.ToLower() = "date" Then
                    col.Visible = False
                End If

                If col.Name.ToLower() = "sistema" Then
                    col.HeaderText = "sis"
                End If

                If col.Name.ToLower() = "sistema" Then
                    col.Width = 20
                End If

                If col.Name.ToLower() = "generar" Then
                    col.HeaderText = "gen"
                End If

                If col.Name.ToLower() = "generar" Then
                    col.Width = 30
                End If

                If col.Name.ToLower() = "reporte" Then
                    col.Width = 195
                End If

                If col.Name.ToLower() = "reporte" Then
                    col.ReadOnly = True
                End If
            Next

            'autoajustar columnas con el texto de la celda
            dgv.AutoResizeColumns()
            dgv.ClearSelection()
            dgv.Refresh()
        Catch ex As Exception
            Exit Sub
        End Try
    End Sub

    Private Sub BtnUsoCFDI_Click(sender As Object, e As EventArgs) Handles BtnUsoCFDI.Click
        LoadUsoCFDI()
    End Sub

    Private Sub BtnRegimenFiscal_Click(sender As Object, e As EventArgs) Handles BtnRegimenFiscal.Click
        LoadRegimenFiscal()
    End Sub

    ''' <summary>
    ''' Each query uses its own connection. The adapter opens and closes that connection itself, and
    ''' Task.Run moves the blocking Fill off the UI thread. Vars.strSQLQuery is a shared field, so
    ''' it keeps the last query text after this runs.
    ''' </summary>
    Public Async Function LoadData() As Task
        Try

            Dim dtRegimenFiscal As New DataTable
            Dim dtUsoCfdi As New DataTable

            Vars.strSQLQuery = "SELECT * FROM c_RegimenFiscal"

            Using sqLiteConnection As New SQLiteConnection(Vars.mStrSQLiteDataDBConnString)
                Dim regimenAdapter As New SQLiteDataAdapter(Vars.strSQLQuery, sqLiteConnection)
                ' Fill returns the number of rows loaded, hence Func(Of Integer). That count is
                ' not used.
                Await Task.Run(New Func(Of Integer)(Function() regimenAdapter.Fill(dtRegimenFiscal)))
            End Using

            Vars.strSQLQuery = "SELECT * FROM c_UsoCFDI"

            Using sqLiteConnection As New SQLiteConnection(Vars.mStrSQLiteDataDBConnString)
                Dim usoCfdiAdapter As New SQLiteDataAdapter(Vars.strSQLQuery, sqLiteConnection)
                Await Task.Run(New Func(Of Integer)(Function() usoCfdiAdapter.Fill(dtUsoCfdi)))
            End Using

            ' Both fields are replaced only after both queries succeed, so an error in either one
            ' leaves both caches as they were.
            _dtUsoCfdi = SubsFunc_Generic.Trim_Datatable(dtUsoCfdi)
            _dtRegimenFiscal = SubsFunc_Generic.Trim_Datatable(dtRegimenFiscal)

        Catch ex As Exception
            ' The error text is shown in a message box and the method returns normally, so the
            ' caller goes on to bind the earlier, possibly empty, table.
            MessageBox.Show(ex.Message)


        End Try
    End Function


End Class
