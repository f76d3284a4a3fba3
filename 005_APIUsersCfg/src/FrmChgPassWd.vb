' Changes a password in one of two modes chosen at construction: mode 0 updates a user row in the
' SQLite users table, and any other mode updates the hashed password in the application
' configuration. On load the form fills the user box. The change button passes that name to
' ChngPassword, which checks that the new entries match and that the old password verifies, then
' saves and closes. Failures appear beside the text boxes through the error provider.
Imports System.Data.SQLite

Public Class FrmChgPassWd
    ReadOnly intType As Integer
    Sub New(Optional type As Integer = 0)

        ' Esta llamada es exigida por el diseñador.
        InitializeComponent()

        intType = type
        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().

    End Sub

    Private Sub FrmChgPassWd_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' In mode 0 the box shows the logged-in username, otherwise Vars.mLastUser; ChngPassword
        ' later reads this same box.
        If intType = 0 Then
            TxbCurrentUser.Text = Vars.mStrUsername
        Else
            TxbCurrentUser.Text = Vars.mLastUser
        End If
        txbOldPass.Select()

    End Sub

    Public Sub ChngPassword(strUser As String)
        ErrorProvider1.Clear()
        ' Both branches compare the two new entries first, so a mismatch returns before the old
        ' password is verified and the form stays open.
        If intType = 0 Then
            If txbNewPass.Text <> txbRetypePass.Text Then
                ErrorProvider1.SetError(txbNewPass, "Contraseñas no coinciden!!")
                ErrorProvider1.SetError(txbRetypePass, "Contraseñas no coinciden!!")
                Return
            End If
            If Vars.CheckUserPass(strUser, txbOldPass.Text) Then
                SavePassword(strUser, txbNewPass.Text)
                txbRetypePass.Clear()
                txbNewPass.Clear()
                txbOldPass.Clear()
                Close()
            Else
                ErrorProvider1.SetError(DirectCast(txbOldPass, Control), "Contraseña Equivocada!!")
            End If
        Else
            If txbNewPass.Text <> txbRetypePass.Text Then
                ErrorProvider1.SetError(txbNewPass, "Contraseñas no coinciden!!")
                ErrorProvider1.SetError(txbRetypePass, "Contraseñas no coinciden!!")
                Return
            End If
            ' The old password is verified against AppCfgData.Password, but the new hash goes to
            ' Vars.strPassword before SaveCFGData persists it.
            If SimpleHash.VerifyHash(txbOldPass.Text, "sha256", Vars.AppCfgData.Password) Then
                Vars.strPassword = SimpleHash.ComputeHash(txbNewPass.Text, "sha256", Nothing)
                Vars.SaveCFGData()
                txbRetypePass.Clear()
                txbNewPass.Clear()
                txbOldPass.Clear()
                Close()
            Else
                ErrorProvider1.SetError(DirectCast(txbOldPass, Control), "Contraseña Equivocada!!")
            End If
        End If

    End Sub
    Private Sub BtnChgPass_Click(sender As Object, e As EventArgs) Handles BtnChgPass.Click
        ChngPassword(TxbCurrentUser.Text)

    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Close()
    End Sub

    ''' <summary>
    ''' As an Async Sub it returns to ChngPassword at the first Await, so the form closes before the
    ''' update finishes; the outcome is reported only by message box.
    ''' </summary>
    Public Async Sub SavePassword(strUser As String, strPass As String)
        Dim strSQLString As String
        Using sqlCmd As New SQLiteCommand

        Try
            Using sqlCon As New SQLiteConnection With {
                .ConnectionString = mStrSQLiteConnString}
            Await sqlCon.OpenAsync

            sqlCmd.Connection = sqlCon
            ' Matching ignores case: the parameter is lowercased and compared with
            ' lower(username), so "Admin" updates a row stored as "admin".
            strSQLString = "UPDATE users SET password = @password WHERE lower(username) = @username;"
            sqlCmd.CommandText = strSQLString
            sqlCmd.Parameters.Add("@password", DbType.String)
            sqlCmd.Parameters("@password").Value = SimpleHash.ComputeHash(strPass, "SHA256", Nothing).PrepMySQLString
            sqlCmd.Parameters.Add("@username", DbType.String)
            sqlCmd.Parameters("@username").Value = strUser.ToLower
            Await sqlCmd.ExecuteNonQueryAsync()
            sqlCon.Close()
            End Using
            MsgBox("Contraseña modificada con exito.")

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
        End Using
    End Sub

End Class
