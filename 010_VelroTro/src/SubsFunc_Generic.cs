/*
 * Sets up the storage and logging this program relies on: two SQL Server databases with their
 * report tables, two catalog tables in a local SQLite file, and the log4net loggers. Each routine
 * reports success as a bool and catches its own exceptions instead of throwing. The SQL Server and
 * SQLite routines are written to be run again safely, so they only create or add what is not
 * already present. The connection strings, server name, credentials, catalog source lists and
 * logger references all live in shared fields on Vars, which must be filled before these methods
 * run.
 */
using System;
using System.Data;
using System.Data.Common;
using System.Data.SQLite;
using System.Data.SqlClient;
using System.IO;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using VelroTro;

namespace VelroTro
{
	[StandardModule()]
	internal static partial class SubsFunc_Generic
	{
		/// <summary>
		/// Prepares BDDat and then BDStat, in that order. For each one it creates the database
		/// through master if it is missing, then connects to that database and creates or extends
		/// its table. It returns false at the first failure, so a BDDat error means BDStat is never
		/// touched.
		/// </summary>
		public static bool Create_MSSQL_Db()
		{
			bool functionReturnValue = false;

			string strQuery = string.Empty;

			//------------------------------ BDDat -----------------------------------------
			try
			{
				// The existence check runs before the creation batch, so an existing database is
				// left alone.
				if (!CheckDatabaseExists(Vars.mStrSvcSvrSQL, "BDDat"))
				{
					WriteErrorLog("BDDat Does not exists, creating BD...", true);

					// The IF NOT EXISTS guard makes this batch a no-op if the database appears
					// between the check above and this run.
					strQuery = @"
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

END;";

					// Creating a database has to be done from master, so this connection is built
					// from the server name and credentials rather than from the BDDat connection
					// string.
					using (var conn = new SqlConnection("Server=" + Vars.mStrSvcSvrSQL + ";uid=" + Vars.uid + ";pwd=" + Vars.pwd + ";database=" + "master" + ";Connection Timeout=" + Conversions.ToString(Vars.mIntSQLTimeOut)))
					{
						using (var cmd = new SqlCommand())
						{
							cmd.Connection = conn;
							cmd.CommandType = CommandType.Text;
							cmd.CommandText = strQuery;

							conn.Open();
							cmd.ExecuteNonQuery();

							// This runs on the same open connection after the CREATE. USE switches
							// it to the new database so that the filegroup check reads that
							// database's sys.filegroups.
							strQuery = @"
USE [BDDat];

IF NOT EXISTS(SELECT name FROM sys.filegroups WHERE is_default=1 AND name = N'PRIMARY') ALTER DATABASE [BDDat] MODIFY FILEGROUP [PRIMARY] DEFAULT;";

							cmd.CommandText = strQuery;
							cmd.ExecuteNonQuery();
							conn.Close();
						}
					}
				}

				// Se puede ejecutar esta rutina en una nueva tarea paralela.
				try
				{
					var conn = new SqlConnection();
					var cmd = new SqlCommand();

					// From here the work runs on the BDDat connection string, so it covers both a
					// database created just above and one that already existed.
					conn = new SqlConnection() { ConnectionString = Vars.mStrBDDatConn };
					conn.Open();
					// GetSchema("Columns") lists columns in the connected database. The table
					// counts as present if any column row carries its name.
					cmd.Connection = conn;

					// Chk if Table exists
					if (conn.GetSchema("Columns").Select("TABLE_NAME = 'reportsData'").Length == 0)
					{
						// Create table
						strQuery = @"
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


ALTER TABLE [dbo].[reportsData] ADD  CONSTRAINT [DF_reportsData_status98]  DEFAULT ((0)) FOR [status98];";

						// The schema is read again after this CREATE. On a fresh table, the three
						// columns below are then already listed and their ALTERs are skipped.
						cmd.CommandText = strQuery;
						cmd.ExecuteNonQuery();
					}

					// Check if column already exists.
					DataTable dtCols = conn.GetSchema("Columns");

					// Chk if Column reportesDatosTemp exists
					if (dtCols.Select("COLUMN_NAME = 'reportesDatosTemp' AND TABLE_NAME = 'reportsData'").Length == 0)
					{
						// Create column.
						strQuery = "ALTER TABLE reportsData ADD [reportesDatosTemp] VARCHAR(max) NULL;";
						
						// Each column is added only when its schema row is missing. This brings a
						// reportsData table that was made before these columns existed up to the
						// current layout.
						cmd.CommandText = strQuery;
						cmd.ExecuteNonQuery();
					}

					// Chk if Column reportesDatos98 exists
					if (dtCols.Select("COLUMN_NAME = 'reportesDatos98' AND TABLE_NAME = 'reportsData'").Length == 0)
					{
						// Create column.
						strQuery = "ALTER TABLE reportsData ADD [reportesDatos98] VARCHAR(max) NULL;";
						
						cmd.CommandText = strQuery;
						cmd.ExecuteNonQuery();
					}

					// Chk if Column reportesDatos98Temp exists
					if (dtCols.Select("COLUMN_NAME = 'reportesDatos98Temp' AND TABLE_NAME = 'reportsData'").Length == 0)
					{
						// Create column.
						strQuery = "ALTER TABLE reportsData ADD [reportesDatos98Temp] VARCHAR(max) NULL;";
						
						cmd.CommandText = strQuery;
						cmd.ExecuteNonQuery();
					}

					// Errors here are logged as table updates, separately from database creation
					// errors, and the method returns false before BDStat is reached.
					conn.Close();
				}
				catch (Exception ex)
				{
					ProjectData.SetProjectError(ex);
					var exSQL = ex;
					WriteErrorLog("Updating Table clients BDDat - " + exSQL.Message);
					ProjectData.ClearProjectError();
					return false;
				}
			}
			catch (Exception ex)
			{
				// Reached when the existence check, the master connection or the creation batch
				// fails.
				ProjectData.SetProjectError(ex);
				var exSQL = ex;
				WriteErrorLog("Creating BDDat - " + exSQL.Message);
				ProjectData.ClearProjectError();
				return false;
			}

			// Finally, create BDStat
			//------------------------------ BDStat -----------------------------------------
			try
			{
				// Same two-step flow as BDDat: create the database through master if needed, then
				// ensure the table exists.
				if (!CheckDatabaseExists(Vars.mStrSvcSvrSQL, "BDStat"))
				{
					WriteErrorLog("BDStat Does not exists, creating BD...", true);

					strQuery = @"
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

END;";

					using (var conn = new SqlConnection("Server=" + Vars.mStrSvcSvrSQL + ";uid=" + Vars.uid + ";pwd=" + Vars.pwd + ";database=" + "master" + ";Connection Timeout=" + Conversions.ToString(Vars.mIntSQLTimeOut)))
					{
						using (var cmd = new SqlCommand())
						{
							cmd.Connection = conn;
							cmd.CommandType = CommandType.Text;
							cmd.CommandText = strQuery;

							conn.Open();
							cmd.ExecuteNonQuery();

							// Same follow-up as for BDDat: switch into BDStat and make PRIMARY the
							// default filegroup if it is not already.
							strQuery = @"
USE [BDStat];

IF NOT EXISTS(SELECT name FROM sys.filegroups WHERE is_default=1 AND name = N'PRIMARY') ALTER DATABASE [BDStat] MODIFY FILEGROUP [PRIMARY] DEFAULT;";

							cmd.CommandText = strQuery;

							cmd.ExecuteNonQuery();
							conn.Close();
						}
					}
				}

				// Se puede ejecutar esta rutina en una nueva tarea paralela.
				try
				{
					var conn = new SqlConnection();
					var cmd = new SqlCommand();

					// reportsStats is only created when absent. No column checks follow, so an
					// existing table is not extended.
					conn = new SqlConnection() { ConnectionString = Vars.mStrBDStatCon };

					conn.Open();
					cmd.Connection = conn;

					// Chk if Table exists
					if (conn.GetSchema("Columns").Select("TABLE_NAME = 'reportsStats'").Length == 0)
					{
						// Create table
						strQuery = @"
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
) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY];";

						cmd.CommandText = strQuery;
						cmd.ExecuteNonQuery();
					}


					conn.Close();
				}
				catch (Exception ex)
				{
					ProjectData.SetProjectError(ex);
					var exSQL = ex;
					WriteErrorLog("Updating Tables BDStat - " + exSQL.Message);
					ProjectData.ClearProjectError();
					return false;
				}
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				var exSQL = ex;
				WriteErrorLog("Creating BDStat - " + exSQL.Message);
				ProjectData.ClearProjectError();
				return false;
			}

