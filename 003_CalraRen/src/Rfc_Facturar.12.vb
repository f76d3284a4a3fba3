' Builds the JSON responses for three requests: the catalogs of CFDI uses and tax regimes, the
' issuing company's data together with those catalogs, and the invoicing of a sales note. The two
' Get handlers store the caller's identity in Vars for logging and need ReadCFGJSONFile to succeed
' before reading any data. Every handler then records the call with AddToCardex and serializes a
' response object with Newtonsoft. FacturarNota works through many shared class fields (mDll*,
' mStr64*, valMsg, mStrTimbradoError) that its helpers fill, so the reset at its start and the
' order of checks at its end decide the outcome. Option Compare Text makes string comparisons,
' such as the status checks, case-insensitive.
Option Compare Text
Imports System.ServiceModel
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Math
Imports System.IO
Imports System.Data.SQLite
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports Otp.NET

Partial Public Class Rfc_Facturar


    ''' <summary>
    ''' Loads both catalogs through GetUsoCFDI and GetRegimenFiscal, which fill dtUsoCFDI and
    ''' dtRegimenFiscal, and copies them into typed lists for the response.
    ''' </summary>
    Async Function GetUsoCFDIJson(GUID As String, ip As String, uri As String, userid As String, username As String, method As String) As Task(Of String)
        'userid and username from table usuario, ip from usuario connect 

        Dim rtnRFCJson As String 'return json
        ' These are set before any other call so that log entries written by the helpers carry
        ' this caller.
        Vars.mStrUsername = username 'stores the info on log table
        Vars.mIp = ip
        Vars.mStrGUID = GUID

        Dim resp As New UsoCFDIResponse
        Dim ListUsosCfdi As New List(Of UsoCFDI)
        Dim listRegimenFiscales As New List(Of RegimenFiscal)

        If Await ReadCFGJSONFile(False, "", False) Then

            ' And (not AndAlso) runs both loaders even when the first one fails, and the catalogs
            ' are copied only if both succeed.
            If GetUsoCFDI() And GetRegimenFiscal() Then

                ' Column 1 holds the code and column 2 the description; column 0 is not copied.
                For Each mItem In dtUsoCFDI.Rows
                    Dim tmpItm As New UsoCFDI
                    tmpItm.c_UsoCFDI = mItem(1)
                    tmpItm.Descripcion = mItem(2)
                    ListUsosCfdi.Add(tmpItm)
                Next

                For Each mItem In dtRegimenFiscal.Rows
                    Dim tmpItm As New RegimenFiscal
                    tmpItm.c_RegimenFiscal = mItem(1)
                    tmpItm.Descripcion = mItem(2)
                    listRegimenFiscales.Add(tmpItm)
                Next


                ' These values also reach AddToCardex below.
                mDllStatus = "200"
                mDllMsg = "Ok"

                resp.status = True
                resp.request = method
                resp.countUsoCFDI = dtUsoCFDI.Rows.Count
                resp.countRegimenFiscal = dtRegimenFiscal.Rows.Count
                resp.UsoCFDI = ListUsosCfdi
                resp.RegimenFiscal = listRegimenFiscales
                resp.msg = "Ok."

            Else
                mDllStatus = "400"
                mDllMsg = "Error al leer catalogos."
                resp.status = False
                resp.request = method
                resp.msg = mDllMsg
                WriteErrorLog("SessionID: " + StrGUID + " -- " + ip + " -- " + mDllMsg, False, Nothing)
            End If


        Else
            resp.status = False
            resp.request = method
            resp.msg = mDllMsg 'if false must have a reason why it was false the function calling this one may change the value of this var
            WriteErrorLog("SessionID: " + StrGUID + " -- " + ip + " -- " + mDllMsg, False, Nothing)
        End If
        ' This runs on both branches. On a config read failure, mDllStatus and mDllMsg still hold whatever
        ' ReadCFGJSONFile left in them.
        AddToCardex(uri, method, mDllStatus, mDllMsg, userid, username, "UsoCFDI")

        rtnRFCJson = JsonConvert.SerializeObject(resp, Formatting.Indented).ToString 'converts the values on the object resp to a json format

        Return rtnRFCJson 'return json



    End Function
    ''' <summary>
    ''' Reads the first row of RfcParametros from SQL Server for the company RFC, name and default
    ''' CFDI use, then adds both catalogs with descriptions prefixed by their code.
    ''' </summary>
    Async Function GetCFDIDataJson(GUID As String, ip As String, uri As String, userid As String, username As String, method As String) As Task(Of String)
        'userid and username from table usuario, ip from usuario connect 

        Dim rtnRFCJson As String 'return json
        Vars.mStrUsername = username 'stores the info on log table
        Vars.mIp = ip
        Vars.mStrGUID = GUID

        Dim resp As New CFDIData
        Dim ListUsosCfdi As New List(Of UsoCFDI)
        Dim listRegimenFiscales As New List(Of RegimenFiscal)


        If Await ReadCFGJSONFile(False, "", False) Then

            Dim sql As String
            sql = "SELECT RfcParametros_Rfc as rfc, RfcParametros_WebEmp as nombre, RfcParametros_Ucfdi as usoCfdi FROM RfcParametros"
            Try
                Dim dtSQLSRV As DataTable = New DataTable

                Using SQLConn As New SqlConnection(Vars.mStrBDRfcConn), cmd As New SqlCommand(sql, SQLConn)
                    cmd.CommandType = CommandType.Text
                    Using sda As New SqlDataAdapter(cmd)
                        sda.Fill(dtSQLSRV)
                    End Using
                End Using

                ' If either loader fails, no loop runs, so both lists come back empty while the
                ' response still carries the company data.
                If GetUsoCFDI() And GetRegimenFiscal() Then

                    For Each mItem In dtUsoCFDI.Rows
                        Dim tmpItm As New UsoCFDI
                        tmpItm.c_UsoCFDI = mItem(1)
                        ' The description is built as code, a space, then the text, so code "X1"
                        ' with text "Desc" gives "X1 Desc".
                        tmpItm.Descripcion = mItem(1) & " " & mItem(2)
                        ListUsosCfdi.Add(tmpItm)
                    Next

                    For Each mItem In dtRegimenFiscal.Rows
                        Dim tmpItm As New RegimenFiscal
                        tmpItm.c_RegimenFiscal = mItem(1)
                        tmpItm.Descripcion = mItem(1) & " " & mItem(2)
                        listRegimenFiscales.Add(tmpItm)
                    Next
                End If

                resp.status = True
                resp.request = method
                resp.msg = "Ok"
                ' An empty RfcParametros table makes Rows(0) throw, which lands in the Catch and
                ' returns status False with the exception text.
                resp.rfc = dtSQLSRV.Rows(0)(0).ToString.Trim
                resp.nombre = dtSQLSRV.Rows(0)(1).ToString.Trim
                resp.defaultUsoCfdi = dtSQLSRV.Rows(0)(2).ToString.Trim
                resp.regimenFiscales = listRegimenFiscales
                resp.usosCfdi = ListUsosCfdi


            Catch ex As Exception
                WriteErrorLog("SessionID: " + StrGUID + " -- " + ip + " -- GetCFDIDataJson -- " + ex.Message, False, Nothing)
                resp.status = False
                resp.request = method
                resp.msg = ex.Message
                resp.nombre = ""
                resp.rfc = ""
            End Try
        Else
            resp.status = False
            resp.request = method
            resp.msg = mDllMsg 'if false must have a reason why it was false the function calling this one may change the value of this var
            WriteErrorLog("SessionID: " + StrGUID + " -- " + ip + " -- " + mDllMsg, False, Nothing)
        End If
        ' mDllStatus and mDllMsg are not assigned in this method, so the cardex receives whatever
        ' values they already hold.
        AddToCardex(uri, method, mDllStatus, mDllMsg, userid, username, "CFDIData")

        rtnRFCJson = JsonConvert.SerializeObject(resp, Formatting.Indented).ToString 'converts the values on the object resp to a json format

        Return rtnRFCJson 'return json



    End Function
    ''' <summary>
    ''' Unlike the other handlers, this one passes the raw request JSON as the last cardex argument
    ''' in place of a label.
    ''' </summary>
    Async Function PostFacturarNota(strJSON As String, GUID As String, ip As String, uri As String, userid As String, username As String, method As String) As Task(Of String)
        Vars.mStrUsername = username 'stores the info on log table
        Dim rsp As RespFactura = Await FacturarNota(strJSON, ip, GUID)
        rsp.request = method
        AddToCardex(uri, method, mDllStatus, mDllMsg, userid, username, strJSON)

        Dim rtnRfcJson As String 'return json

        rtnRfcJson = JsonConvert.SerializeObject(rsp, Formatting.Indented).ToString 'converts the values on the object resp to a json format

        Return rtnRfcJson

    End Function
    ''' <summary>
    ''' Parses the request, resets the shared result fields, and checks whether the note was already
    ''' invoiced. Otherwise it requires RFCSearch and TicketSearch to succeed before calling
    ''' Facturacion, and then turns the status left in mDllStatus into the returned message.
    ''' </summary>
    Private Async Function FacturarNota(ByVal strJSON As String, ByVal stIp As String, ByVal stGUID As String) As Task(Of RespFactura)

        bolLeeNotas = False

        Ip = stIp
        StrGUID = stGUID

        ' The fields are shared across calls, so without this reset an earlier request's PDF, XML
        ' or UUID would appear in this response. Status starts at "400", so any path that never
        ' sets it reports an error.
        mStr64Pdf = String.Empty
        mStr64Xml = String.Empty

        mDllCorreo = String.Empty
        mDllRFC = String.Empty
        mDllTicket = String.Empty
        mDllNombre = String.Empty
        mDllStatus = "400"
        mDllSerie = String.Empty
        mDllFolio = String.Empty
        mDllUUID = String.Empty
        mDllMsg = String.Empty
        mStrTimbradoError = String.Empty

        Dim mDelPeriodoJson As RfcFacturarTicket
        Dim correoTo, correoCc, rfcClient, notaJson, usoCFDI As String
        Try
            ' Any failure here, such as malformed JSON or a missing nota, which makes Trim throw,
            ' jumps straight to salto0 with status "400" and an empty message.
            mDelPeriodoJson = JsonConvert.DeserializeObject(Of RfcFacturarTicket)(strJSON, Vars.JSONDecimalSettings)
            correoTo = mDelPeriodoJson.correo
            rfcClient = mDelPeriodoJson.rfc
            notaJson = mDelPeriodoJson.nota.Trim
            usoCFDI = mDelPeriodoJson.usoCFDI
            correoCc = mDelPeriodoJson.correoCc
        Catch ex As Exception
            GoTo salto0
        End Try
        mGC = notaJson.Trim
        mDllTicket = notaJson
        mDllCorreo = correoTo
        mDllRFC = rfcClient
        mdllCc = correoCc
        mStrUsoCFDICve = usoCFDI
        mStrUsoCFDIDesc = String.Empty

        ' CreateDirectory does nothing when the folder exists. The paths are joined by plain
        ' concatenation, so mPathDocsPdv must end with a backslash.
        IO.Directory.CreateDirectory(mPathDocsPdv + "Rfc\Cer")
        IO.Directory.CreateDirectory(mPathDocsPdv + "Rfc\Docs")
        IO.Directory.CreateDirectory(mPathDocsPdv + "Rfc\TEMP")
        IO.Directory.CreateDirectory(mPathDocsPdv + "Rfc\Rpt")

        If Await PrepInitialData() = True Then

            ' A False result here takes the already-invoiced path below, unless the lookup failed
            ' (mBolErr), which is reported as an error and not invoiced.
            Dim bolNotaLibre As Boolean = Verifica_Nota(notaJson)
            If mBolErr Then
                mDllStatus = "500"
                mDllMsg = "Error al verificar nota..."
            ElseIf bolNotaLibre = False Then

                ' This reads mDllSerie, mDllFolio, mDllMsg and mDllStatus as Verifica_Nota left
                ' them, before they are overwritten below. Folio "123" pads to "00000123", so
                ' serie "A" gives "A00000123 ", followed by the other two values.
                mFeSer = mDllSerie.TrimEnd
                mFac = mDllFolio.ToString.PadLeft(8, "0").TrimEnd
                mFec = mDllMsg.TrimEnd
                mCli = mDllStatus.TrimEnd
                mDoc = mFeSer & mFac & " " & mFec & " " & mCli

                mDllMsg = "Nota ya facturada..."
                mDllStatus = "200"
                WriteLog("SessionID: " + StrGUID + " -- " + Ip + " -- " + mDllMsg + " " + notaJson, 0, Nothing)
            Else

                ' Each step must return True for the next to run. A failure leaves whatever status
                ' and message that helper set, or the initial "400".
                If RFCSearch(rfcClient) = True Then

                    If TicketSearch(notaJson) = True Then

                        Facturacion(notaJson)

                    End If
                End If
            End If
        End If

salto0:

        ' The success messages for "200" and "201" are set first, so any validation or stamping
        ' error below replaces them.
        If mDllStatus = "200" Then
            mDllMsg = "La Nota " + mDllTicket + " ya se encuentra facturada"
        End If
        If mDllStatus = "201" Then
            mDllMsg = "Nota " + mDllTicket + " facturada con exito"
        End If

        ' With mBolRfcOnlyErrorCode = 1 the raw messages are returned without a prefix. In both
        ' branches mStrTimbradoError is checked last, so it wins over valMsg, and TrimEnd("|")
        ' turns "a|b||" into "a|b".
        If mBolRfcOnlyErrorCode = 1 Then
            If Not String.IsNullOrEmpty(valMsg) Then
                mDllMsg = valMsg.Trim.TrimEnd("|")
            End If
            If Not String.IsNullOrEmpty(mStrTimbradoError) Then
                mDllMsg = mStrTimbradoError
            End If
        Else
            If Not String.IsNullOrEmpty(valMsg) Then
                mDllMsg = "Error al validar factura - " + valMsg.Trim.TrimEnd("|")
            End If
            If Not String.IsNullOrEmpty(mStrTimbradoError) Then
                mDllMsg = "Error al generar factura - " + mStrTimbradoError
            End If
        End If


        ' opcion carries the current time down to microseconds, for example "2000/01/02
        ' 03:04:05:123456".
        Dim resFact As New RespFactura With {
            .serie = mDllSerie,
            .folio = mDllFolio,
            .status = mDllStatus,
            .uuid = mDllUUID,
            .msg = mDllMsg,
            .nombre = mDllNombre,
            .correo = mDllCorreo,
            .rfc = mDllRFC,
            .ticket = mDllTicket,
            .pdfFile64 = mStr64Pdf,
            .xmlFile64 = mStr64Xml,
            .opcion = Date.Now.ToString("yyyy/MM/dd HH:mm:ss:ffffff"),
            .produccion = mBolProd,
            .fileName = mStrXmlPdfFileName
            }

        Dim rtnJson As String
        rtnJson = JsonConvert.SerializeObject(resFact, Formatting.Indented).ToString 'converts the values on the object resp to a json format


        ' The object is returned unserialized; PostFacturarNota sets its request field and
        ' produces the JSON.
        Return resFact
    End Function


End Class
