' Prepares the SQL Server storage the integration needs, in two phases run by
' Create_MSSQL_RappiDb. The first phase connects to master and creates the BDDel database and its
' folder if they are missing, then makes PRIMARY the default filegroup. The second phase opens
' BDDel through its own connection string, creates each missing table, seeds the two lookup tables
' and adds an update trigger on orders. Each step is guarded by an existence check, so the
' function can run on every start without touching objects that already exist. The Boolean result
' reports success, and on failure the error is logged and its text is left in mRappiDllMsg.
Imports VB = Microsoft.VisualBasic
Imports System.IO
Imports Newtonsoft.Json
Imports System.Net.Http
Imports System.Net.Http.Headers

Module VarsFuncRappi_Generic

#Region "SQL Server"
    ''' <summary>
    ''' Holds the error text from the last Create_MSSQL_RappiDb call. It is cleared on entry and set
    ''' only on failure, so a caller that gets False should read it before calling again.
    ''' </summary>
    Public mRappiDllMsg As String
    ''' <summary>
    ''' Returns True only when both phases finish without an exception. A failure in the database
    ''' phase returns at once and skips the table phase.
    ''' </summary>
    Public Function Create_MSSQL_RappiDb() As Boolean
        mRappiDllMsg = String.Empty

        Dim mRes As Boolean = False
        Dim mSQL As String = String.Empty
        Try
            ' Creates the folder on the machine running this code, and does nothing if it already
            ' exists. The xp_create_subdir call in the batch below creates the same path on the
            ' SQL Server host, which is where the .mdf and .ldf files are actually written.
            IO.Directory.CreateDirectory("C:\SierraBD\Svc")
            ' The IF NOT EXISTS guard wraps the CREATE and every ALTER, so the settings are
            ' applied only when the database is first created. RECURSIVE_TRIGGERS OFF also keeps
            ' the orders trigger from firing itself again when it updates the same table.
            mSQL = "
EXEC master.dbo.xp_create_subdir 'C:\SierraBD\Svc'

IF NOT EXISTS (SELECT * FROM sys.databases WHERE name = 'BDDel')

BEGIN

CREATE DATABASE [BDDel]

     ON  PRIMARY
    ( NAME = N'BDDel_Data', FILENAME = N'C:\SierraBD\Svc\BDDel_Data.mdf' , SIZE = 5120KB , FILEGROWTH = 5120KB )
     LOG ON
    ( NAME = N'BDDel_Log', FILENAME = N'C:\SierraBD\Svc\BDDel_Log.ldf' , SIZE = 1024KB , FILEGROWTH = 10%);

ALTER DATABASE [BDDel] SET COMPATIBILITY_LEVEL = 100;
ALTER DATABASE [BDDel] SET ANSI_NULL_DEFAULT OFF;
ALTER DATABASE [BDDel] SET ANSI_NULLS OFF;
ALTER DATABASE [BDDel] SET ANSI_PADDING OFF;
ALTER DATABASE [BDDel] SET ANSI_WARNINGS OFF;
ALTER DATABASE [BDDel] SET ARITHABORT OFF;
ALTER DATABASE [BDDel] SET AUTO_CLOSE OFF;
ALTER DATABASE [BDDel] SET AUTO_SHRINK OFF;
ALTER DATABASE [BDDel] SET AUTO_CREATE_STATISTICS ON;
ALTER DATABASE [BDDel] SET AUTO_UPDATE_STATISTICS ON;
ALTER DATABASE [BDDel] SET CURSOR_CLOSE_ON_COMMIT OFF;
ALTER DATABASE [BDDel] SET CURSOR_DEFAULT  GLOBAL;
ALTER DATABASE [BDDel] SET CONCAT_NULL_YIELDS_NULL OFF;
ALTER DATABASE [BDDel] SET NUMERIC_ROUNDABORT OFF;
ALTER DATABASE [BDDel] SET QUOTED_IDENTIFIER OFF;
ALTER DATABASE [BDDel] SET RECURSIVE_TRIGGERS OFF;
ALTER DATABASE [BDDel] SET DISABLE_BROKER;
ALTER DATABASE [BDDel] SET AUTO_UPDATE_STATISTICS_ASYNC OFF;
ALTER DATABASE [BDDel] SET DATE_CORRELATION_OPTIMIZATION OFF;
ALTER DATABASE [BDDel] SET PARAMETERIZATION SIMPLE;
ALTER DATABASE [BDDel] SET READ_COMMITTED_SNAPSHOT OFF;
ALTER DATABASE [BDDel] SET READ_WRITE;
ALTER DATABASE [BDDel] SET RECOVERY SIMPLE;
ALTER DATABASE [BDDel] SET MULTI_USER;
ALTER DATABASE [BDDel] SET PAGE_VERIFY CHECKSUM;

