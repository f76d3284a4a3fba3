/*
 * Declares plain data holders for decoded token claims, server records and JSON configuration,
 * along with an AES helper and static IDataReader readers. The property classes only store what
 * they are given: none validates, converts or links its values, so a caller or a deserializer
 * fills them and other code reads them back. AES_Encryption keeps two key strings from its
 * constructor. Its CBC pair derives a 256-bit key with SHA-256 and puts a fresh IV in front of the
 * output, while its ECB pair uses the key text's UTF-8 bytes as the key. The reader helpers turn
 * DBNull, or any exception from lookup or conversion, into a fallback value, and two string
 * helpers prepare text for SQL commands.
 */
using System;
using System.Data;
using System.Security.Cryptography;
using System.Text;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;





namespace Init
{
    /// <summary>
    /// Holds the claims read from a token. jti, nbf, iat, exp, iss and aud use the JWT registered
    /// claim names, and the remaining fields carry application claims about the user and role.
    /// </summary>
    public class Token_Extracted_Data
    {


        private string _jti;
        private int _userid;
        private string _username;
        private string _role;
        private int _roleId;
        private string _email;


        /// <summary>
        /// Doubles, because a JWT NumericDate counts seconds since the Unix epoch and may carry a
        /// fraction; a claim that is never set stays 0.
        /// </summary>
        private double _nbf;
        private double _iat;
        private double _exp;
        private string _iss;
        private string _aud;
        /// <summary>
        /// Text forms of the three times. Nothing in this class fills them from, or keeps them in
        /// step with, the numeric nbf, iat and exp values.
        /// </summary>
        private string _nbf_date;
        private string _iat_date;
        private string _exp_date;

        public string jti
        {
            get
            {
                return _jti;
            }

            set
            {
                _jti = value;
            }
        }

        public int userid
        {
            get
            {
                return _userid;
            }

            set
            {
                _userid = value;
            }
        }

        public string username
        {
            get
            {
                return _username;
            }

            set
            {
                _username = value;
            }
        }

        public string role
        {
            get
            {
                return _role;
            }

            set
            {
                _role = value;
            }
        }

        public int roleId
        {
            get
            {
                return _roleId;
            }

            set
            {
                _roleId = value;
            }
        }

        public string email
        {
            get
            {
                return _email;
            }

            set
            {
                _email = value;
            }
        }

        public double nbf
        {
            get
            {
                return _nbf;
            }

            set
            {
                _nbf = value;
            }
        }

        public double iat
        {
            get
            {
                return _iat;
            }

            set
            {
                _iat = value;
            }
        }

        public double exp
        {
            get
            {
                return _exp;
            }

            set
            {
                _exp = value;
            }
        }

        public string iss
        {
            get
            {
                return _iss;
            }

            set
            {
                _iss = value;
            }
        }

        public string aud
        {
            get
            {
                return _aud;
            }

            set
            {
                _aud = value;
            }
        }

        public string nbf_date
        {
            get
            {
                return _nbf_date;
            }

            set
            {
                _nbf_date = value;
            }
        }

        public string iat_date
        {
            get
            {
                return _iat_date;
            }

            set
            {
                _iat_date = value;
            }
        }

        public string exp_date
        {
            get
            {
                return _exp_date;
            }

            set
            {
                _exp_date = value;
            }
        }
    }

    /// <summary>
    /// The same claim set extended with terminal, nombre_largo and nombre_corto. It is a separate
    /// class rather than a subclass of Token_Extracted_Data, so code written for one type cannot be
    /// handed the other.
    /// </summary>
    public class Token_Extracted_Data_PdvApi
    {


        private string _jti;
        private int _userid;
        private string _username;
        private string _role;
        private string _email;
        private int _roleId;
        private string _terminal;
        private string _nombre_largo;
        private string _nombre_corto;


        private double _nbf;
        private double _iat;
        private double _exp;
        private string _iss;
        private string _aud;
        private string _nbf_date;
        private string _iat_date;
        private string _exp_date;

        public string jti
        {
            get
            {
                return _jti;
            }

            set
            {
                _jti = value;
            }
        }

        public int userid
        {
            get
            {
                return _userid;
            }

            set
            {
                _userid = value;
            }
        }

        public string username
        {
            get
            {
                return _username;
            }

            set
            {
                _username = value;
            }
        }

        public string role
        {
            get
            {
                return _role;
            }

            set
            {
                _role = value;
            }
        }
        public string email
        {
            get
            {
                return _email;
            }

            set
            {
                _email = value;
            }
        }

