Imports Xunit
Imports CodigoVerificador

Public Class FrmMainTests
    ' "Generar": the folio typed in TextBox1 comes back in TextBox2 with its check digit.
    <Fact>
    Public Sub Generar_AppendsCheckDigit()
        OnUi(Sub()
                 Using frm As New FrmMain
                     frm.Show()
                     frm.TextBox1.Text = "400638133393"
                     frm.Button1.PerformClick()
                     Assert.Equal("4006381333931", frm.TextBox2.Text)
                 End Using
             End Sub)
    End Sub
End Class
