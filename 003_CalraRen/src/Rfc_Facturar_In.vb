' Supports invoicing by recording an unstamped folio, looking up descriptions in two catalog
' views, preparing the working folders and certificate files, fetching a PDF from a remote
' service, and loading two catalog tables from SQLite. The two lookups share cnnBDRFC and report
' through strDesc and bolExisteRegistro, so a caller must read those fields before the next lookup
' overwrites them. Most failures are logged or swallowed instead of thrown, so callers judge
' success from return values, fields or files on disk. Option Compare Text makes string
' comparisons here, such as the endpoint test, ignore case.
Option Compare Text

Imports System.Data.SqlClient
Imports System.Reflection
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Net

Partial Public Class Rfc_Facturar

    ''' <summary>
    ''' Builds one INSERT with positional values and no column list, so their order must match the
    ''' column order of RfcFacturas. The row marks the current folio as "NO TIMBRADA", fills the
    ''' remaining fields with zeros or empty strings, and stores the current time twice and the
    ''' ticket date once.
    ''' </summary>
    Private Sub Registrar_FolioNoTimbrado()
        ' The pattern gives the year, month and day with no separators, a space, then a 24-hour
        ' time.
        strFechaG = Format(Now, "yyyyMMdd HH:mm:ss").ToString()
        'Construimos el registro
        Me.strFacturas = "INSERT INTO RfcFacturas VALUES (" _
        & PreparaStr(Me.intFolio.ToString()) & "," _
        & PreparaStr("NO TIMBRADA") & "," _
        & PreparaStr(strFechaG) & "," _
        & PreparaStr(0) & "," _
        & PreparaStr(0) & "," _
        & PreparaStr(0) & "," _
        & PreparaStr(0) & "," _
        & PreparaStr(0) & "," _
        & PreparaStr(0) & "," _
        & PreparaStr("0") & "," _
        & PreparaStr(0) & "," _
        & PreparaStr("") & "," _
        & PreparaStr("") & "," _
        & PreparaStr("") & "," _
        & PreparaStr("") & "," _
        & PreparaStr("") & "," _
        & PreparaStr("") & "," _
        & PreparaStr("") & "," _
        & PreparaStr("") & "," _
        & PreparaStr("") & "," _
        & PreparaStr("") & "," _
        & PreparaStr(0) & "," _
        & PreparaStr(0) & "," _
        & PreparaStr(strFechaG) & "," _
        & PreparaStr("Z") & "," _
        & PreparaStr(Me.mCveRfc) & "," _
        & PreparaStr("0") & "," _
        & PreparaStr("") & "," _
        & PreparaStr("") & "," _
        & PreparaStr("") & "," _
        & PreparaStr("") & "," _
        & PreparaStr("") & "," _
        & PreparaStr("") & "," _
        & PreparaStr(0) & "," _
        & PreparaStr(1) & "," _
        & PreparaStr("") & "," _
        & PreparaStr("") & "," _
        & PreparaStr("") & "," _
        & PreparaStr("2") & "," _
        & PreparaStr(0) & "," _
        & PreparaStr(Format(Me.mDatFecTkt.Date, "yyyyMMdd HH:mm:ss").ToString()) & "," _
        & PreparaStr(0) & "," _
        & PreparaStr(0) _
        & ")"
        'Metemos el insert al dataadapter para que se ejecute
        Me.dapFacturas.InsertCommand = New SqlCommand(Me.strFacturas, Me.cnnBDRFC)
        ' Both the adapter's InsertCommand and strDatos are set to this statement before
        ' Actualiza_datos runs.
        Me.strDatos = Me.strFacturas
        Actualiza_datos()
    End Sub

    ''' <summary>
    ''' Outputs are reset first, so a missing key, an empty result or any swallowed exception leaves
    ''' strDesc empty and bolExisteRegistro False.
    ''' </summary>
    Private Sub Leer_CveSat()
        Try
            Me.strDesc = ""
            Me.bolExisteRegistro = False
            ' The connection must be closed on entry; the Finally block closes it so this lookup
            ' and Leer_UniSat can each reassign the string and reopen it.
            Me.cnnBDRFC.ConnectionString = Me.mstrCnnBDRFC
            Me.cnnBDRFC.Open()
            'Construimos el querystring
            Me.strCveS = "SELECT * FROM vwCatSat WHERE aCve = " & PreparaStr(Me.strCveSat)
            'Metemos el query al DataCommand y al DataAdapter
            Me.cmdCveS = New SqlCommand(Me.strCveS, cnnBDRFC)
            dapCveS.SelectCommand = New SqlCommand(Me.strCveS, cnnBDRFC)

            'Corremos la consulta
            Me.darCveS = Me.cmdCveS.ExecuteReader()

            ' Only the first matching row is used, and its second column (index 1) is taken as the
            ' description.
            If Me.darCveS.HasRows Then
                If Me.darCveS.Read Then
                    'Procesamos la información del registro
                    Try
                        ' GetString throws on a null or non-string value; the inner catch keeps
                        ' the record marked as found with an empty description.
                        Me.strDesc = Me.darCveS.GetString(1).Trim
                    Catch ex As Exception
                        Me.strDesc = ""
                    End Try
                    Me.bolExisteRegistro = True
                End If
            End If

        Catch ex As Exception

        Finally
            ' The null checks cover an exception raised before the command or reader was first
            ' assigned; the connection is closed last, after its reader.
            If Me.cmdCveS IsNot Nothing Then Me.cmdCveS.Dispose()
            dapCveS.Dispose()
            If Me.darCveS IsNot Nothing Then Me.darCveS.Close()
            Me.cnnBDRFC.Close()
        End Try
    End Sub
    ''' <summary>
    ''' Mirrors Leer_CveSat against vwUniSat keyed by strUniSat and writes the same shared strDesc
    ''' and bolExisteRegistro fields.
    ''' </summary>
    Private Sub Leer_UniSat()
        Try
            Me.strDesc = ""
            Me.bolExisteRegistro = False
            Me.cnnBDRFC.ConnectionString = Me.mstrCnnBDRFC
            Me.cnnBDRFC.Open()
            'Construimos el querystring
            Me.strUniS = "SELECT * FROM vwUniSat WHERE aCve = " & PreparaStr(Me.strUniSat)
            'Metemos el query al DataCommand y al DataAdapter
            Me.cmdUniS = New SqlCommand(Me.strUniS, Me.cnnBDRFC)
            dapUniS.SelectCommand = New SqlCommand(Me.strUniS, Me.cnnBDRFC)

            'Corremos la consulta
            Me.darUniS = Me.cmdUniS.ExecuteReader()

            If Me.darUniS.HasRows Then
                If Me.darUniS.Read Then
                    'Procesamos la información del registro
                    Try
                        Me.strDesc = Me.darUniS.GetString(1).Trim
                    Catch ex As Exception
                        Me.strDesc = ""
                    End Try
                    Me.bolExisteRegistro = True
                End If
            End If

        Catch ex As Exception

        Finally
            If Me.cmdUniS IsNot Nothing Then Me.cmdUniS.Dispose()
            dapUniS.Dispose()
            If Me.darUniS IsNot Nothing Then Me.darUniS.Close()
            Me.cnnBDRFC.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Creates the Rfc folder tree under strPath, extracts Rfc.7z into strBaseTmp and, when bolCer
    ''' is set, copies the certificate files. Errors are logged, but the folder creation calls sit
    ''' outside any Try and can throw to the caller.
    ''' </summary>
    Public Sub CreateBaseFiles(ByVal bolCer As Boolean, strPath As String)
        Dim fileName As String
        Try
            ' CurrentDir is computed once and then reused; if that fails, the method logs and
            ' returns before any folder is created.
            If String.IsNullOrEmpty(CurrentDir) Then
                ' CodeBase is a file URI; LocalPath turns it into a plain path before its folder is taken.
                CurrentDir = System.IO.Path.GetDirectoryName(New Uri(System.Reflection.Assembly.GetExecutingAssembly().CodeBase).LocalPath)
            End If
        Catch ex As Exception
            SubsFunc_Generic.WriteErrorLog("SessionID: " & Me.StrGUID & " -- " & Me.Ip & " -- " & "CheckBaseFiles CurentDir - " & ex.Message, False, Nothing)
            Return
        End Try
        'Preparamos el Path
        If mBolOwin Then
            fileName = CurrentDir & "\Rfc.7z"
        Else
            fileName = System.Web.HttpContext.Current.Request.PhysicalApplicationPath.ToString & "bin\Rfc.7z"
        End If

        SubsFunc_Generic.WriteDebugLog("SessionID: " & Me.StrGUID & " -- " & Me.Ip & " -- " & "Extracting File - " + fileName)
        ' CreateDirectory also creates missing parent folders and does nothing when a folder
        ' exists, so repeated calls are harmless.
        System.IO.Directory.CreateDirectory(strPath & "\Rfc\Base40")
        System.IO.Directory.CreateDirectory(strPath & "\Rfc\Base40\xslt")
        System.IO.Directory.CreateDirectory(strPath & "\Rfc\Cer")
        System.IO.Directory.CreateDirectory(strPath & "\Rfc\Docs")
        System.IO.Directory.CreateDirectory(strPath & "\Rfc\TEMP")
        System.IO.Directory.CreateDirectory(strPath & "\Rfc\Rpt")
        System.IO.Directory.CreateDirectory(Me.strBaseTmp)

        ' A failed extraction is logged but the certificate step still runs.
        If Not SubsFunc_Generic.Extract7zLocal(fileName, Me.strBaseTmp, "") Then
            SubsFunc_Generic.WriteErrorLog("SessionID: " & Me.StrGUID & " -- " & Me.Ip & " -- " & "Error extracting File - " + fileName, False, Nothing)
        End If

        'Vemos si se renueva el archivo PFX
        If bolCer Then
            Dim strArchOri As String
            Dim strArchTrg As String
            Try
                ' The pfx path is the certificate path with ".cer" replaced by ".pfx", matching the
                ' extension in any casing: "C:\Certs\Emisor.CER" becomes "C:\Certs\Emisor.pfx".
                strArchOri = Replace(mStrCertiPath.ToString, ".cer", ".pfx", 1, -1, CompareMethod.Text)
            Catch ex As Exception
                SubsFunc_Generic.WriteErrorLog("SessionID: " & Me.StrGUID & " -- " & Me.Ip & " -- " & "CheckBaseFiles Cer - " + ex.Message, False, Nothing)
                strArchOri = String.Empty
            End Try
            ' If this conversion fails, the empty target makes the copy below fail, and that
            ' failure is logged too.
            Try
                strArchTrg = Replace(Me.mFeRutCer.ToString, ".cer", ".pfx", 1, -1, CompareMethod.Text)
            Catch ex As Exception
                SubsFunc_Generic.WriteErrorLog("SessionID: " & Me.StrGUID & " -- " & Me.Ip & " -- " & "CheckBaseFiles Cer 2 - " + ex.Message, False, Nothing)
                strArchTrg = String.Empty
            End Try
            ' The pfx, key and certificate copies are attempted independently in that order; one
            ' failing does not stop the others.
            If Not IO.File.Exists(strArchTrg) Then
                Try
                    IO.File.Copy(strArchOri, strArchTrg, True)
                Catch ex As Exception
                    SubsFunc_Generic.WriteErrorLog("SessionID: " & Me.StrGUID & " -- " & Me.Ip & " -- " & "CheckBaseFiles Pfx - " + ex.Message, False, Nothing)
                End Try
            End If
            'Vemos si existe el Sello
            If Not IO.File.Exists(Me.mFeRutSel) Then
                Try
                    IO.File.Copy(mStrSelloPath, Me.mFeRutSel, True)
                Catch ex As Exception
                    SubsFunc_Generic.WriteErrorLog("SessionID: " & Me.StrGUID & " -- " & Me.Ip & " -- " & "CheckBaseFiles Sel - " + ex.Message, False, Nothing)
                End Try
            End If
            'Vemos si existe el certificado
            If Not IO.File.Exists(Me.mFeRutCer) Then
                Try
                    IO.File.Copy(mStrCertiPath, Me.mFeRutCer, True)
                Catch ex As Exception
                    SubsFunc_Generic.WriteErrorLog("SessionID: " & Me.StrGUID & " -- " & Me.Ip & " -- " & "CheckBaseFiles Cer - " + ex.Message, False, Nothing)
                End Try
            End If
        End If
    End Sub

    ''' <summary>
    ''' Asks the remote utilities service to render the PDF for a UUID and writes it to mPathPdf
    ''' &amp; mDoc &amp; ".pdf". Nothing is returned; every failure is only logged, so callers must
    ''' check that the file exists.
    ''' </summary>
    Public Sub GetPDFFromSolFac(uuid As String)
        Dim client As com.sf.ws.Utilerias.UtileriasPortTypeClient = Nothing
        Dim campos As List(Of com.sf.ws.Utilerias.CampoPersonalizado)
        Dim response As com.sf.ws.Utilerias.ResponsePDF

        ' Turns off the 100-Continue handshake process-wide, so request bodies are sent without
        ' waiting for the server's interim reply.
        System.Net.ServicePointManager.Expect100Continue = False

        Try
            client = Nothing

            ' The 11th character of mVecRfc picks the endpoint configuration. For "00000000001" it
            ' is "1", giving the HTTP endpoint. Any other value, including the empty result Mid
            ' returns for a shorter string, selects HTTPS.
            If Mid(mVecRfc, 11, 1) = "1" Then
                client = New com.sf.ws.Utilerias.UtileriasPortTypeClient("UtileriasHttpSoap11Endpoint")
            Else
                client = New com.sf.ws.Utilerias.UtileriasPortTypeClient("UtileriasHttpsSoap11Endpoint")
            End If

            ' One fixed custom field is sent with every request.
            campos = New List(Of com.sf.ws.Utilerias.CampoPersonalizado)
            Dim campo As New com.sf.ws.Utilerias.CampoPersonalizado
            campo.etiqueta = "etiqueta personalizada"
            campo.nombre = "nombre"
            campo.valor = "valor personalizado"
            campos.Add(campo)

            WriteLog("SessionID: " & Me.StrGUID & " -- " & Me.Ip & " -- " & "Conectando a solucion factible para generar pdf....", 0, Nothing)
            response = client.generarPDF(Me.mUsuPac, Me.mPswPac, uuid, campos.ToArray, True)

            ' The status is compared as the string "200"; any other status is written to both logs
            ' with the service message.
            If response.status = "200" Then
                Dim bytes As Byte() = response.pdf
                Try
                    WriteLog("SessionID: " & Me.StrGUID & " -- " & Me.Ip & " -- " & "Generando archnivo PDF de UUID: " & uuid & " - " & response.mensaje, 0, Nothing)
                    ' Paths are joined by plain concatenation, so mPathPdf must end in a
                    ' separator: "C:\Docs\" with mDoc "A123" gives "C:\Docs\A123.pdf". An existing
                    ' file is overwritten.
                    System.IO.File.WriteAllBytes(mPathPdf & mDoc & ".pdf", bytes)
                    WriteLog("SessionID: " & Me.StrGUID & " -- " & Me.Ip & " -- " & "Archivo PDF generado: " & mPathPdf & mDoc & ".pdf", 0, Nothing)
                Catch ex As Exception
                    WriteErrorLog("SessionID: " & Me.StrGUID & " -- " & Me.Ip & " -- " & "Error interno generando " & mPathPdf & mDoc & ".pdf -- " & ex.Message, False, Nothing)
                End Try
            Else
                WriteLog("SessionID: " & Me.StrGUID & " -- " & Me.Ip & " -- " & "Error al geenrar PDF de UUID: " & uuid & " - " & response.mensaje, 0, Nothing)
                WriteErrorLog("SessionID: " & Me.StrGUID & " -- " & Me.Ip & " -- " & "Error al geenrar PDF de UUID: " & uuid & " - " & response.mensaje, False, Nothing)
            End If
        Catch ex As Exception
            WriteErrorLog("SessionID: " & Me.StrGUID & " -- " & Me.Ip & " -- " & "Error general generando " & mPathPdf & mDoc & ".pdf -- " & ex.Message, False, Nothing)
        Finally
            ' Close can throw when the channel is faulted; Abort then releases it without raising
            ' again.
            If client IsNot Nothing Then
                Try
                    client.Close()
                Catch
                    client.Abort()
                End Try
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Loads the c_UsoCFDI rows flagged v40 = '1' into dtUsoCFDI, then builds idxUsoCFDI over
    ''' column 1. On error it logs and returns False, and dtUsoCFDI may already hold a new, empty
    ''' table.
    ''' </summary>
    Public Function GetUsoCFDI() As Boolean
        Try
            Dim sSelect As String
            Dim sWhere As String

            sWhere = "v40 = '1'"
            sSelect = "SELECT * FROM c_UsoCFDI WHERE " & sWhere

            ' Fill opens and closes the connection itself, and Using disposes it afterwards.
            Using cnn As New SQLite.SQLiteConnection(mStrSQLiteDataDBConnString)
                dtUsoCFDI = New DataTable()
                Dim oDA As New SQLite.SQLiteDataAdapter(sSelect, cnn)
                oDA.Fill(dtUsoCFDI)
            End Using
            idxUsoCFDI = BuildIndex(dtUsoCFDI, 1)

            Return True
        Catch ex As Exception
            WriteErrorLog("SessionID: " & Me.StrGUID & " -- " & Me.Ip & " -- " & "GetUsoCFDI - " & ex.Message, False, Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Same pattern as GetUsoCFDI for c_RegimenFiscal, filling dtRegimenFiscal and
    ''' idxRegimenFiscal.
    ''' </summary>
    Public Function GetRegimenFiscal() As Boolean
        Try
            Dim sSelect As String
            Dim sWhere As String

            sWhere = "v40 = '1'"
            sSelect = "SELECT * FROM c_RegimenFiscal WHERE " & sWhere

            Using cnn As New SQLite.SQLiteConnection(mStrSQLiteDataDBConnString)
                dtRegimenFiscal = New DataTable()
                Dim oDA As New SQLite.SQLiteDataAdapter(sSelect, cnn)
                oDA.Fill(dtRegimenFiscal)
            End Using
            idxRegimenFiscal = BuildIndex(dtRegimenFiscal, 1)

            Return True
        Catch ex As Exception
            WriteErrorLog("SessionID: " & Me.StrGUID & " -- " & Me.Ip & " -- " & "GetRegimenFiscal - " & ex.Message, False, Nothing)
            Return False
        End Try
    End Function

End Class