        public int roleId
        {
            get
            {
                return _roleId;
            }

            set
            {
                _roleId = value;
            }
        }

        public string terminal
        {
            get
            {
                return _terminal;
            }

            set
            {
                _terminal = value;
            }
        }

        public string nombre_largo
        {
            get
            {
                return _nombre_largo;
            }

            set
            {
                _nombre_largo = value;
            }
        }
        public string nombre_corto
        {
            get
            {
                return _nombre_corto;
            }

            set
            {
                _nombre_corto = value;
            }
        }
        public double nbf
        {
            get
            {
                return _nbf;
            }

            set
            {
                _nbf = value;
            }
        }

        public double iat
        {
            get
            {
                return _iat;
            }

            set
            {
                _iat = value;
            }
        }

        public double exp
        {
            get
            {
                return _exp;
            }

            set
            {
                _exp = value;
            }
        }

        public string iss
        {
            get
            {
                return _iss;
            }

            set
            {
                _iss = value;
            }
        }

        public string aud
        {
            get
            {
                return _aud;
            }

            set
            {
                _aud = value;
            }
        }

        public string nbf_date
        {
            get
            {
                return _nbf_date;
            }

            set
            {
                _nbf_date = value;
            }
        }

        public string iat_date
        {
            get
            {
                return _iat_date;
            }

            set
            {
                _iat_date = value;
            }
        }

        public string exp_date
        {
            get
            {
                return _exp_date;
            }

            set
            {
                _exp_date = value;
            }
        }
    }


    /// <summary>
    /// Two-string response shape: msg plus a data payload that is kept as raw text, so any
    /// structured content inside it must be parsed separately by the caller.
    /// </summary>
    public class JSON_Token_ResponseTest
    {

        private string _msg;
        private string _data;

        public string msg
        {
            get
            {
                return _msg;
            }

            set
            {
                _msg = value;
            }
        }

        public string data
        {
            get
            {
                return _data;
            }

            set
            {
                _data = value;
            }
        }
    }


    /// <summary>
    /// Record of a server entry plus a msg and an int status for reporting a result. A new instance
    /// leaves every string null except password, and status starts at 0.
    /// </summary>
    public class ServerV1
    {

        private string _id;
        private string _nombre_corto;
        private string _nombre_largo;
        private string _password;
        private string _autorizacion;
        private string _estado;
        private string _turno;
        private string _email;
        private string _vector;
        private string _vectorPos;
        private string _msg;
        private int _status;

        /// <summary>
        /// Starts password as an empty string rather than null, so code that reads it before any
        /// assignment gets "" and not a null reference.
        /// </summary>
        public ServerV1()
        {
            password = "";
        }

        public string id
        {
            get
            {
                return _id;
            }

            set
            {
                _id = value;
            }
        }

        public string nombre_corto
        {
            get
            {
                return _nombre_corto;
            }

            set
            {
                _nombre_corto = value;
            }
        }

        public string nombre_largo
        {
            get
            {
                return _nombre_largo;
            }

            set
            {
                _nombre_largo = value;
            }
        }

        public string password
        {
            get
            {
                return _password;
            }

            set
            {
                _password = value;
            }
        }

        public string autorizacion
        {
            get
            {
                return _autorizacion;
            }

            set
            {
                _autorizacion = value;
            }
        }

        public string estado
        {
            get
            {
                return _estado;
            }

            set
            {
                _estado = value;
            }
        }

        public string turno
        {
            get
            {
                return _turno;
            }

            set
            {
                _turno = value;
            }
        }

        public string email
        {
            get
            {
                return _email;
            }

            set
            {
                _email = value;
            }
        }

        public string vector
        {
            get
            {
                return _vector;
            }

            set
            {
                _vector = value;
            }
        }

        public string vectorPos
        {
            get
            {
                return _vectorPos;
            }

            set
            {
                _vectorPos = value;
            }
        }

        public string msg
        {
            get
            {
                return _msg;
            }

            set
            {
                _msg = value;
            }
        }

        public int status
        {
            get
            {
                return _status;
            }

            set
            {
                _status = value;
            }
        }
    }

    /// <summary>
    /// Result of checking a token's user data. status is a bool that starts false, so it stays
    /// false until a caller explicitly sets it.
    /// </summary>
    public class PdvApiTokenUserData
    {

        private bool _status;   
        private string _nombre_largo;
        private string _nombre_corto;
        private string _terminal;

        public bool status
        {
            get
            {
                return _status;
            }

            set
            {
                _status = value;
            }
        }

