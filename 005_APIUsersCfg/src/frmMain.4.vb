' Loads every row of the SQLite users table into the users grid without blocking the form, and
' reports failures in a message box.
Imports System.Data.SQLite
Imports System.IO
Imports Newtonsoft.Json
Imports System.Data.SqlClient

Partial Public Class FrmMain
    Inherits System.Windows.Forms.Form

#Region " VARIABLES "

    Private WithEvents Label48 As System.Windows.Forms.Label
    Private WithEvents TxbSQLTimeout As System.Windows.Forms.TextBox

#End Region

#Region " RUTINAS DE CARGA DE DGW "

    ''' <summary>
    ''' Callers cannot await this Async Sub. If the database file is missing, the grid stays
    ''' unchanged and no message appears.
    ''' </summary>
    Public Async Sub Getusers()
        Dim dt As New DataTable
        Try
            If File.Exists(WebApi_VarsSubsFunc.mStrSQLiteDBFile) Then
                Try
                    Dim strSQL As String = "SELECT * from users;"
                    Using con As New SQLiteConnection(Vars.strSQLiteConnString)
                        Dim da As New SQLiteDataAdapter(strSQL, con)
                        ' Fill opens the connection itself on a worker thread, and the Await
                        ' resumes on the form's thread, so the grid can be updated below.
                        Await Task.Run(Function() da.Fill(dt))
                        DgvUsers.DataSource = Nothing
                        dgvFormat(DgvUsers)
                        DgvUsers.DataSource = dt
                        dgvFormat(DgvUsers)
                    End Using
                Catch ex As Exception
                    System.Windows.Forms.MessageBox.Show("Error loading users: " & ex.Message)
                End Try
            End If
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show("Error loading users: " & ex.Message)
        End Try
    End Sub

#End Region


End Class
