' Handlers and data methods of the main form for the users and swagger tables and the params row
' of a SQLite database. Each data method opens its own connection, runs one parameterized command
' and closes it; errors appear in a message box, and the Boolean functions then return False.
' Button handlers call these methods and then clear the group box and reload the grid through
' Getusers or GetusersSwagger. Writers use strSQLiteConnString, while GetSwaggBol,
' GetSwaggModelBol and SaveData use mStrSQLiteConnString and first check that mStrSQLiteDBFile
' exists. UserLogin runs the login dialog and ends the process when login fails.
Imports System.Data.SQLite
Imports DataReaderExtension
Imports System.IO

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

    'Requerido por el Diseñador de Windows Forms

    Public Function SQLiteSaveUserSwagger() As Boolean

        ' Stays False unless the insert returns a non-zero row id, so the caller only clears and
        ' reloads the swagger group on success.
        Dim booResultado As Boolean = False
        Dim sqlConnection1 As SQLiteConnection = Nothing
        Dim cmd As New SQLiteCommand
        Try

            sqlConnection1 = New SQLiteConnection With {.ConnectionString = strSQLiteConnString}
            sqlConnection1.Open()
            cmd.Connection = sqlConnection1
            ' The batch inserts the row and then selects last_insert_rowid(), which ExecuteScalar
            ' returns. A new row gets a positive id, so the check below passes.
            Dim strSQL As String = "
