' Keeps the sucursales table of the SQLite data database in step with the DGVSucursales grid. It
' writes edited grid rows back, adds a blank row, and deletes the selected row. Each write opens
' its own connection, then awaits ReadSucursales. ReadSucursales replaces the shared dtSucursales
' table and rebinds it through bsSucTkt to the grid. After a reload, each write disables the
' delete and modify buttons, makes the grid read-only and clears LblId. VerificaDBApp only reports
' the Boolean result of TestBDApp in a message box.
Imports System.Security.Cryptography
Imports Newtonsoft.Json
Imports System.Net.Mail
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Net.Mime.MediaTypeNames
Imports System.Data.SQLite

Partial Public Class FrmCfg
    Inherits Form

    ''' <summary>
    ''' Sends one parameterized UPDATE per grid row, keyed by id, reusing a single command on one
    ''' open connection. There is no transaction, so an exception aborts the remaining rows but
    ''' keeps the ones already written.
    ''' </summary>
    Public Async Sub SaveSucursales()
        Dim strSucursal As New String(String.Empty)
        Dim strUrl As New String(String.Empty)
        Dim strDescripcion As New String(String.Empty)
        Dim intId As Integer
        Dim intSys As Integer
        Dim strQuery As String = "UPDATE sucursales SET sucursal = @sucursal, descripcion = @descripcion, url = @url, sistema = @sistema
                                    WHERE id = @id;"

        Try

            Using SqlConn As New SQLiteConnection(mStrSQLiteDataDBConnString)
                Using sqlCmd As New SQLiteCommand(strQuery, SqlConn)
                    SqlConn.Open()

                    For Each FilaDGV In DGVSucursales.Rows
                        ' Pads the code with zeros to three characters, so "7" becomes "007";
                        ' longer codes are left as they are.
                        strSucursal = FilaDGV.Cells("sucursal").Value.ToString.PadLeft(3, "0")
                        strUrl = FilaDGV.Cells("url").Value.ToString
                        strDescripcion = FilaDGV.Cells("descripcion").Value.ToString()
                        intId = CInt(FilaDGV.Cells("id").Value.ToString)
                        intSys = CInt(FilaDGV.Cells("sistema").Value.ToString)

                        Try
                            ' Forces the code to match the row id. With id 12 and code "005", the
                            ' code becomes "012". A non-numeric code such as "ABC" makes CInt
                            ' throw, and the catch applies the same rule, so with id 3 it becomes
                            ' "003".
                            If CInt(strSucursal) <> intId Then
                                strSucursal = intId.ToString.PadLeft(3, "0")
                            End If
                        Catch ex As Exception
                            strSucursal = intId.ToString.PadLeft(3, "0")
                        End Try

                        ' Definir el tipo de comando  
                        sqlCmd.CommandType = CommandType.Text

                        ' Añadir los parámetros necesarios  
                        sqlCmd.Parameters.Add("@descripcion", DbType.String)
                        ' Parameters are added again for every row. This works only because the
                        ' collection is cleared after each execution; otherwise the second row
                        ' would add duplicate names.
                        sqlCmd.Parameters("@descripcion").Value = strDescripcion
                        sqlCmd.Parameters.Add("@url", DbType.String)
                        sqlCmd.Parameters("@url").Value = strUrl
                        sqlCmd.Parameters.Add("@sucursal", DbType.String)
                        sqlCmd.Parameters("@sucursal").Value = strSucursal
                        sqlCmd.Parameters.Add("@id", DbType.Int32)
                        sqlCmd.Parameters("@id").Value = intId
                        sqlCmd.Parameters.Add("@sistema", DbType.Int32)
                        sqlCmd.Parameters("@sistema").Value = intSys

                        ' Ejecutar el comando  
                        sqlCmd.ExecuteNonQuery()
                        ' Limpiar los parámetros
                        sqlCmd.Parameters.Clear()
                    Next
                    SqlConn.Close()
                End Using
            End Using

            ' Reloads after the connection is disposed, so the grid shows the stored values,
            ' including any codes rewritten from the id.
            Await ReadSucursales()
            BtnDelSuc.Enabled = False
            BtnModSuc.Enabled = False
            DGVSucursales.ReadOnly = True
            LblId.Text = String.Empty

        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
    ''' <summary>
    ''' Returns True after a successful reload, or False after showing the error. The adapter opens
    ''' and closes the connection itself during Fill.
    ''' </summary>
    Public Async Function ReadSucursales() As Task(Of Boolean)
        Try
            ' A new table is created before filling, so rows from earlier loads do not pile up in
            ' the shared field.
            dtSucursales = New DataTable()
            strSQLQuery = "SELECT * FROM sucursales Order by Id"
            Using SqlConn As New SQLiteConnection(mStrSQLiteDataDBConnString)

                Dim SqlDA = New SQLiteDataAdapter(strSQLQuery, SqlConn)
                ' Fill runs on a thread-pool thread. The grid and binding source are touched only
                ' after the await, back on the calling context.
                Await Task.Run(Function() SqlDA.Fill(dtSucursales))
            End Using

            ' Clearing the data source first forces the binding source and the grid to rebind to
            ' the new table instead of keeping the old one.
            bsSucTkt.DataSource = Nothing
            bsSucTkt.DataSource = dtSucursales

            DGVSucursales.DataSource = Nothing
            dgvFormat(DGVSucursales)
            DGVSucursales.DataSource = bsSucTkt
            dgvFormat(DGVSucursales)
        Catch ex As Exception
            MsgBox(ex.Message)    ' Manejar errores  
            Return False
        End Try

        Return True

    End Function

    Private Async Sub BtnDelSuc_Click(sender As Object, e As EventArgs) Handles BtnDelSuc.Click
        Try
            ' Reads the first selected row. With no selection, indexing throws and the handler's
            ' catch shows the message.
            Dim sucursal As String = DGVSucursales.SelectedRows(0).Cells("sucursal").Value
            ' The id text is converted implicitly to Integer, so a non-numeric value throws before
            ' any delete runs.
            Dim intId As Integer = DGVSucursales.SelectedRows(0).Cells("id").Value.ToString
            Dim strQuery As String = "DELETE FROM sucursales WHERE id = " & intId & ""
            'Manda a borrar de la tabla de sucursales
            Using SqlConn As New SQLiteConnection(mStrSQLiteDataDBConnString)
                Using sqlCmd As New SQLiteCommand(strQuery, SqlConn)
                    SqlConn.Open()
                    sqlCmd.ExecuteNonQuery()
                    SqlConn.Close()
                End Using
            End Using
            Await ReadSucursales()
            BtnDelSuc.Enabled = False
            BtnModSuc.Enabled = False
            DGVSucursales.ReadOnly = True
            LblId.Text = String.Empty
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Async Sub BtnAddSuc_Click(sender As Object, e As EventArgs) Handles BtnAddSuc.Click
        Try
            ' Inserts a placeholder row with empty text fields and sistema 1. No id is supplied,
            ' so its value comes from the table's own definition; SaveSucursales later rewrites
            ' the empty code from that id.
            strSQLQuery = "INSERT INTO sucursales(sucursal, descripcion, url, sistema) VALUES (@sucursal, @descripcion, @url, @sistema);"

            Using SqlConn As New SQLiteConnection(mStrSQLiteDataDBConnString)
                Using sqlCmd As New SQLiteCommand(strSQLQuery, SqlConn)
                    SqlConn.Open()

                    ' Definir el tipo de comando  
                    sqlCmd.CommandType = CommandType.Text

                    ' Añadir los parámetros necesarios  
                    sqlCmd.Parameters.Add("@descripcion", DbType.String)
                    sqlCmd.Parameters("@descripcion").Value = String.Empty
                    sqlCmd.Parameters.Add("@url", DbType.String)
                    sqlCmd.Parameters("@url").Value = String.Empty
                    sqlCmd.Parameters.Add("@sucursal", DbType.String)
                    sqlCmd.Parameters("@sucursal").Value = String.Empty
                    sqlCmd.Parameters.Add("@sistema", DbType.Int32)
                    sqlCmd.Parameters("@sistema").Value = 1

                    ' Ejecutar el comando  
                    sqlCmd.ExecuteNonQuery()
                    sqlCmd.Parameters.Clear()
                    SqlConn.Close()
                End Using
            End Using

            Await ReadSucursales()
            BtnDelSuc.Enabled = False
            BtnModSuc.Enabled = False
            DGVSucursales.ReadOnly = True
            LblId.Text = String.Empty
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

    End Sub

    ''' <summary>
    ''' Shows an information or critical message depending on whether the awaited TestBDApp result
    ''' is True.
    ''' </summary>
    Public Async Sub VerificaDBApp()
        If Await TestBDApp() Then
            MsgBox("BDApp en instancia, se encuentra usuario por defecto.", vbInformation)
        Else
            MsgBox("Error en BDApp, no se encuentra usuario por defecto.", vbCritical)
        End If
    End Sub


End Class
