' Sets up storage and logging for the service: it creates two SQL Server databases and their
' tables when they are absent, seeds two SQLite catalogue tables from in-memory lists, and points
' log4net's file properties at a log folder before configuring it. Create_MSSQL_Db first connects
' to master with server credentials to create each database. It then reconnects through each
' database's own connection string to create or extend tables, so the database step has to succeed
' before the table step can. The catalogue checks read their whole table once, then insert only
' the list entries whose code is not found. Each function reports failure by returning False.
Imports System.Web
Imports System.Data.SqlClient
Imports System.IO
Imports System.Security.Cryptography
Imports CalraRen.Modelos
Imports Newtonsoft
Imports System.Data.SQLite
Imports log4net
Partial Module SubsFunc_Generic


    ''' <summary>
    ''' Returns True only when both the BDDat and BDStat sections finish. The first failure is
    ''' logged and returns False at once, so BDStat is never attempted when BDDat fails.
    ''' </summary>
    Public Function Create_MSSQL_Db() As Boolean
        Dim mStrSQL As String = String.Empty
        Dim mBoolRet As Boolean
        'BDDAT
        Try
            ' The existence check gates the creation batch. The batch repeats the check with IF
            ' NOT EXISTS, so running it against an existing database only creates the folder.
            If CheckDatabaseExists(mStrSvcSvrSQL, "BDDat") = False Then
                WriteErrorLog("BDDat Does not exists, creating BD...", True, Nothing)
                ' xp_create_subdir runs before CREATE DATABASE because the .mdf and .ldf paths
                ' must exist. The folder is created on the SQL Server machine's disk, not on the
                ' client's.
                mStrSQL = "
EXEC master.dbo.xp_create_subdir 'C:\SierraBD\Svc'

IF NOT EXISTS (SELECT * FROM sys.databases WHERE name = 'BDDat')

BEGIN

CREATE DATABASE [BDDat]
     ON  PRIMARY
    ( NAME = N'BDDat_Data', FILENAME = N'C:\SierraBD\Svc\BDDat_Data.mdf' , SIZE = 5120KB , FILEGROWTH = 5120KB )
     LOG ON
    ( NAME = N'BDDat_Log', FILENAME = N'C:\SierraBD\Svc\BDDat_Log.ldf' , SIZE = 1024KB , FILEGROWTH = 10%);

ALTER DATABASE [BDDat] SET COMPATIBILITY_LEVEL = 100;
ALTER DATABASE [BDDat] SET ANSI_NULL_DEFAULT OFF;
ALTER DATABASE [BDDat] SET ANSI_NULLS OFF;
ALTER DATABASE [BDDat] SET ANSI_PADDING OFF;
ALTER DATABASE [BDDat] SET ANSI_WARNINGS OFF;
ALTER DATABASE [BDDat] SET ARITHABORT OFF;
ALTER DATABASE [BDDat] SET AUTO_CLOSE OFF;
ALTER DATABASE [BDDat] SET AUTO_SHRINK OFF;
ALTER DATABASE [BDDat] SET AUTO_CREATE_STATISTICS ON;
ALTER DATABASE [BDDat] SET AUTO_UPDATE_STATISTICS ON;
ALTER DATABASE [BDDat] SET CURSOR_CLOSE_ON_COMMIT OFF;
ALTER DATABASE [BDDat] SET CURSOR_DEFAULT  GLOBAL;
ALTER DATABASE [BDDat] SET CONCAT_NULL_YIELDS_NULL OFF;
ALTER DATABASE [BDDat] SET NUMERIC_ROUNDABORT OFF;
ALTER DATABASE [BDDat] SET QUOTED_IDENTIFIER OFF;
ALTER DATABASE [BDDat] SET RECURSIVE_TRIGGERS OFF;
ALTER DATABASE [BDDat] SET DISABLE_BROKER;
ALTER DATABASE [BDDat] SET AUTO_UPDATE_STATISTICS_ASYNC OFF;
ALTER DATABASE [BDDat] SET DATE_CORRELATION_OPTIMIZATION OFF;
ALTER DATABASE [BDDat] SET PARAMETERIZATION SIMPLE;
ALTER DATABASE [BDDat] SET READ_COMMITTED_SNAPSHOT OFF;
ALTER DATABASE [BDDat] SET READ_WRITE;
ALTER DATABASE [BDDat] SET RECOVERY SIMPLE;
ALTER DATABASE [BDDat] SET MULTI_USER;
ALTER DATABASE [BDDat] SET PAGE_VERIFY CHECKSUM;