END;"
            ' Connects to master rather than BDDel, because BDDel may not exist yet when this
            ' batch runs.
            Using SvrSQLConn As New Data.SqlClient.SqlConnection("Server=" & mStrDelSvrSQL & ";uid=" & uid & ";pwd=" & pwd & ";database=master;Connection Timeout=" & mIntSQLTimeOut)
                Using SvrSQLCmd As New Data.SqlClient.SqlCommand
                    SvrSQLCmd.Connection = SvrSQLConn
                    SvrSQLCmd.CommandType = Data.CommandType.Text
                    SvrSQLCmd.CommandText = mSQL

                    SvrSQLConn.Open()
                    SvrSQLCmd.ExecuteNonQuery()
                    ' USE switches the already open connection to the new database. This is needed
                    ' because the filegroup check reads sys.filegroups of the current database.
                    mSQL = "
USE [BDDel];

IF NOT EXISTS(SELECT name FROM sys.filegroups WHERE is_default=1 AND name = N'PRIMARY') ALTER DATABASE [BDDel] MODIFY FILEGROUP [PRIMARY] DEFAULT;"
                    SvrSQLCmd.CommandText = mSQL
                    SvrSQLCmd.ExecuteNonQuery()
                    SvrSQLConn.Close()
                End Using
            End Using
        Catch ex As Exception
            ' A failure here stops the function before any table work, since the tables cannot be
            ' created without the database.
            WriteLog("Error Creating BDDel.", 3, ex)

            mRappiDllMsg = "Error Creating BDDel. - " & ex.Message
            Return False
        End Try

        ' The connection is declared outside the Try so the Finally block can close it even when
        ' Open fails.
        Dim mBDDelSQLConn As New Data.SqlClient.SqlConnection
        Dim mBDDelSQLCmd As New Data.SqlClient.SqlCommand
        Try
            mBDDelSQLConn = New Data.SqlClient.SqlConnection With {.ConnectionString = mStrBDDelConn}
            mBDDelSQLConn.Open()

            mBDDelSQLCmd.Connection = mBDDelSQLConn

            ' GetSchema("Columns") returns one row per column of every table in BDDel. A table
            ' with no rows under its TABLE_NAME is treated as absent. The snapshot is taken once,
            ' before any creation, which works because each check tests a different name.
            Dim schema As DataTable = mBDDelSQLConn.GetSchema("Columns")

            ' Tables are only ever created, never altered. A column added to one of these scripts
            ' reaches new installations only, not databases where the table already exists.
            If schema.Select("TABLE_NAME = 'rappiStores'").Length = 0 Then
                mSQL = "
CREATE TABLE [dbo].[rappiStores](
    [storeId] [bigint] NOT NULL,
    [integrationId] [bigint] NOT NULL,
    [name] [varchar](40) NULL,
    [clientId] [varchar](100) NULL,
    [clientSecret] [varchar](512) NULL,
    [audience] [varchar](512) NULL,
    [pdvServer] [varchar](512) NULL,
    [rappiURL] [int] NOT NULL,
    [rappiAuth] [int] NOT NULL,
    [rappiAccessToken] [varchar](8000) NULL,
    [rappiAccessTokenExpirationDate] [datetime] NULL,
    [rappiAccessTokenJSON] [text] NULL,
    [sqlTimeOut] [int] NOT NULL
 CONSTRAINT [PK_rappiStores] PRIMARY KEY CLUSTERED
(
    [storeId] ASC
)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
) ON [PRIMARY];

