/*
 * Loads application settings into the shared static Vars fields and reports through its bool
 * result whether they were loaded. It prepares logging, turns debug mode on when a marker file
 * exists, and works out the hosting mode. It then asks CreateSQLiteDatabase and ReadParamsDB to
 * succeed before reading three encrypted JSON config files, writing default files for any that are
 * missing. Any setting still empty is filled from the built-in defaults. From the settings it
 * builds the per-year database names, every SQL connection string and the SQL script paths. It
 * sets bolReadURLTxt true only when the whole sequence finishes.
 */
using Microsoft.VisualBasic.CompilerServices;
using Newtonsoft.Json;
using System;
using System.IO;
using System.Net;
using System.Reflection;
using System.Text;
using System.Threading.Tasks;
using System.Web;

namespace Init
{
  internal static partial class SubsFunc_Generic
  {
    /// <summary>
    /// aBolDontMessUp is only passed on to CreateSQLiteDatabase, and aStrArg only to PrepLogFiles.
    /// When aBolSkipYearVector is true the year-vector lookup is skipped, so all three per-year
    /// databases use the current year.
    /// </summary>
    public static async Task<bool> LoadConfigAsync(bool aBolDontMessUp, string aStrArg = null, bool aBolSkipYearVector = false)
    {
      // Stays false unless every step up to the end of the main branch finishes, so callers can
      // treat false as a failed or partial load.
      bool loaded = false;
      // Runs outside every try block, so an exception here reaches the caller and the method does
      // not return a result.
      SubsFunc_Generic.PrepLogFiles(aStrArg);
      try
      {
        // Debug mode depends only on whether debug.dat exists under mPathDocsPdv. Any file-system
        // error leaves debug off rather than stopping the load.
        Vars.mBolDebug = File.Exists(Vars.mPathDocsPdv + "debug.dat");
        if (File.Exists(Vars.mPathDocsPdv + "debug.dat"))
          SubsFunc_Generic.WriteDebugLog("Debug Log 3 Enabled!!");
      }
      catch (Exception)
      {
        Vars.mBolDebug = false;
      }
      try
      {
        try
        {
          // mBolOwin later picks where the SQL script files are looked for: CurrentDir when true,
          // the web request's physical path when false.
          Assembly entryAssembly = Assembly.GetEntryAssembly();
          if (entryAssembly == null)
          {
            Vars.mBolOwin = false;
          }
          else
          {
            entryAssembly.GetName();
            Vars.mBolOwin = true;
          }
        }
        catch (Exception)
        {
          Vars.mBolOwin = false;
        }
        // When CreateSQLiteDatabase returns false, nothing else runs and the method returns false
        // without setting mDllMsg or bolReadURLTxt.
        if (SubsFunc_Generic.CreateSQLiteDatabase(aBolDontMessUp))
        {
          if (SubsFunc_Generic.ReadParamsDB(false))
          {
            // Creates the Cfg folder so the default config files written below have a directory to
            // go into.
            Directory.CreateDirectory(Vars.mPathDocsPdv + "Cfg");

            if (File.Exists(Vars.mPathCfgFile))
            {
              string json = File.ReadAllText(Vars.mPathCfgFile);
              // Every value read from these files goes through AesEncryption.Decrypt_CBC, matching
              // the Encrypt_CBC calls used when the defaults are written. Unreadable JSON or a
              // failed decrypt reaches the outer catch and makes the method return false.
              CfgJSONData cfg = JsonConvert.DeserializeObject<CfgJSONData>(json, (JsonSerializerSettings) Vars.JSONDecimalSettings);
              Vars.mStrPdvSvrSQL = cfg.pdvsqlserver;
              Vars.mStrPdvLic = cfg.licencia;
              Vars.mStrApiServer = Vars.AesEncryption.Decrypt_CBC(cfg.APISvrUrl);
              Vars.mStrApiUser = Vars.AesEncryption.Decrypt_CBC(cfg.APIUsername);
              Vars.mStrApiPasswd = Vars.AesEncryption.Decrypt_CBC(cfg.APIPassword);
            }
            else
            {
              // A missing file is reported through mDllMsg and bolReadURLTxt, but the load still
              // continues. The API fields are not set here and are filled from the same defaults
              // further down.
              Vars.mDllMsg = "No existe archivo " + Vars.mPathCfgFile + ", creando con valores por defecto.";
              Vars.bolReadURLTxt = false;
              string json = JsonConvert.SerializeObject(new CfgJSONData()
              {
                pdvsqlserver = Dns.GetHostName().ToString() + "\\SQLExpress,1433",
                licencia = "000999",
                APISvrUrl = Vars.AesEncryption.Encrypt_CBC(Vars.mStrAppVtaUri),
                APIUsername = Vars.AesEncryption.Encrypt_CBC(Conversions.ToString(Vars.mStrAppVtaUsr)),
                APIPassword = Vars.AesEncryption.Encrypt_CBC(Conversions.ToString(Vars.mStrReportsPasswordRead))
              }, Formatting.Indented).ToString();
              // A failed write is only logged, so the next start writes the default file again.
              try
              {
                using (StreamWriter writer = new StreamWriter(Vars.mPathCfgFile, false, Encoding.UTF8))
                  writer.Write(json);
              }
              catch (Exception ex)
              {
                SubsFunc_Generic.WriteErrorLog("Create blank " + Vars.mPathCfgFile + " - " + ex.Message, false, null);
              }
            }

            // The stats file is handled like the main config file, with two extra fields: an API
            // key and a use-API-key flag. The flag is kept as a string such as "1".
            if (File.Exists(Vars.mPathCfgStatsFile))
            {
              string json = File.ReadAllText(Vars.mPathCfgStatsFile);
              CfgJSONStats stats = JsonConvert.DeserializeObject<CfgJSONStats>(json, (JsonSerializerSettings) Vars.JSONDecimalSettings);
              Vars.mStrApiStatsServer = Vars.AesEncryption.Decrypt_CBC(stats.APIStatsSvrUrl);
              Vars.mStrApiStatsUser = Vars.AesEncryption.Decrypt_CBC(stats.APIStatsUsername);
              Vars.mStrApiStatsPasswd = Vars.AesEncryption.Decrypt_CBC(stats.APIStatsPassword);
              Vars.mStrApiStatsApiKey = Vars.AesEncryption.Decrypt_CBC(stats.APIStatsApiKey);
              Vars.mBolApiStatUseApiKey = Vars.AesEncryption.Decrypt_CBC(stats.APIStatsUseApiKey);
              if (Vars.mStrApiStatsServer == "https://demo.stats.example/api")
                Vars.mStrApiStatsServer = Vars.mStrAppStaUri;
              if (Vars.mStrApiStatsServer == "https://api.stats.example")
                Vars.mStrApiStatsServer = "https://app.stats.example";
              if (Vars.mStrApiStatsServer == "https://app.stats.example")
                Vars.mStrApiStatsServer = "https://data.stats.example";
              Vars.mStrApiStatsServer = Vars.mStrApiStatsServer.TrimEnd('/');
            }
            else
            {
              Vars.mDllMsg = "No existe archivo " + Vars.mPathCfgStatsFile + ", creando con valores por defecto.";
              Vars.bolReadURLTxt = false;
              // The default stats file has no APIStatsUseApiKey field, so after a first run the
              // flag comes from the "1" default set below.
              string json = JsonConvert.SerializeObject(new CfgJSONStats()
              {
                APIStatsSvrUrl = Vars.AesEncryption.Encrypt_CBC(Vars.mStrAppStaUri),
                APIStatsUsername = Vars.AesEncryption.Encrypt_CBC(Conversions.ToString(Vars.mStrAppStaUsr)),
                APIStatsPassword = Vars.AesEncryption.Encrypt_CBC(Conversions.ToString(Vars.mStrReportsPasswordRead)),
                APIStatsApiKey = Vars.AesEncryption.Encrypt_CBC(Vars.mStrAppStaApiKey)
              }, Formatting.Indented).ToString();
              try
              {
                using (StreamWriter writer = new StreamWriter(Vars.mPathCfgStatsFile, false, Encoding.UTF8))
                  writer.Write(json);
              }
              catch (Exception ex)
              {
                SubsFunc_Generic.WriteErrorLog("Create blank " + Vars.mPathCfgStatsFile + " 1 - " + ex.Message, false, null);
              }
            }

            // Reads the dashboard settings the same way as the stats file, but without the URL
            // rewriting.
            if (File.Exists(Vars.mPathCfgDashFile))
            {
              string json = File.ReadAllText(Vars.mPathCfgDashFile);
              CfgJSONDash dash = JsonConvert.DeserializeObject<CfgJSONDash>(json, (JsonSerializerSettings) Vars.JSONDecimalSettings);
              Vars.mStrApiDashServer = Vars.AesEncryption.Decrypt_CBC(dash.APIDashSvrUrl);
              Vars.mStrApiDashUser = Vars.AesEncryption.Decrypt_CBC(dash.APIDashUsername);
              Vars.mStrApiDashPasswd = Vars.AesEncryption.Decrypt_CBC(dash.APIDashPassword);
              Vars.mStrApiDashApiKey = Vars.AesEncryption.Decrypt_CBC(dash.APIDashApiKey);
              Vars.mBolApiDashUseApiKey = Vars.AesEncryption.Decrypt_CBC(dash.APIDashUseApiKey);
            }
            else
            {
              Vars.mDllMsg = "No existe archivo " + Vars.mPathCfgDashFile + ", creando con valores por defecto.";
              Vars.bolReadURLTxt = false;
              string json = JsonConvert.SerializeObject(new CfgJSONDash()
              {
                APIDashSvrUrl = Vars.AesEncryption.Encrypt_CBC(Vars.mStrAppDasUri),
                APIDashUsername = Vars.AesEncryption.Encrypt_CBC(Conversions.ToString(Vars.mStrAppDasUsr)),
                APIDashPassword = Vars.AesEncryption.Encrypt_CBC(Conversions.ToString(Vars.mStrReportsPasswordRead)),
                APIDashApiKey = Vars.AesEncryption.Encrypt_CBC(Vars.mStrAppDasApiKey)
              }, Formatting.Indented).ToString();
              try
              {
                using (StreamWriter writer = new StreamWriter(Vars.mPathCfgDashFile, false, Encoding.UTF8))
                  writer.Write(json);
              }
              catch (Exception ex)
              {
                SubsFunc_Generic.WriteErrorLog("Create blank " + Vars.mPathCfgDashFile + " 2 - " + ex.Message, false, null);
              }
            }

            // These fallbacks cover a config file that was missing, was just created, or holds
            // empty values. They ensure no API setting is left null or empty.
            if (string.IsNullOrEmpty(Vars.mStrApiServer))
              Vars.mStrApiServer = Vars.mStrAppVtaUri;
            if (string.IsNullOrEmpty(Vars.mStrApiUser))
              Vars.mStrApiUser = Conversions.ToString(Vars.mStrAppVtaUsr);
            if (string.IsNullOrEmpty(Vars.mStrApiPasswd))
              Vars.mStrApiPasswd = Conversions.ToString(Vars.mStrReportsPasswordRead);

            if (string.IsNullOrEmpty(Vars.mStrApiStatsServer))
              Vars.mStrApiStatsServer = Vars.mStrAppStaUri;
            if (string.IsNullOrEmpty(Vars.mStrApiStatsUser))
              Vars.mStrApiStatsUser = Conversions.ToString(Vars.mStrAppStaUsr);
            if (string.IsNullOrEmpty(Vars.mStrApiStatsPasswd))
              Vars.mStrApiStatsPasswd = Conversions.ToString(Vars.mStrReportsPasswordRead);
            if (string.IsNullOrEmpty(Vars.mStrApiStatsApiKey))
              Vars.mStrApiStatsApiKey = Vars.mStrAppStaApiKey;
            if (string.IsNullOrEmpty(Vars.mBolApiStatUseApiKey))
              Vars.mBolApiStatUseApiKey = "1";
            // The URL rewriting is repeated here so a server URL taken from the defaults goes
            // through the same steps as one read from the file. TrimEnd then needs
            // mStrApiStatsServer to be non-null, which the fallback above ensures.
            if (Vars.mStrApiStatsServer == "https://demo.stats.example/api")
              Vars.mStrApiStatsServer = Vars.mStrAppStaUri;
            if (Vars.mStrApiStatsServer == "https://api.stats.example")
              Vars.mStrApiStatsServer = "https://app.stats.example";
            if (Vars.mStrApiStatsServer == "https://app.stats.example")
              Vars.mStrApiStatsServer = "https://data.stats.example";
            Vars.mStrApiStatsServer = Vars.mStrApiStatsServer.TrimEnd('/');

            if (string.IsNullOrEmpty(Vars.mStrApiDashServer))
              Vars.mStrApiDashServer = Vars.mStrAppDasUri;
            if (string.IsNullOrEmpty(Vars.mStrApiDashUser))
              Vars.mStrApiDashUser = Conversions.ToString(Vars.mStrAppDasUsr);
            if (string.IsNullOrEmpty(Vars.mStrApiDashPasswd))
              Vars.mStrApiDashPasswd = Conversions.ToString(Vars.mStrReportsPasswordRead);
            if (string.IsNullOrEmpty(Vars.mStrApiDashApiKey))
              Vars.mStrApiDashApiKey = Vars.mStrAppDasApiKey;
            if (string.IsNullOrEmpty(Vars.mBolApiDashUseApiKey))
              Vars.mBolApiDashUseApiKey = "1";
            Vars.mStrApiDashServer = Vars.mStrApiDashServer.TrimEnd('/');

            Vars.mStrYearVector = string.Empty;
            // On 1 January the previous year is used. For example, on 01-01 of 2025 mStrYear
            // becomes "2024", and on 02-01 it stays "2025".
            Vars.mStrYear = DateTime.Now.Year.ToString();
            if (DateTime.Now.ToString("dd-MM") == "01-01")
              Vars.mStrYear = (Conversions.ToInteger(Vars.mStrYear) - 1).ToString();

            // Every connection string below shares the same uid, pwd and timeout. Only the server
            // and the database name differ.
            string timeout = Conversions.ToString(Vars.mIntSQLTimeOut);
            // BDSeg's connection string is built before GetSegYearVector is called.
            Vars.mStrBDSegConn = "Server=" + Vars.mStrSegSvrSQL + ";uid=" + Vars.uid + ";pwd=" + Vars.pwd + ";database=BDSeg;Connection Timeout=" + timeout;
            if (!aBolSkipYearVector)
              Vars.mStrYearVector = SubsFunc_Generic.GetSegYearVector();
            // With no year vector, all three per-year databases use mStrYear.
            if (string.IsNullOrEmpty(Vars.mStrYearVector))
            {
              Vars.mStrBDRfcYear = Vars.mStrYear;
              Vars.mStrBDAnvYear = Vars.mStrYear;
              Vars.mStrBDOpeYear = Vars.mStrYear;
            }
            else
            {
              // Each year is a 4-character slice at a fixed position (76, 64 and 44), so a
              // non-empty vector must be at least 80 characters long or Substring throws and the
              // load returns false.
              Vars.mStrBDRfcYear = Vars.mStrYearVector.Substring(76, 4);
              Vars.mStrBDAnvYear = Vars.mStrYearVector.Substring(64, 4);
              Vars.mStrBDOpeYear = Vars.mStrYearVector.Substring(44, 4);
            }
            // Database names combine a prefix, a license value and a year. For example, mStrRfcLic
            // "000999" with year "2024" gives "BDRfc_000999_2024".
            Vars.mStrBDRfc = "BDRfc_" + Vars.mStrRfcLic + "_" + Vars.mStrBDRfcYear;
            Vars.mStrBDAnv = "BDAnv_" + Vars.mStrAnvLic + "_" + Vars.mStrBDAnvYear;
            Vars.mStrBDOpe = "BDOpe_" + Vars.mStrOpeLic + "_" + Vars.mStrBDOpeYear;
            Vars.mStrBDRfcConn = "Server=" + Vars.mStrRfcSvrSQL + ";uid=" + Vars.uid + ";pwd=" + Vars.pwd + ";database=" + Vars.mStrBDRfc + ";Connection Timeout=" + timeout;
            Vars.mStrBDAnvConn = "Server=" + Vars.mStrAnvSvrSQL + ";uid=" + Vars.uid + ";pwd=" + Vars.pwd + ";database=" + Vars.mStrBDAnv + ";Connection Timeout=" + timeout;
            Vars.mStrBDOpeConn = "Server=" + Vars.mStrOpeSvrSQL + ";uid=" + Vars.uid + ";pwd=" + Vars.pwd + ";database=" + Vars.mStrBDOpe + ";Connection Timeout=" + timeout;
            Vars.mStrBDPdvConn = "Server=" + Vars.mStrPdvSvrSQL + ";uid=" + Vars.uid + ";pwd=" + Vars.pwd + ";database=BDPdv;Connection Timeout=" + timeout;
            Vars.mStrBDSvcConn = "Server=" + Vars.mStrSvcSvrSQL + ";uid=" + Vars.uid + ";pwd=" + Vars.pwd + ";database=BDSvc;Connection Timeout=" + timeout;
            // BDSvc, BDDat and BDStat all use the server in mStrSvcSvrSQL.
            Vars.mStrBDDatConn = "Server=" + Vars.mStrSvcSvrSQL + ";uid=" + Vars.uid + ";pwd=" + Vars.pwd + ";database=BDDat;Connection Timeout=" + timeout;
            Vars.mStrBDDelConn = "Server=" + Vars.mStrDelSvrSQL + ";uid=" + Vars.uid + ";pwd=" + Vars.pwd + ";database=BDDel;Connection Timeout=" + timeout;
            Vars.mStrBDSegConn = "Server=" + Vars.mStrSegSvrSQL + ";uid=" + Vars.uid + ";pwd=" + Vars.pwd + ";database=BDSeg;Connection Timeout=" + timeout;
            Vars.mStrBDAppConn = "Server=" + Vars.mStrAppSvrSQL + ";uid=" + Vars.uid + ";pwd=" + Vars.pwd + ";database=BDApp;Connection Timeout=" + timeout;
            Vars.mStrBDCerConn = "Server=" + Vars.mStrCerSvrSQL + ";uid=" + Vars.uid + ";pwd=" + Vars.pwd + ";database=BDCer;Connection Timeout=" + timeout;
            Vars.mStrBDVipConn = "Server=" + Vars.mStrVipSvrSQL + ";uid=" + Vars.uid + ";pwd=" + Vars.pwd + ";database=BDVip;Connection Timeout=" + timeout;
            Vars.mStrBDStatCon = "Server=" + Vars.mStrSvcSvrSQL + ";uid=" + Vars.uid + ";pwd=" + Vars.pwd + ";database=BDStat;Connection Timeout=" + timeout;

            try
            {
              // Outside OWIN, the paths come from HttpContext.Current. If there is no current
              // request this throws, and the catch falls back to the CurrentDir paths and logs the
              // error.
              if (Vars.mBolOwin)
              {
                Vars.mPathMVCFiles = Vars.CurrentDir + "\\";
                Vars.strBDAppSchemaSQLFile = Vars.CurrentDir + "\\BDAppSchema.sql";
                Vars.strBDAppDataSQLFile = Vars.CurrentDir + "\\BDAppData.sql";
              }
              else
              {
                Vars.mPathMVCFiles = HttpContext.Current.Server.MapPath(".");
                Vars.mPathMVCFiles = HttpContext.Current.Request.PhysicalApplicationPath.ToString();
                Vars.strBDAppSchemaSQLFile = HttpContext.Current.Request.PhysicalApplicationPath.ToString() + "bin\\BDAppSchema.sql";
                Vars.strBDAppDataSQLFile = HttpContext.Current.Request.PhysicalApplicationPath.ToString() + "bin\\BDAppData.sql";
              }
            }
            catch (Exception ex)
            {
              Vars.strBDAppSchemaSQLFile = Vars.CurrentDir + "\\BDAppSchema.sql";
              Vars.strBDAppDataSQLFile = Vars.CurrentDir + "\\BDAppData.sql";
              Vars.mPathMVCFiles = Vars.CurrentDir + "\\";
              SubsFunc_Generic.WriteErrorLog("MVCFiles 2 - " + ex.Message, false, null);
            }
            // The scripts are copied into FRC only when no copy is there yet, so an existing FRC
            // copy is never replaced. A failed copy is ignored and does not affect the result.
            if (!File.Exists(Vars.mPathDocsPdv + "FRC\\BDAppSchema.sql"))
            {
              try
              {
                File.Copy(Vars.strBDAppSchemaSQLFile, Vars.mPathDocsPdv + "FRC\\BDAppSchema.sql", true);
              }
              catch (Exception)
              {
              }
            }
            if (!File.Exists(Vars.mPathDocsPdv + "FRC\\BDAppData.sql"))
            {
              try
              {
                File.Copy(Vars.strBDAppDataSQLFile, Vars.mPathDocsPdv + "FRC\\BDAppData.sql", true);
              }
              catch (Exception)
              {
              }
            }
            // bolReadURLTxt is set to true here even if a default config file was just written,
            // because this line runs last and replaces that earlier false.
            loaded = true;
            Vars.bolReadURLTxt = true;
          }
          else
          {
            // Runs when ReadParamsDB returns false, before any JSON file is touched.
            Vars.mDllMsg = "Error en lectura de " + Vars.mPathCfgFile;
            loaded = false;
            Vars.bolReadURLTxt = false;
          }
        }
      }
      catch (Exception)
      {
        // Any exception in the load sequence ends up here, including one from JSON parsing,
        // decryption or reading the year vector. The message always names the main config file,
        // whichever step failed.
        Vars.mDllMsg = "Error en lectura de " + Vars.mPathCfgFile;
        loaded = false;
        Vars.bolReadURLTxt = false;
      }
      // Awaited after both success and failure paths, so the result is returned only once foo
      // completes.
      await SubsFunc_Generic.foo();
      return loaded;
    }
  }
}
