' Loads SQL Server tables into module-level DataTables with BindingSources and optional indexes,
' and saves menu categories. Each loader first calls CheckDatabaseExists for the target server and
' database. It then swaps in a new table, binding source and index before filling, so callers get
' fresh objects after every load. Fill runs inside Task.Run so the awaiting caller is not blocked.
' Errors are logged through WriteLog and reported as False.
Imports System.Threading.Tasks
Imports System.Linq
Imports System.Data.SqlClient
Imports System.Reflection
Imports Newtonsoft.Json
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports log4net


Partial Module VarsFuncsRappi

    ''' <summary>
    ''' Returns True after any successful fill, even one with zero rows, in which case
    ''' idxRappiAuthDomains stays Nothing. Controls bound to the previous bsRappiAuthDomains keep
    ''' the old data until they are rebound.
    ''' </summary>
    Public Async Function LoadRappiAuthDomainsMSSQL() As Task(Of Boolean)

        If Await CheckDatabaseExists(mStrDelSvrSQL, "BDDel") Then
            Try

                bsRappiAuthDomains = New BindingSource()
                dtRappiAuthDomains = New DataTable()

                idxRappiAuthDomains = Nothing
                Dim Qry As String = "SELECT * FROM rappiAuthDomains ORDER BY id"

                Using SqlCnn As New SqlConnection(mStrBDDelConn)

                    Dim adap = New SqlDataAdapter(Qry, SqlCnn)

                    ' SqlDataAdapter.Fill opens and closes the connection itself when it is
                    ' closed, so no explicit Open is needed here.
                    Await Task.Run(Function()
                                       Return adap.Fill(dtRappiAuthDomains)
                                   End Function)

                End Using

                ' BuildIndex is only called on a non-empty table, so readers of the index must
                ' allow for Nothing.
                If dtRappiAuthDomains.Rows.Count > 0 Then
                    idxRappiAuthDomains = BuildIndex(dtRappiAuthDomains, 0)
                End If

                ' The filter is cleared before the table is attached, so the new table starts
                ' unfiltered.
                bsRappiAuthDomains.Filter = Nothing
                bsRappiAuthDomains.DataSource = dtRappiAuthDomains

                Return True

            Catch ex As Exception
                WriteLog("Error loading LoadRappiAuthDomainsMSSQL.", 3, ex)
                Return False
            End Try
        Else
            WriteLog("Database BDDel not found.", 2, Nothing)
        End If
        Return False

    End Function

    ''' <summary>
    ''' Connects to master with the module's uid, pwd and mIntSQLTimeOut, and reports whether
    ''' sysdatabases holds a row with that name. A connection or query error is logged and also
    ''' yields False, so an unreachable server and a missing database give the same result.
    ''' </summary>
    Public Async Function CheckDatabaseExists(ByVal server As String, ByVal database As String) As Task(Of Boolean)

        ' Blank arguments return False without opening a connection.
        If String.IsNullOrEmpty(server) Or String.IsNullOrEmpty(database) Then
            Return False
        End If

        Dim result As Boolean = False
        Try

            Dim cnnString = "Data Source=" & server & ";" & _
                            "uid=" & uid & ";" & _
                            "pwd=" & pwd & ";" & _
                            "Initial Catalog=master;" & _
                            "Connection Timeout=" & mIntSQLTimeOut

            Dim sql = "select * from master.dbo.sysdatabases where name=@name"

            Using connection As New SqlConnection(cnnString)

                connection.Open()
                Using cmd As New SqlCommand(sql, connection)
                    cmd.Parameters.Add("@name", SqlDbType.NVarChar).Value = database
                    Using reader = Await cmd.ExecuteReaderAsync()
                        result = reader.HasRows
                    End Using
                End Using
                connection.Close()

            End Using

        Catch ex As Exception
            result = False
            WriteLog("Error CheckDatabaseExists, server: " & server & ", database: " & database, 3, ex)
        End Try

        Return result

    End Function

    ''' <summary>
    ''' Loads PdvPlu from the point-of-sale server into dtCatPlusGallaDex, sorted by PdvPlu_Cve. On
    ''' error it logs, shows a message box, and falls through to the final Return False. It does not
    ''' reset the filter the way the other loaders do.
    ''' </summary>
    Public Async Function LoadCatPlusGallaDex() As Task(Of Boolean)

        If Await CheckDatabaseExists(mPdvServer, "BDPdv") Then
            Try

                dtCatPlusGallaDex = New DataTable()
                bsCatPlusGallaDex = New BindingSource()
                idxCatPlusGallaDex = Nothing

                Dim Qry As String = "SELECT * FROM PdvPlu ORDER BY PdvPlu_Cve"

                Using SqlCnn As New SqlConnection(mBDPdvConn)

                    Dim adap = New SqlDataAdapter(Qry, SqlCnn)

                    Await Task.Run(Function()
                                       Return adap.Fill(dtCatPlusGallaDex)
                                   End Function)

                End Using

                ' The table returned by Trim_Datatable replaces the filled one before indexing, so
                ' the index and the binding both use the trimmed rows.
                dtCatPlusGallaDex = Trim_Datatable(dtCatPlusGallaDex)

                If dtCatPlusGallaDex.Rows.Count > 0 Then
                    idxCatPlusGallaDex = BuildIndex(dtCatPlusGallaDex, 0)
                End If

                bsCatPlusGallaDex.DataSource = dtCatPlusGallaDex

                Return True

            Catch ex As Exception
                WriteLog("Error LoadCatPlusGallaDex.", 3, ex)

                MsgBox("Error al leer base de datos PLUS Sierra.")
            End Try
        Else
            WriteLog("Database BDPdv not found.", 2, Nothing)
        End If
        Return False
    End Function

    ''' <summary>
    ''' Returns True whenever the statement runs, whether it inserted or updated. The scalar 1 or 0
    ''' only chooses the log message.
    ''' </summary>
    Public Async Function SaveCategoryMenuMSSQL(ByVal data As RappiMenuCat) As Task(Of Boolean)

        Try

            ' Returns 1 when no category with this id or name exists and a row is inserted. Otherwise it
            ' updates the row whose id is @id and returns 0; the existence check also matches on name,
            ' while the update key is the id alone.
            Dim Qry As String = "
IF NOT EXISTS (SELECT * FROM rappiMenusCategories WHERE id = @id OR name = @name)
BEGIN
INSERT INTO rappiMenusCategories (rappiId, name, sortingPosition) VALUES (@rappiId, @name, @sortingPosition)
SELECT 1;
END
ELSE
BEGIN
UPDATE rappiMenusCategories Set rappiId = @rappiId, name = @name, sortingPosition = @sortingPosition
WHERE id = @id;
SELECT 0;
END
"

            ' The single value comes from SELECT 1 or SELECT 0. For example, a new category gives
            ' 1 and logs "New SaveCategoryMenu.".
            Dim insertId As Integer

            ' Create connection.
            Using SqlCnn As New SqlConnection(mStrBDDelConn)
                Using SqlCmd As New SqlCommand
                    With SqlCmd
                        .Connection = SqlCnn
                        .CommandType = System.Data.CommandType.Text
                        .CommandText = Qry

                        ' @id is not part of the INSERT column list, so a new row gets its id from
                        ' the table. @id only matters for the existence check and the UPDATE
                        ' target.
                        .Parameters.Add("@id", SqlDbType.Int)
                        .Parameters("@id").Value = data.id

                        .Parameters.Add("@rappiId", SqlDbType.Int)
                        .Parameters("@rappiId").Value = data.rappiId

                        .Parameters.Add("@name", SqlDbType.NVarChar)
                        .Parameters("@name").Value = data.name

                        .Parameters.Add("@sortingPosition", SqlDbType.Int)
                        .Parameters("@sortingPosition").Value = data.sortingPosition

                        Await SqlCnn.OpenAsync()
                        Dim result = Await .ExecuteScalarAsync()
                        insertId = CInt(result)

                        .Parameters.Clear()

                        If insertId = 0 Then
                            WriteLog("Update SaveCategoryMenu.", 1, Nothing)
                        Else
                            WriteLog("New SaveCategoryMenu.", 1, Nothing)
                        End If

                        SqlCnn.Close()

                    End With
                End Using
            End Using

            Return True

        Catch ex As Exception
            WriteLog("Error saving SaveCategoryMenu.", 3, ex)
        End Try
        Return False

    End Function

    ''' <summary>
    ''' Reloads only the rows of rappiMenus whose id equals menuId, replacing dtRappiMenu,
    ''' bsRappiMenu and idxRappiMenu. A missing menu yields an empty table, a Nothing index and
    ''' still True.
    ''' </summary>
    Public Async Function LoadRappiMenuMSSQL(ByVal menuId As Integer) As Task(Of Boolean)

        If Await CheckDatabaseExists(mStrDelSvrSQL, "BDDel") Then
            Try

                bsRappiMenu = New BindingSource()
                dtRappiMenu = New DataTable()

                idxRappiMenu = Nothing
                Dim Qry As String = "SELECT * FROM rappiMenus WHERE id = @id"

                Using SqlCnn As New SqlConnection(mStrBDDelConn)

                    Dim adap = New SqlDataAdapter(Qry, SqlCnn)
                    ' The integer is sent as text. For example, menuId 42 becomes "42", and SQL
                    ' Server converts it when comparing with the id column.
                    adap.SelectCommand.Parameters.Add("@id", SqlDbType.NVarChar).Value = CStr(menuId)

                    Await Task.Run(Function()
                                       Return adap.Fill(dtRappiMenu)
                                   End Function)

                End Using

                If dtRappiMenu.Rows.Count > 0 Then
                    idxRappiMenu = BuildIndex(dtRappiMenu, 0)
                End If

                bsRappiMenu.Filter = Nothing
                bsRappiMenu.DataSource = dtRappiMenu

                Return True

            Catch ex As Exception
                WriteLog("Error loading dtrappiMenu.", 3, ex)
                Return False
            End Try
        Else
            WriteLog("Database BDDel not found.", 2, Nothing)
        End If
        Return False

    End Function

End Module