ALTER TABLE [dbo].[rappiStores] ADD  CONSTRAINT [DF_rappiStores_sqlTimeOut]  DEFAULT ((15)) FOR [sqlTimeOut];"
                ' The batch also sets a default of 15 for sqlTimeOut, so inserts that leave that
                ' column out still satisfy its NOT NULL rule.
                mBDDelSQLCmd.CommandText = mSQL
                mBDDelSQLCmd.ExecuteNonQuery()
            End If

            ' Like the other tables, this one is created only when GetSchema returns no column
            ' rows for its name.
            If schema.Select("TABLE_NAME = 'rappiMenusCategories'").Length = 0 Then
                mSQL = "
CREATE TABLE [dbo].[rappiMenusCategories](
    [id] [int] IDENTITY(1,1) NOT NULL,
    [rappiId] [int],
    [name] [varchar](40) NULL,
    [sortingPosition] [int],
 CONSTRAINT [PK_rappiMenusCategories] PRIMARY KEY CLUSTERED
(
    [id] ASC
)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
) ON [PRIMARY];

ALTER TABLE [dbo].[rappiMenusCategories] ADD  CONSTRAINT [DF_rappiMenusCategories_sortingPosition]  DEFAULT ((0)) FOR [sortingPosition];"
                mBDDelSQLCmd.CommandText = mSQL
                mBDDelSQLCmd.ExecuteNonQuery()
            End If

            ' Has no seed data or default constraint, so the batch is just the CREATE TABLE
            ' statement.
            If schema.Select("TABLE_NAME = 'rappiMenus'").Length = 0 Then
                mSQL = "
CREATE TABLE [dbo].[rappiMenus](
    [id] [int] IDENTITY(1,1) NOT NULL,
    [storeid] [varchar](30) NULL,
    [storeName] [varchar](50) NULL,
    [menuName] [varchar](100) NULL,
    [date] [datetime] NOT NULL,
 CONSTRAINT [PK_rappiMenus] PRIMARY KEY CLUSTERED
(
    [id] ASC
)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
) ON [PRIMARY]"
                mBDDelSQLCmd.CommandText = mSQL
                mBDDelSQLCmd.ExecuteNonQuery()
            End If

            ' Column names containing dots, such as item.category.id, must be written in square
            ' brackets in every query against this table.
            If schema.Select("TABLE_NAME = 'rappiMenusItems'").Length = 0 Then
                mSQL = "
CREATE TABLE [dbo].[rappiMenusItems](
    [id] [int] IDENTITY(1,1) NOT NULL,
    [storeId] [varchar](50) NULL,
    [storeName] [varchar](50) NULL,
    [menuName] [varchar](50) NULL,
    [date] [datetime] NULL,
    [item.id] [int] NULL,
    [item.sku] [varchar](20) NULL,
    [item.plu] [varchar](5) NULL,
    [item.name] [varchar](50) NULL,
    [item.description] [varchar](150) NULL,
    [item.stock] [varchar](20) NULL,
    [item.type] [varchar](20) NULL,
    [item.price] [decimal](18, 4) NULL,
    [item.category] [varchar](max) NULL,
    [item.category.id] [int] NULL,
    [item.category.sortingPosition] [int] NULL,
    [item.category.minQty] [int] NULL,
    [item.category.maxQty] [int] NULL,
    [item.imageUrl] [varchar](500) NULL,
    [item.children] [varchar](max) NULL,
    [item.availableFrom] [datetime] NULL,
    [item.availableTo] [datetime] NULL,
    [item.rappiIds] [varchar](100) NULL,
    [item.sortingPosition] [int] NULL,
    [item.maxLimit] [int] NULL,
    [menuJSON] [varchar](max) NULL,
 CONSTRAINT [PK_rappiMenusItems] PRIMARY KEY CLUSTERED
(
    [id] ASC
)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY]"
                mBDDelSQLCmd.CommandText = mSQL
                mBDDelSQLCmd.ExecuteNonQuery()
            End If

            ' IDENTITY(0,1) numbers the seed rows from 0 in insert order, so Argentina gets 0,
            ' Demo gets 5 and Uruguay gets 9. Reordering or inserting lines here would change
            ' those ids in new databases only.
            If schema.Select("TABLE_NAME = 'rappiDomains'").Length = 0 Then
                mSQL = "
