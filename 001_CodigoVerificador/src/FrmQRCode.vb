' Lists every account from the PdvCta table and the sale date from PdvPrm in the BDPdv database,
' then turns a clicked account into a numeric ticket string shown as a QR code or a Code 128
' barcode. leersql loads the data without blocking the form and stores the sale date in dtFec. The
' cell click handler reads the row's values by column position and builds the ticket from dtFec,
' so a load must finish before a click gives a real date. The ticket is copied to the clipboard
' and kept in mStrTicket, and UpdateFrmPlus opens or refreshes FrmPlus once the P key has set
' bolCnt.
Imports System.Data.SqlClient
Public Class FrmQRCode
    Dim dtBDPdv As New DataTable
    Dim dtTickets As New DataTable
    ''' <summary>
    ''' Sale date read from PdvPrm by leersql. Until a read succeeds it holds DateTime.MinValue, so
    ''' a ticket built before then carries the date "01010001".
    ''' </summary>
    Dim dtFec As DateTime = Nothing
    ''' <summary>
    ''' True while leersql runs. A second call made during that time returns at once instead of
    ''' being queued.
    ''' </summary>
    Dim bolLeyendo As Boolean = False
    Private Sub FrmBarCode_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Index 1 selects the QR code. leersql is Async Sub, so Load returns before any data is in
        ' the grid.
        CboCode.SelectedIndex = 1
        leersql()
    End Sub
    ''' <summary>
    ''' Called both before and after the grid is bound, so the second call can size the columns to
    ''' the loaded data. Any exception is swallowed.
    ''' </summary>
    Sub dgvFormat(ByVal dgv As DataGridView)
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
            dgv.RowTemplate.Resizable = DataGridViewTriState.False
            dgv.RowsDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            dgv.RowsDefaultCellStyle.Font = New System.Drawing.Font("Consolas", 8, FontStyle.Regular)
            dgv.RowHeadersDefaultCellStyle.Font = New System.Drawing.Font("Consolas", 8, FontStyle.Regular)
            dgv.RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            dgv.RowHeadersVisible = False
            dgv.RowHeadersWidth = "55"
            dgv.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            dgv.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
            dgv.ColumnHeadersVisible = True
            Dim estiloFilaPar_1 As New DataGridViewCellStyle With {
                .BackColor = Color.White
            }
            ' Rows alternate between green-yellow and white.
            dgv.RowsDefaultCellStyle.BackColor = Color.GreenYellow
            dgv.AlternatingRowsDefaultCellStyle = estiloFilaPar_1
            dgv.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells
            dgv.AutoResizeColumns()
            dgv.ClearSelection()
            dgv.Refresh()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Every label is cleared first, so a row with null cells shows no values left over from the
    ''' previous row.
    ''' </summary>
    Private Sub DataGridView1_CellClick(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewCellEventArgs) Handles DataGridView1.CellClick
        LblCon.Text = String.Empty
        LblFolio.Text = String.Empty
        LblSubTotal.Text = String.Empty
        LblIva.Text = String.Empty
        LblTotal.Text = String.Empty
        LblPropina.Text = String.Empty
        LblFecha.Text = String.Empty
        TxbCode.Text = String.Empty
        LblStatus.Text = String.Empty
        Dim dtFecCta As DateTime = Nothing
        ' A RowIndex of -1 is a click on a column header.
        If e.RowIndex <> -1 Then
            If DataGridView1.CurrentCell.RowIndex >= 0 Then
                ' Cell indexes are positions in dtBDPdv. Cell 0 is the added id column, and the
                ' PdvCta columns follow in the order SELECT * returns them.
                If Not IsDBNull(DataGridView1.Rows(e.RowIndex).Cells(3).Value) Then
                    dtFecCta = CDate(DataGridView1.Rows(e.RowIndex).Cells(3).Value)
                End If
                If Not IsDBNull(DataGridView1.Rows(e.RowIndex).Cells(1).Value) Then
                    LblCon.Text = CStr(DataGridView1.Rows(e.RowIndex).Cells(1).Value)
                End If
                If Not IsDBNull(DataGridView1.Rows(e.RowIndex).Cells(16).Value) Then
                    LblFolio.Text = CStr(DataGridView1.Rows(e.RowIndex).Cells(16).Value)
                End If
                If Not IsDBNull(DataGridView1.Rows(e.RowIndex).Cells(11).Value) Then
                    LblSubTotal.Text = CDec(DataGridView1.Rows(e.RowIndex).Cells(11).Value).ToString("#,###,##0.0000")
                End If
                If Not IsDBNull(DataGridView1.Rows(e.RowIndex).Cells(12).Value) Then
                    LblIva.Text = CDec(DataGridView1.Rows(e.RowIndex).Cells(12).Value).ToString("#,###,##0.0000")
                End If
                If Not IsDBNull(DataGridView1.Rows(e.RowIndex).Cells(25).Value) Then
                    LblPropina.Text = CDec(DataGridView1.Rows(e.RowIndex).Cells(25).Value).ToString("#,###,##0.0000")
                End If
                ' The total is subtotal plus IVA, with null cells counted as zero through CellDec.
                ' The tip (Propina) is not part of it.
                LblTotal.Text = (CellDec(DataGridView1.Rows(e.RowIndex).Cells(11).Value) + CellDec(DataGridView1.Rows(e.RowIndex).Cells(12).Value)).ToString("#,###,##0.0000")

                ' If cell 3 is null, dtFecCta keeps DateTime.MinValue and the label shows
                ' "01010001".
                LblFecha.Text = dtFecCta.ToString("ddMMyyyy")
                ' A null status maps to -1. A null or any value other than 0 or 1 leaves the
                ' status label empty.
                Select Case CInt(If(IsDBNull(DataGridView1.Rows(e.RowIndex).Cells(24).Value), -1, DataGridView1.Rows(e.RowIndex).Cells(24).Value))
                    Case 0
                        LblStatus.Text = "Cuenta Abierta"
                    Case 1
                        LblStatus.Text = "Cuenta Cerrada"
                End Select
                ' A null account number becomes an empty string and pads to "000000". Account 123
                ' gives "000123", and values longer than six digits are not cut.
                Dim pdvCtaCon As String = DataGridView1.Rows(e.RowIndex).Cells(1).Value.ToString.PadLeft(6, "0"c)
                ' Uses the sale date from PdvPrm, not the row's own date shown in LblFecha.
                Dim pdvCFecVta As String = dtFec.ToString("ddMMyyyy")
                ' Example: subtotal 100.50 plus IVA 16.08 is 116.58, formatted as "0000000116.58"
                ' and reduced to "000000011658". The sign is dropped by Math.Abs.
                Dim pdvCTot As String = Math.Abs(CellDec(DataGridView1.Rows(e.RowIndex).Cells(11).Value) + CellDec(DataGridView1.Rows(e.RowIndex).Cells(12).Value)).ToString("0000000000.00").Replace(".", "")
                ' With the values above and a sale date of 5 March 2024, the ticket is "000123" +
                ' "05032024" + "000000011658".
                Dim Ticket As String = pdvCtaCon + pdvCFecVta + pdvCTot
                TxbCode.Text = Ticket
                If CboCode.SelectedIndex = 0 Then
                    MakeBarCode(Ticket)
                ElseIf CboCode.SelectedIndex = 1 Then
                    MakeQRCode(Ticket)
                End If
                ' Clipboard access can throw when another process holds it. The error is ignored
                ' so the code is still shown.
                Try
                    My.Computer.Clipboard.SetText(Ticket)
                Catch ex As Exception
                End Try
                ' Stored so UpdateFrmPlus can check that a numeric ticket exists.
                mStrTicket = Ticket
                UpdateFrmPlus("p")
            Else
                TxbCode.Clear()
            End If
        Else
            TxbCode.Clear()
        End If
    End Sub
    ''' <summary>
    ''' Code 128 at 300x80 with a margin of 1. Because PureBarcode is False, the text is printed
    ''' under the bars. On failure the previous image stays.
    ''' </summary>
    Sub MakeBarCode(ByVal ticket As String)
        Try
            Dim BarCodeWriter As New ZXing.BarcodeWriter()
            BarCodeWriter.Options.Height = 80
            BarCodeWriter.Options.Width = 300
            BarCodeWriter.Options.PureBarcode = False
            BarCodeWriter.Options.Margin = 1
            BarCodeWriter.Format = ZXing.BarcodeFormat.CODE_128
            Dim bm As Bitmap = BarCodeWriter.Write(ticket)
            PictureBox1.Image = bm
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Square 150x150 QR code with no margin and no text.
    ''' </summary>
    Sub MakeQRCode(ByVal ticket As String)
        Try
            Dim BarCodeWriter As New ZXing.BarcodeWriter()
            BarCodeWriter.Options.Height = 150
            BarCodeWriter.Options.Width = 150
            BarCodeWriter.Options.PureBarcode = True
            BarCodeWriter.Options.Margin = 0
            BarCodeWriter.Format = ZXing.BarcodeFormat.QR_CODE
            Dim bm As Bitmap = BarCodeWriter.Write(ticket)
            PictureBox1.Image = bm
        Catch ex As Exception
        End Try
    End Sub
    Private Sub TxbCode_DoubleClick(sender As Object, e As EventArgs) Handles TxbCode.DoubleClick
        If Not String.IsNullOrEmpty(TxbCode.Text.Trim) Then My.Computer.Clipboard.SetText(TxbCode.Text.Trim)
    End Sub

    Private Sub DataGridView1_ColumnWidthChanged(sender As Object, e As DataGridViewColumnEventArgs) Handles DataGridView1.ColumnWidthChanged

    End Sub

    ''' <summary>
    ''' Redraws the current ticket in the newly chosen format. When no ticket is shown yet, as
    ''' during Load, nothing is drawn.
    ''' </summary>
    Private Sub CboCode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CboCode.SelectedIndexChanged
        If Not String.IsNullOrEmpty(TxbCode.Text) Then
            If CboCode.SelectedIndex = 0 Then
                MakeBarCode(TxbCode.Text)
            ElseIf CboCode.SelectedIndex = 1 Then
                MakeQRCode(TxbCode.Text)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Pressing P sets bolCnt, and this form never clears it. From then on every row click also
    ''' runs UpdateFrmPlus.
    ''' </summary>
    Private Sub FrmBarCode_KeyDown(sender As Object, e As KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.P Then
            bolCnt = True
            UpdateFrmPlus("p")
        End If
    End Sub
    ''' <summary>
    ''' Acts only when the key is "p" in either case, bolCnt is set, and both the text box and
    ''' mStrTicket are numeric. An open FrmPlus is brought forward and reloaded. Otherwise the
    ''' default FrmPlus instance is shown.
    ''' </summary>
    Sub UpdateFrmPlus(key As String)
        If key.ToLower = "p" Then
            If bolCnt = True Then
                If IsNumeric(TxbCode.Text) Then
                    If IsNumeric(mStrTicket) Then
                        Dim collection As System.Windows.Forms.FormCollection = Application.OpenForms
                        If collection.OfType(Of FrmPlus).Any Then
                            collection("FrmPlus").Activate()
                            FrmPlus.loadDTPlusPagos()
                        Else
                            Dim FrmPlus_1 As FrmPlus = My.Forms.FrmPlus
                            FrmPlus_1.Show()
                        End If
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Double-clicking the code image reloads all data and resets the format to QR.
    ''' </summary>
    Private Sub PictureBox1_DoubleClick(sender As Object, e As EventArgs) Handles PictureBox1.DoubleClick
        CboCode.SelectedIndex = 1
        leersql()
    End Sub
    ''' <summary>
    ''' Treats DBNull as 0 so sums over nullable cells don't throw.
    ''' </summary>
    Private Function CellDec(ByVal v As Object) As Decimal
        If IsDBNull(v) Then Return 0D
        Return CDec(v)
    End Function
    Async Sub leersql()
        If bolLeyendo Then Exit Sub
        bolLeyendo = True
        Dim sWatchConnection, sWatchQuery, sWatchData As Stopwatch
        sWatchConnection = New Stopwatch
        sWatchQuery = New Stopwatch
        sWatchData = New Stopwatch
        Try
            ' New tables replace the old ones. The grid stays bound to the old table until it is
            ' rebound below.
            dtBDPdv = New DataTable
            dtTickets = New DataTable
            ' Added before Fill, so id becomes column 0 and shifts every PdvCta column one
            ' position right.
            Dim dcId As New DataColumn With {
                .DataType = Type.GetType("System.Int32"),
                .ColumnName = "id",
                .AutoIncrement = True,
                .AutoIncrementSeed = 1,
                .AutoIncrementStep = 1
            }
            dtBDPdv.Columns.Add(dcId)
            sWatchConnection.Start()
            Using sqlConn = New SqlConnection("Server=" & mStrSqlBDPdv & ";uid=" & uid & ";pwd=" & pwd & ";database=BDPdv")
                Using Cmd = New SqlClient.SqlCommand("SELECT * FROM PdvCta ORDER BY PdvCta_Con ASC", sqlConn)
                    Cmd.CommandType = CommandType.Text
                    Using DataAdapter As SqlDataAdapter = New SqlDataAdapter(Cmd)
                        ' Fill runs on a worker thread and opens and closes the connection itself.
                        ' The code after the Await runs on the UI thread again, so the grid and
                        ' labels can be updated.
                        Await Task.Run(Function() DataAdapter.Fill(dtBDPdv))
                    End Using
                End Using
            End Using
            ' This query runs synchronously on the UI thread. If PdvPrm has several rows, the last
            ' one read wins. If it has none, dtFec and LblFecVta keep their previous values.
            Using sqlConn = New SqlConnection("Server=" & mStrSqlBDPdv & ";uid=" & uid & ";pwd=" & pwd & ";database=BDPdv")
                Using Cmd = New SqlClient.SqlCommand("SELECT PdvPrm_FecVta FROM PdvPrm", sqlConn)
                    Cmd.CommandType = CommandType.Text
                    sqlConn.Open()
                    Using sdr As SqlDataReader = Cmd.ExecuteReader
                        If sdr.HasRows = True Then
                            While sdr.Read
                                dtFec = CDate(sdr(0))
                            End While
                            LblFecVta.Text = dtFec.ToString("dd/MM/yyyy")
                        End If
                    End Using
                    sqlConn.Close()
                End Using
            End Using
            ' Removes the prefix so headers read "Con" and so on. Column positions are not
            ' changed.
            For Each column As DataColumn In dtBDPdv.Columns
                column.ColumnName = column.ColumnName.Replace("PdvCta_", "")
            Next
            ' t1 covers both queries and the renaming. t3 covers binding and formatting the grid.
            sWatchConnection.Stop()
            sWatchQuery.Start()
            sWatchQuery.Stop()
            sWatchData.Start()
            DataGridView1.DataSource = Nothing
            dgvFormat(DataGridView1)
            DataGridView1.DataSource = dtBDPdv
            dgvFormat(DataGridView1)
            sWatchData.Stop()
            ' The image is cleared because no row is selected after a reload.
            PictureBox1.Image = Nothing
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            ' Runs even after an error, so later reloads are not blocked. Clearing TxbCode also
            ' makes UpdateFrmPlus do nothing until a row is clicked again.
            bolLeyendo = False
            TxbCode.Clear()
            ' Each time is in milliseconds, formatted with thousands separators and padded to 10
            ' characters.
            LblTime.Text = String.Concat("t1: ", sWatchConnection.ElapsedMilliseconds.ToString("#,##0").PadLeft(10), "   t2: ", sWatchQuery.ElapsedMilliseconds.ToString("#,##0").PadLeft(10), "   t3: ", sWatchData.ElapsedMilliseconds.ToString("#,##0").PadLeft(10))
        End Try
    End Sub
End Class
