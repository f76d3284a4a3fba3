''' <summary>
''' Asks for the tool's password. Entrar leaves it in mStrPassword with mBoolLoginData True and
''' mFlgUser 1 (the user is known, the password is still to be checked); Cancelar or closing the
''' window leaves mBoolLoginData False. UserLogin checks the password against the hash kept in the
''' tool's settings file.
''' </summary>
Public Class FrmLogin

    Private Sub FrmLogin_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        mBoolLoginData = False
        TxbUser.Text = mLastUser
        TxbPass.Select()
    End Sub

    Private Sub BtnOk_Click(sender As Object, e As EventArgs) Handles BtnOk.Click
        mStrPassword = TxbPass.Text
        mFlgUser = 1
        mBoolLoginData = True
        Close()
    End Sub

    Private Sub BtnCancel_Click(sender As Object, e As EventArgs) Handles BtnCancel.Click
        mBoolLoginData = False
        Close()
    End Sub

End Class
