''' <summary>
''' Asks for the SQL Server address, prefilled with this host's SQLExpress instance on port 1433,
''' and copies each edit into mStrDelSvrSQL. Enter saves the trimmed text through
''' SaveAppServerSQLite and closes the form; closing the form any other way exits the application.
''' </summary>
Public Class FrmAppServer
    Private bolEnter As Boolean = False
    Private Sub TxbAppServer_TextChanged(sender As Object, e As EventArgs) Handles TxbAppServer.TextChanged
        mStrDelSvrSQL = TxbAppServer.Text.Trim
    End Sub

    Private Sub FrmAppServer_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        TxbAppServer.Text = System.Net.Dns.GetHostName().ToString() + "\SQLExpress,1433"
        ' Puts the caret at the start with no text selected.
        TxbAppServer.Select(0, 0)
    End Sub

    Public Sub SaveServer()
        SaveAppServerSQLite(TxbAppServer.Text.Trim)
    End Sub

    Private Sub TxbAppServer_KeyDown(sender As Object, e As KeyEventArgs) Handles TxbAppServer.KeyDown
        Select Case e.KeyData
            Case Keys.Enter
                SaveServer()
                ' Must be set before Close so that the FormClosed handler skips Application.Exit.
                bolEnter = True
                Me.Close()
        End Select
    End Sub

    Private Sub FrmAppServer_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed
        If Not bolEnter Then
            Application.Exit()
        End If
    End Sub
End Class