END;"
                ' Connects to master with uid and pwd because the target database does not exist
                ' yet and cannot be the connection's database.
                Using mSqlConn As New SqlConnection("Server=" & mStrSvcSvrSQL & ";uid=" & uid & ";pwd=" & pwd & ";database=master;Connection Timeout=" & mIntSQLTimeOut)
                    Using mSqlCmd As New SqlCommand()
                        mSqlCmd.Connection = mSqlConn
                        mSqlCmd.CommandType = CommandType.Text
                        mSqlCmd.CommandText = mStrSQL
                        mSqlConn.Open()
                        mSqlCmd.ExecuteNonQuery()
                        ' Runs as a second command on the same open connection, after the create
                        ' batch has completed, and switches context into the new database to make
                        ' PRIMARY the default filegroup.
                        mStrSQL = "
USE [BDDat];

IF NOT EXISTS(SELECT name FROM sys.filegroups WHERE is_default=1 AND name = N'PRIMARY') ALTER DATABASE [BDDat] MODIFY FILEGROUP [PRIMARY] DEFAULT;"
                        mSqlCmd.CommandText = mStrSQL
                        mSqlCmd.ExecuteNonQuery()
                        mSqlConn.Close()
                    End Using
                End Using

            End If
            ' Declared outside the inner Try so that its Catch can close the connection. From here
            ' on the database-scoped string mStrBDDatConn is used instead of master.
            Dim mSqlConnCheck As New SqlConnection
            Try
                Dim mSqlCmdCheck As New SqlCommand
                Dim mTableColumns As DataTable
                mSqlConnCheck = New SqlConnection With {.ConnectionString = mStrBDDatConn}
                mSqlConnCheck.Open()
                mSqlCmdCheck.Connection = mSqlConnCheck
                ' GetSchema("Columns") returns one row per column of every visible table, so zero
                ' rows for TABLE_NAME means the table is missing. The filter ignores schema, so a
                ' reportsData table in any schema counts as present.
                If mSqlConnCheck.GetSchema("Columns").Select("TABLE_NAME = 'reportsData'").Length = 0 Then
                    mStrSQL = "
CREATE TABLE [dbo].[reportsData](
    [id] [int] IDENTITY(1,1) NOT NULL,
    [cliente] [varchar](6) NULL,
    [sucursal] [varchar](5) NULL,
    [nombreComercial] [varchar](256) NULL,
    [descripcion] [varchar](256) NULL,
    [ipAddress] [varchar](30) NULL,
    [generateReportsVersion] [varchar](50) NULL,
    [ultimaActualizacion] [datetime] NULL,
    [horaCreacion] [datetime] NULL,
    [sistema] [varchar](20) NULL,
    [status] [int] NOT NULL,
    [status98] [int] NOT NULL,
    [GUID] [varchar](36) NULL,
    [reportesVector] [varchar](256) NULL,
    [reportesDatos] [varchar](max) NULL,
    [reportesDatosTemp] [varchar](max) NULL,
    [reportesDatos98] [varchar](max) NULL,
    [reportesDatos98Temp] [varchar](max) NULL,
 CONSTRAINT [PK_reportsData] PRIMARY KEY CLUSTERED
(
    [id] ASC
)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY];


ALTER TABLE [dbo].[reportsData] ADD  CONSTRAINT [DF_reportsData_status]  DEFAULT ((0)) FOR [status];