CREATE TABLE [dbo].[rappiDomains](
    [id] [int] IDENTITY(0,1) NOT NULL,
    [country] [varchar](120) NULL,
    [domainURL] [varchar](512) NULL,
 CONSTRAINT [PK_rappiDomains] PRIMARY KEY CLUSTERED
(
    [id] ASC
)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
) ON [PRIMARY];

INSERT INTO rappiDomains (country, domainURL) VALUES ('Argentina', 'https://services.rappi.com.ar');
INSERT INTO rappiDomains (country, domainURL) VALUES ('Brazil', 'https://services.rappi.com.br');
INSERT INTO rappiDomains (country, domainURL) VALUES ('Chile', 'https://services.rappi.cl');
INSERT INTO rappiDomains (country, domainURL) VALUES ('Colombia', 'https://services.rappi.com');
INSERT INTO rappiDomains (country, domainURL) VALUES ('Costa Rica', 'https://services.rappi.co.cr');
INSERT INTO rappiDomains (country, domainURL) VALUES ('Demo', 'https://microservices.dev.rappi.com');
INSERT INTO rappiDomains (country, domainURL) VALUES ('Ecuador', 'https://services.rappi.com.ec');
INSERT INTO rappiDomains (country, domainURL) VALUES ('Mexico', 'https://services.mxgrability.rappi.com');
INSERT INTO rappiDomains (country, domainURL) VALUES ('Peru', 'https://services.rappi.pe');
INSERT INTO rappiDomains (country, domainURL) VALUES ('Uruguay', 'https://services.rappi.com.uy');"
                mBDDelSQLCmd.CommandText = mSQL
                mBDDelSQLCmd.ExecuteNonQuery()
            End If

            ' Seeded the same way as rappiDomains, so Development gets id 0 and Production gets id
            ' 1.
            If schema.Select("TABLE_NAME = 'rappiAuthDomains'").Length = 0 Then
                mSQL = "
CREATE TABLE [dbo].[rappiAuthDomains](
    [id] [int] IDENTITY(0,1) NOT NULL,
    [authType] [varchar](120) NULL,
    [authURL] [varchar](512) NULL,
 CONSTRAINT [PK_rappiAuthDomains] PRIMARY KEY CLUSTERED
(
    [id] ASC
)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
) ON [PRIMARY];

INSERT INTO rappiAuthDomains (authType, authURL) VALUES ('Development', 'https://rests-integrations-dev.auth0.com/oauth/token')
INSERT INTO rappiAuthDomains (authType, authURL) VALUES ('Production', 'https://rests-integrations.auth0.com/oauth/token')"
                mBDDelSQLCmd.CommandText = mSQL
                mBDDelSQLCmd.ExecuteNonQuery()
            End If

            ' lastUpdate defaults to the UTC time of the insert. It is not changed automatically
            ' on later updates, unlike orders.lastUpdate_UTC.
            If schema.Select("TABLE_NAME = 'rappiStoresWebhooks'").Length = 0 Then
                mSQL = "
CREATE TABLE [dbo].[rappiStoresWebhooks](
    [id] [int] IDENTITY(0,1) NOT NULL,
    [storeId] [bigint] NOT NULL,
    [eventId] [int] NULL,
    [eventIdName] [varchar](60) NULL,
    [url] [varchar](1024) NULL,
    [secretKey] [varchar](1024) NULL,
    [state] [varchar](100) NULL,
    [lastUpdate] [datetime] NULL,
 CONSTRAINT [PK_rappiStoresWebhooks] PRIMARY KEY CLUSTERED
(
    [id] ASC
)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
) ON [PRIMARY];

