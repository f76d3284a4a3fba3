' Shows a branch's tickets read from the WebCta table and draws the selected ticket as a Code 128
' barcode or a QR code. leersql reads every WebCta row asynchronously, builds each ticket string
' from the branch, folio, date and the result of ChecksumEAN13, and binds the rows to the grid.
' Clicking a row fills the labels, draws the code, copies the ticket to the clipboard and stores
' it in mStrTicket. UpdateFrmPlus then opens or refreshes FrmPlus, but only after P has been
' pressed on the form, which sets bolCnt.
Imports System.Data.SqlClient
Imports ZXing
Public Class FrmBarCode
    ''' <summary>
    ''' Selecting index 0 first makes the barcode the default before any row is clicked; the branch
    ''' box is filled from mStrSucursal before leersql uses it to build ticket strings.
    ''' </summary>
    Private Sub FrmBarCode_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        CboCode.SelectedIndex = 0
        TxbSucursal.Text = mStrSucursal
        leersql()
    End Sub
    ''' <summary>
    ''' Applies the grid's look. Column widths match column names case-insensitively, so they take
    ''' effect only once columns exist; leersql calls this before and after binding. Any exception
    ''' is swallowed, leaving the grid as far as it got.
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
            dgv.RowsDefaultCellStyle.Font = New Font("Consolas", 8, FontStyle.Regular)
            dgv.RowHeadersDefaultCellStyle.Font = New Font("Consolas", 8, FontStyle.Regular)
            dgv.RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            dgv.RowHeadersVisible = False
            dgv.RowHeadersWidth = "55"
            dgv.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            dgv.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
            dgv.ColumnHeadersVisible = True
            Dim cs As New DataGridViewCellStyle
            cs.BackColor = Color.GreenYellow
            dgv.AlternatingRowsDefaultCellStyle = cs
            For Each dc As DataGridViewColumn In dgv.Columns
                If dc.Name.ToLower = "id" Then
                    dc.Width = 40
                End If
                If dc.Name.ToLower = "ticket" Then
                    dc.Width = 110
                End If
                If dc.Name.ToLower = "folio" Then
                    dc.Width = 55
                End If
                If dc.Name.ToLower = "fecha" Then
                    dc.Width = 75
                End If
                If dc.Name.ToLower = "subtotal" Then
                    dc.Width = 75
                End If
                If dc.Name.ToLower = "descuento" Then
                    dc.Width = 75
                End If
                If dc.Name.ToLower = "neto" Then
                    dc.Width = 75
                End If
                If dc.Name.ToLower = "iva" Then
                    dc.Width = 75
                End If
                If dc.Name.ToLower = "total" Then
                    dc.Width = 75
                End If
                If dc.Name.ToLower = "propina" Then
                    dc.Width = 75
                End If
                If dc.Name.ToLower = "ptr" Then
                    dc.Width = 45
                End If
                If dc.Name.ToLower = "metodopago" Then
                    dc.Width = 75
                End If
                ' Dates show as year/month/day; this format is set on the column style, so it is
                ' reapplied after each rebind.
                If dc.Name.ToLower = "fecha" Then
                    dc.DefaultCellStyle.Format = "yyyy/MM/dd"
                End If
            Next
            dgv.ClearSelection()
            dgv.Refresh()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Clicking a header gives row index -1, which clears the code box instead of reading cells.
    ''' </summary>
    Private Sub DataGridView1_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellClick
        If e.RowIndex = -1 Then
            TxbCode.Clear()
            Exit Sub
        End If

        If (DataGridView1.CurrentCell.RowIndex >= 0) Then
            ' Cell indices follow the column order that leersql builds: 1 Ticket, 2 Folio, 4 to 9
            ' SubTotal through Propina, 11 MetodoPago. Column 0 (id), 3 (Fecha) and 10 (Ptr) are
            ' not shown in labels.
            Dim ticket As String = DataGridView1.Rows(e.RowIndex).Cells(1).Value
            TxbCode.Text = ticket
            LblFolio.Text = DataGridView1.Rows(e.RowIndex).Cells(2).Value
            ' The format groups thousands and keeps four decimals, so 1234.5 shows as 1,234.5000.
            LblSubTotal.Text = CDec(DataGridView1.Rows(e.RowIndex).Cells(4).Value).ToString("#,###,##0.0000")
            LblDescuento.Text = CDec(DataGridView1.Rows(e.RowIndex).Cells(5).Value).ToString("#,###,##0.0000")
            LblNeto.Text = CDec(DataGridView1.Rows(e.RowIndex).Cells(6).Value).ToString("#,###,##0.0000")
            LblIva.Text = CDec(DataGridView1.Rows(e.RowIndex).Cells(7).Value).ToString("#,###,##0.0000")
            LblTotal.Text = CDec(DataGridView1.Rows(e.RowIndex).Cells(8).Value).ToString("#,###,##0.0000")
            LblPropina.Text = CDec(DataGridView1.Rows(e.RowIndex).Cells(9).Value).ToString("#,###,##0.0000")
            LblMetodoPago.Text = DataGridView1.Rows(e.RowIndex).Cells(11).Value
            ' The combo index decides which image is drawn; CboCode_SelectedIndexChanged redraws
            ' the same text when the choice changes.
            If CboCode.SelectedIndex = 0 Then
                MakeBarCode(ticket)
            ElseIf CboCode.SelectedIndex = 1 Then
                MakeQRCode(ticket)
            End If
            ' Clipboard errors are ignored, so the rest of the click still runs.
            Try
                My.Computer.Clipboard.SetText(ticket)
            Catch ex As Exception

            End Try
            ' mStrTicket must be set before UpdateFrmPlus, which checks that it is numeric.
            mStrTicket = ticket
            UpdateFrmPlus("p")
        Else
            TxbCode.Clear()
        End If

    End Sub
    ''' <summary>
    ''' PureBarcode False lets ZXing print the encoded text under the bars; the 300 by 80 size and
    ''' margin of 1 give a wide, short image. Any writer error leaves the previous image in place.
    ''' </summary>
    Sub MakeBarCode(ticket As String)
        Try
            Dim writer As New ZXing.BarcodeWriter
            writer.Options.Height = 80
            writer.Options.Width = 300
            writer.Options.PureBarcode = False
            writer.Options.Margin = 1
            writer.Format = ZXing.BarcodeFormat.CODE_128
            Dim bm As Bitmap = writer.Write(ticket)
            PictureBox1.Image = bm
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Square 150 by 150 QR image with no margin and no text. As with the barcode, a failed write
    ''' leaves the old image showing.
    ''' </summary>
    Sub MakeQRCode(ticket As String)
        Try
            Dim writer As New ZXing.BarcodeWriter
            writer.Options.Height = 150
            writer.Options.Width = 150
            writer.Options.PureBarcode = True
            writer.Options.Margin = 0
            writer.Format = ZXing.BarcodeFormat.QR_CODE
            Dim bm As Bitmap = writer.Write(ticket)
            PictureBox1.Image = bm
        Catch ex As Exception
        End Try
    End Sub

    Private Sub TxbCode_DoubleClick(sender As Object, e As EventArgs) Handles TxbCode.DoubleClick
        ' Double-clicking copies the trimmed code, and does nothing when the box is empty or holds
        ' only spaces.
        If Not String.IsNullOrEmpty(TxbCode.Text.Trim) Then My.Computer.Clipboard.SetText(TxbCode.Text.Trim)
    End Sub

    Private Sub DataGridView1_ColumnWidthChanged(sender As Object, e As DataGridViewColumnEventArgs) Handles DataGridView1.ColumnWidthChanged
    End Sub

    ''' <summary>
    ''' Enter with a numeric value left-pads it with zeros to three characters, so 7 becomes 007
    ''' while 1234 stays 1234. The value is saved through RegOp.save_regs and the list is reloaded,
    ''' so every ticket string carries the new branch.
    ''' </summary>
    Private Sub TxbSucursal_KeyDown(sender As Object, e As KeyEventArgs) Handles TxbSucursal.KeyDown
        If e.KeyCode = Keys.Enter Then
            If IsNumeric(TxbSucursal.Text) Then
                mStrSucursal = TxbSucursal.Text.PadLeft(3, "0")
                TxbSucursal.Text = mStrSucursal
                RegOp.save_regs()
                leersql()
            End If
        End If
    End Sub

    Private Sub CboCode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CboCode.SelectedIndexChanged
        ' With no code shown there is nothing to redraw.
        If String.IsNullOrEmpty(TxbCode.Text) Then
            Exit Sub
        End If
        If CboCode.SelectedIndex = 0 Then
            MakeBarCode(TxbCode.Text)
        ElseIf CboCode.SelectedIndex = 1 Then
            MakeQRCode(TxbCode.Text)
        End If
    End Sub

    ''' <summary>
    ''' Pressing P arms bolCnt, which UpdateFrmPlus requires, and then runs it for the ticket
    ''' already selected.
    ''' </summary>
    Private Sub FrmBarCode_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.P Then
            bolCnt = True
            UpdateFrmPlus("p")
        End If
    End Sub
    ''' <summary>
    ''' Acts only for key p, with bolCnt set and both the code box and mStrTicket numeric. If a
    ''' FrmPlus is already open, it is activated and asked to reload its payments; otherwise the
    ''' default instance is shown.
    ''' </summary>
    Sub UpdateFrmPlus(key As String)
        If key.ToLower = "p" Then
            If bolCnt Then
                If IsNumeric(TxbCode.Text) Then
                    If IsNumeric(mStrTicket) Then
                        Dim frms As FormCollection = Application.OpenForms
                        If frms.OfType(Of FrmPlus)().Any() Then
                            frms.Item("FrmPlus").Activate()
                            FrmPlus.loadDTPlusPagos()
                        Else
                            Dim p As FrmPlus = My.Forms.FrmPlus
                            p.Show()
                        End If
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Load generation counter. Each leersql call takes the next number, so a call that finishes
    ''' after a newer one has started can tell that its data is stale.
    ''' </summary>
    Dim loadGen As Integer
    ''' <summary>
    ''' Reloads the grid. The connection and fill run asynchronously, conversion of rows runs on the
    ''' UI thread, and three stopwatches time connect and fill (t1), row building (t2) and binding
    ''' (t3) for LblTime.
    ''' </summary>
    Async Sub leersql()
        Dim stwC As New Stopwatch
        Dim stwG As New Stopwatch
        Dim stwF As New Stopwatch
        'Leer la base 
        Dim strSerie As String = String.Empty
        Dim strFolio As String = String.Empty
        Dim strTicket As String = String.Empty
        Dim strMedico As String = String.Empty
        Dim strSubtotal As String = String.Empty
        Dim strDescuento As String = String.Empty
        Dim strNeto As String = String.Empty
        Dim strIva As String = String.Empty
        Dim strPropina As String = String.Empty
        Dim strTicketFechaC As String = String.Empty
        Dim strTicketFechaF As String = String.Empty
        Dim strTotal As String = String.Empty
        Dim dtFechaP As Date
        Dim cx As New SqlConnection("Server=" & mStrSqlBDWeb & ";uid=" & uid & ";pwd=" & pwd & ";database=BDWeb")
        Try
            ' The counter is captured before the first Await. When two loads overlap, only the
            ' latest one still matches loadGen after the fill.
            loadGen += 1
            Dim gen As Integer = loadGen
            Dim dtBDWeb As New DataTable
            Dim dtTickets As New DataTable
            ' An auto-increment id starting at 1 numbers the rows in load order; rows pass Nothing
            ' for it so the table assigns the value.
            Dim newID = New DataColumn With {
           .DataType = System.Type.GetType("System.Int32")
        }
            newID.ColumnName = "id"
            newID.AutoIncrement = True
            newID.AutoIncrementSeed = 1
            newID.AutoIncrementStep = 1
            dtTickets.Columns.Add(newID)
            dtTickets.Columns.Add("Ticket", GetType(String))
            dtTickets.Columns.Add("Folio", GetType(String))
            dtTickets.Columns.Add("Fecha", GetType(Date))
            dtTickets.Columns.Add("SubTotal", GetType(Decimal))
            dtTickets.Columns.Add("Descuento", GetType(Decimal))
            dtTickets.Columns.Add("Neto", GetType(Decimal))
            dtTickets.Columns.Add("Iva", GetType(Decimal))
            dtTickets.Columns.Add("Total", GetType(Decimal))
            dtTickets.Columns.Add("Propina", GetType(Decimal))
            dtTickets.Columns.Add("Ptr", GetType(String))
            dtTickets.Columns.Add("MetodoPago", GetType(String))
            stwC.Start()
            Await cx.OpenAsync()
            Dim da = New SqlDataAdapter("SELECT * FROM WebCta ORDER BY WebCta_Fol ASC", cx)
            ' Fill runs on a worker thread so the form stays responsive; the results go into a
            ' local table and reach the grid only after the generation check.
            Await Task.Run(Function() da.Fill(dtBDWeb))
            ' A stale load leaves here, but Finally still closes the connection, clears the code
            ' box and writes the timings.
            If gen <> loadGen Then Exit Sub
            cx.Close()

            dtBDWeb = Trim_Datatable(dtBDWeb)
            stwC.Stop()
            stwG.Start()
            For Each row As Object In dtBDWeb.Rows
                Try
                    ' The date at source column 2 feeds both the Fecha column and the six-digit
                    ' MMddyy series.
                    dtFechaP = CType(row(2), Date)
                    strFolio = row(1).trim
                    strSerie = CType(row(2), Date).ToString("MMddyy").Trim
                    ' Example: branch 7, folio 1234 and a date that formats to six digits give
                    ' 007, then 1234, then those six digits, then whatever ChecksumEAN13 returns
                    ' for folio plus series.
                    strTicket = ChecksumEAN13(strFolio & strSerie)
                    strSubtotal = row(3)
                    strDescuento = row(4)
                    strNeto = row(5)
                    strIva = row(6)
                    strTotal = row(7)
                    strPropina = row(8)
                    ' Source column 0 goes to Ptr and column 13 to MetodoPago. Column 1 is used
                    ' both for the trimmed folio and for the Folio column.
                    strTicketFechaC = row(0)
                    strTicketFechaF = row(13)
                    strMedico = row(1)
                    ' A row that throws during conversion or Add is skipped, so the grid can hold
                    ' fewer rows than the source.
                    dtTickets.Rows.Add(Nothing, mStrSucursal.PadLeft(3, "0") & strFolio & strSerie & strTicket, strMedico, dtFechaP, strSubtotal, strDescuento, strNeto, strIva, strTotal, strPropina, strTicketFechaC, strTicketFechaF)
                Catch ex As System.Exception
                End Try
            Next
            stwG.Stop()
            stwF.Start()
            ' Clearing the DataSource first removes the old columns before the new table binds;
            ' the second dgvFormat call sizes the columns that binding creates.
            DataGridView1.DataSource = Nothing
            dgvFormat(DataGridView1)
            DataGridView1.DataSource = dtTickets
            dgvFormat(DataGridView1)
            stwF.Stop()
            ' The old image is dropped because it may belong to a ticket no longer in the list.
            PictureBox1.Image = Nothing
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            cx.Close()
            cx.Dispose()
            ' Clearing the code box here means CboCode changes do nothing until a row is clicked
            ' again.
            TxbCode.Clear()
            LblTime.Text = _
                "t1: " & stwC.ElapsedMilliseconds.ToString("#,##0").PadLeft(10, " ") & _
                "   t2: " & stwG.ElapsedMilliseconds.ToString("#,##0").PadLeft(10, " ") & _
                "   t3: " & stwF.ElapsedMilliseconds.ToString("#,##0").PadLeft(10, " ")
        End Try
    End Sub
End Class