			// Only reached when both databases and both tables were handled without an exception.
			functionReturnValue = true;

			return functionReturnValue;
		}

		/// <summary>
		/// Makes sure every entry of Vars.lstUsoCFDI has a row in the SQLite table c_UsoCFDI. Each
		/// entry is a semicolon-separated string: field 1 is the key, and fields 2 to 6 feed
		/// descripcion, fisica, moral, v33 and v40. Field 0 is not read. For example,
		/// "0;K1;Texto;1;0;1;1" checks for key K1 and, if it is absent, inserts K1 with Texto, 1,
		/// 0, 1, 1.
		/// </summary>
		public static bool CheckUsoCFDI()
		{
			string strQuery;
			var dtCatalog = new DataTable();
			var cmdSql = new SQLiteCommand();

			strQuery = "SELECT * FROM c_UsoCFDI";

			try
			{
				using (var conn = new SQLiteConnection(Vars.mStrSQLiteDataDBConnString))
				{
					// The whole catalog is loaded once into memory, so the per-item lookups below
					// do not query the database.
					var da = new SQLiteDataAdapter(strQuery, conn);
					da.Fill(dtCatalog);
				}
				foreach (var item in Vars.lstUsoCFDI)
				{
					// LIKE with no wildcard in the key works as an equality test on c_UsoCFDI.
					// This split sits outside the inner try, so an entry with no semicolon throws
					// to the outer catch and the method returns false.
					if (dtCatalog.Select("c_UsoCFDI like '" + item.Split(';')[1] + "'", string.Empty).Length <= 0)
					{
						try
						{
							// A new connection is opened for each missing entry. The one command
							// object is reused across entries.
							var cnSql = new SQLiteConnection() { ConnectionString = Vars.mStrSQLiteDataDBConnString };
							cnSql.Open();
							cmdSql.Connection = cnSql;
							strQuery = "INSERT OR IGNORE INTO c_UsoCFDI ( c_UsoCFDI, descripcion, fisica, moral, v33, v40) VALUES (@c_UsoCFDI, @descripcion, @fisica, @moral, @v33, @v40);";
							cmdSql.CommandText = strQuery;
							// Clearing is needed because the command is reused. Without it,
							// AddWithValue would stack a second set of same-named parameters on
							// top of the previous entry's.
							cmdSql.Parameters.Clear();
							cmdSql.Parameters.AddWithValue("@c_UsoCFDI", item.Split(';')[1]);
							cmdSql.Parameters.AddWithValue("@descripcion", item.Split(';')[2]);
							cmdSql.Parameters.AddWithValue("@fisica", item.Split(';')[3]);
							cmdSql.Parameters.AddWithValue("@moral", item.Split(';')[4]);
							cmdSql.Parameters.AddWithValue("@v33", item.Split(';')[5]);
							cmdSql.Parameters.AddWithValue("@v40", item.Split(';')[6]);
							cmdSql.ExecuteNonQuery();
							cnSql.Close();
						}
						catch (Exception ex)
						{
							// A failed insert, including an entry with fewer than seven fields, is
							// dropped without logging and the loop goes on to the next entry.
							ProjectData.SetProjectError(ex);
							var exSQL = ex;
							ProjectData.ClearProjectError();
						}
					}
				}
				// True means the catalog was read and the loop finished, even if some inserts
				// failed.
				return true;
			}
			catch (Exception ex)
			{
				// Covers a failed catalog read, for example a missing table, and entries that
				// cannot be split as above. Nothing is logged.
				ProjectData.SetProjectError(ex);
				var exSQL = ex;
				ProjectData.ClearProjectError();
				return false;
			}
		}

		/// <summary>
		/// Creates the log folders, publishes the log file paths as log4net global properties,
		/// loads the log4net configuration and stores the named loggers in Vars. The optional
		/// sfilename only adds the ErrorToSend path. It returns false if any step outside the inner
		/// fallback throws.
		/// </summary>
		public static bool PrepLogFiles(string sfilename = "")
		{
			try
			{
				// Crear directorio
				Directory.CreateDirectory(Vars.mPathDocsPdv + "Logs");
				// Paths are joined by plain concatenation, so mPathDocsPdv is expected to end with
				// a directory separator.
				Directory.CreateDirectory(Vars.mPathDocsPdv + @"Logs\BackendPdv");


				// These properties are set before the configuration is loaded below, so appenders
				// that name their files through them get these paths.
				log4net.GlobalContext.Properties["LogFileName"] = Vars.mPathDocsPdv + @"Logs\WebApi_Pdv.log";
				log4net.GlobalContext.Properties["LogFileNameError"] = Vars.mPathDocsPdv + @"Logs\WebApi_Pdv_Error.log";
				log4net.GlobalContext.Properties["LogFileNameDebug"] = Vars.mPathDocsPdv + @"Logs\WebApi_Pdv_Debug.log";
				log4net.GlobalContext.Properties["LogFileNameRappi"] = Vars.mPathDocsPdv + @"Logs\WebApi_Pdv_Rappi.log";
				log4net.GlobalContext.Properties["LogFileNameBackendPdvDebug"] = Vars.mPathDocsPdv + @"Logs\BackendPdv\Api_Debug_.log";



				// With an empty sfilename, ErrorLogToSend is not set at all and keeps whatever
				// value it had before.
				if (!string.IsNullOrEmpty(sfilename))
				{
					log4net.GlobalContext.Properties["ErrorLogToSend"] = Vars.mPathDocsPdv + @"Logs\" + sfilename + @"\ErrorToSend.log";
				}

				// Load Logger
				log4net.Config.XmlConfigurator.Configure();
				// XmlConfigurator.Configure() with no arguments reads the log4net section of the
				// application configuration file. The loggers fetched next get their appenders
				// from it.
				Vars.logger = log4net.LogManager.GetLogger("LordaTec_Pdv_Appender");
				Vars.RappiLoggerDll = log4net.LogManager.GetLogger("LordaTec_Rappi");
				Vars.BackendPdvLoggerDebugDll = log4net.LogManager.GetLogger("LordaTec_BackendPdv");

				try
				{
					// If getting this logger fails, the fallback below writes the error straight
					// to a file, because no logger can be relied on at that point.
					Vars.LordaTec_ErrorToSendLogger = log4net.LogManager.GetLogger("ErrorLogAppender");
				}
				catch (Exception ex)
				{
					ProjectData.SetProjectError(ex);
					var exLog = ex;
					// Appends one line with a millisecond timestamp, the session GUID, the IP and
					// the message. The folder is created again in case it is missing.
					Directory.CreateDirectory(Vars.mPathDocsPdv + "Logs");
					string strLineLog = DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss:ffff");
					var tw = new StreamWriter(Vars.mPathDocsPdv + @"Logs\WebApi_Pdv_Error_NotLogger.log", true);
					tw.WriteLine("<<- " + strLineLog + " ->> " + "SessionID: " + Vars.mStrGUID + " -- " + Vars.mIp + " -- Error : " + exLog.Message);
					tw.Close();
					ProjectData.ClearProjectError();
				}
				return true;
			}
			catch (Exception ex)
			{
				// Returns false without writing anything.
				ProjectData.SetProjectError(ex);
				var exLog = ex;
				ProjectData.ClearProjectError();
				return false;
			}
		}

		/// <summary>
		/// Works like CheckUsoCFDI, but reads its entries from Vars.lstRegimenFiscal and fills the
		/// c_RegimenFiscal table, with the same field positions and the same error handling.
		/// </summary>
		public static bool CheckRegimenFiscal()
		{
			string strQuery;
			var dtCatalog = new DataTable();
			var cmdSql = new SQLiteCommand();

			strQuery = "SELECT * FROM c_RegimenFiscal";

			try
			{
				using (var conn = new SQLiteConnection(Vars.mStrSQLiteDataDBConnString))
				{
					var da = new SQLiteDataAdapter(strQuery, conn);
					da.Fill(dtCatalog);
				}
				foreach (var item in Vars.lstRegimenFiscal)
				{
					// As in CheckUsoCFDI, an entry with no semicolon throws here, outside the
					// inner try, and makes the whole method return false.
					if (dtCatalog.Select("c_RegimenFiscal like '" + item.Split(';')[1] + "'", string.Empty).Length <= 0)
					{
						try
						{
							var cnSql = new SQLiteConnection() { ConnectionString = Vars.mStrSQLiteDataDBConnString };
							cnSql.Open();
							cmdSql.Connection = cnSql;
							strQuery = "INSERT OR IGNORE INTO c_RegimenFiscal ( c_RegimenFiscal, descripcion, fisica, moral, v33, v40) VALUES (@c_RegimenFiscal, @descripcion, @fisica, @moral, @v33, @v40);";
							cmdSql.CommandText = strQuery;
							cmdSql.Parameters.Clear();
							cmdSql.Parameters.AddWithValue("@c_RegimenFiscal", item.Split(';')[1]);
							cmdSql.Parameters.AddWithValue("@descripcion", item.Split(';')[2]);
							cmdSql.Parameters.AddWithValue("@fisica", item.Split(';')[3]);
							cmdSql.Parameters.AddWithValue("@moral", item.Split(';')[4]);
							cmdSql.Parameters.AddWithValue("@v33", item.Split(';')[5]);
							cmdSql.Parameters.AddWithValue("@v40", item.Split(';')[6]);
							cmdSql.ExecuteNonQuery();
							cnSql.Close();
						}
						catch (Exception ex)
						{
							ProjectData.SetProjectError(ex);
							var exSQL = ex;
							ProjectData.ClearProjectError();
						}
					}
				}
				return true;
			}
			catch (Exception ex)
			{
				ProjectData.SetProjectError(ex);
				var exSQL = ex;
				ProjectData.ClearProjectError();
				return false;
			}
		}
	}
}
