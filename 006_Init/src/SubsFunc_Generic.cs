/*
 * Loads the back-end settings from a JSON file, or writes a default file on first run, and puts
 * the SQL server name, the licence and the decrypted API URL, user and password into shared Vars
 * fields. ReadBackEndCFGJSONFILE then builds the BDPdv connection string from those fields and
 * passes its flag to ReadParamsDB, so the file has to be read before the database step. Exceptions
 * are logged and turn the result into false. ReadCFGJSONFile only awaits ReadCfgIni.
 */
using System;
using Newtonsoft;
using Microsoft.VisualBasic;
using System.Windows.Forms;
using System.Collections.Concurrent;
using System.Data.Common;
using System.Data.SqlClient;
using System.Data.SQLite;
using System.Threading;
using System.Threading.Tasks;
using System.IO;
using System.ComponentModel.DataAnnotations;
using System.Text;
using System.Security.Cryptography;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Security.Authentication;
using System.Net;
using Newtonsoft.Json;
using log4net;
using Newtonsoft.Json.Linq;
using System.Net.NetworkInformation;
using System.IdentityModel.Tokens.Jwt;
using Microsoft.IdentityModel;
using OtpNet;
using System.Data.SqlTypes;
using System.Web.UI.WebControls;
using Microsoft.VisualBasic.CompilerServices;

namespace Init
{
    static partial class SubsFunc_Generic
    {
        // considerando que los json son "case sensitive", cada nombre de variable deberá estar entre comillas "" 

        // lee cfg - funcion para configuracion de equipo
        public static bool ReadBackEndCFGJSONFILE(bool bolpdvapi = false)
        {
            bool functionReturnValue = false;
            try
            {
                // Runs first so the log folders are there before any catch block below calls
                // WriteErrorLog or WriteBackendLog.
                PrepLogFiles(); // para que prepare carpetas de log, si no existen

                if (System.IO.File.Exists(Vars.mPathCfgFile) == true) // checa si ya existe, poara leer valores
                {
                    // existe el archivo, leerlo
                    string CfgJSONFileCharData = "";
                    // ReadAllText detects a UTF-8 byte-order mark, like the one the StreamWriter
                    // below writes, and leaves it out of the returned text.
                    CfgJSONFileCharData = File.ReadAllText(Vars.mPathCfgFile);
                    string mDataCharWithoutBOM = "";
                    mDataCharWithoutBOM = CfgJSONFileCharData;
                    CfgJSONData readFromJson;
                    // An empty file deserializes to null, and the next line then throws into the
                    // outer catch, so the method returns false.
                    readFromJson = JsonConvert.DeserializeObject<CfgJSONData>(mDataCharWithoutBOM, (JsonSerializerSettings)Vars.JSONDecimalSettings);

                    // items
                    {
                        Vars.mStrPdvSvrSQL = readFromJson.pdvsqlserver;
                        Vars.mStrPdvLic = readFromJson.licencia;
                        // The three API fields are stored AES-CBC encrypted in the file and are
                        // only held in plain text in Vars.
                        Vars.mStrApiServer = Vars.AesEncryption.Decrypt_CBC(readFromJson.APISvrUrl);
                        Vars.mStrApiUser = Vars.AesEncryption.Decrypt_CBC(readFromJson.APIUsername);
                        Vars.mStrApiPasswd = Vars.AesEncryption.Decrypt_CBC(readFromJson.APIPassword);
                        // The VB CompareString treats null and "" as equal, so an empty decrypted
                        // value also falls back to the built-in default.
                        if (Operators.CompareString(Vars.mStrApiServer, null, false) == 0)
                        {
                            Vars.mStrApiServer = Vars.mStrAppVtaUri;
                        }

                        if (Operators.CompareString(Vars.mStrApiUser, null, false) == 0)
                        {
                            Vars.mStrApiUser = Conversions.ToString(Vars.mStrAppVtaUsr);
                        }

                        if (Operators.CompareString(Vars.mStrApiPasswd, null, false) == 0)
                        {
                            Vars.mStrApiPasswd = Conversions.ToString(Vars.mStrReportsPasswordRead);
                        }
                    }
                }
                else // si no existe, crearlo con la configuracion por defecto
                {
                    // no. existe, hay que crearlo con valores "por defecto - hardcode"
                    Vars.mDllMsg = "No existe archivo " + Vars.mPathCfgFile + ", creando con valores por defecto.";
                    Vars.bolReadURLTxt = false;
                    // The default is the local host name plus the SQLExpress instance on port
                    // 1433. It is set in Vars as well because the connection string below is built
                    // from it in this same call.
                    Vars.mStrPdvSvrSQL = System.Net.Dns.GetHostName().ToString() + @"\SQLExpress,1433";
                    // Credentials are encrypted with the same AES helper that decrypts them on the
                    // read path, so the next start reads these same defaults back.
                    string convertedFromJson = JsonConvert.SerializeObject(new CfgJSONData
                    {
                        pdvsqlserver = System.Net.Dns.GetHostName().ToString() + @"\SQLExpress,1433",
                        licencia = "000999",
                        APISvrUrl = Vars.AesEncryption.Encrypt_CBC(Vars.mStrAppVtaUri),
                        APIUsername = Vars.AesEncryption.Encrypt_CBC(Conversions.ToString(Vars.mStrAppVtaUsr)),
                        APIPassword = Vars.AesEncryption.Encrypt_CBC(Conversions.ToString(Vars.mStrReportsPasswordRead))
                    }, Formatting.Indented).ToString();

                    // crea archivo 
                    try
                    {
                        // Passing false overwrites any existing file, and Encoding.UTF8 puts a
                        // byte-order mark at the start.
                        using (var sw = new StreamWriter(Vars.mPathCfgFile, false, Encoding.UTF8))
                        {
                            sw.Write(convertedFromJson);
                        }

                    }
                    catch (Exception ex)
                    {
                        // A failed write is logged and not rethrown, so this run goes on with the
                        // in-memory defaults.
                        WriteErrorLog("Create blank " + Vars.mPathCfgFile + " - " + ex.Message);
                    }
                }

                // Built after both branches; on a first run the new-file branch has already set
                // Vars.mStrPdvSvrSQL to the default server name it writes into the file.
                Vars.mStrBDPdvConn = "Server=" + Vars.mStrPdvSvrSQL + ";  uid=" + Vars.uid + ";pwd=" + Vars.pwd + ";database=BDPdv;" + "Connection Timeout=" + Conversions.ToString(Vars.mIntSQLTimeOut);

                // Success needs the parameter load from the database as well; bolpdvapi is passed
                // through unchanged.
                if (ReadParamsDB(bolpdvapi) == true)
                {
                    functionReturnValue = true;
                }
            }

            catch (Exception ex)
            {
                functionReturnValue = false;
                // Logged at level 3 with the exception attached.
                WriteBackendLog("Error reading CFG - ", 3, ex);
            }

            return functionReturnValue;
        }

        public static async Task<bool> ReadCFGJSONFile(bool Sp = false, string sFileName = "", bool argus = false)
        {
            // An exception from ReadCfgIni propagates to the caller, since nothing here catches
            // it.
            int rowNo = await ReadCfgIni(Sp, sFileName, argus); // si no abre el pdv, solo borra cache db sqlite

            // The returned row count does not affect the result; the task completes with true once
            // ReadCfgIni has finished.
            return true;
        }
    }
}