        public string nombre_largo
        {
            get
            {
                return _nombre_largo;
            }

            set
            {
                _nombre_largo = value;
            }
        }

        public string nombre_corto
        {
            get
            {
                return _nombre_corto;
            }

            set
            {
                _nombre_corto = value;
            }
        }

        public string terminal
        {
            get
            {
                return _terminal;
            }

            set
            {
                _terminal = value;
            }
        }
    }


    /// <summary>
    /// Symmetric encryption with two independent keys. Each call builds its own RijndaelManaged
    /// instance and shares no mutable state, apart from the two readonly key strings set by the
    /// constructor.
    /// </summary>
    public class AES_Encryption
    {
        /// <summary>
        /// Both key strings are fixed at construction. The CBC key is hashed before use, whereas
        /// the ECB key's bytes become the AES key directly.
        /// </summary>
        readonly string keyCbc;
        readonly string keyEcb;
        public AES_Encryption(string strKeyCbc, string strKeyEcb)
        {
            keyCbc = strKeyCbc;
            keyEcb = strKeyEcb;
        }



        /// <summary>
        /// Returns base64(IV) immediately followed by base64(ciphertext), and Decrypt_CBC splits
        /// this string apart again. Any exception produces an empty string.
        /// </summary>
        public string Encrypt_CBC(string plaintext)
        {
            try
            {
                RijndaelManaged aesAlg = new RijndaelManaged();
                SHA256Cng cryptoEncrypt = new SHA256Cng();

                // A new random IV on every call, so encrypting the same plaintext twice gives
                // different output. The IV therefore has to travel with the result.
                aesAlg.GenerateIV();
                // SHA-256 always yields 32 bytes, so any length of keyCbc becomes an AES-256 key.
                // For example, a 5-character key and a 60-character key both produce valid keys.
                aesAlg.Key = cryptoEncrypt.ComputeHash(System.Text.Encoding.UTF8.GetBytes(keyCbc)); //256
                aesAlg.Mode = CipherMode.CBC;

                var encryptor = aesAlg.CreateEncryptor();
                var buffer = System.Text.Encoding.UTF8.GetBytes(plaintext);

                // Each part is base64-encoded on its own. The 16-byte IV encodes to 24 characters
                // ending in "==", and that marker is what Decrypt_CBC splits on.
                string encBasedData = Convert.ToBase64String(encryptor.TransformFinalBlock(buffer, 0, buffer.Length));
                return Convert.ToBase64String(aesAlg.IV) + encBasedData;


            }
            catch (Exception ex)
            {
                return "";
            }


        }


        /// <summary>
        /// Reverses Encrypt_CBC by separating the IV from the ciphertext at the first "==", then
        /// decrypting with the same SHA-256-derived key. Null or empty input returns an empty
        /// string, and so does any exception.
        /// </summary>
        public string Decrypt_CBC(string ciphertext)
        {
            if (string.IsNullOrEmpty(ciphertext))
            {
                return string.Empty;
            }
            try
            {
                RijndaelManaged aesAlg = new RijndaelManaged();
                SHA256Cng cryptoEncrypt = new SHA256Cng();

                string base64IV;
                // The IV part contains no "=" before its trailing "==", so splitdata[0] is the IV
                // without its padding. The data part ends in "==" only when its byte length leaves
                // a remainder of 1 when divided by 3; in that case the split produces a third,
                // empty element.
                string[] splitdata = ciphertext.Split(new string[] { "==" }, StringSplitOptions.None);
                base64IV = splitdata[0] + "==";
                // Worked cases: 16 bytes of ciphertext encode to 24 characters ending "==", giving
                // 3 pieces, so "==" is appended again. 32 bytes end in a single "=" and 48 bytes
                // have no padding; both give 2 pieces, and splitdata[1] is used unchanged.
                ciphertext = (splitdata.Length == 3) ? splitdata[1] + "==" : splitdata[1];
                aesAlg.Key = cryptoEncrypt.ComputeHash(System.Text.Encoding.UTF8.GetBytes(keyCbc));
                aesAlg.IV = Convert.FromBase64String(base64IV);
                aesAlg.Mode = CipherMode.CBC;
                var decryptor = aesAlg.CreateDecryptor();
                var buffer = Convert.FromBase64String(ciphertext);
                // With the default PKCS7 padding, data whose padding check fails throws, and the
                // catch below turns that into an empty string.
                var data_text = System.Text.Encoding.UTF8.GetString(decryptor.TransformFinalBlock(buffer, 0, buffer.Length));
                return data_text;


            }
            catch (Exception ex)
            {
                return "";
            }

        }

