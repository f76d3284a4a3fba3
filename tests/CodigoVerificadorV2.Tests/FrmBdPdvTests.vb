Imports System.Drawing
Imports System.IO
Imports System.Windows.Forms
Imports CodigoVerificadorV2
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

<CollectionDefinition("Sql")>
Public Class SqlCollection
    Implements ICollectionFixture(Of SqlStandIn)
End Class

''' <summary>
''' 002 reads the accounts of the live BDPdv (seed/BDPdv.sql: branch 007, folios 101 and 104 of
''' 03/05/24) or of a till's day backup (backup/BDPdv.sql: folio 100 of 03/04/24), against the SQL
''' Server stand-in.
''' </summary>
<Collection("Sql")>
Public Class FrmBdPdvTests
    Private ReadOnly s As SqlStandIn

    Public Sub New(standIn As SqlStandIn)
        s = standIn
    End Sub

    Private Shared Function Codes(frm As FrmBdPdv) As String()
        Return frm.DataGridView1.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(1).Value)).ToArray()
    End Function

    ' Bd Actual: branch + folio + MMddyy + check digit. 000101030524 weighs 44 (check digit 6);
    ' 000104030524 weighs 4*3+2+5*3+3*3+4*3+1*3 = 53 (check digit 7). A row gives its amounts,
    ' image and clipboard; P opens FrmPlus with the ticket's products, and it follows the selection.
    <Fact>
    Public Sub BdActual_ReadsAccountsWithCodes()
        OnUi(Sub()
                 Using frm As New FrmBdPdv
                     frm.Show()
                     Pump(Function() frm.DataGridView1.Rows.Count = 2)
                     Assert.Equal("007", frm.TxbSucursal.Text)
                     Assert.Equal({"0070001010305246", "0070001040305247"}, Codes(frm))
                     Assert.Equal(1, frm.DataGridView1.Rows(1).Cells("Cred").Value)

                     ClickRow(frm.DataGridView1, 1)
                     Assert.Equal("0070001040305247", frm.TxbCode.Text)
                     Assert.Equal("200.0000", frm.LblSubTotal.Text)
                     Assert.Equal("20.0000", frm.LblDescuento.Text)
                     Assert.Equal("212.0000", frm.LblTotal.Text)
                     Assert.Equal("0070001040305247", New ZXing.BarcodeReader().Decode(CType(frm.PictureBox1.Image, Bitmap)).Text)
                     Assert.Equal("0070001040305247", Clipboard.GetText())

                     PressKey(frm.DataGridView1, Keys.P)
                     Dim plus As Form = Nothing
                     Pump(Function()
                              plus = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.Name = "FrmPlus")
                              Return plus IsNot Nothing
                          End Function)
                     Dim products = CType(plus.Controls.Find("DgvPlus", True)(0), DataGridView)
                     Pump(Function() products.Columns.Count > 0)
                     Assert.Equal("Contenido Folio 104", plus.Text)
                     Assert.Equal(0, products.Rows.Count)
                     ClickRow(frm.DataGridView1, 0)
                     Pump(Function() plus.Text = "Contenido Folio 101" AndAlso products.Rows.Count = 2)
                     plus.Close()
                 End Using
             End Sub)
    End Sub

    ' Leer BK: the zip picked in the file dialog is unpacked with z7za.exe, its BDPdv attached and
    ' read. 000100030424 weighs 4*3+2+4*3+3*3+1*3 = 38, check digit 2. Bd Actual goes back.
    <Fact>
    Public Sub LeerBk_AttachesTheBackupAndReadsIt()
        Dim zip = s.BackupZip("BK20240304", Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "backup", "BDPdv.sql"))
        OnUi(Sub()
                 Using frm As New FrmBdPdv
                     frm.Show()
                     Pump(Function() frm.DataGridView1.Rows.Count = 2)
                     Dim answer = AnswerMessageBoxes()
                     Dim pick = PickFile(zip)
                     frm.Button1.PerformClick()
                     pick.Stop()
                     Pump(Function() frm.lblBk.Text = zip AndAlso frm.DataGridView1.Rows.Count = 1)
                     answer.Stop()
                     Assert.Empty(Messages)
                     Assert.Equal({"0070001000304242"}, Codes(frm))
                     Assert.Equal(58D, CDec(frm.DataGridView1.Rows(0).Cells("Total").Value))

                     frm.Button2.PerformClick()
                     Pump(Function() frm.lblBk.Text = "BDPdv" AndAlso frm.DataGridView1.Rows.Count = 2)
                 End Using
             End Sub)
    End Sub

    ''' <summary>Types the path in the open file dialog's "File name" box and presses Open, as a user does.</summary>
    Private Shared Function PickFile(file As String) As Windows.Forms.Timer
        Dim t As New Windows.Forms.Timer With {.Interval = 200}
        AddHandler t.Tick, Sub()
                               Dim dlg = Application.OpenForms.Cast(Of Form).FirstOrDefault(Function(f) f.GetType().FullName.StartsWith("System.Windows.Forms.CommonDialog") AndAlso f.Visible)
                               If dlg Is Nothing Then Return
                               t.Stop()
                               Dim label = dlg.Controls.OfType(Of Label).First(Function(l) l.Text = "File name:")
                               Dim box = dlg.Controls.OfType(Of ComboBox).First(Function(c) Math.Abs(c.Top - label.Top) < 10)
                               box.Text = file
                               dlg.Controls.OfType(Of Button).First(Function(b) b.Text = "Open").PerformClick()
                           End Sub
        t.Start()
        Return t
    End Function
End Class
