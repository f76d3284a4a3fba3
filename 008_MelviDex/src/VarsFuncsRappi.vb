' Holds the module-wide state of the delivery integration and the helpers that persist it. Path,
' connection-string and encryption fields are built once at module initialization, store and menu
' settings are filled in elsewhere, and data tables with binding sources and row indexes are
' shared by the forms. PrepLogger must run before logger is used, because logger stays Nothing
' until then. ReadCfgJSON and SaveCfgJSON keep a one-store JSON file in step with mIntCurSuc and
' mStoreName, and CreateSQLiteDb makes the local SQLite file and its parameters table, which
' SaveAppServerSQLite then upserts into. Most helpers catch exceptions, log them through WriteLog
' and return False instead of throwing.
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports System.Net
Imports Newtonsoft.Json
Imports System.IO
Imports log4net
Imports System.Text
Imports System.Collections.Generic
Imports log4net.Core
Imports log4net.Config

Partial Module VarsFuncsRappi
    'SQL
    Public uid As String = "sa"
    ''' <summary>
    ''' Used together with uid for SQL authentication in the master connection that
    ''' DeleteDatabaseMSSQL builds.
    ''' </summary>
    Public pwd As String = "<SQL_PASSWORD>"
    ''' <summary>
    ''' Takes the root of the drive that holds the system directory, so a system directory of
    ''' C:\Windows\system32 gives C:\ and this field becomes C:\SierraBD\.
    ''' </summary>
    Public mPathBD As String = IO.Path.GetPathRoot(Environment.SystemDirectory & "/") & "SierraBD\"
    Public mPathDocs As String = IO.Path.GetPathRoot(Environment.SystemDirectory & "/") & "SierraDocs\"
    ''' <summary>
    ''' Derived paths chain, for example "C:\SierraDocs\" becomes
    ''' "C:\SierraDocs\GallaDex_Deliveries\". Moving these lines above the fields they use would
    ''' make them read Nothing.
    ''' </summary>
    Public mPathDocsPdv As String = mPathDocs & "GallaDex_Deliveries\"
    ''' <summary>
    ''' Stays Nothing until PrepLogger succeeds.
    ''' </summary>
    Public logger As log4net.ILog
    Public CurrentDir As String
    ''' <summary>
    ''' Example: "C:\SierraDocs\GallaDex_Deliveries\Data\GallaDexDeliveries.db". CreateSQLiteDb and
    ''' ReadCfgJSON create the Data folder this needs.
    ''' </summary>
    Public mSQLiteDataDBFile As String = mPathDocsPdv & "Data\GallaDexDeliveries.db"
    Public mPathCfgFile As String = mPathDocsPdv & "Data\GallaDexDeliveries.json"
    ''' <summary>
    ''' Backslashes are swapped for the platform's directory separator, which leaves the path
    ''' unchanged on Windows. This string is built once at initialization, so a later change to
    ''' mSQLiteDataDBFile does not reach it.
    ''' </summary>
    Public mSQLiteDataDBConnString As String = "Data Source=" & mSQLiteDataDBFile.Replace("\", IO.Path.DirectorySeparatorChar) & ";Version=3;New=False;Compress=True;"
    Public mDefaultPasswordRead = "<AES_PASSWORD>"
    ''' <summary>
    ''' Constructed during module initialization from the field above, which must stay declared
    ''' before it or the constructor would receive Nothing.
    ''' </summary>
    Public AesEncryption As New AES_Encryption(mDefaultPasswordRead)
    
    Public mId As Integer

    'CFG
    Public mStoreId As Integer
    Public mintegrationId As Integer
    Public mRappiMenuId As Integer
    ''' <summary>
    ''' Set by ReadCfgJSON from the first store entry in the JSON file, and written back by
    ''' SaveCfgJSON; as an Integer it is 0 until one of them or other code assigns it.
    ''' </summary>
    Public mIntCurSuc As Integer

    Public mRappiURL As String
    Public mRappiAuth As String
    Public mRappiAccessToken As String
    Public mRappiAccessTokenJSON As String
    Public mRappiAccessTokenExpirationDate As DateTime
    Public mRappiMenuName As String
    Public mRappiMenuDate As String

    Public mStoreName As String
    Public mClientId As String
    Public mClientSecret As String
    Public mAudience As String

    Public mPdvServer As String
    Public mDelServer As String

    Public mStrDelSvrSQL As String

    Public mBDPdvConn As String
    Public mStrBDDelConn As String
    Public mIntSQLTimeOut As Integer

    Private _PlusData As Integer
    Public Property PlusData() As Integer
        Get
            Return _PlusData
        End Get
        Set(ByVal Value As Integer)
            _PlusData = Value
        End Set
    End Property
    ''' <summary>
    ''' Starts as a new instance, so the getter returns an object rather than Nothing unless a
    ''' caller assigns Nothing.
    ''' </summary>
    Private _pdvPluData As New PluTransferData
    Public Property pdvPluData() As PluTransferData
        Get
            Return _pdvPluData
        End Get
        Set(ByVal Value As PluTransferData)
            _pdvPluData = Value
        End Set
    End Property
    ''' <summary>
    ''' Starts as an empty list, so callers can add items without creating it first.
    ''' </summary>
    Private _lstPdvPluData As New List(Of PluTransferData)
    Public Property lstPdvPluData() As List(Of PluTransferData)
        Get
            Return _lstPdvPluData
        End Get
        Set(ByVal Value As List(Of PluTransferData))
            _lstPdvPluData = Value
        End Set
    End Property
    'RAPPI
    Private _RappiMenu As New RappiMenuDto
    Public Property RappiMenu() As RappiMenuDto
        Get
            Return _RappiMenu
        End Get
        Set(ByVal Value As RappiMenuDto)
            _RappiMenu = Value
        End Set
    End Property
    Public mStrMenuJSON As String

    '<summary>
    ' Preparamos el log4net
    '</summary>
    Public Function PrepLogger() As Boolean
        ' Any exception, including a failure to create the Logs folder, makes this return False
        ' without logging, since logging may not be set up yet.
        Try
            'Preparamos el log4net
            Directory.CreateDirectory(mPathDocsPdv & "Logs")
            ' These global properties are set before Configure so that a log4net configuration
            ' referring to them by name can find the three log file paths when its appenders open.
            GlobalContext.Properties("RappiLogFileName") = mPathDocsPdv & "Logs\GallaDex_Deliveries_Rappi.log"
            GlobalContext.Properties("RappiLogFileNameError") = mPathDocsPdv & "Logs\GallaDex_Deliveries_Rappi_Error.log"
            GlobalContext.Properties("RappiLogFileNameDebug") = mPathDocsPdv & "Logs\GallaDex_Deliveries_Rappi_Debug.log"
            ' With no arguments, this reads the log4net section of the application's configuration
            ' file.
            XmlConfigurator.Configure()
            ' Callers use the returned logger; it is fetched by this fixed name, so the
            ' configuration must define a logger or appender setup under it.
            logger = LogManager.GetLogger("SierraPdv_Deliveries_Appender")

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    '<summary>
    ' Leer el archivo JSON
    '</summary>
    Public Function ReadCfgJSON() As Boolean

        ' Runs outside the Try, so a failure to create the Data folder propagates to the caller
        ' instead of returning False.
        Directory.CreateDirectory(mPathDocsPdv & "Data")

        ' An existing file is read, and a missing one is created from the current fields, so the
        ' first run leaves a file for later reads.
        If File.Exists(mPathCfgFile) Then

            Try

                Dim json As String = File.ReadAllText(mPathCfgFile)
                Dim ReadJsonData As CfgJSONDataRappi = JsonConvert.DeserializeObject(Of CfgJSONDataRappi)(json)
                Dim dataStore As New List(Of rappiStoreJSONData)
                Dim jsonData As New rappiStoreJSONData

                ' Only the first entry is used. An empty list throws ArgumentOutOfRangeException,
                ' and a file containing null leaves ReadJsonData as Nothing and throws
                ' NullReferenceException; both end in the Catch and return False.
                mIntCurSuc = ReadJsonData.Rappi(0).storeId
                Return True

            Catch ex As Exception
                WriteLog("Reading cfgJSON " & mPathCfgFile, 3, ex)
                Return False
            End Try
        Else

            ' When no file exists, mIntCurSuc and mStoreName are written as they stand, which is 0
            ' and Nothing unless other code set them first.
            Dim rappiStoreJSONData As New rappiStoreJSONData With {
                .storeId = mIntCurSuc,
                .storeName = mStoreName
            }
            Dim dataStore As New List(Of rappiStoreJSONData) From {
                rappiStoreJSONData
            }
            Dim json_var As String = JsonConvert.SerializeObject(New CfgJSONDataRappi With {
                .Rappi = dataStore
            }, Formatting.Indented).ToString()

            Try
                ' False overwrites any existing file. Encoding.UTF8 writes a byte-order mark,
                ' which File.ReadAllText in ReadCfgJSON detects and strips.
                Using sw As New StreamWriter(mPathCfgFile, False, Encoding.UTF8)
                    sw.Write(json_var)
                End Using

                Return True
            Catch iex As Exception
                WriteLog("Creating blank " & mPathCfgFile, 3, iex)
                Return False
            End Try
        End If

    End Function

    '<summary>
    ' Guardar el archivo JSON con solo la sucursal actual
    '</summary>
    Public Function SaveCfgJSON() As Boolean

        ' The file is rebuilt from the current store alone, so any other entries already in it are
        ' discarded.
        Dim rappiStoreJSONData As New rappiStoreJSONData With {
            .storeId = mIntCurSuc,
            .storeName = mStoreName
        }
        Dim dataStore As New List(Of rappiStoreJSONData) From {
            rappiStoreJSONData
        }
        Dim json_var As String = JsonConvert.SerializeObject(New CfgJSONDataRappi With {
            .Rappi = dataStore
        }, Formatting.Indented).ToString()

        Try
            Using sw As New StreamWriter(mPathCfgFile, False, Encoding.UTF8)
                sw.Write(json_var)
            End Using

            Return True
        Catch iex As Exception
            WriteLog("Creating blank " & mPathCfgFile, 3, iex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Creates the SQLite file when it is absent, then makes sure the parameters table exists. It
    ''' returns True only when both stages succeed.
    ''' </summary>
    Public Function CreateSQLiteDb() As Boolean
        Dim sqlComm As New SQLiteCommand
        Dim str_sql As String = "///new str_sql string\\\"

        Directory.CreateDirectory(mPathDocsPdv & "Data")

        Dim Conn As String = Dns.GetHostName.ToString + "\SQLExpress,1433"

        'Creamos la BD
        If File.Exists(mSQLiteDataDBFile) = False Then
            ' CreateFile makes an empty database file; the table is added in the second stage
            ' below.
            SQLiteConnection.CreateFile(mSQLiteDataDBFile)

            Try

                Dim ConnSQLlite As New SQLiteConnection With {
                        .ConnectionString = mSQLiteDataDBConnString
                    }




                WriteLog("Created!", 1, Nothing)


            Catch ex As Exception
                WriteLog("CreateSQLiteDatabase CreateDB, str_sql: " & str_sql, 3, ex)
                'Si no se pudo crear la BD la borramos
                Try
                    ' Deleting the file lets the next call retry creation instead of finding a
                    ' half-made file; an error during the delete is ignored.
                    File.Delete(mSQLiteDataDBFile)
                Catch iex As Exception
                End Try

                Return False
            End Try

        End If

        'Actualizamos la BD
        Try

            ' Runs on every call, for new and existing files alike, so an existing database
            ' without the table still gets it.
            Using ConnSQLlite As New SQLiteConnection With {
                .ConnectionString = mSQLiteDataDBConnString
            }
            ConnSQLlite.Open()
            sqlComm.Connection = ConnSQLlite

            ' The Columns schema has one row per column of every table, so filtering on TABLE_NAME
            ' gives zero rows only when parameters does not exist.
            Dim dbTables As DataTable = ConnSQLlite.GetSchema("Columns")
            Dim processedData = dbTables.Select("TABLE_NAME = 'parameters'")

            If processedData.Length = 0 Then


                str_sql = "
                    CREATE TABLE IF NOT EXISTS [parameters] (
                    [suc] INTEGER NOT NULL PRIMARY KEY AUTOINCREMENT,
                    [appServer] VARCHAR(512)
                    );

                    INSERT INTO parameters(appServer) VALUES ('" & Dns.GetHostName.ToString + "\SQLExpress,1433');"


                ' Only this CREATE statement is executed, so the table starts empty and its
                ' appServer row comes from SaveAppServerSQLite.
                str_sql = "
                    CREATE TABLE IF NOT EXISTS [parameters] (
                    [suc] INTEGER NOT NULL PRIMARY KEY AUTOINCREMENT,
                    [appServer] VARCHAR(512)
                    );"

                sqlComm.CommandText = str_sql
                sqlComm.ExecuteNonQuery()


            End If

            ConnSQLlite.Close()
            Return True
            End Using
        Catch ex As Exception
            WriteLog("Modding SQLiteDB.", 3, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Stores the server name in the single row of parameters and returns False, after logging, if
    ''' the table is absent or the write fails.
    ''' </summary>
    Public Function SaveAppServerSQLite(server As String) As Boolean
        Dim sqlComm As New SQLiteCommand
        Try
            Dim str_sql As String

            Using ConnSQLlite As New SQLiteConnection With {
                .ConnectionString = mSQLiteDataDBConnString
            }
            ConnSQLlite.Open()
            sqlComm.Connection = ConnSQLlite


            str_sql = "INSERT INTO parameters (suc, appServer) VALUES (@suc, @appServer)
                       ON CONFLICT (suc) DO UPDATE SET appServer = @appServer
                       WHERE suc = @suc;"

            sqlComm.CommandText = str_sql


            sqlComm.Parameters.Add("@suc", DbType.Int32)
            ' A fixed key of 0 keeps one app-server row: the first call inserts suc 0, and later
            ' calls hit the conflict and only update appServer.
            sqlComm.Parameters("@suc").Value = 0

            sqlComm.Parameters.Add("@appServer", DbType.String)
            sqlComm.Parameters("@appServer").Value = server

            sqlComm.ExecuteNonQuery()

            ConnSQLlite.Close()

            Return True
            End Using
        Catch ex As Exception
            WriteLog("Error writing SaveAppServerSQLite.", 3, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Upserts one store keyed on storeId. ON CONFLICT (storeId) requires a primary key or unique
    ''' index on that column in rappiStores, or SQLite rejects the statement and this returns False.
    ''' </summary>
    Public Function SaveStoreSQLiteDB(data As storeIdDto) As Boolean
        Dim sqlComm As New SQLiteCommand
        Try
            Dim str_sql As String

            Using ConnSQLlite As New SQLiteConnection With {
                .ConnectionString = mSQLiteDataDBConnString
            }
            ConnSQLlite.Open()
            sqlComm.Connection = ConnSQLlite


            str_sql = "INSERT INTO rappiStores (storeId, integrationId, name, clientId,
                       clientSecret, audience, pdvServer) VALUES (@storeId, @integrationId,
                       @name, @clientId, @clientSecret, @audience, @pdvServer)
                       ON CONFLICT (storeId) DO UPDATE SET integrationId = @integrationId,
                       name = @name, clientId = @clientId, clientSecret = @clientSecret,
                       audience = @audience, pdvServer = @pdvServer
                       WHERE storeId = @storeId;"

            sqlComm.CommandText = str_sql

            sqlComm.Parameters.Add("@storeId", DbType.Int64)
            ' A data value of Nothing throws here, and the Catch turns that into False.
            sqlComm.Parameters("@storeId").Value = data.storeId

            sqlComm.Parameters.Add("@integrationId", DbType.Int64)
            sqlComm.Parameters("@integrationId").Value = data.integrationId

            sqlComm.Parameters.Add("@name", DbType.String)
            sqlComm.Parameters("@name").Value = data.name

            sqlComm.Parameters.Add("@clientId", DbType.String)
            sqlComm.Parameters("@clientId").Value = data.clientId

            sqlComm.Parameters.Add("@clientSecret", DbType.String)
            sqlComm.Parameters("@clientSecret").Value = data.clientSecret

            sqlComm.Parameters.Add("@audience", DbType.String)
            sqlComm.Parameters("@audience").Value = data.audience

            sqlComm.Parameters.Add("@pdvServer", DbType.String)
            sqlComm.Parameters("@pdvServer").Value = data.pdvServer

            sqlComm.ExecuteNonQuery()

            ConnSQLlite.Close()

            Return True
            End Using
        Catch ex As Exception
            WriteLog("Error saving SaveStoreSQLiteDB.", 3, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Deleting a storeId that has no row affects nothing and still returns True.
    ''' </summary>
    Public Function DeleteStoreSQLiteDB(storeId As Integer) As Boolean
        Dim sqlComm As New SQLiteCommand
        Try
            Dim str_sql As String

            Dim ConnSQLlite As New SQLiteConnection With {
                .ConnectionString = mSQLiteDataDBConnString
            }
            ConnSQLlite.Open()
            sqlComm.Connection = ConnSQLlite

            str_sql = "DELETE FROM rappiStores WHERE storeId = @storeId;"

            sqlComm.CommandText = str_sql

            sqlComm.Parameters.Add("@storeId", DbType.Int32)
            sqlComm.Parameters("@storeId").Value = storeId

            sqlComm.ExecuteNonQuery()

            ConnSQLlite.Close()

            Return True
        Catch ex As Exception
            WriteLog("Error Delete DeleteStoreSQLiteDB.", 3, ex)
            Return False
        End Try
    End Function

    Public Function DeleteDatabaseMSSQL(server As String, database As String) As Boolean

        Dim bolData As Boolean = False

        ' Or evaluates both tests; an empty server or database returns False without logging.
        If String.IsNullOrEmpty(server) Or String.IsNullOrEmpty(database) Then
            Return False
        End If

        Try

            'consulta de Cambio
            Dim strConnectathon As String = "Data Source=" & server & ";uid=" & uid & ";pwd=" & pwd &
                ";Initial Catalog=master;Connection Timeout=" & mIntSQLTimeOut

            ' Doubling the closing bracket keeps the name inside the brackets, so a]b becomes
            ' [a]]b].
            Dim strDatabase As String = database.Replace("]", "]]")
            ' SINGLE_USER WITH ROLLBACK IMMEDIATE rolls back and disconnects other sessions so
            ' that DROP does not fail on open connections. If the database does not exist, the
            ' ALTER fails first and the function returns False.
            Dim strQuery As String = "
ALTER DATABASE [" & strDatabase & "] SET  SINGLE_USER WITH ROLLBACK IMMEDIATE;
DROP DATABASE [" & strDatabase & "];
"

            Using oSqlConn As New SqlClient.SqlConnection(strConnectathon)
                oSqlConn.Open()
                Using oSqlComm As New SqlClient.SqlCommand(strQuery, oSqlConn)
                    oSqlComm.ExecuteNonQuery()
                    ' Reached only when the batch ran without an exception, so True means both
                    ' statements completed.
                    bolData = True
                End Using
                oSqlConn.Close()
            End Using

        Catch ex As Exception
            bolData = False

            WriteLog("Error DeleteDatabaseMSSQL, server: " & server & ", database: " & database, 3, ex)
        End Try

        Return bolData

    End Function

    ''' <summary>
    ''' Depends on mStrBDDelConn being set beforehand; an empty connection string makes Open throw,
    ''' which is logged and returns False. A missing id deletes nothing and still returns True.
    ''' </summary>
    Public Function DeleteCategoryMenuMSSQL(id As Integer) As Boolean
        Dim sqlComm As New SqlCommand
        Try
            Dim str_sql As String

            Using ConnMSSQL As New SqlConnection With {
                .ConnectionString = mStrBDDelConn
            }
            ConnMSSQL.Open()
            sqlComm.Connection = ConnMSSQL

            str_sql = "DELETE FROM rappiMenusCategories WHERE id = @id;"

            sqlComm.CommandText = str_sql

            sqlComm.Parameters.Add("@id", SqlDbType.Int)
            sqlComm.Parameters("@id").Value = id

            sqlComm.ExecuteNonQuery()

            ConnMSSQL.Close()

            Return True
            End Using
        Catch ex As Exception
            WriteLog("Error Delete DeleteCategoryMenuMSSQL.", 3, ex)
            Return False
        End Try
    End Function

    'pdv
    Public dtRappiSuc As New DataTable
    Public bsRappiSuc As New BindingSource
    Public idxRappiSuc As Dictionary(Of String, DataRow)

    Public dtCatPlusGallaDex As New DataTable
    Public bsCatPlusGallaDex As New BindingSource
    Public idxCatPlusGallaDex As Dictionary(Of String, DataRow)

    Public dtPdvPlus As New DataTable
    Public bsPdvPlus As New BindingSource
    Public idxPdvPlus As Dictionary(Of String, DataRow)

    Public dtRappiMenus As New DataTable
    Public bsRappiMenus As New BindingSource
    Public idxRappiMenus As Dictionary(Of String, DataRow)

    Public dtRappiMenuCategory As New DataTable
    Public bsRappiMenuCategory As New BindingSource
    Public idxRappiMenuCategory As Dictionary(Of String, DataRow)

    Public dtRappiMenu As New DataTable
    Public bsRappiMenu As New BindingSource
    Public idxRappiMenu As Dictionary(Of String, DataRow)

    Public dtRappiMenuItems As New DataTable
    Public bsRappiMenuItems As New BindingSource
    Public idxRappiMenuItems As Dictionary(Of String, DataRow)

    Public dtRappiDomains As New DataTable
    Public bsRappiDomains As New BindingSource
    Public idxRappiDomains As Dictionary(Of String, DataRow)

    Public dtRappiAuthDomains As New DataTable
    Public bsRappiAuthDomains As New BindingSource
    Public idxRappiAuthDomains As Dictionary(Of String, DataRow)

    Public dtRappiWebhooks As New DataTable
    Public bsRappiWebhooks As New BindingSource
    Public idxRappiWebhooks As Dictionary(Of String, DataRow)

    ''' <summary>
    ''' Starts as Nothing and holds whichever row other code last assigned.
    ''' </summary>
    Public drDataRow As DataRow = Nothing
    Public objDec As Object
    Public bolNoSuc As Boolean
    Public bolRestart As Boolean

    Public mStoreIdWebhook As Long
    Public mStoreIdName As String

    Public mResponseJSON As String
    Public mStrResponseMessageError As String

End Module