        /// <summary>
        /// ECB uses no IV, so the same plaintext and key always give the same base64 output. Any
        /// exception returns an empty string.
        /// </summary>
        public string Encrypt_ECB(string plaintext)
        {
            try
            {
                RijndaelManaged myrijndael = new RijndaelManaged();
                // The UTF-8 bytes of keyEcb become the key unchanged, so keyEcb must encode to 16,
                // 24 or 32 bytes. For example, 16 ASCII characters give AES-128, while 20
                // characters make the Key setter throw, which ends in an empty string.
                byte[] Key = (new UTF8Encoding()).GetBytes(keyEcb);
                myrijndael.Key = Key;
                myrijndael.Mode = CipherMode.ECB;
                var encryptor = myrijndael.CreateEncryptor();
                byte[] buffer = System.Text.Encoding.UTF8.GetBytes(plaintext);
                return Convert.ToBase64String(encryptor.TransformFinalBlock(buffer, 0, buffer.Length));



            }
            catch (Exception ex)
            {
                return string.Empty;
            }


        }


        /// <summary>
        /// Inverse of Encrypt_ECB using the same raw key bytes. Null, non-base64 text, the wrong
        /// key length or a padding failure all throw, and each becomes an empty string.
        /// </summary>
        public string Decrypt_ECB(string ciphertext)
        {
            try
            {
                RijndaelManaged myrijndael = new RijndaelManaged();
                byte[] Key = (new UTF8Encoding()).GetBytes(keyEcb);
                myrijndael.Key = Key;
                myrijndael.Mode = CipherMode.ECB;
                var decryptor = myrijndael.CreateDecryptor();
                var buffer = Convert.FromBase64String(ciphertext);
                var data_text = System.Text.Encoding.UTF8.GetString(decryptor.TransformFinalBlock(buffer, 0, buffer.Length));
                return data_text;



            }
            catch (Exception ex)
            {
                return string.Empty;
            }


        }
    }



    //DATA READER EXTENSION

    static class dataReaderExtensions
    {
        /// <summary>
        /// Reads a column by name as text. DBNull, or any exception from the lookup or from
        /// Conversions.ToString, gives an empty string.
        /// </summary>
        public static string ReadNullAsEmptyString(IDataReader reader, string fieldName)
        {
            try
            {
                if (Information.IsDBNull(reader[fieldName]))
                {
                    return string.Empty;
                }

                return Conversions.ToString(reader[fieldName]);
            }
            catch (Exception ex)
            {
                return string.Empty;
            }
        }
        /// <summary>
        /// Returns returnData for DBNull or for any exception, and that fallback is 1 unless the
        /// caller passes another value. For example, a null column yields 1 while the value "42"
        /// yields 42; a non-numeric value such as "abc" fails to convert and also yields
        /// returnData.
        /// </summary>
        public static int ReadNullAsZeroInteger(IDataReader reader, string fieldName, int returnData = 1)
        {
            try
            {
                if (Information.IsDBNull(reader[fieldName]))
                {
                    return returnData;
                }
                return Conversions.ToInteger(reader[fieldName]);


            }
            catch (Exception ex)
            {
                return returnData;
            }
        }

        /// <summary>
        /// Same pattern for decimals with a fallback of 0. A null column, or a value that does not
        /// convert, returns returnData.
        /// </summary>
        public static decimal ReadNullAsZeroDecimal(IDataReader reader, string fieldName, decimal returnData = 0)
        {

            try
            {
                if (Information.IsDBNull(reader[fieldName]))
                {
                    return returnData;
                }
                return Conversions.ToDecimal(reader[fieldName]);

            }
            catch (Exception ex)
            {
                return returnData;
            }
        }

        /// <summary>
        /// Ordinal-based variants, which index the reader by column position instead of by name.
        /// Each reads the column twice, once for the null test and once for the conversion.
        /// </summary>
        public static string ReadStringOrEmpty(IDataReader reader, int fieldOrdinal, string returndata = "")
        {
            try
            {
                if (Information.IsDBNull(reader[fieldOrdinal]))
                {
                    return returndata;
                }
                return Conversions.ToString(reader[fieldOrdinal]);
            }
            catch (Exception ex)
            {
                return returndata;
            }
        }