ALTER TABLE [dbo].[reportsData] ADD  CONSTRAINT [DF_reportsData_status98]  DEFAULT ((0)) FOR [status98];"

                    mSqlCmdCheck.CommandText = mStrSQL
                    mSqlCmdCheck.ExecuteNonQuery()
                End If

                ' Add missing columns to reportsData
                mTableColumns = mSqlConnCheck.GetSchema("Columns")
                ' The schema is re-read after the possible CREATE. Each of the three varchar(max)
                ' columns is added only when missing, so an existing reportsData that lacks them
                ' gains them and keeps its rows. A table just created above already has all three,
                ' so none of these statements run.
                If mTableColumns.Select("COLUMN_NAME = 'reportesDatosTemp' AND TABLE_NAME = 'reportsData'").Length = 0 Then
                    mStrSQL = "ALTER TABLE reportsData ADD [reportesDatosTemp] VARCHAR(max) NULL;"
                    mSqlCmdCheck.CommandText = mStrSQL
                    mSqlCmdCheck.ExecuteNonQuery()
                End If
                If mTableColumns.Select("COLUMN_NAME = 'reportesDatos98' AND TABLE_NAME = 'reportsData'").Length = 0 Then
                    mStrSQL = "ALTER TABLE reportsData ADD [reportesDatos98] VARCHAR(max) NULL;"
                    mSqlCmdCheck.CommandText = mStrSQL
                    mSqlCmdCheck.ExecuteNonQuery()
                End If
                If mTableColumns.Select("COLUMN_NAME = 'reportesDatos98Temp' AND TABLE_NAME = 'reportsData'").Length = 0 Then
                    mStrSQL = "ALTER TABLE reportsData ADD [reportesDatos98Temp] VARCHAR(max) NULL;"
                    mSqlCmdCheck.CommandText = mStrSQL
                    mSqlCmdCheck.ExecuteNonQuery()
                End If


                mSqlConnCheck.Close()
            Catch ex As Exception
                ' The inner failure closes the connection and returns False, which also skips the
                ' whole BDStat section.
                WriteErrorLog("Updating Table clients BDDat - " & ex.Message, False, Nothing)
                mSqlConnCheck.Close()
                Return False
            End Try
        Catch ex As Exception
            WriteErrorLog("Creating BDDat - " & ex.Message, False, Nothing)
            Return False
        End Try


        'Create BDStat
        Try
            ' Follows the same two-phase pattern as BDDat: create the folder and database through
            ' master, then the tables through the database's own connection.
            If CheckDatabaseExists(mStrSvcSvrSQL, "BDStat") = False Then
                WriteErrorLog("BDStat Does not exists, creating BD...", True, Nothing)
                mStrSQL = "
EXEC master.dbo.xp_create_subdir 'C:\SierraBD\Svc'

IF NOT EXISTS (SELECT * FROM sys.databases WHERE name = 'BDStat')

BEGIN

CREATE DATABASE [BDStat]
     ON  PRIMARY
    ( NAME = N'BDStat_Data', FILENAME = N'C:\SierraBD\Svc\BDStat_Data.mdf' , SIZE = 5120KB , FILEGROWTH = 5120KB )
     LOG ON
    ( NAME = N'BDStat_Log', FILENAME = N'C:\SierraBD\Svc\BDStat_Log.ldf' , SIZE = 1024KB , FILEGROWTH = 10%);

ALTER DATABASE [BDStat] SET COMPATIBILITY_LEVEL = 100;
ALTER DATABASE [BDStat] SET ANSI_NULL_DEFAULT OFF;
ALTER DATABASE [BDStat] SET ANSI_NULLS OFF;
ALTER DATABASE [BDStat] SET ANSI_PADDING OFF;
ALTER DATABASE [BDStat] SET ANSI_WARNINGS OFF;
ALTER DATABASE [BDStat] SET ARITHABORT OFF;
ALTER DATABASE [BDStat] SET AUTO_CLOSE OFF;
ALTER DATABASE [BDStat] SET AUTO_SHRINK OFF;
ALTER DATABASE [BDStat] SET AUTO_CREATE_STATISTICS ON;
ALTER DATABASE [BDStat] SET AUTO_UPDATE_STATISTICS ON;
ALTER DATABASE [BDStat] SET CURSOR_CLOSE_ON_COMMIT OFF;
ALTER DATABASE [BDStat] SET CURSOR_DEFAULT  GLOBAL;
ALTER DATABASE [BDStat] SET CONCAT_NULL_YIELDS_NULL OFF;
ALTER DATABASE [BDStat] SET NUMERIC_ROUNDABORT OFF;
ALTER DATABASE [BDStat] SET QUOTED_IDENTIFIER OFF;
ALTER DATABASE [BDStat] SET RECURSIVE_TRIGGERS OFF;
ALTER DATABASE [BDStat] SET DISABLE_BROKER;
ALTER DATABASE [BDStat] SET AUTO_UPDATE_STATISTICS_ASYNC OFF;
ALTER DATABASE [BDStat] SET DATE_CORRELATION_OPTIMIZATION OFF;
ALTER DATABASE [BDStat] SET PARAMETERIZATION SIMPLE;
ALTER DATABASE [BDStat] SET READ_COMMITTED_SNAPSHOT OFF;
ALTER DATABASE [BDStat] SET READ_WRITE;
ALTER DATABASE [BDStat] SET RECOVERY SIMPLE;
ALTER DATABASE [BDStat] SET MULTI_USER;
ALTER DATABASE [BDStat] SET PAGE_VERIFY CHECKSUM;

