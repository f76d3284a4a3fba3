' Async SQL Server persistence for delivery-store data: removing webhook registrations and stores,
' saving menus, and inserting or updating stores, all through the module-level connection string
' mStrBDDelConn. Each method builds a parameterized text command, opens its own connection, and
' runs it. Failures are logged through WriteLog at level 3 and turned into a failure return value
' instead of being thrown. Only the webhook deletion checks first that the database exists. The
' methods share no state besides the connection string and need no particular call order.
Imports System.Data.SqlClient

Partial Module VarsFuncsRappi
    ''' <summary>
    ''' Returns True only when the database check passes and the delete runs without an exception.
    ''' The affected-row count is never read, so a call that matches no row still returns True.
    ''' </summary>
    Public Async Function DeleteWebhookMSSQL(storeId As Int64, eventId As Int32) As Task(Of Boolean)
        Const cnsFuncName As String = "DeleteWebhookMSSQL"
        Dim sSQL As String


        ' When the database is reported missing, no connection is opened. A level-2 entry is
        ' logged and False is returned.
        If Await CheckDatabaseExists(mStrDelSvrSQL, "BDDel") = True Then
            Try
                sSQL = "DELETE FROM rappiStoresWebhooks WHERE storeid = @storeId AND eventid = @eventId"

                Using objSqlConn = New SqlClient.SqlConnection(mStrBDDelConn)
                    Using objSqlcomm = New SqlClient.SqlCommand
                        With objSqlcomm
                            .Connection = objSqlConn
                            .CommandType = CommandType.Text
                            .CommandText = sSQL
                            .Parameters.Add("@storeId", SqlDbType.BigInt)
                            .Parameters("@storeId").Value = storeId
                            .Parameters.Add("@eventId", SqlDbType.NVarChar)
                            .Parameters("@eventId").Value = eventId
                        End With

                        ' The connection opens only after the command is fully built. The nested
                        ' Using blocks dispose both objects even when the execute throws, so
                        ' control still reaches the Catch cleanly.
                        Await objSqlConn.OpenAsync
                        Await objSqlcomm.ExecuteNonQueryAsync()
                        objSqlcomm.Parameters.Clear()
                        objSqlConn.Close()
                    End Using
                End Using
                ' Reached only after both Using blocks have disposed the command and the
                ' connection.
                Return True
            Catch ex As Exception
                WriteLog("Error DeleteWebhookMSSQL.", 3, ex)
                Return False
            End Try
        Else
            WriteLog("Database BDDel not found.", 2, Nothing)
            Return False
        End If
    End Function

    ''' <summary>
    ''' Same delete pattern, but disposal is manual: the Finally block disposes both objects on
    ''' success and failure alike. As in the webhook delete, True means no exception occurred, not
    ''' that a row was removed.
    ''' </summary>
    Public Async Function DeleteStoreMSSQLDB(storeId As Integer) As Task(Of Boolean)
        Const cnsFuncName As String = "DeleteStoreMSSQLDB"
        Dim objSqlcomm As New SqlClient.SqlCommand
        Dim objSqlConn As SqlClient.SqlConnection = Nothing
        Dim sSQL As String

        Try
            ' objSqlConn starts as Nothing, and the Finally uses ?. on it. So if creating or
            ' opening the connection fails, cleanup still runs without a second exception.
            objSqlConn = New SqlClient.SqlConnection With {.ConnectionString = mStrBDDelConn}
            Await objSqlConn.OpenAsync
            objSqlcomm.Connection = objSqlConn

            sSQL = "DELETE FROM rappiStores WHERE storeId = @storeId;"

            objSqlcomm.CommandText = sSQL
            objSqlcomm.Parameters.Add("@storeId", SqlDbType.Int)
            objSqlcomm.Parameters("@storeId").Value = storeId

            Await objSqlcomm.ExecuteNonQueryAsync()
            objSqlConn.Close()
            Return True
        Catch ex As Exception
            WriteLog("Error Delete DeleteStoreMSSQLDB.", 3, ex)
            Return False
        Finally
            objSqlcomm.Dispose()
            objSqlConn?.Dispose()
        End Try
    End Function

    ''' <summary>
    ''' An id of 0 selects an insert; any other id updates the row with that id. For an insert the
    ''' result is the new identity from SCOPE_IDENTITY, so a new row with id 15 returns 15. The
    ''' update batch selects nothing, so the scalar is Nothing and rc becomes 0. An exception also
    ''' leaves rc at its default of 0.
    ''' </summary>
    Public Async Function SaveRappiMenuListMSSQLDB(data As RappiMenuDT) As Task(Of Integer)
        Dim sSQL As String
        Dim rc As Integer

        Try
            If data.id = 0 Then
                sSQL = "INSERT INTO rappiMenus (storeId, storeName, menuName, date) VALUES (@storeId, @storeName, @menuName, @date);
                           SELECT SCOPE_IDENTITY();"
            Else
                sSQL = "UPDATE rappiMenus Set storeId = @storeId, storeName = @storeName, menuName = @menuName, date = @date WHERE id = @id;"
            End If

            Using objSqlConn = New SqlClient.SqlConnection(mStrBDDelConn)
                Using objSqlcomm = New SqlClient.SqlCommand
                    With objSqlcomm
                        .Connection = objSqlConn
                        .CommandType = CommandType.Text
                        .CommandText = sSQL
                        ' @id is bound in both branches. The insert text never references it, so
                        ' its value does not matter there.
                        .Parameters.Add("@id", SqlDbType.Int)
                        .Parameters("@id").Value = data.id
                        .Parameters.Add("@storeId", SqlDbType.NVarChar)
                        .Parameters("@storeId").Value = data.storeid
                        .Parameters.Add("@storeName", SqlDbType.NVarChar)
                        .Parameters("@storeName").Value = data.storeName
                        .Parameters.Add("@menuName", SqlDbType.NVarChar)
                        .Parameters("@menuName").Value = data.menuName
                        .Parameters.Add("@date", SqlDbType.DateTime)
                        .Parameters("@date").Value = data.date
                    End With

                    Await objSqlConn.OpenAsync
                    ' SCOPE_IDENTITY yields a decimal, which is narrowed to Integer on assignment.
                    rc = Await objSqlcomm.ExecuteScalarAsync()
                    objSqlcomm.Parameters.Clear()
                    objSqlConn.Close()
                End Using
            End Using
        Catch ex As Exception
            WriteLog("Error saving SaveRappiMenuMSSQLDB.", 3, ex)
        End Try

        Return rc
    End Function

    ''' <summary>
    ''' Upsert keyed on storeId: IF NOT EXISTS chooses the insert branch, which selects 1, or the
    ''' update branch, which selects 0. For example, the first save of store 900 inserts and sets rc
    ''' to 1; the next save updates and sets rc to 0. Both calls return True, because rc is not part
    ''' of the result.
    ''' </summary>
    Public Async Function SaveStoreMSSQLDB(data As storeIdDto) As Task(Of Boolean)
        Dim sSQL As String
        Dim rc As Integer

        Try
            sSQL = "
IF NOT EXISTS (SELECT * FROM rappiStores WHERE storeId = @storeId)
BEGIN
INSERT INTO rappiStores (storeId, integrationId, name, clientId, clientSecret, audience, pdvServer, rappiURL, rappiAuth)
VALUES (@storeId, @integrationId, @name, @clientId, @clientSecret, @audience, @pdvServer, @rappiURL, @rappiAuth)
SELECT 1;
END
ELSE
BEGIN
UPDATE rappiStores Set integrationId = @integrationId, name = @name, clientId = @clientId,
clientSecret = @clientSecret, audience = @audience, pdvServer = @pdvServer, rappiURL = @rappiURL, rappiAuth = @rappiAuth
WHERE storeId = @storeId;
SELECT 0;
END
"
            Using objSqlConn = New SqlClient.SqlConnection(mStrBDDelConn)
                Using objSqlcomm = New SqlClient.SqlCommand
                    With objSqlcomm
                        .Connection = objSqlConn
                        .CommandType = CommandType.Text
                        .CommandText = sSQL
                        .Parameters.Add("@storeId", SqlDbType.BigInt)
                        .Parameters("@storeId").Value = data.storeId
                        .Parameters.Add("@integrationId", SqlDbType.BigInt)
                        .Parameters("@integrationId").Value = data.integrationId
                        .Parameters.Add("@name", SqlDbType.NVarChar)
                        .Parameters("@name").Value = data.name
                        .Parameters.Add("@clientId", SqlDbType.NVarChar)
                        .Parameters("@clientId").Value = data.clientId
                        .Parameters.Add("@clientSecret", SqlDbType.NVarChar)
                        .Parameters("@clientSecret").Value = data.clientSecret
                        .Parameters.Add("@audience", SqlDbType.NVarChar)
                        .Parameters("@audience").Value = data.audience
                        .Parameters.Add("@pdvServer", SqlDbType.NVarChar)
                        .Parameters("@pdvServer").Value = data.pdvServer
                        .Parameters.Add("@rappiURL", SqlDbType.Int)
                        .Parameters("@rappiURL").Value = data.rappiURL
                        .Parameters.Add("@rappiAuth", SqlDbType.Int)
                        .Parameters("@rappiAuth").Value = data.rappiAuth

                    End With

                    Await objSqlConn.OpenAsync
                    rc = Await objSqlcomm.ExecuteScalarAsync()
                    objSqlcomm.Parameters.Clear()
                    objSqlConn.Close()
                    ' Returning from inside the Using blocks still disposes the command and the
                    ' connection before the caller resumes.
                    Return True
                End Using
            End Using
        Catch ex As Exception
            WriteLog("Error saving SaveStoreMSSQLDB.", 3, ex)
            Return False
        End Try
    End Function

End Module
