' Loads startup configuration and Rappi lookup data. ReadCfg reads the JSON settings, makes sure
' the local SQLite database exists, takes the SQL Server name from its parameters table and builds
' the BDDel connection string. Once the store row is read, it fills the shared menu, category,
' domain, webhook and catalog data. The category loader replaces its module-level table, index and
' binding source with new objects, so references taken before a reload point at the old data.
Imports System.IO.Ports
Imports System.Drawing.Printing
Imports System.Management
Imports Newtonsoft
Imports Newtonsoft.Json
Imports System.Security.Cryptography
Imports System.Data.SqlClient
Imports System.Data.OleDb
Imports System.Data.SQLite
Imports System.Threading
Imports System.Math
Imports log4net
Imports log4net.Layout
Imports log4net.Config
Imports log4net.Repository
Imports log4net.Appender
Imports MelviDex.dtLogsExtensions
Imports MelviDex.dtPaymentMethodsExtensions
Imports MelviDex.vtRappiOrdersExtensions
Imports MelviDex.vtRappiOrdersWebServiceExtensions
Imports MelviDex.FuncExtensions_Rappi.DataReaderExtensions
Imports MelviDex.partnersEntity
Partial Module VarsFuncsRappi
#Region "MSSQL CONNECT"
    Public Async Function LoadRappiCategoryMenusListMSSQL() As Task(Of Boolean)
        Dim boolRes As Boolean

        ' When BDDel is missing nothing is reset or loaded, and the function ends without a
        ' Return, which yields False.
        If Await CheckDatabaseExists(mStrDelSvrSQL, "BDDel") Then

            Try
                ' New objects are created on each call, so rows never pile up across reloads.
                bsRappiMenuCategory = New BindingSource
                dtRappiMenuCategory = New DataTable
                idxRappiMenuCategory = Nothing

                Dim strSQL As String = "SELECT * FROM rappiMenusCategories ORDER BY id"
                Using cnSQL As New SqlConnection(mStrBDDelConn)
                    Dim da As New SqlDataAdapter(strSQL, cnSQL)
                    ' Fill runs on a thread-pool thread, and the adapter opens and closes the
                    ' connection itself.
                    Await Task.Run(Function() da.Fill(dtRappiMenuCategory))
                End Using

                If dtRappiMenuCategory.Rows.Count > 0 Then
                    ' The index is built from the rows in id order, before the sort below replaces
                    ' the table.
                    idxRappiMenuCategory = BuildIndex(dtRappiMenuCategory, 1)   'pk_rappiMenuCategoryId
                End If

                'order by menú mayor

                'sortingPosition ascending
                dtRappiMenuCategory.DefaultView.Sort = "sortingPosition ASC, name ASC"
                ' ToTable copies the view into a new DataTable ordered by sortingPosition, then by
                ' name, so the field now holds that sorted copy.
                dtRappiMenuCategory = dtRappiMenuCategory.DefaultView.ToTable

                ' Clearing the filter before binding stops an earlier filter from hiding rows of
                ' the new table.
                bsRappiMenuCategory.Filter = Nothing
                bsRappiMenuCategory.DataSource = dtRappiMenuCategory

                Return True
            Catch ex As Exception
                ' The error is logged at level 3, and the function then falls through to return
                ' False.
                WriteLog("Error loading dtRappiMenusCategory.", 3, ex)
            End Try

        Else
            WriteLog("Database BDDel not found.", 2)

        End If
#Disable Warning BC42105 ' La función no devuelve un valor en todas las rutas de códigos
    End Function
#Enable Warning BC42105 ' La función no devuelve un valor en todas las rutas de códigos
#End Region

#Region "SQLITE READ"
    Public Async Function ReadCfg(Optional MSSQLbol As Boolean = False) As Task(Of Boolean)
        Dim boolRes As Boolean = False

        ReadCfgJSON()

        ' Without the SQLite database nothing else loads, and the result is False.
        If CreateSQLiteDb() Then
            ' Called with the default id 0, so the server name comes from the parameters row whose
            ' suc is 0.
            Await ReadAppServerSQLite()

            If Not String.IsNullOrEmpty(mStrDelSvrSQL) Then
                ' Without a server name the connection string keeps whatever value it had before.
                mStrBDDelConn = "Server=" & mStrDelSvrSQL & ";uid=" & uid & ";pwd=" & pwd & ";database=BDDel;Connection Timeout=" & mIntSQLTimeOut
            End If

            ' The Rappi database is created only when the caller asks for it and a server name is
            ' known.
            If MSSQLbol And Not String.IsNullOrEmpty(mStrDelSvrSQL) Then
                Create_MSSQL_RappiDb()
            End If

            'Will read last Success Suc
            If Await ReadStoreMSSQL(mIntCurSuc) Then
                'Cambiará menú: sacar categorias del menú
                'leer categorías del menú
                If Await LoadRappiMenusListMSSQL() Then
                End If

                'Si las categorias se usan, carga categorias del menu
                If Await LoadRappiCategoryMenusListMSSQL() Then
                End If

                ' Loader results are ignored, so a failed load leaves its data as it was and
                ' ReadCfg still returns True.
                If Await LoadRappiDomainsMSSQL() Then
                End If
                If Await LoadRappiAuthDomainsMSSQL() Then
                End If

                If Await LoadStoresWebhooksMSSQL() Then
                End If

                ' Built here because LoadCatPlusGallaDex below needs the point-of-sale connection.
                mBDPdvConn = "Server=" & mPdvServer & ";uid=" & uid & ";pwd=" & pwd & ";database=BDPdv;Connection Timeout=" & mIntSQLTimeOut

                If Await LoadCatPlusGallaDex() Then
                End If

                ' True only means the store row was read; any earlier failure falls through to
                ' False.
                Return True
            End If
        End If
#Disable Warning BC42105 ' La función no devuelve un valor en todas las rutas de códigos
    End Function
#Enable Warning BC42105 ' La función no devuelve un valor en todas las rutas de códigos

    Public Async Function ReadAppServerSQLite(Optional id As Integer = 0) As Task(Of Boolean)
        Dim boolRes As Boolean = False
        ' The integer id is concatenated directly, so 0 gives "WHERE suc = 0".
        Dim strSQL As String = "SELECT * FROM parameters WHERE suc = " & id

        Try
            Using cnSQL As New SQLiteConnection(mSQLiteDataDBConnString)
                Using cmd As New SQLiteCommand(strSQL, cnSQL)
                    Await cnSQL.OpenAsync()
                    Using dr As SQLiteDataReader = Await cmd.ExecuteReaderAsync
                        If dr.HasRows Then
                            Do While Await dr.ReadAsync
                                ' Column 1 holds the server name; if several rows match, the last
                                ' one read wins.
                                mStrDelSvrSQL = dr.ReadStringOrEmpty(1).Trim
                            Loop
                            ' True only when at least one row matched; with no rows mStrDelSvrSQL
                            ' keeps its earlier value.
                            boolRes = True
                        End If
                    End Using
                    cnSQL.Close()
                End Using
            End Using
        Catch ex As Exception
            WriteLog("Error reading ReadAppServerSQLite.", 3, ex)
            boolRes = False
        End Try

        Return boolRes
    End Function
#End Region

End Module