INSERT INTO swagger (username, password, status) VALUES
(@username, @password, @status);
select last_insert_rowid();"

            cmd.CommandText = strSQL
            cmd.Parameters.Add("@username", DbType.String)
            ' Trimmed and lowercased, matching the lower(username) comparisons used by the update,
            ' reset and delete queries.
            cmd.Parameters("@username").Value = TxbUserNameSwagger.Text.Trim.ToLower
            cmd.Parameters.Add("@password", DbType.String)
            ' Every new swagger user starts with the hash of the same fixed default password,
            ' passed through PrepMySQLString before it is stored.
            cmd.Parameters("@password").Value = PrepMySQLString(ComputeHash("123456", "SHA256", Nothing))
            cmd.Parameters.Add("@status", DbType.Int32)
            ' CheckState converts to 0 for Unchecked, 1 for Checked and 2 for Indeterminate, so a
            ' checked box stores status 1.
            cmd.Parameters("@status").Value = CInt(ChkStatusSwagger.CheckState)

            If CInt(cmd.ExecuteScalar()) <> 0 Then
                booResultado = True
            End If
            sqlConnection1.Close()

        Catch ex As Exception
            booResultado = False
            MsgBox(ex.Message)
        Finally
            cmd.Dispose()
            If sqlConnection1 IsNot Nothing Then sqlConnection1.Dispose()
        End Try
        Return booResultado
    End Function

    Private Sub BtnUpdate_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnUpdate.Click

        ' The username is trimmed here, and SQLiteUpdateUser lowercases it. The form is reset and
        ' reloaded only when the update returns True.
        If SQLiteUpdateUser(TxbUserName.Text.Trim) = True Then
            Clrdata(GrpBoxUsers.Controls)
            TxbSta(GrpBoxUsers.Controls, False)
            Getusers()
        End If
    End Sub
    ''' <summary>
    ''' Returns True whenever the statement runs without an exception, including when no row matched
    ''' the name, because the affected-row count from ExecuteNonQuery is not checked.
    ''' </summary>
    Public Function SQLiteUpdateUser(strUser As String) As Boolean

        Dim cmd As New SQLiteCommand

        Dim booResultado As Boolean
        Dim sqlConnection1 As SQLiteConnection = Nothing
        Try
            sqlConnection1 = New SQLiteConnection With {.ConnectionString = strSQLiteConnString}
            sqlConnection1.Open()
            cmd.Connection = sqlConnection1
            ' Rows are matched with lower(username) = a lowercased name, so case differences in
            ' stored names still match. The name is compared exactly, as in SQLiteDeleteUser.
            Dim strSQL As String = "UPDATE users Set name = @nombre,  email = @correo, role = @role, status = @status, roleid = @roleid, emailConfirmed = @emailConfirmed WHERE lower(username) = @username;"
            cmd.CommandText = strSQL
            cmd.Parameters.Add("@nombre", DbType.String)
            cmd.Parameters("@nombre").Value = TxbName.Text.Trim
            cmd.Parameters.Add("@correo", DbType.String)
            cmd.Parameters("@correo").Value = TxbEmail.Text.Trim
            cmd.Parameters.Add("@role", DbType.String)
            cmd.Parameters("@role").Value = CboRoles.Text
            cmd.Parameters.Add("@status", DbType.Int32)
            cmd.Parameters("@status").Value = CInt(ChkStatus.CheckState)
            cmd.Parameters.Add("@roleid", DbType.Int32)
            ' CInt throws when TxbRolId is empty or not a number. The Catch below then shows the
            ' message and returns False before anything is written.
            cmd.Parameters("@roleid").Value = CInt(TxbRolId.Text)
            cmd.Parameters.Add("@emailConfirmed", DbType.Int32)
            cmd.Parameters("@emailConfirmed").Value = CInt(ChkEmailConfirmed.CheckState)
            cmd.Parameters.Add("@username", DbType.String)
            cmd.Parameters("@username").Value = strUser.ToLower
            cmd.ExecuteNonQuery()

            sqlConnection1.Close()
            booResultado = True
        Catch ex As Exception
            booResultado = False
            MsgBox(ex.Message)

        Finally
            cmd.Dispose()
            If sqlConnection1 IsNot Nothing Then sqlConnection1.Dispose()
        End Try
        Return booResultado
    End Function

    Private Sub BtnDel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnDel.Click

        ' The return value of SQLiteDeleteUser is ignored here. That method reloads the grid
        ' itself on success, and on failure it has already shown the error.
        If MessageBox.Show("Desea eliminar el usuario: " + TxbUserName.Text, "", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
            SQLiteDeleteUser(TxbUserName.Text)
        End If
    End Sub

    Private Sub BtnResetPass_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnResetPass.Click

        ' Only a Yes answer resets the password. The name is passed untrimmed, and
        ' SQLiteRemovePasswordUser lowercases it.
        If MessageBox.Show("Desea modificar la contraseña del usuario " + TxbUserName.Text + " a la contraseña por defecto (123456)?", "", MessageBoxButtons.YesNo) = Windows.Forms.DialogResult.Yes Then
            SQLiteRemovePasswordUser(TxbUserName.Text)
        End If

    End Sub
    ''' <summary>
    ''' Sets the stored password to the hash of the same default value used for new swagger users,
    ''' tells the operator the new password, and reloads the users grid.
    ''' </summary>
    Public Function SQLiteRemovePasswordUser(strUser As String) As Boolean

        Dim cmd As New SQLiteCommand
        Try
            Dim sqlConnection1 As New SQLiteConnection With {.ConnectionString = strSQLiteConnString}

            sqlConnection1.Open()
            cmd.Connection = sqlConnection1
            Dim strSQL As String = "UPDATE users Set password = @password WHERE lower(username) = @username;"
            cmd.CommandText = strSQL
            cmd.Parameters.Add("@password", DbType.String)
            cmd.Parameters("@password").Value = PrepMySQLString(ComputeHash("123456", "SHA256", Nothing))
            cmd.Parameters.Add("@username", DbType.String)
            cmd.Parameters("@username").Value = strUser.ToLower
            cmd.ExecuteNonQuery()
            sqlConnection1.Close()

            ' This message appears after the UPDATE runs, even when no row had the given name.
            MsgBox("Contraseña de Usuario " + vbCrLf + vbCrLf + strUser + vbCrLf + vbCrLf + "Modificada a:" + vbCrLf + vbCrLf + "123456")

            Getusers()

            Return True
        Catch ex As Exception

            MsgBox(ex.Message)
            Return (False)

        End Try
    End Function

    Public Function SQLiteDeleteUser(strUser As String) As Boolean

        Dim cmd As New SQLiteCommand

        Dim sqlConnection1 As SQLiteConnection = Nothing
        Try
            sqlConnection1 = New SQLiteConnection With {.ConnectionString = strSQLiteConnString}
            sqlConnection1.Open()
            cmd.Connection = sqlConnection1
            ' The lowercased name is compared exactly against lower(username), so ASCII case is
            ' ignored and only rows with that name are deleted.
            Dim strSQL As String = "DELETE FROM users WHERE lower(username) = @username;"
            cmd.CommandText = strSQL
            cmd.Parameters.Add("@username", DbType.String)
            cmd.Parameters("@username").Value = strUser.ToLower
            cmd.ExecuteNonQuery()
            sqlConnection1.Close()
            Getusers()
            Return True
        Catch ex As Exception

            MsgBox(ex.Message)
            Return (False)

        Finally
            cmd.Dispose()
            If sqlConnection1 IsNot Nothing Then sqlConnection1.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' FrmChgPassWd receives 0 here and 1 from BtnMainPassword_Click. The same dialog serves both
    ''' buttons, and the argument is the only difference.
    ''' </summary>
    Private Sub BtnChangePass_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnChangePass.Click
        Dim App As New FrmChgPassWd(0)
        App.ShowDialog()
    End Sub

    ''' <summary>
    ''' Must run before the form is used: it returns when the stored hash matches an empty password,
    ''' and otherwise allows up to three login attempts before ending the process.
    ''' </summary>
    Public Sub UserLogin()
        Try

            Dim II As Integer

            ' When no previous user is known, "admin" becomes the default name that is copied into
            ' mLastUser.
            If strLastUser = Nothing Then
                strLastUser = "admin"
            End If
            mLastUser = strLastUser

            ' When strPassword is the SHA256 hash of an empty string, no password is set, so the
            ' login dialog is skipped.
            If VerifyHash("", "SHA256", strPassword) = True Then
                Exit Sub
            End If

            ' Three passes, with II taking 0, 1 and 2. A correct password leaves the loop early,
            ' and a wrong one on the third pass ends the process.
            For II = 0 To 2

                Dim App As New FrmLogin
                App.ShowDialog()

                ' mBoolLoginData is False when the dialog returned no login data, and End then
                ' terminates the whole application at once.
                If mBoolLoginData = False Then
                    End

                Else
                    If VerifyHash(mStrPassword, "SHA256", strPassword) = True Then
                        Exit For
                    Else

                        ' mFlgUser is a code that FrmLogin sets: 1 means a wrong password, 2 an
                        ' unknown user and 3 a read failure. For 0 or any other value no message
                        ' is shown, but the attempt still counts.
                        Select Case mFlgUser
                            Case 1 : MsgBox("Error en contraseña!", vbExclamation)
                            Case 2 : MsgBox("Usuario no existe!", vbExclamation)
                            Case 3 : MsgBox("Error en lectura de usuarios", vbCritical)
                            Case 0
                            Case Else
                        End Select
                        If II = 2 Then
                            End
                        End If
                    End If
                End If
            Next II

        Catch ex As Exception

            End

        End Try
    End Sub

    Private Sub BtnMainPassword_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnMainPassword.Click
        Dim App As New FrmChgPassWd(1)
        App.ShowDialog()
    End Sub

    Private Sub BtnTokens_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnTokens.Click
        ' The selected user's id is passed, whereas BtnTokensAll_Click passes 0. CInt throws when
        ' TxbUserID is empty or not numeric, and no Try surrounds this call.
        Dim App As New FrmTokens(CInt(TxbUserID.Text))
        App.ShowDialog()
    End Sub

    Private Sub BtnTokensAll_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnTokensAll.Click
        Dim App As New FrmTokens(0)
        App.ShowDialog()
    End Sub

    Private Sub BtnValidations_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnValidations.Click
        Dim App As New FrmValidaciones(0)
        App.ShowDialog()
    End Sub

    Private Sub BtnSwagger_Click(sender As Object, e As EventArgs) Handles BtnSwagger.Click
        ' Opens the same FrmValidaciones dialog as BtnValidations_Click, but with 1 instead of 0.
        Dim App As New FrmValidaciones(1)
        App.ShowDialog()

    End Sub

    ''' <summary>
    ''' Puts the swagger group into new-user mode: fields are enabled and cleared, only Save is
    ''' available, the info labels are blanked, and the status defaults to checked.
    ''' </summary>
    Private Sub BtnAddNewSwagger_Click(sender As Object, e As EventArgs) Handles BtnAddNewSwagger.Click
        TxbSta(GrpSwaggerUsers.Controls, True)
        ClearData(GrpSwaggerUsers.Controls)
        BtnSaveSwagger.Enabled = True
        BtnDelSwagger.Enabled = False
        BtnResetPassSwagger.Enabled = False
        BtnChangePassSwagger.Enabled = False

        LblLastSwagger.Text = String.Empty
        LblIpAddrSwagger.Text = String.Empty
        LblStatusSwagger.Text = String.Empty
        ChkStatusSwagger.Checked = True

        TxbUserNameSwagger.Focus()
    End Sub

    Private Sub BtnSaveSwagger_Click(sender As Object, e As EventArgs) Handles BtnSaveSwagger.Click

        ' After a save, both params flags are read again with GetSwaggBol and GetSwaggModelBol
        ' before the swagger user list is reloaded.
        If SQLiteSaveUserSwagger() = True Then
            Clrdata(GrpSwaggerUsers.Controls)
            TxbSta(GrpSwaggerUsers.Controls, False)
            GetSwaggBol()
            GetSwaggModelBol()
            GetusersSwagger()
        End If
    End Sub

    Private Sub ChkAccessControl_CheckedChanged(sender As Object, e As EventArgs) Handles ChkAccessControl.CheckedChanged

        Dim cmd As New SQLiteCommand

        Try
            Dim sqlConnection1 As New SQLiteConnection With {.ConnectionString = strSQLiteConnString}

            sqlConnection1.Open()
            cmd.Connection = sqlConnection1
            ' Writes only the params row with id 1. The readers below take their values from
            ' whichever row is read last.
            Dim strSQL As String = "UPDATE params Set swagAuth = @bol WHERE id = 1;"
            cmd.CommandText = strSQL
            cmd.Parameters.Add("@bol", DbType.Int32)
            ' The CheckState enum is sent as-is to an Int32 parameter, so a checked box stores 1
            ' and an unchecked box stores 0.
            cmd.Parameters("@bol").Value = ChkAccessControl.CheckState
            cmd.ExecuteNonQuery()
            sqlConnection1.Close()

        Catch ex As Exception

            MsgBox(ex.Message)

        End Try
    End Sub

    ''' <summary>
    ''' Loads mBolSwagAuth from the second column of params. On any exception the flag becomes
    ''' False, and when the database file is missing the flag keeps its current value.
    ''' </summary>
    Public Sub GetSwaggBol()
        Try
            If File.Exists(mStrSQLiteDBFile) Then
                Dim sql As String = "SELECT * FROM params"
                Using conection As New SQLiteConnection(mStrSQLiteConnString)
                    Using command As New SQLiteCommand(sql, conection)
                        command.CommandType = CommandType.Text
                        conection.Open()
                        Using reader As SQLiteDataReader = command.ExecuteReader
                            If reader.HasRows Then
                                While reader.Read()
                                    ' With several rows in params, each Read overwrites the flag,
                                    ' so the value from the last row returned wins.
                                    mBolSwagAuth = reader(1)
                                End While
                            End If
                        End Using
                    End Using
                End Using
            End If
        Catch ex As Exception
            mBolSwagAuth = False
        End Try
    End Sub
    Private Sub CboRoles_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CboRoles.SelectedIndexChanged
        ' Each known role name maps to the id written to roleid by SQLiteUpdateUser; for example,
        ' "admins" gives 9. Any other text leaves TxbRolId as it was.
        Select Case CboRoles.Text
            Case "readonly"
                TxbRolId.Text = "1"
            Case "users"
                TxbRolId.Text = "2"
            Case "reports"
                TxbRolId.Text = "3"
            Case "mods"
                TxbRolId.Text = "4"
            Case "admins"
                TxbRolId.Text = "9"
        End Select
    End Sub
    Private Sub ChkSwagModels_CheckedChanged(sender As Object, e As EventArgs) Handles ChkSwagModels.CheckedChanged
        Dim cmd As New SQLiteCommand

        ' The in-memory value is always updated, with 1 meaning checked and -1 meaning unchecked,
        ' even when the database is not written.
        If ChkSwagModels.Checked = True Then
            mIntSwagModel = 1
        Else
            mIntSwagModel = -1
        End If

        ' The params row is updated only while bolGlobal is True. Otherwise the change stays in
        ' mIntSwagModel alone.
        If bolGlobal = True Then

            Try

                Dim sqlConnection1 As New SQLiteConnection With {.ConnectionString = strSQLiteConnString}
                sqlConnection1.Open()
                cmd.Connection = sqlConnection1
                Dim strSQL As String = "UPDATE params Set swagModel = @bol WHERE id = 1;"
                cmd.CommandText = strSQL
                cmd.Parameters.Add("@bol", DbType.Int32)
                cmd.Parameters("@bol").Value = mIntSwagModel

                cmd.ExecuteNonQuery()

                sqlConnection1.Close()

            Catch ex As Exception
                MsgBox(ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Reads the third column of params into mIntSwagModel, keeping the value from the last row
    ''' returned. It falls back to -1, the same value an unchecked box sets, when any exception
    ''' occurs.
    ''' </summary>
    Public Sub GetSwaggModelBol()
        Try
            If File.Exists(mStrSQLiteDBFile) Then
                Dim sql As String = "SELECT * FROM params"
                Using conection As New SQLiteConnection(mStrSQLiteConnString)
                    Using command As New SQLiteCommand(sql, conection)
                        command.CommandType = CommandType.Text
                        conection.Open()
                        Using reader As SQLiteDataReader = command.ExecuteReader
                            If reader.HasRows Then
                                While reader.Read()
                                    mIntSwagModel = reader(2)
                                End While
                            End If
                        End Using
                    End Using
                End Using
            End If
        Catch ex As Exception
            mIntSwagModel = -1
        End Try
    End Sub

    Private Sub BtnGenRandomBytes_Click(sender As Object, e As EventArgs) Handles BtnGenRandomBytes64.Click
        ' The generated value goes into the secret-key box. BtnGenRandomBytes40_Click calls the
        ' same helper with 40 for the API key.
        TxbSecretKey.Text = GenerateRandomBytesToHex(64)
    End Sub

    Private Sub BtnSaveCfg_Click(sender As Object, e As EventArgs) Handles BtnSaveCfg.Click
        SaveData()
    End Sub

    Public Sub SaveData()

        ' The module fields are assigned before the database write, so they hold the new text even
        ' when the file is missing or the UPDATE fails.
        mStrSwaggerApiVersion = TxbSwaggerApiVersion.Text
        mStrSwaggerContactEmail = TxbSwaggerContactEmail.Text
        mStrSwaggerContactName = TxbSwaggerContactName.Text
        mStrSwaggerContactURL = TxbSwaggerContactURL.Text
        mStrSwaggerDescription = TxbSwaggerDescription.Text
        mStrSwaggerDocumentTitle = TxbSwaggerDocumentTitle.Text
        mStrSwaggerTermsOfServiceUrl = TxbSwaggerTermsOfServiceUrl.Text
        mStrSwaggerTitle = TxbSwaggerTitle.Text
        mStrSwaggerTokenUrl = TxbSwaggerTokenUrl.Text

        ' The statement has no WHERE clause, so it sets these columns in every row of params, not
        ' only the row with id 1.
        Dim strSql As String = "UPDATE params SET SwaggerApiVersion = @SwaggerApiVersion, SwaggerContactEmail = @SwaggerContactEmail,
                                SwaggerContactName = @SwaggerContactName, SwaggerContactURL = @SwaggerContactURL, SwaggerDescription = @SwaggerDescription,
                                SwaggerDocumentTitle = @SwaggerDocumentTitle, SwaggerTermsOfServiceUrl = @SwaggerTermsOfServiceUrl, SwaggerTitle = @SwaggerTitle,
                                SwaggerTokenUrl = @SwaggerTokenUrl;"
        Try

            ' When the database file is missing nothing is written and no message appears.
            ' Exceptions below are shown in a message box, and the success box appears only after
            ' the write.
            If File.Exists(mStrSQLiteDBFile) Then

                Using conection As New SQLiteConnection(mStrSQLiteConnString)
                    Using command As New SQLiteCommand(strSql, conection)

                        command.CommandType = CommandType.Text

                        command.Parameters.Add("@SwaggerApiVersion", DbType.String)
                        command.Parameters("@SwaggerApiVersion").Value = mStrSwaggerApiVersion

                        command.Parameters.Add("@SwaggerContactEmail", DbType.String)
                        command.Parameters("@SwaggerContactEmail").Value = mStrSwaggerContactEmail

                        command.Parameters.Add("@SwaggerContactName", DbType.String)
                        command.Parameters("@SwaggerContactName").Value = mStrSwaggerContactName

                        command.Parameters.Add("@SwaggerContactURL", DbType.String)
                        command.Parameters("@SwaggerContactURL").Value = mStrSwaggerContactURL

                        command.Parameters.Add("@SwaggerDescription", DbType.String)
                        command.Parameters("@SwaggerDescription").Value = mStrSwaggerDescription

                        command.Parameters.Add("@SwaggerDocumentTitle", DbType.String)
                        command.Parameters("@SwaggerDocumentTitle").Value = mStrSwaggerDocumentTitle

                        command.Parameters.Add("@SwaggerTermsOfServiceUrl", DbType.String)
                        command.Parameters("@SwaggerTermsOfServiceUrl").Value = mStrSwaggerTermsOfServiceUrl

                        command.Parameters.Add("@SwaggerTitle", DbType.String)
                        command.Parameters("@SwaggerTitle").Value = mStrSwaggerTitle

                        command.Parameters.Add("@SwaggerTokenUrl", DbType.String)
                        command.Parameters("@SwaggerTokenUrl").Value = mStrSwaggerTokenUrl

                        ' The connection is opened only after all nine parameters are added, so it
                        ' stays open just for the single ExecuteNonQuery.
                        conection.Open()
                        command.ExecuteNonQuery()
                        conection.Close()
                        MsgBox(DateTime.Now.ToString("HH:mm:ss") + " - Datos Actualizados Correctamente")

                    End Using
                End Using
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    Private Sub BtnResetIIS_Click(sender As Object, e As EventArgs) Handles BtnResetIIS.Click
        Dim App As New FrmIIS
        App.ShowDialog()
    End Sub

    Private Sub DgvUsersSw_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles DgvUsersSw.CellClick
        ' A RowIndex of -1 is the column header row. Clicking it loads nothing.
        If (e.RowIndex <> -1) Then
            If DgvUsersSw.CurrentCell.RowIndex >= 0 Then

                ' Fixed grid column order: 0 is the id, 1 the name, 3 the status, 4 the last
                ' access time, 5 the last status and 6 the last IP address.
                TxbUserIDSwagger.Text = DgvUsersSw.Rows(e.RowIndex).Cells(0).Value
                TxbUserNameSwagger.Text = DgvUsersSw.Rows(e.RowIndex).Cells(1).Value.ToString
                Dim dtConv As Date = CDate(DgvUsersSw.Rows(e.RowIndex).Cells(4).Value)
                LblLastSwagger.Text = "Ultimo Acceso: " + dtConv.ToString("yyyy/MM/dd HH:mm:ss")
                LblIpAddrSwagger.Text = "Ultimo IpAddr: " + DgvUsersSw.Rows(e.RowIndex).Cells(6).Value.ToString
                LblStatusSwagger.Text = "Ultimo Status: " + DgvUsersSw.Rows(e.RowIndex).Cells(5).Value.ToString
                ' The stored status integer is cast back to a CheckState, so 1 checks the box and
                ' 0 clears it.
                ChkStatusSwagger.CheckState = CInt(DgvUsersSw.Rows(e.RowIndex).Cells(3).Value.ToString)
                TxbSta(GrpSwaggerUsers.Controls, True)
                ' Once an existing user is loaded, the name cannot be edited and Save is disabled.
                ' Delete, reset and change-password act on the loaded row instead.
                TxbUserNameSwagger.Enabled = False
                BtnResetPassSwagger.Enabled = True
                BtnSaveSwagger.Enabled = False
                BtnDelSwagger.Enabled = True
                BtnChangePassSwagger.Enabled = True
                ErrorProvider1.Clear()
                TxbUserNameSwagger.Select()
            End If
        End If
    End Sub

    Private Sub BtnGenRandomBytes40_Click(sender As Object, e As EventArgs) Handles BtnGenRandomBytes40.Click
        TxbApiKey.Text = GenerateRandomBytesToHex(40)
    End Sub

    Private Sub TxbSQLTimeout_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TxbSQLTimeout.KeyPress
        ' Only keys that IsNumeric accepts, meaning digits, and Backspace reach the box. For
        ' example, '7' is typed, while 'a' is discarded because Handled is True.
        If Not IsNumeric(e.KeyChar) And Not e.KeyChar = Chr(Keys.Back) Then
            e.Handled = True
        End If
    End Sub

    Private Sub BtnClientes_Click(sender As Object, e As EventArgs) Handles BtnClientsList.Click
        ' Stores the current user's name and id in module fields before FrmClientsLst opens. CInt
        ' throws if TxbUserID is not numeric.
        mStrUsername = TxbUserName.Text
        mIntUserId = CInt(TxbUserID.Text)

        Dim App As New FrmClientsLst


        App.ShowDialog()

        mClientsList = mClientsList

        ' After the clients dialog closes, the users group is cleared and disabled, and the grid
        ' is reloaded.
        Clrdata(GrpBoxUsers.Controls)
        TxbSta(GrpBoxUsers.Controls, False)
        Getusers()

    End Sub

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            ' The designer's components container is disposed only on an explicit Dispose call,
            ' and the base form is disposed in every case through Finally.
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

End Class
