' Loads point-of-sale account rows from a SQL Server database, turns each row into a ticket line
' with a composed ticket code and computed amounts, and shows the lines in a grid. The database is
' either the live one or one attached from a zipped backup picked in a file dialog. Load, Enter in
' the branch box, Button2 and a backup choice all end in leersql, which rebuilds the form's
' DataSet and tables on every run. Clicking a grid row fills the amount labels, draws the ticket
' code as a barcode or QR image, copies it to the clipboard and opens or refreshes FrmPlus through
' UpdateFrmPlus.
Imports System.Drawing.Drawing2D
Imports System.Drawing.Text
Imports System.Threading.Thread
Imports System.Reflection
Imports System.Drawing.Printing
Imports System.ComponentModel
Imports System.IO
Imports ZXing
Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Data.SqlClient
Imports System.Text.Encoding

Public Class FrmBdPdv
    ''' <summary>
    ''' Replaced at the start of each leersql run; after the fill, a run whose own DataSet is no
    ''' longer this one stops there.
    ''' </summary>
    Dim DsPdv As New DataSet
    Dim dtPdvCta As New DataTable
    Dim dtPdvCdx As New DataTable
    Dim dtPdvPag As New DataTable
    Dim dtPdvPrm As New DataTable
    Dim dtTickets As New DataTable
    ''' <summary>
    ''' Database that leersql reads and that the branch-number box reloads: "BdPdv" on load, "BDPdv"
    ''' from Button2, or a generated name for an attached backup.
    ''' </summary>
    Dim BdActual As String
    ''' <summary>
    ''' Directory of the last chosen backup; Button1 falls back to C:\SierraBdBak\Pdv while this is
    ''' empty.
    ''' </summary>
    Dim folder As String

    Private Sub FrmBdPdv_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Index 0 selects the barcode format, so the first row click draws a barcode unless the
        ' user switches.
        Me.CboCode.SelectedIndex = 0
        RegOp.read_regs()
        ' The box is filled after read_regs runs, so it shows whatever mStrSucursal holds after
        ' that call; leersql may overwrite it from the database.
        TxbSucursal.Text = mStrSucursal
        BdActual = "BdPdv"
        leersql(BdActual)
        lblBk.Text = "BDPdv"
    End Sub

    Private Sub DataGridView1_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles DataGridView1.CellClick
        Dim ticket As String
        ' RowIndex -1 is the header row, which has no ticket data.
        If Not e.RowIndex = -1 AndAlso Not Me.DataGridView1.CurrentCell.RowIndex < 0 Then
            ' Cells are read by position in dtTickets column order: 1 Ticket, 2 Folio, 4 SubTotal
            ' through 9 Propina. Adding or reordering columns in leersql shifts these.
            ticket = Me.DataGridView1.Rows(e.RowIndex).Cells(1).Value
            Me.TxbCode.Text = ticket
            Me.LblFolio.Text = Me.DataGridView1.Rows(e.RowIndex).Cells(2).Value
            ' For example, 1234.5 is shown as "1,234.5000".
            Me.LblSubTotal.Text = CDec(Me.DataGridView1.Rows(e.RowIndex).Cells(4).Value).ToString("#,###,##0.0000")
            Me.LblDescuento.Text = CDec(Me.DataGridView1.Rows(e.RowIndex).Cells(5).Value).ToString("#,###,##0.0000")
            Me.LblNeto.Text = CDec(Me.DataGridView1.Rows(e.RowIndex).Cells(6).Value).ToString("#,###,##0.0000")
            Me.LblIva.Text = CDec(Me.DataGridView1.Rows(e.RowIndex).Cells(7).Value).ToString("#,###,##0.0000")
            Me.LblTotal.Text = CDec(Me.DataGridView1.Rows(e.RowIndex).Cells(8).Value).ToString("#,###,##0.0000")
            Me.LblPropina.Text = CDec(Me.DataGridView1.Rows(e.RowIndex).Cells(9).Value).ToString("#,###,##0.0000")
            If Me.CboCode.SelectedIndex = 0 Then
                MakeBarCode(ticket)
            ElseIf Me.CboCode.SelectedIndex = 1 Then
                MakeQRCode(ticket)
            End If
            ' A clipboard failure is ignored so the shared ticket value and FrmPlus still get
            ' updated.
            Try
                My.Computer.Clipboard.SetText(ticket)
            Catch ex As Exception

            End Try
            ' Set before UpdateFrmPlus, which only acts when mStrTicket is numeric.
            mStrTicket = ticket
            UpdateFrmPlus("p")
        Else
            Me.TxbCode.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Draws the ticket as a 300x80 Code 128 image. With PureBarcode False, the content text is
    ''' printed under the bars. Any writer error is swallowed and the previous image stays.
    ''' </summary>
    Public Sub MakeBarCode(ticket As String)
        Try
            Dim BCodeWrite As New ZXing.BarcodeWriter()
            BCodeWrite.Options.Height = 80
            BCodeWrite.Options.Width = 300
            BCodeWrite.Options.PureBarcode = False
            BCodeWrite.Options.Margin = 1
            BCodeWrite.Format = ZXing.BarcodeFormat.CODE_128
            Dim bmp As Bitmap = BCodeWrite.Write(ticket)
            Me.PictureBox1.Image = bmp
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Draws a 150x150 QR code with no margin and no caption. Errors are swallowed the same way as
    ''' in MakeBarCode.
    ''' </summary>
    Public Sub MakeQRCode(ticket As String)
        Try
            Dim QCodeWriter As New ZXing.BarcodeWriter()
            QCodeWriter.Options.Height = 150
            QCodeWriter.Options.Width = 150
            QCodeWriter.Options.PureBarcode = True
            QCodeWriter.Options.Margin = 0
            QCodeWriter.Format = ZXing.BarcodeFormat.QR_CODE
            Dim bmp As Bitmap = QCodeWriter.Write(ticket)
            Me.PictureBox1.Image = bmp
        Catch ex As Exception
        End Try
    End Sub

    Private Sub TxbCode_DoubleClick(sender As Object, e As EventArgs) Handles TxbCode.DoubleClick
        If Not String.IsNullOrEmpty(Me.TxbCode.Text.Trim) Then
            My.Computer.Clipboard.SetText(Me.TxbCode.Text.Trim)
        End If
    End Sub

    Private Sub TxbSucursal_KeyDown(sender As Object, e As KeyEventArgs) Handles TxbSucursal.KeyDown
        ' Non-numeric text or any key other than Enter is ignored.
        If e.KeyCode = Keys.Enter AndAlso IsNumeric(Me.TxbSucursal.Text) Then
            ' Pads to three digits, for example "7" becomes "007"; longer values stay as typed.
            mStrSucursal = Me.TxbSucursal.Text.PadLeft(3, "0")
            Me.TxbSucursal.Text = mStrSucursal
            RegOp.save_regs()
            ' Reloads the same database so the ticket codes are rebuilt with the new branch
            ' prefix.
            leersql(BdActual)
            lblBk.Text = "BDPdv"
        End If
    End Sub

    ''' <summary>
    ''' Redraws the current code in the newly chosen format. An empty code box draws nothing.
    ''' </summary>
    Private Sub CboCode_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CboCode.SelectedIndexChanged
        Dim Code As String
        If Not String.IsNullOrEmpty(Me.TxbCode.Text) Then
            Code = Me.TxbCode.Text
            If Me.CboCode.SelectedIndex = 0 Then
                MakeBarCode(Code)
            ElseIf Me.CboCode.SelectedIndex = 1 Then
                MakeQRCode(Code)
            End If
        End If
    End Sub

    Private Sub FrmBarCode_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        ' Pressing P is the one place in this form that sets bolCnt, which UpdateFrmPlus requires.
        If e.KeyCode = Keys.P Then
            bolCnt = True
            UpdateFrmPlus("p")

        End If
    End Sub

    ''' <summary>
    ''' Acts only for key "p" and only when bolCnt is True and both the code box and mStrTicket are
    ''' numeric. An open FrmPlus is found by type, then fetched by name to be activated and told to
    ''' reload payments. Otherwise a new one is shown.
    ''' </summary>
    Public Sub UpdateFrmPlus(key As String)

        If key.ToLower = "p" AndAlso bolCnt = True AndAlso IsNumeric(Me.TxbCode.Text) AndAlso IsNumeric(mStrTicket) Then
            Dim openForms As FormCollection = Application.OpenForms
            If openForms.OfType(Of FrmPlus).Any Then
                openForms.Item("FrmPlus").Activate()
                CType(openForms.Item("FrmPlus"), FrmPlus).loadDTPlusPagos()
            Else
                Dim frm As New FrmPlus
                frm.Show()
            End If

        End If
    End Sub

    ''' <summary>
    ''' Applies fixed grid styling and column widths. Columns are matched by lower-cased name, so
    ''' "SubTotal" matches "subtotal". Names with no rule keep their default width. Any error is
    ''' swallowed.
    ''' </summary>
    Public Sub dgvFormat(dgv As DataGridView)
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
            Dim AlternateRowsStyle = New DataGridViewCellStyle()
            AlternateRowsStyle.BackColor = Drawing.Color.GreenYellow
            dgv.AlternatingRowsDefaultCellStyle = AlternateRowsStyle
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
                    ' N4 shows four decimals with group separators, for example 1234.5 as
                    ' "1,234.5000".
                    dc.DefaultCellStyle.Format = "N4"
                End If
                If dc.Name.ToLower = "descuento" Then
                    dc.Width = 75
                    dc.DefaultCellStyle.Format = "N4"
                End If
                If dc.Name.ToLower = "neto" Then
                    dc.Width = 75
                    dc.DefaultCellStyle.Format = "N4"
                End If
                If dc.Name.ToLower = "iva" Then
                    dc.Width = 75
                    dc.DefaultCellStyle.Format = "N4"
                End If
                If dc.Name.ToLower = "total" Then
                    dc.Width = 75
                    dc.DefaultCellStyle.Format = "N4"
                End If
                If dc.Name.ToLower = "propina" Then
                    dc.Width = 75
                    dc.DefaultCellStyle.Format = "N4"
                End If
                If dc.Name.ToLower = "ptr" Then
                    dc.Width = 45
                End If
                If dc.Name.ToLower = "metodopago" Then
                    dc.Width = 75
                End If
                If dc.Name.ToLower = "cred" Then
                    dc.Width = 35
                End If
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
    ''' Only shows the dialog; the chosen file is processed in OpenFileDialog1_FileOk.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        If String.IsNullOrEmpty(folder) Then
            folder = "C:\SierraBdBak\Pdv"
        End If
        OpenFileDialog1.InitialDirectory = folder
        OpenFileDialog1.FileName = ""
        OpenFileDialog1.Filter = "zip files (*.zip)|*.zip"
        OpenFileDialog1.ShowDialog()
    End Sub

    Private Sub FrmBdPdv_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing

    End Sub
    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        ' Switches back from an attached backup to the live database.
        BdActual = "BDPdv"
        leersql(BdActual)
        lblBk.Text = "BDPdv"
    End Sub


    ''' <summary>
    ''' Async Sub, so callers don't wait for it. It rebuilds every table, opens the connection and
    ''' fills four result sets off the UI thread. Then it derives dtTickets and binds the grid. The
    ''' Finally block always closes the connection, clears the code box and writes the timings and
    ''' row count, even after an error or an early exit.
    ''' </summary>
    Public Async Sub leersql(bd As String)
        Dim sw1 As New System.Diagnostics.Stopwatch()
        Dim sw2 As New System.Diagnostics.Stopwatch()
        Dim sw3 As New System.Diagnostics.Stopwatch()
        Dim conexion As New SqlConnection("Server=" & mStrSqlBDPdv & ";uid=" & uid & ";pwd=" & pwd & ";database=" & bd)
        Try
            Dim ds As New DataSet
            ' The new DataSet is published before any await, so a later call replaces it and the
            ' check after the fill can tell this run is stale.
            Me.DsPdv = ds
            Me.dtPdvCta = New DataTable
            Me.dtPdvCdx = New DataTable
            Me.dtPdvPag = New DataTable
            Me.dtPdvPrm = New DataTable
            Me.dtTickets = New DataTable

            ' The id column numbers rows 1, 2, 3, … because each row is added with Nothing in this
            ' slot.
            Dim colId As New DataColumn()
            colId.DataType = Type.GetType("System.Int32")
            colId.ColumnName = "id"
            colId.AutoIncrement = True
            colId.AutoIncrementSeed = 1
            colId.AutoIncrementStep = 1
            Me.dtTickets.Columns.Add(colId)
            Me.dtTickets.Columns.Add("Ticket", GetType(System.String))
            Me.dtTickets.Columns.Add("Folio", GetType(System.String))
            Me.dtTickets.Columns.Add("Fecha", GetType(System.DateTime))
            Me.dtTickets.Columns.Add("SubTotal", GetType(System.Decimal))
            Me.dtTickets.Columns.Add("Descuento", GetType(System.Decimal))
            Me.dtTickets.Columns.Add("Neto", GetType(System.Decimal))
            Me.dtTickets.Columns.Add("Iva", GetType(System.Decimal))
            Me.dtTickets.Columns.Add("Total", GetType(System.Decimal))
            Me.dtTickets.Columns.Add("Propina", GetType(System.Decimal))
            Me.dtTickets.Columns.Add("Cred", GetType(Integer))
            Me.dtTickets.Columns.Add("Ptr", GetType(System.String))

            sw1.Start()
            Await conexion.OpenAsync()

            ' The four SELECTs fill Tables(0) to Tables(3) in this order, which the assignments
            ' below rely on.
            Dim pdv = New SqlClient.SqlDataAdapter("
SELECT * FROM PdvCta ORDER BY PdvCta_Con ASC;
SELECT * FROM PdvCdx ORDER BY PdvCdx_Cve ASC;
SELECT * FROM PdvPag ORDER BY PdvPag_Con ASC;
SELECT * FROM PdvPrm ORDER BY PdvPrm_Cve ASC;
", conexion)

            Await Task.Run(Function() pdv.Fill(ds))
            ' A newer leersql call started during the fill, so this run's results are dropped.
            If ds IsNot Me.DsPdv Then Exit Sub
            conexion.Close()

            Me.dtPdvCta = Me.DsPdv.Tables(0)
            Me.dtPdvCdx = Me.DsPdv.Tables(1)
            Me.dtPdvPag = Me.DsPdv.Tables(2)
            Me.dtPdvPrm = Me.DsPdv.Tables(3)
            Me.dtPdvCta = Trim_Datatable(Me.dtPdvCta)
            Me.dtPdvCdx = Trim_Datatable(Me.dtPdvCdx)
            Me.dtPdvPag = Trim_Datatable(Me.dtPdvPag)
            Me.dtPdvPrm = Trim_Datatable(Me.dtPdvPrm)


            ' t1 covers connecting, querying and trimming, t2 covers building rows, and t3 covers
            ' grid binding. All are shown in milliseconds.
            sw1.Stop()

            sw2.Start()
            ' Each PdvPrm row overwrites the branch, so the last row wins; an empty table leaves
            ' the current branch unchanged.
            For Each dr In Me.dtPdvPrm.Rows
                mStrSucursal = dr("PdvPrm_Suc")
                Me.TxbSucursal.Text = mStrSucursal.PadLeft(3, "0")
            Next
            'folio
            For Each dr In Me.dtPdvCta.Rows
                ' Columns are read by position: 2 date, 15 folio, 42 subtotal, 43 IVA, 24 tip, 0
                ' payment. Folio 42 becomes "000042", and the date becomes six digits, month, day
                ' and two-digit year.
                Dim Ticket As String = String.Empty
                Dim Suc As String = String.Empty
                Dim Fecha As String = String.Empty
                Dim Folio As String = String.Empty
                Dim SubTotal As Decimal = 0
                Dim Descuento As Decimal = 0
                Dim Neto As Decimal = 0
                Dim Iva As Decimal = 0
                Dim Total As Decimal = 0
                Dim Efectivo As String = String.Empty
                Dim Propina As Decimal = 0
                Dim Cred As Integer = 0
                Dim Fec As Date = Nothing
                ' A row that throws, for example a non-numeric amount or a missing PdvCta_93
                ' column, is skipped and the loop continues.
                Try
                    If Not IsDBNull(dr(2)) Then
                        Fec = CDate(dr(2))
                    End If
                    If Not IsDBNull(dr(15)) Then
                        Folio = dr(15).ToString.PadLeft(6, "0")
                    End If
                    If Not IsDBNull(dr(2)) Then
                        Fecha = CDate(dr(2)).ToString("MMddyy").Trim

                    End If

                    ' If column 15 is null, Folio is empty and only the date part goes into
                    ' ChecksumEAN13.
                    Ticket = ChecksumEAN13(Folio & Fecha)
                    If Not IsDBNull(dr(42)) Then
                        SubTotal = CDec(dr(42))
                    End If
                    ' Column 53 is read only when the table has at least 54 columns; otherwise the
                    ' discount stays 0.
                    If Me.dtPdvCta.Columns.Count > 53 Then
                        If Not IsDBNull(dr(53)) Then
                            Descuento = CDec(dr(53))
                        End If
                    End If
                    ' Neto and Total are computed rather than read: SubTotal 100, Descuento 10 and
                    ' Iva 14.4 give Neto 90 and Total 104.4.
                    Neto = SubTotal - Descuento
                    If Not IsDBNull(dr(43)) Then
                        Iva = CDec(dr(43))
                    End If
                    Total = Neto + Iva
                    If Not IsDBNull(dr(24)) Then
                        Propina = CDec(dr(24))
                    End If
                    If Not IsDBNull(dr(0)) Then
                        Efectivo = dr(0)
                    End If

                    ' The raw column-15 value, unpadded, fills the grid's Folio column, so 42
                    ' shows as "42" while the ticket code uses "000042".
                    If Not IsDBNull(dr(15)) Then
                        Suc = dr(15)
                    End If
                    ' Cred is 1 for a positive PdvCta_93, otherwise 0; null keeps 0.
                    If Not IsDBNull(dr("PdvCta_93")) Then
                        If dr("PdvCta_93") > 0 Then
                            Cred = 1
                        Else
                            Cred = 0
                        End If
                    End If

                    ' Values follow the dtTickets column order. The ticket is the 3-digit branch,
                    ' the 6-digit folio, the 6-digit date and the ChecksumEAN13 result, for
                    ' example "007" & "000042" & date & result.
                    Me.dtTickets.Rows.Add({Nothing, mStrSucursal.PadLeft(3, "0") & Folio & Fecha & Ticket, Suc, Fec, SubTotal, Descuento, Neto, Iva, Total, Propina, Cred, Efectivo})

                Catch ex As Exception

                End Try

            Next
            sw2.Stop()

            sw3.Start()
            ' Unbinding first drops the previous columns. Formatting runs again after binding
            ' because only then do the generated columns exist to receive widths and formats.
            Me.DataGridView1.DataSource = Nothing
            dgvFormat(Me.DataGridView1)
            Me.DataGridView1.DataSource = Me.dtTickets
            dgvFormat(Me.DataGridView1)

            sw3.Stop()

            ' The selection is reset by the rebind, so the old code image is cleared.
            Me.PictureBox1.Image = Nothing
        Catch ex As Exception
            MsgBox(ex.Message)
        Finally
            conexion.Close()
            conexion.Dispose()
            TxbCode.Clear()
            ' Each time is padded to 10 characters, so "1,234" lines up under longer values.
            LblTime.Text = "t1: " & sw1.ElapsedMilliseconds.ToString("#,##0").PadLeft(10, " ") &
                    "   t2: " & sw2.ElapsedMilliseconds.ToString("#,##0").PadLeft(10, " ") &
                    "   t3: " & sw3.ElapsedMilliseconds.ToString("#,##0").PadLeft(10, " ")
            lblCount.Text = Me.dtTickets.Rows.Count.ToString("N0")
        End Try
    End Sub

    ''' <summary>
    ''' Turns a chosen backup zip into an attached database and loads it. A path already recorded in
    ''' lstBd reuses its database name. Otherwise the zip is extracted to tmpBD, attached and then
    ''' loaded, and nothing is loaded if either step returns False.
    ''' </summary>
    Private Async Sub OpenFileDialog1_FileOk(sender As Object, e As CancelEventArgs) Handles OpenFileDialog1.FileOk
        Me.OpenFileDialog1.Dispose()
        Dim FileName As String = Me.OpenFileDialog1.FileName
        ' Remembered so Button1 reopens in the same directory.
        folder = System.IO.Path.GetDirectoryName(FileName)
        ' The backup name without extension must have at least 10 characters; a shorter name is
        ' rejected with a message.
        If System.IO.Path.GetFileNameWithoutExtension(FileName).Length < 10 Then
            MsgBox("El nombre del respaldo debe tener al menos 10 caracteres.")
            Exit Sub
        End If
        ' Characters 3 to 10 become part of the database name, e.g. "BK12345678" gives "12345678".
        Dim Suc As String = System.IO.Path.GetFileNameWithoutExtension(FileName).Substring(2, 8)
        ' The last GUID group gives 12 hex characters, for example "BDPdv12345678_" followed by
        ' them. Two attaches of backups with the same eight characters therefore get different
        ' names.
        Dim uniqueId As String = System.Guid.NewGuid().ToString()
        BdActual = "BDPdv" & Suc & "_" & uniqueId.Split("-")(4)
        ' Falls back to the executing assembly's directory when Vars.CurrentDir is empty.
        Dim CurDir As String = Vars.CurrentDir
        If String.IsNullOrEmpty(CurDir) Then
            CurDir = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().CodeBase)
            'remueve el header del 'file://' del codebase
            CurDir = New Uri(CurDir).LocalPath
        End If

        ' Guarantees the separator so "tmpBD" becomes a subfolder rather than part of the folder
        ' name.
        If Not CurDir.EndsWith("\") Then
            CurDir = CurDir & "\"
        End If

        ' Creating an existing directory does nothing, so repeated imports reuse tmpBD.
        System.IO.Directory.CreateDirectory(CurDir & "tmpBD")
        Dim Unzip As Boolean = False
        ' lstBd entries have the form "path|database". A match restores that database name, and
        ' the last match wins.
        For Each bk In lstBd
            If bk.StartsWith(FileName) Then
                Unzip = True
                BdActual = bk.Split("|")(1)
            End If
        Next
        If Unzip Then
            leersql(BdActual)
            lblBk.Text = FileName
        Else
            ' The path is recorded before extraction, so choosing the same file again goes
            ' straight to leersql.
            lstBd.Add(FileName & "|" & BdActual)
            If Extract7zLocal(FileName, CurDir & "tmpBD", "") Then
                If SqlCmdAttach(BdActual, CurDir & "tmpBD\") Then
                    leersql(BdActual)
                    lblBk.Text = FileName
                End If
            End If
        End If
    End Sub


End Class
