' Loads Rappi store settings from the local SQLite database into module-level state.
' ReadStoreSQLiteDB fills the single-store fields for one store id and falls back to
' ReadStoresMSSQL when no row matches. ReadStoresDtSQLite reloads the whole table into a
' DataTable, an index over it and the BindingSource exposing it. Both log failures at level 3 and
' return False rather than throwing.
Imports System.Data.Common
Imports System.Data.SQLite
Imports System.Threading.Tasks
Imports Newtonsoft.Json

Partial Module VarsFuncsRappi

#Region "SQLiteDataDB DB"

    Public Async Function ReadStoreSQLiteDB(ByVal id As Integer) As Task(Of Boolean)
        Try
            ' Because id is an Integer, the text stays numeric, e.g. WHERE storeId = 42.
            Dim sSQL As String = "SELECT *" & " " &
                "FROM rappiStores" & " " &
                "WHERE storeId = " & id

            Using cnDt As New SQLiteConnection(mSQLiteDataDBConnString)
                Using cmd As New SQLiteCommand(sSQL, cnDt)
                    Await cnDt.OpenAsync()

                    Using reader As SQLiteDataReader = Await cmd.ExecuteReaderAsync()
                        If reader.HasRows Then
                            ' Columns are read by position, relying on rappiStores column order;
                            ' if several rows matched, the fields would hold the last one's
                            ' values.
                            While Await reader.ReadAsync()
                                mStoreId = CInt(reader.ReadDoubleOrZero(0))
                                mintegrationId = CInt(reader.ReadDoubleOrZero(1))
                                mStoreName = reader.ReadStringOrEmpty(2).Trim()
                                mClientId = reader.ReadStringOrEmpty(3).Trim()
                                mClientSecret = reader.ReadStringOrEmpty(4).Trim()
                                mAudience = reader.ReadStringOrEmpty(5).Trim()
                                mPdvServer = reader.ReadStringOrEmpty(6).Trim()
                                mIntSQLTimeOut = reader.ReadIntegerOrZero(7)
                            End While

                            ' Returning here skips the MSSQL fallback; the Using blocks still
                            ' dispose the reader and connection.
                            Return True
                        End If
                    End Using

                    cnDt.Close()
                End Using
            End Using

            ' Reached only when the query found no rows.
            Return Await ReadStoresMSSQL()

        Catch ex As Exception
            WriteLog("Error reading ReadStoreSQLiteDB.", 3, ex)
            Return False
        End Try

    End Function

    Public Async Function ReadStoresDtSQLite() As Task(Of Boolean)

        Try
            bsRappiSuc = New BindingSource()
            dtRappiSuc = New DataTable()
            ' Reset so an empty table leaves no stale index from an earlier load.
            idxRappiSuc = Nothing
            Dim sSQL As String =
                "SELECT * FROM rappiStores ORDER BY storeId"

            Using cnDt As New SQLiteConnection(mSQLiteDataDBConnString)
                Dim dad As New SQLiteDataAdapter(sSQL, cnDt)
                ' Fill opens and closes the closed connection itself and runs on the thread pool
                ' so the caller can await it.
                Await Task.Run(Function() dad.Fill(dtRappiSuc))
            End Using

            If dtRappiSuc.Rows.Count > 0 Then
                ' Built over column 0, storeId, only when rows exist; otherwise idxRappiSuc stays
                ' Nothing.
                idxRappiSuc = BuildIndex(dtRappiSuc, 0)
            End If

            ' Cleared so the newly bound table shows every row.
            bsRappiSuc.Filter = Nothing
            bsRappiSuc.DataSource = dtRappiSuc

            Return True
        Catch ex As Exception
            WriteLog("Error reading dtRappiSuc.", 3, ex)
            Return False
        End Try

    End Function

#End Region

End Module
