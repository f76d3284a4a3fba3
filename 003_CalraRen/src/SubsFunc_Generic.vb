' Loads the backend settings from the JSON file at mPathCfgFile into module-level fields,
' decrypting the API URL, user and password and using the built-in defaults where they come back
' empty. If the file does not exist, it writes a new one holding those same defaults, encrypted.
' In both cases it then builds the BDPdv connection string from mStrPdvSvrSQL and reads the
' remaining parameters through ReadParamsDB.
Option Compare Text

Imports System.Text
Imports Newtonsoft.Json
Imports System.Xml
Imports System.Xml.XPath
Imports System.IO
Imports System.Net
Imports System.Runtime.Serialization.Json
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports System.ComponentModel.DataAnnotations


Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Drawing.Printing
Imports ZXing
Imports log4net
Imports System.Reflection
Imports System.Data.Common
Imports Otp.NET
Imports System.Security.Cryptography
Imports System.Windows.Forms
Imports System.Web.Hosting

Partial Module SubsFunc_Generic


    ''' <summary>
    ''' The result stays False unless ReadParamsDB(bolpdvapi) returns True, and any exception is
    ''' logged and also returns False.
    ''' </summary>
    Public Function ReadBackEndCFGJSONFILE(Optional bolpdvapi As Boolean = False) As Boolean


        Try

            PrepLogFiles("")
            If (System.IO.File.Exists(mPathCfgFile)) Then

                'Read the last JSON Data downloaded
                Dim mJsonData As String = System.IO.File.ReadAllText(mPathCfgFile)

                ' If the file is empty, the deserializer returns Nothing, so the next line throws
                ' and the outer Catch returns False.
                Dim GeneralObject_Imports As CfgJSONData = JsonConvert.DeserializeObject(Of CfgJSONData)(mJsonData, JSONDecimalSettings)

                ' The SQL server and licence are read as plain text, unlike the three API fields
                ' below.
                mStrPdvSvrSQL = GeneralObject_Imports.pdvsqlserver
                mStrPdvLic = GeneralObject_Imports.licencia
                ' A value that cannot be decrypted comes back empty and takes the default below.
                mStrApiServer = AesEncryption.Decrypt_CBC(GeneralObject_Imports.APISvrUrl)
                mStrApiUser = AesEncryption.Decrypt_CBC(GeneralObject_Imports.APIUsername)
                mStrApiPasswd = AesEncryption.Decrypt_CBC(GeneralObject_Imports.APIPassword)

                ' In VB, both Nothing and "" compare equal to vbNullString, so either empty result
                ' falls back to the built-in value.
                If (mStrApiServer = vbNullString) Then mStrApiServer = mStrAppVtaUri
                If (mStrApiUser = vbNullString) Then mStrApiUser = mStrAppVtaUsr
                If (mStrApiPasswd = vbNullString) Then mStrApiPasswd = mStrReportsPasswordRead


            Else
                mDllMsg = "No existe archivo " + mPathCfgFile + ", creando con valores por defecto."
                bolReadURLTxt = False
                ' The default points at the local host's SQLExpress named instance on port 1433.
                mStrPdvSvrSQL = System.Net.Dns.GetHostName().ToString + "\SQLExpress,1433"


                ' Create blank JSON File
                Dim JSONFileBlank As String = JsonConvert.SerializeObject(New CfgJSONData With {
                                      .pdvsqlserver = System.Net.Dns.GetHostName().ToString + "\SQLExpress,1433",
                                      .licencia = "000999",
                                      .APISvrUrl = AesEncryption.Encrypt_CBC(mStrAppVtaUri),
                                      .APIUsername = AesEncryption.Encrypt_CBC(mStrAppVtaUsr),
                                      .APIPassword = AesEncryption.Encrypt_CBC(mStrReportsPasswordRead)
               }, Newtonsoft.Json.Formatting.Indented).ToString()

                ' A failed write is only logged, so the run continues on the in-memory defaults
                ' and the next call takes this create path again.
                Try
                    Using sw As New StreamWriter(mPathCfgFile, False, System.Text.Encoding.UTF8)
                        sw.Write(JSONFileBlank)
                    End Using
                Catch ex As Exception
                    WriteErrorLog("Create blank " + mPathCfgFile + " - " + ex.Message, False, Nothing)
                End Try


            End If

            ' On the create path mStrPdvSvrSQL already holds the default server written to the file.
            mStrBDPdvConn = "Server=" + mStrPdvSvrSQL + ";  uid=" + uid + ";pwd=" + pwd + ";database=BDPdv;Connection Timeout=" + mIntSQLTimeOut.ToString()


            ' The default False return is kept when ReadParamsDB fails.
            If (ReadParamsDB(bolpdvapi)) Then
                ReadBackEndCFGJSONFILE = True
            End If


        Catch ex As Exception
            ReadBackEndCFGJSONFILE = False
            WriteBackendLog("Error reading CFG - ", 3, ex)
        End Try


    End Function

End Module