        /// <summary>
        /// DBNull or a failed conversion returns returndata, which defaults to 0 here, unlike the
        /// by-name integer reader whose default is 1.
        /// </summary>
        public static int ReadIntegerOrZero(IDataReader reader, int fieldOrdinal, int returndata = 0)
        {
            try
            {
                if (Information.IsDBNull(reader[fieldOrdinal]))
                {
                    return returndata; ;
                }
                return Conversions.ToInteger(reader[fieldOrdinal]);
            }
            catch (Exception ex)
            {
                return returndata;
            }
        }

        public static decimal ReadDecimalOrZero(IDataReader reader, int fieldOrdinal, decimal returnData = 0)
        {
            try
            {
                if (Information.IsDBNull(reader[fieldOrdinal]))
                {
                    return returnData; ;
                }
                return Conversions.ToDecimal(reader[fieldOrdinal]);
            }
            catch (Exception ex)
            {
                return returnData;
            }
        }

        /// <summary>
        /// The fallback defaults to default(DateTime), which is DateTime.MinValue, unless the
        /// caller supplies another value. Values that Conversions.ToDate cannot read also return
        /// that fallback.
        /// </summary>
        public static DateTime ReadDateTimeOr19000101(IDataReader reader, int fieldOrdinal, DateTime returndata = default(DateTime))
        {
            try
            {
                if (Information.IsDBNull(reader[fieldOrdinal]))
                {
                    return returndata;
                }
                return Conversions.ToDate(reader[fieldOrdinal]);



            }
            catch (Exception ex)
            {
                return returndata;
            }
        }


        /// <summary>
        /// Maps null to an empty string and returns the text boxed as object. Unlike PreparaStr, it
        /// adds no quotes and does no escaping.
        /// </summary>
        public static object PrepMySQLString(string str)
        {
            if (string.IsNullOrEmpty(str))
            {
                str = string.Empty;
            }


            return (object)(str);
        }

        /// <summary>
        /// Builds a quoted SQL string literal by doubling each single quote and then wrapping the
        /// result in quotes. For example, it's becomes 'it''s', and null or empty input becomes ''.
        /// </summary>
        public static object PreparaStr(string str)
        {
            if (string.IsNullOrEmpty(str))
            {
                str = string.Empty;
            }

            str = str.Replace("'", "''");
            return (object)("'" + str + "'");
        }



    }






    /// <summary>
    /// Configuration values held as strings, including a connection target, a licence value and API
    /// credentials. No parsing or defaults happen here, so each property stays null unless it is
    /// set.
    /// </summary>
    public class CfgJSONData
    {


        private string _pdvsqlserver;
        private string _licencia;
        private string _APISvrUrl;
        private string _APIUsername;
        private string _APIPassword;



        public string pdvsqlserver
        {
            get
            {
                return _pdvsqlserver;
            }

            set
            {
                _pdvsqlserver = value;
            }
        }

        public string licencia
        {
            get
            {
                return _licencia;
            }

            set
            {
                _licencia = value;
            }
        }

        public string APISvrUrl
        {
            get
            {
                return _APISvrUrl;
            }

            set
            {
                _APISvrUrl = value;
            }
        }

        public string APIUsername
        {
            get
            {
                return _APIUsername;
            }

            set
            {
                _APIUsername = value;
            }
        }

        public string APIPassword
        {
            get
            {
                return _APIPassword;
            }

            set
            {
                _APIPassword = value;
            }
        }
    }



    /// <summary>
    /// Settings for a stats API. APIStatsUseApiKey is a string rather than a bool, so whoever reads
    /// it decides which text counts as enabled.
    /// </summary>
    public class CfgJSONStats
    {


        private string _APIStatsSvrUrl;
        private string _APIStatsUsername;
        private string _APIStatsPassword;
        private string _APIStatsApiKey;
        private string _APIStatsUseApiKey;


        public string APIStatsSvrUrl
        {
            get
            {
                return _APIStatsSvrUrl;
            }

            set
            {
                _APIStatsSvrUrl = value;
            }
        }

        public string APIStatsUsername
        {
            get
            {
                return _APIStatsUsername;
            }

            set
            {
                _APIStatsUsername = value;
            }
        }

        public string APIStatsPassword
        {
            get
            {
                return _APIStatsPassword;
            }

            set
            {
                _APIStatsPassword = value;
            }
        }


        public string APIStatsApiKey
        {
            get
            {
                return _APIStatsApiKey;
            }

            set
            {
                _APIStatsApiKey = value;
            }
        }


        public string APIStatsUseApiKey
        {
            get
            {
                return _APIStatsUseApiKey;
            }

            set
            {
                _APIStatsUseApiKey = value;
            }
        }
    }




}// END NAMESPACE
