' Loads delivery-store settings, webhook rows and menus from the SQL Server database BDDel into
' shared module state. Each function returns True on success and False otherwise, logging errors
' instead of throwing them, except when the BDDel existence check in LoadRappiMenusListMSSQL
' itself throws. ReadStoreMSSQL copies one store row into module fields and then chains into
' ReadStoresMSSQL to refresh the full store table. The list loaders each replace a DataTable,
' rebuild its index on the first column and bind it to a BindingSource. Every loader except
' ReadStoresMSSQL first confirms that BDDel exists.
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports Newtonsoft.Json

Partial Module VarsFuncsRappi

#Region "Rapppi"

    Public Async Function ReadStoreMSSQL(id As Integer) As Task(Of Boolean)

        Try

            If Await CheckDatabaseExists(mStrDelSvrSQL, "BDDel") Then

                ' Because of SELECT *, the ordinal reads below depend on the physical column order
                ' of rappiStores.
                Dim sStr = "SELECT * FROM rappiStores WHERE storeId = " & id

                Using sqlDel As New SqlConnection(mStrBDDelConn)

                    Using cmd As New SqlCommand(sStr, sqlDel)

                        Await sqlDel.OpenAsync()

                        Using mdrDel = Await cmd.ExecuteReaderAsync

                            If mdrDel.HasRows Then

                                ' If several rows match, the last one's values win; if none match,
                                ' the module fields keep whatever values they held before.
                                While Await mdrDel.ReadAsync

                                    ' Ordinals 0 through 12 must match the table layout; a column
                                    ' inserted or reordered shifts every later field silently.
                                    mStoreId = mdrDel.ReadIntegerOrZero(0)
                                    mintegrationId = mdrDel.ReadIntegerOrZero(1)
                                    mStoreName = mdrDel.ReadStringOrEmpty(2).Trim
                                    mClientId = mdrDel.ReadStringOrEmpty(3).Trim
                                    mClientSecret = mdrDel.ReadStringOrEmpty(4).Trim
                                    mAudience = mdrDel.ReadStringOrEmpty(5).Trim
                                    mPdvServer = mdrDel.ReadStringOrEmpty(6).Trim
                                    mRappiURL = mdrDel.ReadStringOrEmpty(7).Trim
                                    mRappiAuth = mdrDel.ReadStringOrEmpty(8).Trim
                                    mRappiAccessToken = mdrDel.ReadStringOrEmpty(9).Trim
                                    mRappiAccessTokenExpirationDate = mdrDel.ReadDateTimeOr19000101(10)
                                    mRappiAccessTokenJSON = mdrDel.ReadStringOrEmpty(11).Trim
                                    mIntSQLTimeOut = mdrDel.ReadIntegerOrZero(12)

                                End While

                            End If

                        End Using

                        sqlDel.Close()

                    End Using

                End Using

                ' The overall result is that of the full-list reload, so a successful single-store
                ' read still returns False if the list cannot be loaded.
                Return Await ReadStoresMSSQL()

            Else

                WriteLog("Database BDDel not found.", 2, Nothing)
                Return False

            End If

        Catch ex As Exception
            WriteLog("Error reading ReadStoreMSSQL.", 3, ex)
            Return False
        End Try

    End Function

    Public Async Function LoadStoresWebhooksMSSQL() As Task(Of Boolean)

        Try

            If Await CheckDatabaseExists(mStrDelSvrSQL, "BDDel") Then

                Dim sStr = "SELECT * FROM rappiStoresWebhooks"

                ' Fresh objects replace the previous ones before the fill, so a failed load leaves
                ' an empty table, a Nothing index and an unbound BindingSource, not stale data.
                bsRappiWebhooks = New BindingSource
                dtRappiWebhooks = New DataTable
                idxRappiWebhooks = Nothing

                Using sqlDel As New SqlConnection(mStrBDDelConn)

                    Dim myDA = New SqlDataAdapter(sStr, sqlDel)
                    ' Fill runs on a thread-pool thread so the caller's thread is not blocked; the
                    ' adapter opens and closes the connection itself.
                    Await Task.Run(Function()
                                       Return myDA.Fill(dtRappiWebhooks)
                                   End Function)

                End Using

                If dtRappiWebhooks.Rows.Count > 0 Then
                    ' The index is built only for a non-empty table, so code using
                    ' idxRappiWebhooks must handle Nothing.
                    idxRappiWebhooks = BuildIndex(dtRappiWebhooks, 0)
                End If

                ' Any earlier filter is cleared before the new table is bound.
                bsRappiWebhooks.Filter = Nothing
                bsRappiWebhooks.DataSource = dtRappiWebhooks

                Return True

            Else

                WriteLog("Database BDDel not found.", 2, Nothing)
                Return False

            End If

        Catch ex As Exception
            WriteLog("Error reading ReadStoreWebhooksMSSQL.", 3, ex)
            Return False
        End Try

    End Function

    Public Async Function ReadStoresMSSQL() As Task(Of Boolean)

        Try

            bsRappiSuc = New BindingSource
            dtRappiSuc = New DataTable
            idxRappiSuc = Nothing

            ' Rows are ordered by storeId, so the bound list presents stores in id order.
            Dim sStr = "SELECT * FROM rappiStores ORDER BY storeId"

            Using sqlDel As New SqlConnection(mStrBDDelConn)

                Dim myDA = New SqlDataAdapter(sStr, sqlDel)
                Await Task.Run(Function()
                                   Return myDA.Fill(dtRappiSuc)
                               End Function)

            End Using

            If dtRappiSuc.Rows.Count > 0 Then
                ' An empty result leaves idxRappiSuc as Nothing, just as the webhook loader does.
                idxRappiSuc = BuildIndex(dtRappiSuc, 0)
            End If

            bsRappiSuc.Filter = Nothing
            bsRappiSuc.DataSource = dtRappiSuc

            Return True
        Catch ex As Exception
            WriteLog("Error ReadStoresMSSQL.", 3, ex)
            Return False
        End Try

    End Function

    Public Async Function LoadRappiMenusListMSSQL() As Task(Of Boolean)

        ' This check sits outside the Try block, so an exception it throws reaches the caller
        ' instead of being logged here.
        If Await CheckDatabaseExists(mStrDelSvrSQL, "BDDel") Then

            Try

                bsRappiMenus = New BindingSource
                dtRappiMenus = New DataTable
                idxRappiMenus = Nothing

                Dim sStr = "SELECT * FROM rappiMenus ORDER BY id"

                Using sqlDel As New SqlConnection(mStrBDDelConn)

                    Dim myDA = New SqlDataAdapter(sStr, sqlDel)
                    Await Task.Run(Function()
                                       Return myDA.Fill(dtRappiMenus)
                                   End Function)

                End Using

                If dtRappiMenus.Rows.Count > 0 Then
                    ' The index is keyed on the first column, as in the other loaders.
                    idxRappiMenus = BuildIndex(dtRappiMenus, 0)
                End If

                bsRappiMenus.Filter = Nothing
                bsRappiMenus.DataSource = dtRappiMenus

                Return True

            Catch ex As Exception
                WriteLog("Error loading dtrappiMenusList.", 3, ex)
                Return False
            End Try

        Else

            WriteLog("Database BDDel not found.", 2, Nothing)
            Return False

        End If

    End Function

#End Region


End Module
