Option Compare Text

Imports System.IO
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Xml
Imports System.Xml.Schema
Imports System.Xml.Xsl
Imports System.Xml.XPath
Imports System.Data.SqlClient
Imports CalraRen.com.sf.ws.Cancelacion
'CFDI 4 Nuevos
Imports CalraRen.com.sf.ws.Timbrado
Imports System.Net.Http
Imports Newtonsoft.Json.Linq
Imports System.Drawing
Imports System.Drawing.Imaging
Imports Newtonsoft.Json
Imports ZXing
Imports System.Web

Partial Public Class Rfc_Facturar

    'Variables para CFDI.

    'Variables que permiten asignar valores a las etiquetas del cfdi.

    'Implementación para poder obtener el porcentaje de iva de la base de datos.

    'Declaración de variables para el metodo de 2016.

    'Declaración de variables para Lectura TXT y DLL 2014

    Public Sub FirmaCFDI40()
        Dim flgSec As String = "1"
        Try
            ' Exportable is required because ExportParameters(True) below reads the private key.
            ' flgSec records the last stage reached and is written to the error log.
            Dim objCertificado As New X509Certificate2(mcertificadoSello, mclaveCertSello, X509KeyStorageFlags.Exportable)
            flgSec = "2"
            'Verificamos el Serial Number del Certificado de Sellos.
            Dim sn As String = String.Empty
            Dim strCertSerie As String = objCertificado.GetSerialNumberString()
            ' Keeps the character at each odd zero-based index, that is, the second digit of each
            ' pair, so "3330" becomes "30". Valida40 builds NoCertificado the same way, and both
            ' must match.
            For i As Int16 = 1 To strCertSerie.Length
                If i Mod 2 = 1 Then
                    sn = sn & strCertSerie.Chars(i)
                End If
            Next
            'Colocamos el No. de Serie del Certificado de Sellos en el CFDI.
            CFDICompleto.GetElementsByTagName("Comprobante", "http://www.sat.gob.mx/cfd/4")(0).Attributes("NoCertificado").Value = sn

            'Leemos el certificado de sello como base 64.
            Dim cerBase64 As String = Convert.ToBase64String(objCertificado.Export(X509ContentType.Cert))
            'Colocamos el certificado base 64 en el CFDI.
            CFDICompleto.GetElementsByTagName("Comprobante", "http://www.sat.gob.mx/cfd/4")(0).Attributes("Certificado").Value = cerBase64

            'Generamos la Cadena Original.

            'Documento CFD valido para R7.
            Dim msInput As New MemoryStream
            Dim xtw As New XmlTextWriter(msInput, UTF8withoutBOM)
            CFDICompleto.Save(xtw)

            'Creamos el archivo XSLT para la cadena original del CFDI R7.
            Dim msOutput As New MemoryStream
            Dim xtwCadOri As New XmlTextWriter(msOutput, UTF8withoutBOM)

            Dim xslt As New XslCompiledTransform
            flgSec = "3"
            xslt.Load(xsltCadenaoriginal)
            flgSec = "4"
            ' Rewinds the stream so XPathDocument reads the saved document from the start.
            msInput.Position = 0
            'Creamos el archivo XPathDocument para la cadena original.
            Dim xpathDocCadOri As New XPathDocument(msInput)

            'Transformacion.
            xslt.Transform(xpathDocCadOri, xtwCadOri)

            'El objeto SHA1CryptoServiceProvider se usa para calcular el SHA1.
            Dim cryptoServProv As New SHA1CryptoServiceProvider

            'Colocamos el apuntador al inicio del archivo.
            msOutput.Position = 0
            'Obtenemos la clave privada del certificado.
            Dim rsaPrivKey As RSACryptoServiceProvider = CType(objCertificado.PrivateKey, RSACryptoServiceProvider)
            'Cadena original en UTF-8.
            Dim cadenaorigHtmlEnco As String = System.Text.Encoding.UTF8.GetString(msOutput.ToArray())
            ' These replacements undo the escaping XmlTextWriter applies to the transform output,
            ' so the signed bytes hold the raw characters. With Option Compare Text they match in
            ' any case, so "&AMP;" is replaced too. Valida40 repeats the same sequence, and the
            ' two must stay identical or the strings they sign will differ.
            cadenaorigHtmlEnco = Replace(cadenaorigHtmlEnco, "&amp;", "&", , , CompareMethod.Text)
            cadenaorigHtmlEnco = Replace(cadenaorigHtmlEnco, "&lt;", "<", , , CompareMethod.Text)
            cadenaorigHtmlEnco = Replace(cadenaorigHtmlEnco, "&gt;", ">", , , CompareMethod.Text)
            cadenaorigHtmlEnco = Replace(cadenaorigHtmlEnco, "&quot;", Chr(34), , , CompareMethod.Text)
            cadenaorigHtmlEnco = Replace(cadenaorigHtmlEnco, "&apos;", Chr(39), , , CompareMethod.Text)
            msOutput = New MemoryStream(System.Text.Encoding.UTF8.GetBytes(cadenaorigHtmlEnco))

            'Realizamos el firmado de la cadena original.
            'Revision de problemas con SHA1 en Windows Server 2012
            Dim selloDigital As String = Convert.ToBase64String(rsaPrivKey.SignData(msOutput.ToArray, cryptoServProv))

            'Firmado de la cadena original con SHA256.
            Try
                Dim strSello As String = String.Empty
                Dim strSigned As Byte()
                Dim btPrivateKey As Byte()
                Dim rsaRsa As RSACryptoServiceProvider
                Dim rsaCert As RSACryptoServiceProvider

                'obtener la llave privada contenida en el certificado de sellos
                rsaCert = CType(objCertificado.PrivateKey, System.Security.Cryptography.RSACryptoServiceProvider)
                rsaRsa = New System.Security.Cryptography.RSACryptoServiceProvider
                'obtener los parametros de privada y que están dentro de rsaCert
                rsaRsa.ImportParameters(rsaCert.ExportParameters(True))
                btPrivateKey = System.Text.Encoding.UTF8.GetBytes(cadenaorigHtmlEnco)
                'obtener la firma final en formato base64String
                strSigned = rsaRsa.SignData(btPrivateKey, "SHA256")
                'AQUI OBTENEMOS EL SELLO 
                strSello = System.Convert.ToBase64String(strSigned)
                selloDigital = strSello
            Catch ex As Exception
                Throw
            End Try

            CFDICompleto.GetElementsByTagName("Comprobante", "http://www.sat.gob.mx/cfd/4")(0).Attributes("Sello").Value = selloDigital
            okValida = True
            mFeCadOri = cadenaorigHtmlEnco
            mFeSelDig = selloDigital
        Catch ex As Exception
            mDllStatus = "500"
            mDllMsg = ex.Message
            okValida = False
            SubsFunc_Generic.WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- FirmaCFDI40 - flg:" & flgSec & " file:" & mcertificadoSello & " - " & ex.Message, False, Nothing)
        End Try
    End Sub

    Public Function Valida40() As Boolean
        valMsg = String.Empty

        Dim retcode As Boolean
        Dim okSello As Boolean

        'Colocamos valor inicial de bandera de sello.
        okSello = True

        validSchema = True
        'Validamos las reglas del SAT con un esquema privado para Timbrado de CFDI R7.

        Dim vHandler As ValidationEventHandler = AddressOf ValidationEventHandler40

        'Agregamos al namespace el nuevo esquema a usar.
        CFDICompleto.Schemas.Add("http://www.sat.gob.mx/cfd/4", esquemaCFDv4)

        'Cargamos el evento a usar.
        CFDICompleto.Validate(vHandler)

        'Validamos: Si hubo un error en la Validacion de esquema, se regresa Falso.
        If validSchema = False Then
            retcode = False
            Exit Function
        End If
        Dim cfdMs As New MemoryStream
        Dim xtwOri As New XmlTextWriter(cfdMs, UTF8withoutBOM)
        'Guardamos el cfdComp completo en el XmlTextWriter (xtwOri).
        CFDICompleto.Save(xtwOri)

        'Obtenemos la lista de atributos del comprobante.
        Dim xnAtributos As XmlAttributeCollection = CFDICompleto.GetElementsByTagName("Comprobante", "http://www.sat.gob.mx/cfd/4")(0).Attributes

        'Leemos el certificado de sello como base 64.
        Dim objCertificado As X509Certificate2
        Try
            objCertificado = New X509Certificate2(Convert.FromBase64String(xnAtributos("Certificado").Value))
        Catch ex As Exception
            retcode = False
            Exit Function
        End Try

        'Validamos que es el certificado de sellos y no un certificado de Firma.
        If objCertificado.HasPrivateKey = True Then
            retcode = False
            Exit Function
        End If

        'Verificamos el Serial Number del Certificado de Sellos.
        Dim sn As String = String.Empty

        Dim strCertSerie As String = objCertificado.GetSerialNumberString()
        For i As Int16 = 1 To strCertSerie.Length
            If i Mod 2 = 1 Then
                sn = sn & strCertSerie.Chars(i)
            End If
        Next

        'Validamos que el NoCertificado sea el mismo que el No. de Serie del Certificado de Sellos.
        If sn <> xnAtributos("NoCertificado").Value Then
            retcode = False
            Exit Function
        End If
        'Obtenemos la cadena original del CFD.
        Dim msOut As New MemoryStream
        Dim xtwOut As New XmlTextWriter(msOut, UTF8withoutBOM)

        'Creamos el archivo XSLT para la cadena original del CFDI R7.
        Dim xslt As New XslCompiledTransform
        xslt.Load(xsltCadenaoriginal)

        'Colocamos el apuntador al inicio del archivo.
        cfdMs.Position = 0
        'Creamos el archivo XPathDocument para la cadena original.
        Dim xmlDocCadOri As New XPathDocument(cfdMs)

        'Transformacion.
        xslt.Transform(xmlDocCadOri, xtwOut)

        msOut.Position = 0

        Dim cadenaorig As String = String.Empty
        Dim cadenaorigtemp As String = System.Text.Encoding.UTF8.GetString(msOut.ToArray())
        cadenaorig = cadenaorigtemp

        cadenaorig = Replace(cadenaorig, "&amp;", "&", , , CompareMethod.Text)
        cadenaorig = Replace(cadenaorig, "&lt;", "<", , , CompareMethod.Text)
        cadenaorig = Replace(cadenaorig, "&gt;", ">", , , CompareMethod.Text)
        cadenaorig = Replace(cadenaorig, "&quot;", Chr(34), , , CompareMethod.Text)
        cadenaorig = Replace(cadenaorig, "&apos;", Chr(39), , , CompareMethod.Text)
        msOut = New MemoryStream(System.Text.Encoding.UTF8.GetBytes(cadenaorig))

        'Verificamos la firma de la cadena original.
        Try
            Dim x5092 As New System.Security.Cryptography.X509Certificates.X509Certificate2(mcertificadoSello, mclaveCertSello, X509KeyStorageFlags.Exportable)
            Dim rsaCert As RSACryptoServiceProvider
            rsaCert = CType(x5092.PrivateKey, RSACryptoServiceProvider)
            Dim rsaRsa As RSACryptoServiceProvider
            rsaRsa = New System.Security.Cryptography.RSACryptoServiceProvider
            rsaRsa.ImportParameters(rsaCert.ExportParameters(True))
            Dim btPrivateKey As Byte()
            Dim strSigned As Byte()

            btPrivateKey = System.Text.Encoding.UTF8.GetBytes(cadenaorig)
            strSigned = Convert.FromBase64String(xnAtributos("Sello").Value)
            If rsaRsa.VerifyData(btPrivateKey, "SHA256", strSigned) = False Then
                retcode = False
                Exit Function
            End If
        Catch ex As Exception
            okSello = False
            SubsFunc_Generic.WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- " & "Valida40 - " & ex.Message, False, Nothing)
        End Try

        'Si las validaciones son exitosas, el XML esta bien.
        retcode = okSello
        Return retcode
    End Function

    Public Sub ValidationEventHandler40(ByVal sender As Object, ByVal e As ValidationEventArgs)
        Select Case e.Severity
            Case XmlSeverityType.Error
                mDllMsg = "Valida -- Error: " & e.Message
                SubsFunc_Generic.WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- " & mDllMsg, False, Nothing)
                valMsg += "Error: " & e.Message & " || "

            Case XmlSeverityType.Warning
                mDllMsg = "Valida -- Warning: " & e.Message
                SubsFunc_Generic.WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- " & mDllMsg, False, Nothing)
                valMsg += "Warning: " & e.Message & " || "
        End Select

        ' Warnings also mark the schema as invalid. valMsg collects every message separated by "
        ' || ", while mDllMsg keeps only the last one.
        validSchema = False
    End Sub

    Public Sub TimbraCFDI40()
        Dim timbrador As TimbradoPortTypeClient

        'Seleccionamos el WS de Timbrado PROD o DEMO

        If Mid(mVecRfc, 11, 1) = "1" Then
            timbrador = New TimbradoPortTypeClient(test_endpoint)
            mBolProd = False
        Else
            timbrador = New TimbradoPortTypeClient(prod_endpoint)
            mBolProd = True
        End If

        Vars.mStrTimbradoError = String.Empty
        Try
            ' The temp XML is re-encoded as UTF-8 before it is sent.
            Dim byXml As Byte() = System.Text.Encoding.UTF8.GetBytes(File.ReadAllText(cfdiXmlTemp))
            Dim resultado As CFDICertificacion = timbrador.timbrar(mUsuPac, mPswPac, byXml, False)
            'Si la estampa fue exitosa, guardamos la respuesta en los archivos físicos.
            If resultado.status = 200 Then

                ' Only a response with exactly one result is treated as stamped. Any other count
                ' is logged as an error using the top-level message.
                If resultado.resultados.Length = 1 Then
                    If resultado.resultados(0).status = 200 Then

                        CFDITimbrado.LoadXml(System.Text.Encoding.UTF8.GetString(resultado.resultados(0).cfdiTimbrado))
                        CFDITimbrado.PreserveWhitespace = False
                        CFDITimbrado.Save(cfdiXmlTimb)

                        mUuid = resultado.resultados(0).uuid
                        mQrCodeImg = Convert.ToBase64String(resultado.resultados(0).qrCode)
                        mSelloSat = resultado.resultados(0).selloSAT
                        mFecCert = CStr(resultado.resultados(0).fechaTimbrado.Value)
                        mCadOriCerSat = resultado.resultados(0).cadenaOriginal
                        mCertSat = resultado.resultados(0).certificadoSAT
                        cfdiTimTxt = System.Text.Encoding.UTF8.GetString(resultado.resultados(0).cfdiTimbrado)
                        mCliRfc = CFDITimbrado.GetElementsByTagName("cfdi:Receptor")(0).Attributes("Rfc")?.Value
                        totalCFDI = CFDITimbrado.GetElementsByTagName("cfdi:Comprobante")(0).Attributes("Total")?.Value
                        mDllFolio = CFDITimbrado.GetElementsByTagName("cfdi:Comprobante")(0).Attributes("Folio")?.Value
                        mDllSerie = CFDITimbrado.GetElementsByTagName("cfdi:Comprobante")(0).Attributes("Serie")?.Value

                        'Validamos si contiene o no Serie
                        If String.IsNullOrEmpty(mDllSerie) Then
                            mDllSerie = String.Empty
                        End If

                        mDllUUID = mUuid
                        mDllMsg = resultado.mensaje
                        ' "201" marks a successful stamp. FirmaCFDI40 and RemueveBlancos40 set
                        ' "500" on failure.
                        mDllStatus = "201"
                        ' The folio is padded to 8 digits, so "123" becomes "00000123".
                        SubsFunc_Generic.WriteLog("SessionID: " & StrGUID & " -- " & Ip & " -- " & "Factura realizada: " & mDllSerie & If(mDllFolio, String.Empty).PadLeft(8, "0"c) & " UUID:" & mDllUUID, 0, Nothing)

                        'Nueva funcionalidad para el QR Code.
                        'Convertimos el base64 a bytes.
                        Try
                            'Leemos el código QR en Base64 y lo convertimos a bytes.
                            Dim byQrCode As Byte() = Convert.FromBase64String(mQrCodeImg)

                            'Ponemos los datos en un memory stream.
                            Using msQrCode As New MemoryStream(byQrCode, 0, byQrCode.Length)

                            'Ponemos el QR code en un image.
                            Dim barCodeReader As New BarcodeReader()
                            Using barCodeBitMap As New Bitmap(msQrCode)

                            'Leemos el QR Code.
                            Dim qrResult As Result = barCodeReader.Decode(barCodeBitMap)

                            'Colocamos el valor extraído en la variable mQrcode.
                            mQrcode = qrResult.ToString()
                            End Using
                            End Using
                        Catch ex As Exception
                            mDllMsg = ex.Message
                            SubsFunc_Generic.WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- " & "TimbraCFDI40 1 - " & mDllMsg, False, Nothing)
                        End Try

                        'Nueva funcionalidad para escribir el archivo de salida QR -> strQRCodeImgPath
                        'Recuperamos código QR y ponemos en fichero de salida.
                        strQRCodeImgPath = Vars.mPathDocsPdv & "Rfc\TEMP\" & StrGUID & "\Rfc\TEMP\" & mUuid & ".jpg"
                        Try
                            ' The provider's QR bytes are written exactly as received.
                            System.IO.File.WriteAllBytes(strQRCodeImgPath, resultado.resultados(0).qrCode)
                        Catch ex As Exception
                            mDllMsg = ex.Message
                            SubsFunc_Generic.WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- " & "TimbraCFDI40 2 - " & mDllMsg, False, Nothing)
                        End Try
                        'Fin de funcionalidad para el QR Code.

                        'Recuperamos el xml timbrado CFDI 40.
                        Try
                            'Salvamos el xml a disco.
                            CFDITimbrado.Save(cfdiXmlTimb)
                            'Leemos el xml timbrado CFDI 40.
                            Try
                                If File.Exists(cfdiXmlTimb) Then
                                    Dim bytesDetalle As Byte()
                                    bytesDetalle = File.ReadAllBytes(cfdiXmlTimb)
                                    mStr64Xml = Convert.ToBase64String(bytesDetalle)
                                End If
                            Catch ex As Exception
                                SubsFunc_Generic.WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- " & "error xml-64 -- " & ex.Message, False, Nothing)
                            End Try
                        Catch ex As Exception
                            mDllMsg = ex.Message
                            SubsFunc_Generic.WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- " & "TimbraCFDI40 3 - " & mDllMsg, False, Nothing)
                        End Try

                        Try
                            ' The unstamped temp file is removed only after a successful stamp,
                            ' and a failed delete is ignored.
                            File.Delete(cfdiXmlTemp)
                        Catch ex As Exception
                        End Try

                        mBolErr = False
                    Else
                        mDllMsg = resultado.resultados(0).mensaje.ToString()
                        Vars.mStrTimbradoError = resultado.resultados(0).mensaje.ToString()
                        SubsFunc_Generic.WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- " & mDllMsg, False, Nothing)
                        mBolProcessError = True
                        mBolErr = True

                        'Vemos si nos han pedido regresar solo el código de error del timbrado
                        If Vars.mBolRfcOnlyErrorCode = 1 Then
                            If Not String.IsNullOrEmpty(Vars.mStrTimbradoError) Then
                                ' Keeps the text from "Error #CFDI" up to, but not including, the
                                ' first "]" after it. For example, "x Error #CFDI12] text" becomes
                                ' "Error #CFDI12". If either marker is missing, the full message
                                ' is left in place.
                                Dim intPosicionTipoError As Integer = Vars.mStrTimbradoError.IndexOf("Error #CFDI", StringComparison.Ordinal)
                                If intPosicionTipoError >= 0 Then
                                    Dim intPosicionAbreCorchete As Integer = Vars.mStrTimbradoError.IndexOf("]", intPosicionTipoError, StringComparison.Ordinal)
                                    If intPosicionAbreCorchete >= 0 Then
                                        Vars.mStrTimbradoError = Vars.mStrTimbradoError.Substring(intPosicionTipoError, intPosicionAbreCorchete - intPosicionTipoError)
                                    End If
                                End If
                            End If
                        End If

                    End If
                Else
                    mBolErr = True
                    mDllMsg = resultado.mensaje.ToString()
                    Vars.mStrTimbradoError = resultado.mensaje.ToString()
                    SubsFunc_Generic.WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- " & mDllMsg, False, Nothing)
                    mBolProcessError = True
                End If
            Else
                mBolErr = True
            End If
        Catch ex As Exception
            mDllMsg = "Timbrado " & ex.Message
            SubsFunc_Generic.WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- " & mDllMsg, False, Nothing)
            mBolProcessError = True
        End Try
    End Sub

    Public Sub RemueveBlancos40()
        Try
            'Leemos el xml completo para dejarlo en formato 
            '"UTF-8 SIN BOM (Byte Order Mark)". No cargamos el elemento de Timbre en el xml
            'por eso se toma sin el.
            Dim XDoc As XDocument = XDocument.Load(CFDICompleto.CreateNavigator().ReadSubtree())
            Dim XEle As XElement = XDoc.Root

            XEle = RemoveAllemptys40(XDoc.Root, True)
            CFDICompleto.Load(XEle.CreateReader())

            'Sólo se pueden insertar al xml las declaraciones xml, anotaciones de proceso, comentarios,
            'tipos de documento o elementos. Para poderlo insertar se debe hacer despues de cargar el Xml
            'en el DOM de Xml, de lo contrario sale el error : Cannot insert the specified XmlDeclaration
            'node into the XmlDocument. Esto revierte los cambios que hace XMLDocument al cargar un archivo
            'y los respeta del archivo original.

            Dim xmlDec As XmlDeclaration
            Dim xmlElm As XmlElement

            ' The declaration is inserted after Load because Load replaces the whole document
            ' content.
            xmlDec = CFDICompleto.CreateXmlDeclaration("1.0", "UTF-8", Nothing)
            xmlElm = CFDICompleto.DocumentElement

            CFDICompleto.InsertBefore(xmlDec, xmlElm)
            CFDICompleto.PreserveWhitespace = False
        Catch ex As Exception
            mDllMsg = "RemueveBlancos " & ex.Message
            SubsFunc_Generic.WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- " & mDllMsg, False, Nothing)
            mDllStatus = "500"
        End Try
    End Sub

    Private Function RemoveAllemptys40(ByVal el As XElement, Optional ByVal includeChildNodes As Boolean = False) As XElement
        Dim nAtt As Object = el.LastAttribute
        ' Walks backward and captures the previous attribute before Remove, because a removed
        ' attribute is detached from its siblings.
        While Not nAtt Is Nothing
            Dim prevAtt As Object = nAtt.PreviousAttribute
            If nAtt.Value = "" Then
                ' Sello, NoCertificado and Certificado are kept even when empty because
                ' FirmaCFDI40 fills them by assigning .Value to the existing attribute. If they
                ' were removed, Attributes("Sello") would be Nothing and signing would throw.
                If nAtt.Name.ToString().ToUpper <> "SELLO" AndAlso nAtt.Name.ToString().ToUpper <> "NOCERTIFICADO" AndAlso nAtt.Name.ToString().ToUpper <> "CERTIFICADO" Then
                    nAtt.Remove()
                End If
            End If
            nAtt = prevAtt
        End While

        If includeChildNodes Then
            ' The recursive call passes no includeChildNodes flag, so each descendant clears only
            ' its own attributes and is visited once.
            For Each ele As Object In el.Descendants
                RemoveAllemptys40(ele)
            Next
        End If
        Return el
    End Function

    Private Sub Leer_Iva()
        Try
            'Porcentaje de iva por omisión.
            decPorcIva = 16
            strIvas = "SELECT * FROM RfcIvas WHERE RfcIvas_ClaveIva = @ClaveIva"
            ' cnnBDRFCIva is not opened here, so it must already be open when this runs.
            cmdIvas = New SqlCommand(strIvas, cnnBDRFCIva)
            cmdIvas.Parameters.AddWithValue("@ClaveIva", If(strClaveIva, String.Empty))
            dapIvas.SelectCommand = New SqlCommand(strIvas, cnnBDRFCIva)
            dapIvas.SelectCommand.Parameters.AddWithValue("@ClaveIva", If(strClaveIva, String.Empty))
            darIvas = cmdIvas.ExecuteReader()
            If darIvas.HasRows AndAlso darIvas.Read() Then
                Try
                    decPorcIva = darIvas.GetDecimal(1)
                Catch ex As Exception
                    decPorcIva = 0
                End Try
            End If
        Catch ex As Exception
            SubsFunc_Generic.WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- " & "Leer_Iva - " & ex.Message, False, Nothing)
        Finally
            cmdIvas.Dispose()
            dapIvas.Dispose()
            darIvas?.Close()
        End Try
    End Sub

    Public Function Crear_QRstring() As Object
        Dim strQr As String
        Try
            ' Pads the total to 10 integer digits and 6 decimals, so "1234.5" becomes
            ' "0000001234.500000". CDbl parses using the current culture.
            total = String.Format("{0:0000000000.000000}", CDbl(totalCFDI))
            strQr = "?re=" & modRfc.ToString().ToUpper() & "&rr=" & mCliRfc.ToString().ToUpper() & "&tt=" & total & "&id=" & mUuid.ToString().ToUpper()
        Catch ex As Exception
            ' On failure the exception text is returned in place of the query string, and callers
            ' get it as the same String.
            strQr = ex.Message
        End Try
        Return strQr
    End Function

    Private Sub Asignar_variables_Receptor()
        'Rfc del receptor
        Try
            strRfc = txtrfc
        Catch ex As Exception
            strRfc = ""
        End Try
        mCliRfc = strRfc
        'Nombre
        Try
            strNom = txtNom
        Catch ex As Exception
            strNom = ""
        End Try
        mCliNom = strNom
        'Domicilio
        Try
            strDom = txtDom
        Catch ex As Exception
            strDom = ""
        End Try
        mCliDom = strDom
        'Colonia
        Try
            strCol = txtCol
        Catch ex As Exception
            strCol = ""
        End Try
        mCliCol = strCol
        'Código Postal
        Try
            strCp = txtCp
        Catch ex As Exception
            strCp = ""
        End Try
        mCliCp = strCp
        'Email
        Try
            strEma = txtEma
        Catch ex As Exception
            strEma = ""
        End Try
        mCliEma = strEma
        'Número
        Try
            strNum = txtNum
        Catch ex As Exception
            strNum = ""
        End Try
        mCliNum = strNum
        'Municipio
        Try
            strMun = txtMun
        Catch ex As Exception
            strMun = ""
        End Try
        mCliMun = strMun
        'Ciudad
        Try
            strCiu = txtCiu
        Catch ex As Exception
            strCiu = ""
        End Try
        mCliCiu = strCiu
        'Estado
        Try
            strEdo = txtEdo
        Catch ex As Exception
            strEdo = ""
        End Try
        mCliEdo = strEdo
        'País
        Try
            strPai = txtPai
        Catch ex As Exception
            strPai = ""
        End Try
        ' The country goes to the shared Vars.mCliPai rather than to an instance field.
        Vars.mCliPai = strPai
    End Sub

    Private Sub Proceso_Referencia()
        Genera_referencia()
        ' Pads to 8 digits, so 42 becomes "00000042". Longer values are not truncated.
        strReferencia = intRef.ToString().PadLeft(8, "0"c)
    End Sub

    Private Sub Genera_referencia()
        Try
            ' The connection is opened and disposed on every call.
            cnnBDRFCRef.ConnectionString = mstrCnnBDRFC
            cnnBDRFCRef.Open()
            cmdRef = New SqlCommand(strIncRef, cnnBDRFCRef)
            ' On failure the error is logged and mBolErr is set, so Facturacion stops before stamping.
            intRef = CInt(cmdRef.ExecuteScalar())
        Catch ex As Exception
            SubsFunc_Generic.WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- " & "Genera_referencia - " & ex.Message, False, Nothing)
            mBolErr = True
        Finally
            cmdRef.Dispose()
            cnnBDRFCRef.Close()
            cnnBDRFCRef.Dispose()
        End Try
    End Sub

End Class