END;"
                Using mSqlConn As New SqlConnection("Server=" & mStrSvcSvrSQL & ";uid=" & uid & ";pwd=" & pwd & ";database=master;Connection Timeout=" & mIntSQLTimeOut)
                    Using mSqlCmd As New SqlCommand()
                        mSqlCmd.Connection = mSqlConn
                        mSqlCmd.CommandType = CommandType.Text
                        mSqlCmd.CommandText = mStrSQL
                        mSqlConn.Open()
                        mSqlCmd.ExecuteNonQuery()
                        mStrSQL = "
USE [BDStat];

IF NOT EXISTS(SELECT name FROM sys.filegroups WHERE is_default=1 AND name = N'PRIMARY') ALTER DATABASE [BDStat] MODIFY FILEGROUP [PRIMARY] DEFAULT;"
                        mSqlCmd.CommandText = mStrSQL
                        mSqlCmd.ExecuteNonQuery()
                        mSqlConn.Close()
                    End Using
                End Using

            End If


            Dim mSqlConnCheck As New SqlConnection
            Try
                Dim mSqlCmdCheck As New SqlCommand
                Dim mTableColumns As DataTable
                ' Uses mStrBDStatCon, so master must have created BDStat before this Open can
                ' succeed.
                mSqlConnCheck = New SqlConnection With {.ConnectionString = mStrBDStatCon}
                mSqlConnCheck.Open()
                mSqlCmdCheck.Connection = mSqlConnCheck
                ' The schema is read once. reportsStats is only created when absent, with no
                ' per-column additions afterwards.
                mTableColumns = mSqlConnCheck.GetSchema("Columns")
                If mTableColumns.Select("TABLE_NAME = 'reportsStats'").Length = 0 Then
                    mStrSQL = "
