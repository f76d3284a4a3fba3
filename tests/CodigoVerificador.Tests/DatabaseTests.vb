Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports CodigoVerificador
Imports Microsoft.Win32
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Every class marked Collection("Sql") shares one instance of the fixture. Test parallelization is
''' turned off for the whole assembly, so these tests also run one at a time.
''' </summary>
<CollectionDefinition("Sql")>
Public Class SqlCollection
    Implements ICollectionFixture(Of SqlStandIn)
End Class

''' <summary>
''' The tool's jobs on the till's databases, through its windows' handlers, against the SQL Server
''' stand-in seeded with seed/*.sql (tickets 000101 and 000102 of March 2024, 000103 of April 2024).
''' </summary>
<Collection("Sql")>
Public Class DatabaseTests
    ''' <summary>
    ''' The parameter is not stored. It only makes xUnit create the shared fixture before this
    ''' class's tests run.
    ''' </summary>
    Public Sub New(standIn As SqlStandIn)
    End Sub

    ''' <summary>
    ''' ZXing returns Nothing when it finds no code in the image. Reading Text then throws, which
    ''' fails the test.
    ''' </summary>
    Private Shared Function Decode(image As Image) As String
        Return New ZXing.BarcodeReader().Decode(CType(image, Bitmap)).Text
    End Function

    ''' <summary>
    ''' Message box answering starts before the click because Exportar reports its result in a box.
    ''' The file path follows the first ": " of that message. For "Archivo creado: /x/a.txt", the +2
    ''' skips the colon and the space and gives "/x/a.txt".
    ''' </summary>
    Private Shared Function Exported(frm As FrmMain) As String()
        Dim answer = AnswerMessageBoxes()
        frm.Button2.PerformClick()
        Dim msg = WaitMessage("Archivo creado: ")
        answer.Stop()
        Return File.ReadAllLines(msg.Substring(msg.IndexOf(": ") + 2))
    End Function

    ' Exportar, March 1 to 15 of 2024: each ticket as folio + MMddyy + check digit, and its total.
    ' 000101 on 03/05/24: 000101030524 weighs 4*3+2+5*3+3*3+1*3+1*3 = 44, check digit 6.
    ' 000102 on 03/12/24: 000102031224 weighs 4*3+2+2*3+1+3*3+2*3+1*3 = 39, check digit 1.
    <Fact>
    Public Sub Exportar_WritesTicketsOfTheDays()
        OnUi(Sub()
                 Using frm As New FrmMain
                     frm.Show()
                     ' Index 0 of this box is the all-months choice that the totals test uses, so
                     ' index 3 is the third month.
                     frm.CboMes.SelectedIndex = 3
                     ' The year is chosen by its text, so the test does not depend on the order of
                     ' the years in the list.
                     frm.CboAño.SelectedIndex = frm.CboAño.Items.IndexOf("2024")
                     ' Day indexes 0 and 14 are days 1 and 15, so the ticket of the following
                     ' month is left out.
                     frm.CboDia1.SelectedIndex = 0
                     frm.CboDia2.SelectedIndex = 14
                     Assert.Equal({"       Ticket        Total",
                                   "0001010305246     116.0000",
                                   "0001020312241     232.0000"}, Exported(frm))
                 End Using
             End Sub)
    End Sub

    ' Exportar "Incluye Totales", all months and years: the amounts, tip and pointer of each ticket.
    ' 000103 on 04/02/24: 000103040224 weighs 4*3+2+2*3+4*3+3*3+1*3 = 44, check digit 6.
    <Fact>
    Public Sub Exportar_WithTotals_WritesEveryTicket()
        OnUi(Sub()
                 Using frm As New FrmMain
                     frm.Show()
                     frm.CboMes.SelectedIndex = 0
                     frm.CboAño.SelectedIndex = 0
                     frm.ChkTot.Checked = True
                     ' Each row holds together: Neto is SubTotal minus Descuento, and Total is
                     ' Neto plus Iva. For the second ticket, 250 − 50 = 200, and 200 + 32 = 232.
                     Assert.Equal({"       Ticket     SubTotal    Descuento         Neto          Iva        Total        Propina     Ptr",
                                   "0001010305246     100.0000       0.0000     100.0000      16.0000     116.0000        10.0000   00011",
                                   "0001020312241     250.0000      50.0000     200.0000      32.0000     232.0000         0.0000   00012",
                                   "0001030402246      50.0000       0.0000      50.0000       8.0000      58.0000         5.0000   00013"}, Exported(frm))
                 End Using
             End Sub)
    End Sub

    ' Borra Folios Facturados: two invoices of BDRfc_000999_2024 keep a ticket's folio; a second run finds none.
    <Fact>
    Public Sub BorraFoliosFacturados_ShowsTheCount()
        OnUi(Sub()
                 ' Answering covers both clicks. Each click reports its count in a box.
                 Dim answer = AnswerMessageBoxes()
                 Using frm As New FrmMain
                     frm.Show()
                     frm.Button5.PerformClick()
                     Assert.Equal("2 Folios eliminados.", WaitMessage("Folios eliminados"))
                     frm.Button5.PerformClick()
                     ' A second run that finds 0 shows the first run's deletions were kept.
                     Assert.Equal("0 Folios eliminados.", WaitMessage("Folios eliminados"))
                 End Using
                 answer.Stop()
             End Sub)
    End Sub

    ' Codigos Barras RFC: branch 7 is saved and prefixes every code; a row gives its amounts, its
    ' Code 128 and QR images and the clipboard; P opens FrmPlus, which follows the selected ticket.
    <Fact>
    Public Sub CodigosBarrasRfc_RowGivesCodeImageAndProducts()
        OnUi(Sub()
                 Using frm As New FrmMain
                     frm.Show()
                     InDialog(Of FrmBarCode)(frm.Button3, Function(b) b.DataGridView1.Rows.Count = 3,
                        Sub(b)
                            b.TxbSucursal.Text = "7"
                            ' Enter saves the branch. Codes then start with the branch padded to
                            ' three digits, so 7 becomes "007".
                            PressKey(b.TxbSucursal, Keys.Enter)
                            Pump(Function() CStr(b.DataGridView1.Rows(0).Cells(1).Value).StartsWith("007"))
                            ClickRow(b.DataGridView1, 0)
                            ' The code is the branch prefix "007" followed by the 13-digit ticket
                            ' code that Exportar writes.
                            Assert.Equal("0070001010305246", b.TxbCode.Text)
                            Assert.Equal("116.0000", b.LblTotal.Text)
                            Assert.Equal("10.0000", b.LblPropina.Text)
                            Assert.Equal("Efectivo", b.LblMetodoPago.Text)
                            Assert.Equal("0070001010305246", Decode(b.PictureBox1.Image))
                            Assert.Equal("0070001010305246", Clipboard.GetText())
                            ' Index 1 selects the other code image. It must still decode to the
                            ' same text.
                            b.CboCode.SelectedIndex = 1
                            Assert.Equal("0070001010305246", Decode(b.PictureBox1.Image))

                            PressKey(b.DataGridView1, Keys.P)
                            Dim plus As FrmPlus = Nothing
                            Pump(Function()
                                     plus = Application.OpenForms.OfType(Of FrmPlus).FirstOrDefault()
                                     Return plus IsNot Nothing AndAlso plus.DgvPlus.Rows.Count = 2 AndAlso plus.DgvPagos.Rows.Count = 1
                                 End Function)
                            Assert.Equal("Contenido Folio 101", plus.Text)
                            ' Choosing another row retitles the window that is already open, so
                            ' only one FrmPlus exists.
                            ClickRow(b.DataGridView1, 1)
                            Pump(Function() plus.Text = "Contenido Folio 102" AndAlso plus.DgvPlus.Rows.Count = 1)
                            Assert.Equal(1, Application.OpenForms.OfType(Of FrmPlus).Count())
                            plus.Close()
                        End Sub)
                 End Using
                 ' The branch is kept in the current user's registry as the padded text "007", not
                 ' as the number typed.
                 Assert.Equal("007", Registry.CurrentUser.OpenSubKey("Software\MelmeTix\CodigoVerificador").GetValue("sucursal"))
             End Sub)
    End Sub

    ' Codigos Barras Pdv: account 1 of BDPdv, sales date 05/03/2024, subtotal 100 + tax 16, gives
    ' 000001 + 05032024 + 000000011600; P shows its products and payments.
    <Fact>
    Public Sub CodigosBarrasPdv_QrCodeOfAnAccount()
        OnUi(Sub()
                 Using frm As New FrmMain
                     frm.Show()
                     ' The dialog is ready once both accounts are listed and the sales date label
                     ' is filled.
                     InDialog(Of FrmQRCode)(frm.Button4, Function(q) q.DataGridView1.Rows.Count = 2 AndAlso q.LblFecVta.Text = "05/03/2024",
                        Sub(q)
                            ClickRow(q.DataGridView1, 0)
                            Assert.Equal("00000105032024000000011600", q.TxbCode.Text)
                            Assert.Equal("00000105032024000000011600", Decode(q.PictureBox1.Image))
                            Assert.Equal("Cuenta Cerrada", q.LblStatus.Text)
                            Assert.Equal("116.0000", q.LblTotal.Text)

                            PressKey(q.DataGridView1, Keys.P)
                            Dim plus As FrmPlus = Nothing
                            Pump(Function()
                                     plus = Application.OpenForms.OfType(Of FrmPlus).FirstOrDefault()
                                     Return plus IsNot Nothing AndAlso plus.DgvPlus.Rows.Count = 2 AndAlso plus.DgvPagos.Rows.Count = 1
                                 End Function)
                            Assert.Equal("Contenido Pointer 1", plus.Text)
                            plus.Close()
                        End Sub)
                 End Using
             End Sub)
    End Sub
End Class
