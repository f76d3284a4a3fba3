''' <summary>
''' Shows the menu being built as Rappi's menu JSON, to be copied and sent.
''' </summary>
Public Class FrmTxtBox

    Private Sub FrmTxtBox_Load(sender As Object, e As EventArgs) Handles Me.Load
        TxbJSON.Text = mStrMenuJSON
        TxbJSON.DeselectAll()
    End Sub

End Class