CREATE TABLE [dbo].[reportsStats](
    [id] [int] IDENTITY(1,1) NOT NULL,
    [cliente] [varchar](6) NULL,
    [sucursal] [varchar](5) NULL,
    [nombreComercial] [varchar](256) NULL,
    [descripcion] [varchar](256) NULL,
    [fecha] [datetime] NULL,
    [dato] [varchar](2048) NULL,
    [sistema] [varchar](30) NULL,
    [ultimaActualizacion] [datetime] NULL,
    [dato2] [varchar](max) NULL,
    [dato3] [varchar](max) NULL,
 CONSTRAINT [PK_reportsStats] PRIMARY KEY CLUSTERED
(
    [id] ASC
)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY];"

                    mSqlCmdCheck.CommandText = mStrSQL
                    mSqlCmdCheck.ExecuteNonQuery()
                End If

                mSqlConnCheck.Close()
            Catch ex As Exception
                WriteErrorLog("Updating Tables BDStat - " & ex.Message, False, Nothing)
                mSqlConnCheck.Close()
                Return False
            End Try

        Catch ex As Exception
            WriteErrorLog("Creating BDStat - " & ex.Message, False, Nothing)
            Return False
        End Try

        ' Reached only when neither section returned False.
        mBoolRet = True
        Return mBoolRet
    End Function

    ''' <summary>
    ''' Each lstUsoCFDI entry is a semicolon-separated string whose fields 1 to 6 map to the six
    ''' columns; field 0 is never read. For example, "x;A;B;C;D;E;F" inserts c_UsoCFDI=A,
    ''' descripcion=B, fisica=C, moral=D, v33=E, v40=F.
    ''' </summary>
    Public Function CheckUsoCFDI() As Boolean
        ' Add the c_UsoCFDI catalogue entries if they do not exist
        Dim mTable As New DataTable
        Dim mCmd As New SQLiteCommand
        Dim mSql As String = "SELECT * FROM c_UsoCFDI"
        Dim mSqlConnTmp As SQLiteConnection
        Try
            Using mConn As New SQLiteConnection(mStrSQLiteDataDBConnString)
                Dim mDa As New SQLiteDataAdapter(mSql, mConn)

                ' The table is loaded once before the loop, and inserted rows are not added to
                ' mTable. A code that appears twice in the list therefore reaches INSERT again,
                ' and OR IGNORE drops it only if a constraint on the table rejects it.
                mDa.Fill(mTable)
            End Using
            For Each mItem In lstUsoCFDI
                ' The code is spliced into a DataTable LIKE filter with no wildcards, so this is
                ' an exact match apart from % or * in the code. A filter that fails to parse
                ' throws to the outer Catch, which returns False and skips the remaining entries.
                If mTable.Select("c_UsoCFDI like '" & mItem.Split(";")(1) & "'", "").Length <= 0 Then
                    ' agrega 
                    Try
                        ' A new connection is opened and closed for each insert. mCmd is reused,
                        ' so its parameters are cleared first to drop the previous entry's values.
                        mSqlConnTmp = New SQLiteConnection With {.ConnectionString = mStrSQLiteDataDBConnString}
                        mSqlConnTmp.Open()
                        mCmd.Connection = mSqlConnTmp
                        mSql = "INSERT OR IGNORE INTO c_UsoCFDI ( c_UsoCFDI, descripcion, fisica, moral, v33, v40) VALUES (@p1, @p2, @p3, @p4, @p5, @p6);"
                        mCmd.CommandText = mSql
                        mCmd.Parameters.Clear()
                        mCmd.Parameters.AddWithValue("@p1", mItem.Split(";")(1))
                        mCmd.Parameters.AddWithValue("@p2", mItem.Split(";")(2))
                        mCmd.Parameters.AddWithValue("@p3", mItem.Split(";")(3))
                        mCmd.Parameters.AddWithValue("@p4", mItem.Split(";")(4))
                        mCmd.Parameters.AddWithValue("@p5", mItem.Split(";")(5))
                        mCmd.Parameters.AddWithValue("@p6", mItem.Split(";")(6))
                        mCmd.ExecuteNonQuery()
                        mSqlConnTmp.Close()
                    Catch
                        If mSqlConnTmp IsNot Nothing Then mSqlConnTmp.Close()
                    End Try
                End If
            Next
            ' True means the table was read and the loop finished, not that every missing entry
            ' was inserted.
            Return True
        Catch
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Builds every log path from mPathDocsPdv by plain concatenation, so that value needs its
    ''' trailing separator.
    ''' </summary>
    Public Function PrepLogFiles(Optional sfilename As String = "") As Boolean

        Try
            ' CreateDirectory does nothing when the folder already exists, so repeated calls are
            ' harmless.
            Directory.CreateDirectory(mPathDocsPdv & "Logs")
            Directory.CreateDirectory(mPathDocsPdv & "Logs\BackendPdv")
            ' The GlobalContext properties are set before Configure is called, so file paths built
            ' from them during configuration see these values.
            log4net.GlobalContext.Properties("LogFileName") = mPathDocsPdv & "Logs\WebApi_Pdv.log"
            log4net.GlobalContext.Properties("LogFileNameError") = mPathDocsPdv & "Logs\WebApi_Pdv_Error.log"
            log4net.GlobalContext.Properties("LogFileNameDebug") = mPathDocsPdv & "Logs\WebApi_Pdv_Debug.log"
            log4net.GlobalContext.Properties("LogFileNameRappi") = mPathDocsPdv & "Logs\WebApi_Pdv_Rappi.log"
            log4net.GlobalContext.Properties("LogFileNameBackendPdvDebug") = mPathDocsPdv & "Logs\BackendPdv\Api_Debug_.log"
            ' ErrorLogToSend is set only when a name is passed. Its Logs\<sfilename> folder is not
            ' created here.
            If Not String.IsNullOrEmpty(sfilename) Then
                log4net.GlobalContext.Properties("ErrorLogToSend") = mPathDocsPdv & "Logs\" & sfilename & "\ErrorToSend.log"
            End If

            log4net.Config.XmlConfigurator.Configure()
            ' The named loggers are stored in module-level fields that other code writes through
            ' after this call.
            logger = LogManager.GetLogger("LordaTec_Pdv_Appender")

            RappiLoggerDll = LogManager.GetLogger("LordaTec_Rappi")
            BackendPdvLoggerDebugDll = LogManager.GetLogger("LordaTec_BackendPdv")
            ' If fetching this logger throws, the message goes to a fallback file with a
            ' timestamp, the session GUID and the IP, and the function still returns True.
            Try
                LordaTec_ErrorToSendLogger = LogManager.GetLogger("ErrorLogAppender")
            Catch ex As Exception
                Directory.CreateDirectory(mPathDocsPdv & "Logs")
                Dim mDateNow As String = DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss:ffff")
                Dim mSwFileError As New StreamWriter(mPathDocsPdv & "Logs\WebApi_Pdv_Error_NotLogger.log", True)
                mSwFileError.WriteLine("<<- " & mDateNow & " ->> SessionID: " & mStrGUID & " -- " & mIp & " -- Error : " & ex.Message)
                mSwFileError.Close()
            End Try
            Return True
        Catch ex As Exception
            ' False comes only from the directory creation, the property assignments, Configure or
            ' the first three GetLogger calls throwing.
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Mirrors CheckUsoCFDI for lstRegimenFiscal and c_RegimenFiscal: fields 1 to 6 of each
    ''' semicolon-separated entry fill the six columns, and entries whose code is already present
    ''' are skipped.
    ''' </summary>
    Public Function CheckRegimenFiscal() As Boolean
        ' Add the c_RegimenFiscal catalogue if does not exist
        Dim mTable As New DataTable
        Dim mCmd As New SQLiteCommand
        Dim mSql As String = "SELECT * FROM c_RegimenFiscal"
        Dim mSqlConnTmp As SQLiteConnection
        Try
            Using mConn As New SQLiteConnection(mStrSQLiteDataDBConnString)
                Dim mDa As New SQLiteDataAdapter(mSql, mConn)

                mDa.Fill(mTable)
            End Using
            For Each mItem In lstRegimenFiscal
                ' The snapshot in mTable is not updated inside the loop, so duplicate codes in the
                ' list rely on INSERT OR IGNORE and the table's constraints.
                If mTable.Select("c_RegimenFiscal like '" & mItem.Split(";")(1) & "'", "").Length <= 0 Then
                    ' agrega 
                    Try
                        mSqlConnTmp = New SQLiteConnection With {.ConnectionString = mStrSQLiteDataDBConnString}
                        mSqlConnTmp.Open()
                        mCmd.Connection = mSqlConnTmp
                        mSql = "INSERT OR IGNORE INTO c_RegimenFiscal ( c_RegimenFiscal, descripcion, fisica, moral, v33, v40) VALUES (@p1, @p2, @p3, @p4, @p5, @p6);"
                        mCmd.CommandText = mSql
                        mCmd.Parameters.Clear()
                        mCmd.Parameters.AddWithValue("@p1", mItem.Split(";")(1))
                        mCmd.Parameters.AddWithValue("@p2", mItem.Split(";")(2))
                        mCmd.Parameters.AddWithValue("@p3", mItem.Split(";")(3))
                        mCmd.Parameters.AddWithValue("@p4", mItem.Split(";")(4))
                        mCmd.Parameters.AddWithValue("@p5", mItem.Split(";")(5))
                        mCmd.Parameters.AddWithValue("@p6", mItem.Split(";")(6))
                        mCmd.ExecuteNonQuery()
                        mSqlConnTmp.Close()
                    Catch
                        If mSqlConnTmp IsNot Nothing Then mSqlConnTmp.Close()
                    End Try
                End If
            Next

            ' True means the read and the loop completed, even if some entries could not be
            ' inserted.
            Return True
        Catch
            Return False
        End Try
    End Function

End Module
