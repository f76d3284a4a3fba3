' Shows two grids for one ticket: rows from a content table and from a payments table that share a
' key cut from mStrTicket, read from one of two databases chosen by mQrCode. Load starts
' loadDTPlusPagos, which builds the key and queries both tables over one connection. It then
' strips the table prefixes from the column names, binds each table through its binding source and
' styles each grid with dgvFormat. Closing the form sets the shared bolCnt flag to False.
Imports System.ComponentModel
Imports System.Data
Imports System.Data.SqlClient
Imports System.Runtime.CompilerServices

Public Class FrmPlus
    Private Sub FrmPlus_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        loadDTPlusPagos()
    End Sub
    ''' <summary>
    ''' Makes the grid read-only with single full-row selection and alternating green and white
    ''' rows, then sorts by the first column. Any exception is ignored, so a half-styled grid still
    ''' shows.
    ''' </summary>
    Sub dgvFormat(dgv As DataGridView)
        Try
            With dgv

                .ReadOnly = True
                .AllowUserToAddRows = False
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect
                .MultiSelect = False
                .AllowUserToResizeColumns = True
                .AllowUserToResizeRows = False
                .AdvancedCellBorderStyle.Left = DataGridViewAdvancedCellBorderStyle.Single
                .AdvancedCellBorderStyle.Right = DataGridViewAdvancedCellBorderStyle.Single
                .AdvancedCellBorderStyle.Bottom = DataGridViewAdvancedCellBorderStyle.None
                .AdvancedCellBorderStyle.Top = DataGridViewAdvancedCellBorderStyle.None
                .RowTemplate.ReadOnly = True
                .RowTemplate.Height = 20
                .RowTemplate.Resizable = DataGridViewTriState.False
                .RowsDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                .RowsDefaultCellStyle.Font = New Font("Consolas", 8, FontStyle.Regular)
                .RowHeadersDefaultCellStyle.Font = New Font("Consolas", 8, FontStyle.Regular)
                .RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                .RowHeadersVisible = False
                .RowHeadersWidth = "55"
                .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
                .ColumnHeadersVisible = True
                With New DataGridViewCellStyle
                    .BackColor = Color.GreenYellow
                End With
                Dim defaultStyle = New DataGridViewCellStyle With {
                        .BackColor = Color.White
                    }
                ' With the alternating style below, even-indexed rows show green yellow and odd
                ' ones white.
                .RowsDefaultCellStyle.BackColor = Color.GreenYellow
                .AlternatingRowsDefaultCellStyle() = defaultStyle
                .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
                .AutoResizeColumns()
                ' The first call comes with no data source, so there are no columns and the sort
                ' is skipped. After binding, this sort replaces the query's ORDER BY with the
                ' first column's order.
                If .Columns.Count > 0 Then
                    .Sort(.Columns(0), ListSortDirection.Ascending)
                End If
                .ClearSelection()
                .Refresh()
            End With
        Catch ex As Exception

        End Try
    End Sub
    Private Sub FrmPlus_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        bolCnt = False
    End Sub
    ''' <summary>
    ''' Load starts this without waiting, so the window opens before the data arrives. Any exception
    ''' leaves the grids unbound and shows its message.
    ''' </summary>
    Public Async Sub loadDTPlusPagos()
        Dim scx As String
        Dim strSQL As String
        Dim strSQLp As String
        Dim strClave As String
        Try
            If mQrCode Then
                scx = "Server=" & mStrSqlBDPdv & ";uid=" & uid & ";pwd=" & pwd & ";database=BDPdv"
                ' The first six characters go through CInt, so "000123" becomes the key "123" and
                ' the title "Contenido Pointer 123". A non-numeric prefix throws into the catch.
                strClave = CStr(CInt(mStrTicket.Substring(0, 6)))
                strSQL = "SELECT * FROM PdvCdx WHERE PdvCdx_Ptr = @Clave ORDER BY PdvCdx_Cve ASC"
                strSQLp = "SELECT * FROM PdvPag WHERE PdvPag_Ptr = @Clave  ORDER BY PdvPag_Con ASC"
                Me.Text = "Contenido Pointer " & CInt(mStrTicket.Substring(0, 6))
            Else
                scx = "Server=" & mStrSqlBDWeb & ";uid=" & uid & ";pwd=" & pwd & ";database=BDWeb"
                ' Characters 3 to 8 are kept as text with their leading zeros, e.g. "000456",
                ' while the title shows 456.
                strClave = mStrTicket.Substring(3, 6)
                strSQL = "SELECT * FROM WebCdx WHERE WebCdx_Fol = @Clave ORDER BY WebCdx_Reg ASC"
                strSQLp = "SELECT * FROM WebPag WHERE WebPag_Fol = @Clave  ORDER BY WebPag_Reg ASC"
                Me.Text = "Contenido Folio " & CInt(mStrTicket.Substring(3, 6))
            End If

            ' New tables on each call, so a reload never appends to old rows.
            dtPlus = New DataTable
            dtPagos = New DataTable
            Using con As New SqlConnection(scx)
            Await con.OpenAsync()

            Dim adapter = New SqlDataAdapter(strSQL, con)
            adapter.SelectCommand.Parameters.AddWithValue("@Clave", strClave)
            ' Fill runs on a worker thread, and after the await the code resumes on the UI thread,
            ' so the binding below happens there.
            Await Task.Run(Function() adapter.Fill(dtPlus))
            ' The connection is closed here and reopened for the second query, so one connection
            ' object serves both reads inside the Using.
            con.Close()
            dtPlus = Trim_Datatable(dtPlus)
            For Each column As DataColumn In dtPlus.Columns
                ' Both prefixes are removed whichever branch ran, e.g. "PdvCdx_Cve" becomes "Cve",
                ' so the headers read the same for both databases.
                column.ColumnName = column.ColumnName.Replace("PdvCdx_", "").Replace("WebCdx_", "")
            Next
            bsPlus.DataSource = dtPlus


            Await con.OpenAsync()
            Dim adapter1 = New SqlDataAdapter(strSQLp, con)
            adapter1.SelectCommand.Parameters.AddWithValue("@Clave", strClave)
            Await Task.Run(Function() adapter1.Fill(dtPagos))

            con.Close()
            End Using
            dtPagos = Trim_Datatable(dtPagos)
            For Each column As DataColumn In dtPagos.Columns
                column.ColumnName = column.ColumnName.Replace("PdvPag_", "").Replace("WebPag_", "")
            Next
            bsPagos.DataSource = dtPagos
            ' Unbinding first drops the old columns before the new table's columns are generated.
            DgvPlus.DataSource = Nothing
            dgvFormat(DgvPlus)
            DgvPlus.DataSource = bsPlus
            dgvFormat(DgvPlus)
            DgvPagos.DataSource = Nothing
            dgvFormat(DgvPagos)
            DgvPagos.DataSource = bsPagos
            dgvFormat(DgvPagos)
            DgvPagos.Refresh()
            DgvPlus.Refresh()

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try
    End Sub
End Class
