' Saves and loads Rappi store access-token data and webhook registrations in the rappiStores and
' rappiStoresWebhooks tables of the BDDel SQL Server database. Each async function first awaits
' CheckDatabaseExists for mStrDelSvrSQL, then opens its own connection from mStrBDDelConn, so
' calls share no connection. Each returns True once its statement has run, and False when the
' database is missing or an exception is logged through WriteLog. The read function fills
' module-level fields such as mRappiAccessToken and mClientId, so callers must await it before
' using those fields.
Imports System.Data.SqlClient

Partial Module VarsFuncsRappi

#Region "Rappi - Write in MSSQL Server table rappiStores "
    Public Async Function UpdateTokenMSSQL(storeId As Long, tkn As Rappi_Access_Token_Response, strJSON As String) As Task(Of Boolean)

        ' The existence check sits before the Try, so an exception thrown by CheckDatabaseExists
        ' reaches the caller instead of being logged here.
        Dim tryDbDelExists As Boolean = Await CheckDatabaseExists(mStrDelSvrSQL, "BDDel")

        Try

            If tryDbDelExists = True Then

                Dim strSQL As String
                ' The statement only updates an existing row and sets storeId to its own value;
                ' when no row matches, nothing changes and the function still returns True.
                strSQL = "
UPDATE rappiStores Set rappiAccessToken = @rappiAccessToken, rappiAccessTokenExpirationDate = @rappiAccessTokenExpirationDate,
rappiAccessTokenJSON = @rappiAccessTokenJSON, storeId = @storeId WHERE storeId = @storeId;"

                Using sqlConnection As New SqlConnection(mStrBDDelConn)
                    Using sqlCmd As New SqlCommand()
                        With sqlCmd
                            .Connection = sqlConnection
                            .CommandType = CommandType.Text
                            .CommandText = strSQL
                            .Parameters.Add("@storeId", SqlDbType.BigInt)
                            .Parameters("@storeId").Value = storeId
                            .Parameters.Add("@rappiAccessToken", SqlDbType.NVarChar)
                            .Parameters("@rappiAccessToken").Value = tkn.access_token
                            .Parameters.Add("@rappiAccessTokenExpirationDate", SqlDbType.DateTime)
                            ' The value is sent as SQL DateTime, which only holds dates from 1753
                            ' through 9999.
                            .Parameters("@rappiAccessTokenExpirationDate").Value = tkn.expires
                            .Parameters.Add("@rappiAccessTokenJSON", SqlDbType.Text)
                            .Parameters("@rappiAccessTokenJSON").Value = strJSON
                            Await sqlConnection.OpenAsync()
                            ' An UPDATE selects nothing, so ExecuteScalarAsync yields Nothing,
                            ' which CInt turns into 0.
                            Dim Count As Integer = CInt(Await sqlCmd.ExecuteScalarAsync())
                        End With
                        sqlCmd.Parameters.Clear()
                        sqlConnection.Close()
                    End Using
                End Using

                ' True means the command ran without error, not that a row changed.
                Return True

            Else

                ' A missing database is logged without an exception object and reported as False.
                WriteLog("Database BDDel not found.", 2, Nothing)
                Return False

            End If

        Catch ex As Exception
            WriteLog("Error UpdateTokenMSSQL.", 3, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' The store id is an Integer here, while UpdateTokenMSSQL takes a Long.
    ''' </summary>
    Public Async Function ReadTokenDataMSSQL(storeId As Integer) As Task(Of Boolean)

        Dim tryDbDelExists As Boolean = Await CheckDatabaseExists(mStrDelSvrSQL, "BDDel")

        Try

            If tryDbDelExists = True Then

                Dim strSQL As String
                ' The id is joined into the text, and because it is an Integer it can only add
                ' digits and a minus sign.
                strSQL = "
SELECT rappiAccessToken, rappiAccessTokenExpirationDate, rappiAccessTokenJSON, clientId, clientSecret, audience FROM rappiStores
WHERE storeId = " & storeId

                Using sqlConnection As New SqlConnection(mStrBDDelConn)

                    Using sqlCmd As New SqlCommand(strSQL, sqlConnection)

                        Dim sqlDataReader As SqlDataReader

                        Await sqlConnection.OpenAsync()

                        sqlDataReader = Await sqlCmd.ExecuteReaderAsync

                        Using sqlDataReader

                            ' When no row matches, the module fields keep their earlier values,
                            ' and the Return True after the Using blocks still runs.
                            If sqlDataReader.HasRows Then
                                ' If several rows match, each row overwrites the fields, so the
                                ' last row read wins.
                                While Await sqlDataReader.ReadAsync
                                    mRappiAccessToken = sqlDataReader.ReadStringOrEmpty(0).Trim()
                                    mRappiAccessTokenExpirationDate = sqlDataReader.ReadDateTimeOr19000101(1)
                                    mRappiAccessTokenJSON = sqlDataReader.ReadStringOrEmpty(2).Trim()
                                    mClientId = sqlDataReader.ReadStringOrEmpty(3).Trim()
                                    mClientSecret = sqlDataReader.ReadStringOrEmpty(4).Trim()
                                    mAudience = sqlDataReader.ReadStringOrEmpty(5).Trim()
                                End While
                                ' Returning here disposes the reader, command and connection as
                                ' control leaves the Using blocks, so the skipped Close is not
                                ' needed.
                                Return True
                            End If

                        End Using

                        sqlConnection.Close()

                    End Using

                End Using

                Return True

            Else

                WriteLog("Database BDDel not found.", 2, Nothing)
                Return False

            End If

        Catch ex As Exception
            WriteLog("Error ReadTokenDataMSSQL.", 3, ex)
            Return False
        End Try

    End Function

#End Region

#Region "Rappi - Write webhook in MSSQL Server table rappiStoresWebhooks "

    'Método para guardar Urls Webhooks recibidos de distintas tiendas 
    Public Async Function UpdateWebhookMSSQL(data As Rappi_Webhook_data) As Task(Of Boolean)

        Dim tryDbDelExists As Boolean = Await CheckDatabaseExists(mStrDelSvrSQL, "BDDel")

        Try
            If tryDbDelExists = True Then

                ' The three fragments add secretKey to the column list, the value list and the SET
                ' clause only when a key is supplied. An empty key therefore leaves the column out
                ' of both statements, and an update keeps the stored key.
                Dim secretField1 As String = String.Empty
                Dim secretField2 As String = String.Empty
                Dim secretField3 As String = String.Empty
                If Not String.IsNullOrEmpty(data.secretKey) Then
                    secretField1 = ", secretKey"
                    secretField2 = ", @secretKey"
                    secretField3 = ", secretKey = @secretKey"
                Else
                    ' The parameter gets String.Empty rather than Nothing because @secretKey is
                    ' always added below, and a parameter with no value raises an error when the
                    ' command runs.
                    data.secretKey = String.Empty
                End If
                If String.IsNullOrEmpty(data.eventIdName) Then
                    ' A missing event name is inserted as empty text, because a parameter left as
                    ' Nothing raises an error when the command runs.
                    data.eventIdName = String.Empty
                End If

                Dim strSQL As String
                ' The statement is an upsert keyed on storeId plus eventId. An insert selects 1
                ' and an update selects 0. eventIdName is written only on insert, and lastUpdate
                ' only on update.
                strSQL = "
IF NOT EXISTS (SELECT * FROM rappiStoresWebhooks WHERE storeId = @storeId AND eventId = @eventId)
BEGIN
INSERT INTO rappiStoresWebhooks (storeId, eventId, eventIdName, url, state " & secretField1 & ")
VALUES (@storeId, @eventId, @eventIdName, @url, @state " & secretField2 & ")
SELECT 1;
END
ELSE
BEGIN
UPDATE rappiStoresWebhooks Set url = @url, state = @state, lastUpdate = @lastUpdate " & secretField3 & "
WHERE storeId = @storeId AND eventId = @eventId;
SELECT 0;
END
"

                Using sqlConnection As New SqlConnection(mStrBDDelConn)
                    Using sqlCmd As New SqlCommand()
                        With sqlCmd
                            .Connection = sqlConnection
                            .CommandType = CommandType.Text
                            .CommandText = strSQL
                            .Parameters.Add("@storeId", SqlDbType.BigInt)
                            .Parameters("@storeId").Value = data.storeId
                            .Parameters.Add("@eventId", SqlDbType.NVarChar)
                            .Parameters("@eventId").Value = data.eventId
                            .Parameters.Add("@eventIdName", SqlDbType.NVarChar)
                            .Parameters("@eventIdName").Value = data.eventIdName
                            .Parameters.Add("@url", SqlDbType.NVarChar)
                            .Parameters("@url").Value = data.url
                            .Parameters.Add("@state", SqlDbType.NVarChar)
                            .Parameters("@state").Value = data.state
                            .Parameters.Add("@secretKey", SqlDbType.NVarChar)
                            .Parameters("@secretKey").Value = data.secretKey
                            .Parameters.Add("@lastUpdate", SqlDbType.DateTime)
                            .Parameters("@lastUpdate").Value = data.lastUpdate
                            Await sqlConnection.OpenAsync()
                            ' scalarValue is 1 for a new row and 0 for an update, and the function
                            ' returns True in both cases.
                            Dim scalarValue As Integer = CInt(Await sqlCmd.ExecuteScalarAsync())
                        End With
                        sqlCmd.Parameters.Clear()
                        sqlConnection.Close()
                    End Using
                End Using
                Return True
            Else
                WriteLog("Database BDDel not found.", 2, Nothing)
                Return False
            End If
        Catch ex As Exception
            ' Connection, SQL and conversion errors all end here, so the caller sees only False.
            WriteLog("Error UpdateWebhookMSSQL.", 3, ex)
            Return False
        End Try

    End Function

#End Region

End Module
