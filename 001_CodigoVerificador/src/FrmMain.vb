' Serves as a settings and utility form: it appends a check value from Vars.ChecksumEAN13 to typed
' text, loads and saves three server names and a license/year pair through Vars.RegOp, opens
' barcode or QR dialogs, resets note folios in a per-license database and exports tickets from
' BDWeb to a text file. Each button that uses settings first copies the boxes into Vars fields and
' calls save_regs, so later dialogs and queries see the values on screen. The export filters by
' year, month and day range, builds one fixed-width line per row and writes the lines under the
' system drive root.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Net

Public Class FrmMain

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click

        ' The check value comes from the whole typed text, and the result is the input with that
        ' value appended, the same code shape the ticket export builds.
        TextBox2.Text = TextBox1.Text & Vars.ChecksumEAN13(TextBox1.Text)

    End Sub

    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Index 0 of the month box means no month filter in ExportTickets, so month n sits at
        ' index n and the current month selects itself directly.
        CboMes.SelectedIndex = DateTime.Now.Month
        CboAño.SelectedText = DateTime.Now.Year
        CboRfcAño.SelectedText = DateTime.Now.Year

        For i = 1 To 31
            CboDia1.Items.Add(i)
        Next

        For i = 1 To 31
            CboDia2.Items.Add(i)
        Next

        CboDia1.SelectedIndex = 0
        CboDia2.SelectedIndex = 0

        TxbBDWebServer.Text = Dns.GetHostName.ToString & "\SQLExpress,1433"
        TxbBDPdvServer.Text = Dns.GetHostName.ToString & "\SQLExpress,1433"
        TxbBDRfcServer.Text = Dns.GetHostName.ToString & "\SQLExpress,1433"

        ' read_regs fills the Vars fields that the following lines copy into the boxes, so it must
        ' run first.
        Vars.RegOp.read_regs()

        TxbBDWebServer.Text = Vars.mStrSqlBDWeb
        TxbBDPdvServer.Text = Vars.mStrSqlBDPdv
        TxbBDRfcServer.Text = Vars.mStrSqlBDRfc
        CboRfcAño.Text = Vars.mStrRfcAño
        TxbRfcLic.Text = Vars.mStrRfcLic

    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click

        Vars.mStrSqlBDWeb = TxbBDWebServer.Text.Trim
        Vars.mStrSqlBDPdv = TxbBDPdvServer.Text.Trim
        Vars.mStrSqlBDRfc = TxbBDRfcServer.Text.Trim
        Vars.mStrRfcLic = TxbRfcLic.Text.Trim
        Vars.mStrRfcAño = CboRfcAño.Text
        Vars.RegOp.save_regs()

        ' The flag is set before the dialog opens, so it is already in place whenever the dialog
        ' reads Vars.
        Vars.mQrCode = False

        Dim mFrmBarCode As New FrmBarCode

        mFrmBarCode.ShowDialog()

    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        Vars.mStrSqlBDWeb = TxbBDWebServer.Text.Trim
        Vars.mStrSqlBDPdv = TxbBDPdvServer.Text.Trim
        Vars.mStrSqlBDRfc = TxbBDRfcServer.Text.Trim
        Vars.mStrRfcLic = TxbRfcLic.Text.Trim
        Vars.mStrRfcAño = CboRfcAño.Text
        Vars.RegOp.save_regs()

        Vars.mQrCode = True

        Dim mFrmQRCode As New FrmQRCode

        mFrmQRCode.ShowDialog()

    End Sub

    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        Vars.mStrSqlBDWeb = TxbBDWebServer.Text.Trim
        Vars.mStrSqlBDPdv = TxbBDPdvServer.Text.Trim
        Vars.mStrSqlBDRfc = TxbBDRfcServer.Text.Trim
        Vars.mStrRfcLic = TxbRfcLic.Text.Trim
        Vars.mStrRfcAño = CboRfcAño.Text
        Vars.RegOp.save_regs()
        Dim mCon As String
        Dim mSqlCon As String

        ' The database name joins license and year text, e.g. license ABC and year 99 give
        ' BDRfc_ABC_99.
        mCon = "BDRfc_" & Vars.mStrRfcLic & "_" & Vars.mStrRfcAño
        mSqlCon = "Server=" & Vars.mStrSqlBDRfc & ";uid=" & Vars.uid & ";pwd=" & Vars.pwd & ";database=" & mCon

        Try
            Dim mcount As Integer = 0
            Using mSqlConnection As New SqlConnection(mSqlCon)
                ' The batch runs the UPDATE and then SELECT @@ROWCOUNT, so the scalar returned is
                ' the number of rows changed; rows already at 0 are excluded by the WHERE and are
                ' not counted.
                Using mSqlCommand As New SqlCommand("UPDATE RfcFacturas SET RfcFacturas_FolioNota = 0 WHERE RfcFacturas_FolioNota <> 0;SELECT @@ROWCOUNT;", mSqlConnection)
                    mSqlCommand.CommandType = CommandType.Text
                    mSqlConnection.Open()
                    mcount = mSqlCommand.ExecuteScalar
                    mSqlConnection.Close()
                End Using
            End Using
            MsgBox(mcount & " Folios eliminados.")

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Async Sub lets the click handler await the export; the returned list is not used here.
    ''' </summary>
    Private Async Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Await ExportTickets()

    End Sub

    Public Async Function ExportTickets() As Task(Of List(Of String))
        Dim mDs As New DataTable
        Dim mList As New List(Of String)
        Dim mxWebCom As SqlConnection
        Dim mSqlCon As String

        mSqlCon = "Server=" & TxbBDWebServer.Text & ";uid=" & Vars.uid & ";pwd=" & Vars.pwd & ";database=BDWeb"
        mxWebCom = New SqlConnection(mSqlCon)

        Try

            Dim mQuery As String
            Dim mWhere As String = " WHERE WebCta_Fec BETWEEN "
            Dim mStrWhere As String = ""
            Dim mFec1 As String = ""
            Dim mFec2 As String = ""

            ' Both boxes at index 0 means no WHERE and every row; only the month at 0 means the
            ' whole year, from -01-01 to -12-31.
            If CboMes.SelectedIndex = 0 AndAlso CboAño.SelectedIndex = 0 Then
                mWhere = ""
            ElseIf CboMes.SelectedIndex = 0 Then
                mFec1 = CboAño.Text & "-01-01"
                mFec2 = CboAño.Text & "-12-31"
                mStrWhere = "@Fec1 AND @Fec2"
            Else
                If CboAño.SelectedIndex = 0 Then
                    CboAño.Text = DateTime.Now.Year
                End If
                ' Month index and days are zero-padded, e.g. index 3 with days 5 and 20 gives
                ' -03-05 and -03-20 after the year text.
                mFec1 = CboAño.Text & "-" & CboMes.SelectedIndex.ToString.PadLeft(2, "0") & "-" & CboDia1.Text.ToString.PadLeft(2, "0")
                mFec2 = CboAño.Text & "-" & CboMes.SelectedIndex.ToString.PadLeft(2, "0") & "-" & CboDia2.Text.ToString.PadLeft(2, "0")
                mStrWhere = "@Fec1 AND @Fec2"
            End If

            ' mWhere and mStrWhere are either both empty or both set, so the query is the whole
            ' table or a BETWEEN on the two parameters.
            mQuery = "SELECT * FROM WebCta" & mWhere & mStrWhere

            Dim mxWebAdapter As SqlDataAdapter
            mxWebCom.Open()
            mxWebAdapter = New SqlDataAdapter(mQuery, mxWebCom)
            If mStrWhere <> "" Then
                mxWebAdapter.SelectCommand.Parameters.AddWithValue("@Fec1", mFec1)
                mxWebAdapter.SelectCommand.Parameters.AddWithValue("@Fec2", mFec2)
            End If

            ' Fill runs on a pool thread so the form stays responsive; the await resumes on the UI
            ' thread, so the later reads of ChkTot are on the right thread.
            Await Task.Run(Function()
                               Return mxWebAdapter.Fill(mDs)
                           End Function)
            mxWebCom.Close()

            Dim mStrSerie As String = String.Empty
            Dim mStrDate As String = String.Empty
            Dim mStrCtrl As String = String.Empty
            Dim mStrF0 As String = String.Empty
            Dim mStrF1 As String = String.Empty
            Dim mStrF2 As String = String.Empty
            Dim mStrF3 As String = String.Empty
            Dim mStrF4 As String = String.Empty
            Dim mStrF8 As String = String.Empty
            Dim mStrF5 As String = String.Empty

            ' Columns are read by position: 1 is the series, 2 the date, 3 to 8 amounts and 0 a
            ' number shown last.
            For Each mRow As Object In mDs.Rows
                mStrSerie = String.Empty
                mStrDate = String.Empty
                mStrCtrl = String.Empty
                Try
                    ' Fields are cleared per row, so an error line carries only values from the
                    ' current row.
                    mStrSerie = mRow(1).trim
                    ' The date becomes six digits, month, day and two-digit year, so the code is
                    ' series plus those digits plus the check value.
                    mStrDate = CDate(mRow(2)).ToString("MMddyy").Trim
                    mStrCtrl = Vars.ChecksumEAN13(mStrSerie & mStrDate)
                    ' Amounts are right-aligned to 12 characters to sit under the header columns;
                    ' PadLeft never shortens a longer value.
                    mStrF1 = mRow(3).ToString.PadLeft(12, " ")
                    mStrF2 = mRow(4).ToString.PadLeft(12, " ")
                    mStrF3 = mRow(5).ToString.PadLeft(12, " ")
                    mStrF4 = mRow(6).ToString.PadLeft(12, " ")
                    mStrF5 = mRow(7).ToString.PadLeft(12, " ")
                    mStrF8 = mRow(8).ToString.PadLeft(12, " ")

                    ' Column 0 is zero-filled to five characters, e.g. 42 becomes 00042.
                    mStrF0 = mRow(0).ToString.PadLeft(5, "0")

                Catch ex As Exception
                    ' A row that fails to convert still yields a line, marked Error!!, without
                    ' amounts.
                    mList.Add(mStrSerie & mStrDate & mStrCtrl & "  Error!!")
                    Continue For
                End Try

                If ChkTot.Checked Then
                    mList.Add(mStrSerie & mStrDate & mStrCtrl & " " & mStrF1 & " " & mStrF2 & " " & mStrF3 & " " & mStrF4 & " " & mStrF5 & "   " & mStrF8 & "   " & mStrF0)
                Else
                    mList.Add(mStrSerie & mStrDate & mStrCtrl & " " & mStrF5)
                End If
            Next

            If ChkTot.Checked Then
                ' The header is inserted at index 0 after the loop, so it ends up as the first
                ' line of the list and the file.
                mList.Insert(0, "       Ticket     SubTotal    Descuento         Neto          Iva        Total        Propina     Ptr")
            Else
                mList.Insert(0, "       Ticket        Total")
            End If

        Catch ex As Exception
            MsgBox(ex.Message)
            ' On failure the caller gets whatever lines were built; Finally still closes and
            ' disposes the connection.
            Return mList
        Finally
            mxWebCom.Close()
            mxWebCom.Dispose()
        End Try

        ' This runs only when the query succeeded, so an earlier export is kept after a failure.
        Try
            ' The folder sits at the root of the system drive, e.g. C:\SybeDex.
            Directory.CreateDirectory(Path.GetPathRoot(Environment.SystemDirectory & "/") & "SybeDex")
            Dim mstrArch As String

            If ChkTot.Checked Then
                mstrArch = Path.GetPathRoot(Environment.SystemDirectory & "/") & "SybeDex\Tickets+Totales+Reg.txt"
            Else
                mstrArch = Path.GetPathRoot(Environment.SystemDirectory & "/") & "SybeDex\Tickets.txt"
            End If

            ' False overwrites any existing file, so each export replaces the previous one of the
            ' same kind.
            Dim file As New StreamWriter(mstrArch, False)

            For Each itm In mList
                file.WriteLine(itm)
            Next

            file.Close()
            MsgBox("Archivo creado: " & mstrArch)

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        ' The returned list holds the header and every row line, the same content written to the
        ' file.
        Return mList

    End Function

End Class