ALTER TABLE [dbo].[rappiStoresWebhooks] ADD  CONSTRAINT [DF_rappiStoresWebhooks_lastUpdate]  DEFAULT (getutcdate()) FOR [lastUpdate];"
                mBDDelSQLCmd.CommandText = mSQL
                mBDDelSQLCmd.ExecuteNonQuery()
            End If

            ' date_UTC and lastUpdate_UTC both default to the UTC time of insertion, so an insert
            ' may omit them despite their NOT NULL rule.
            If schema.Select("TABLE_NAME = 'orders'").Length = 0 Then
                mSQL = "
CREATE TABLE [dbo].[orders](
    [id] [int] IDENTITY(1,1) NOT NULL,
    [orderid] [varchar](20) NOT NULL,
    [platform] [varchar](50) NOT NULL,
    [storeid] [varchar](20) NOT NULL,
    [status] [int] NOT NULL,
    [subTotal] [decimal](18, 2) NULL,
    [total] [decimal](18, 2) NULL,
    [date_UTC] [date] NOT NULL,
    [createdTime] [varchar](30) NULL,
    [acceptedTime] [varchar](30) NULL,
    [readyTime] [varchar](30) NULL,
    [rejectedTime] [varchar](30) NULL,
    [rejectedReason] [varchar](255) NULL,
    [cookingTime] [int] NULL,
    [deliveryMethod] [varchar](100) NULL,
    [clientName] [varchar](255) NULL,
    [clientPhone] [varchar](40) NULL,
    [con_pdv] [int] NULL,
    [order_pdv] [varchar](10) NULL,
    [folio_pdv] [int] NULL,
    [date_pdv] [date] NULL,
    [subtotal_pdv] [decimal](18, 2) NULL,
    [discount_pdv] [decimal](18, 2) NULL,
    [tax_pdv] [decimal](18, 2) NULL,
    [total_pdv] [decimal](18, 2) NULL,
    [terminal_pdv] [varchar](3) NULL,
    [server_pdv] [varchar](5) NULL,
    [cashier_pdv] [varchar](5) NULL,
    [lastUpdate_UTC] [datetime] NOT NULL,
    [orderdata] [varchar](max) NULL,
    [orderdataoriginal] [varchar](max) NULL,
CONSTRAINT [PK_orders] PRIMARY KEY CLUSTERED
(
    [id] ASC
)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY];

ALTER TABLE [dbo].[orders] ADD  CONSTRAINT [DF_orders_date_UTC]  DEFAULT (getutcdate()) FOR [date_UTC];

ALTER TABLE [dbo].[orders] ADD  CONSTRAINT [DF_orders_lastUpdate_UTC]  DEFAULT (getutcdate()) FOR [lastUpdate_UTC];"
                mBDDelSQLCmd.CommandText = mSQL
                mBDDelSQLCmd.ExecuteNonQuery()

                ' CREATE TRIGGER must be the first statement in its batch, so it runs as a
                ' separate command after the table exists. The trigger matches rows by orderid, so
                ' one update stamps every row that shares that orderid.
                mSQL = "
CREATE TRIGGER tgr_lastUpdate_UTC
   ON  dbo.orders
   AFTER UPDATE
AS
BEGIN
    SET NOCOUNT ON;
    UPDATE dbo.orders
    SET lastUpdate_UTC = GETUTCDATE()
    WHERE orderid IN (SELECT DISTINCT orderid FROM inserted)
END;
"
                ' The trigger is created only in the run that creates the orders table. If it
                ' fails here, a later run sees the table and does not try the trigger again.
                mBDDelSQLCmd.CommandText = mSQL
                mBDDelSQLCmd.ExecuteNonQuery()
            End If

            ' Reached only after every table check and creation succeeds.
            mRes = True
        Catch ex As Exception
            WriteLog("Error Updating Tables BDDel", 3, ex)

            mRappiDllMsg = "Error Updating Tables BDDel - " & ex.Message
            mRes = False
        Finally
            ' Runs on both success and failure. Closing a connection that never opened does not
            ' throw, so it cannot hide the original error.
            mBDDelSQLConn.Close()
        End Try

        Return mRes
    End Function

#End Region


End Module
