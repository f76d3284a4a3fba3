' Builds the PDF for a stamped invoice and emails it with its XML. Crear_Pdf2 first loads the
' invoice lines (Leer_Factura2), stores the QR image into each row (Asignar_QRcode_a_vista), and,
' when a flag in mVecRfc is set, copies per-line tax data from davCardex. It then renders a
' Crystal Reports template to disk, or calls GetPDFFromSolFac when the template or the Crystal
' runtime is unavailable, and keeps the file as Base64 in mStr64Pdf. Enviar_Correo sends the PDF
' and XML written under mPathPdf and mPathCfd, and Grabar_Mail queues a record of a sent mail
' through Actualiza_datos.
Option Compare Text

Imports System.Data.SqlClient
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Security.Cryptography.X509Certificates
Imports Newtonsoft.Json
Imports System.IO
Imports System.Net
Imports System.Security.Cryptography
Imports System.Web.Security.AntiXss


Partial Public Class Rfc_Facturar
#Region "Genera Factura"

    ' Variables para crear pdf del sat

    ' Fin variables para crear pdf    

    'Inicio variables para envio de correo con un pdf y un xml
    'Fin variables para envio de correo con un pdf y un xml

    Public Sub Crear_Pdf2()
        Dim strRuta As String
        Dim n As Integer
        ' The order matters: Leer_Factura2 fills dasFactura and davFactura, and
        ' Asignar_QRcode_a_vista writes into those same rows before they are adjusted and bound to
        ' the report.
        Leer_Factura2()
        Asignar_QRcode_a_vista()

        'de convivencia
        mTipRel = ""
        mUuidRel = ""

        ' Reset on every call because a later step appends the export text to this value; without
        ' the reset, a second call on the same instance would repeat it.
        mTipoDeComprobante = "I  Ingreso"

        mLugExp = mLugExp2
        mMoneda = "MXN  Peso Mexicano"
        ' Runs only when character 43 of mVecRfc is "1". Each row is matched to davCardex by
        ' position, so davCardex must have at least as many rows as davFactura.
        If Microsoft.VisualBasic.Mid(mVecRfc, 43, 1) = "1" Then
            For n = 0 To davFactura.Count - 1
                decSub = davFactura(n)("aSubtotal")
                decDsc = davFactura(n)("aDsc")
                ' The discount is added back into the subtotal, e.g. aSubtotal 90 with aDsc 10 is
                ' stored as 100.
                davFactura(n)("aSubtotal") = decSub + decDsc
                decCan = davFactura(n)("aCantidad")
                decUni = davFactura(n)("aUnitario")
                ' When character 13 of mVecRfc is "1", the header discount mdecDsc is added to the
                ' unit price. Otherwise the unit price is written back unchanged.
                If Microsoft.VisualBasic.Mid(mVecRfc, 13, 1) = "1" Then
                    davFactura(n)("aUnitario") = decUni + mdecDsc
                Else
                    decDscUni = davCardex(n)("aDsc2") / decCan
                    davFactura(n)("aUnitario") = decUni
                End If
                davFactura(n)("aDesCveSat") = davCardex(n)("aDesCveSat")
                davFactura(n)("aDesUniSat") = davCardex(n)("aDesUniSat")
                'inicio version 4.0 cdfi
                davFactura(n)("aTraslados") = davCardex(n)("aTraslados")
                davFactura(n)("aBase") = davCardex(n)("aBase")
                davFactura(n)("aImpuesto") = davCardex(n)("aImpuesto")
                davFactura(n)("aTipoFactor") = davCardex(n)("aTipoFactor")
                davFactura(n)("aTasaOCuota") = davCardex(n)("aTasaOCuota")
                davFactura(n)("aImporte") = davCardex(n)("aImporte")
                davFactura(n)("aDescuento") = davCardex(n)("aDescuento")
                'fin version 4.0 cdxi

                If resico Then
                    ' The ISR retention column is only copied for RESICO invoices, matching the
                    ' RESICO template chosen below.
                    davFactura(n)("aIsrRet") = davCardex(n)("aIsrRet")
                End If

                mMoneda = "MXN  Peso Mexicano"
            Next n
        End If

        ' modDataView is the adjusted view that later becomes the report's data source through
        ' davCdx.
        modDataView = davFactura

        ' strRuta marks how far rendering got, and the catch at the end writes it into the error
        ' log.
        strRuta = "0"

        Try

            Dim crearLocalReportCrystal As Boolean
            crearLocalReportCrystal = False


            'Crystal Reports Library for .NET Framework 4 x86 (32-bit)
            'Crystal Reports Library for .NET Framework 4 x64 (64-bit)

            bolOnlinePdfCreate = False


            Dim strNombreRpt As String
            strNombreRpt = "Factura40.rpt"

            If bolIepsVersion Then
                strNombreRpt = "Factura40E.rpt"
            End If

            ' This is checked after the IEPS case, so a RESICO invoice uses the RESICO template
            ' even when bolIepsVersion is also set.
            If resico Then
                strNombreRpt = "Factura40-Resico.rpt"
            End If

            If File.Exists(mPathDocsPdv & "Rfc\rpt\" & strNombreRpt) Then

                ' The template is copied into a folder for this session (StrGUID), so the report
                ' loads from a per-session path rather than the shared RPT folder.
                strRptFactura = mPathDocsPdv & "Rfc\TEMP\" & StrGUID & "\" & "Rfc\" & "Rpt\" & strNombreRpt

                Try

                    File.Copy(mPathDocsPdv & "Rfc\RPT\" & strNombreRpt, strRptFactura, True)

                    Try
                        'verifica si existe libreria de crystal reports
                        Dim crearCrystalReportsDocument As New ReportDocument()
                        crearCrystalReportsDocument.Dispose()

                    Catch ex As Exception
                        Call WriteLog("SessionID: " & StrGUID & " -- " & Ip & " -- No se encuentran librerias de Crystal Reports instaladas, generando pdf en linea.", 0, Nothing)
                        Call WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- No se encuentran librerias de Crystal Reports instaladas, generando pdf en linea.", False, Nothing)
                        crearLocalReportCrystal = True
                    End Try

                Catch ex As Exception

                    ' If the copy fails, the path points back at the shared template for logging,
                    ' but the local report is skipped because the flag is set.
                    strRptFactura = mPathDocsPdv & "Rfc\rpt\" & strNombreRpt
                    Call WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- Error al copiar " & strNombreRpt, False, Nothing)
                    Call WriteLog("SessionID: " & StrGUID & " -- " & Ip & " -- Error al copiar " & strNombreRpt & ", generando pdf en linea.", 0, Nothing)
                    crearLocalReportCrystal = True

                End Try
            Else
                Call WriteLog("SessionID: " & StrGUID & " -- " & Ip & " -- No se encuentra archivo " & mPathDocsPdv & "Rfc\rpt\" & strNombreRpt & " para este proceso, generando pdf en linea.", 0, Nothing)
                crearLocalReportCrystal = True
            End If

            ' Local rendering and the remote fallback are alternatives. In both cases the Base64
            ' step below reads whatever file exists at mPathPdf & mDoc & ".pdf".
            If crearLocalReportCrystal Then
                GetPDFFromSolFac(mDllUUID) '12-mayo-2025
            Else

                Using lObjReporte As New ReportDocument()

                davCdx = modDataView

                strRuta = "1"
                lObjReporte.Load(strRptFactura)
                strRuta = "2"

                ' ToTable turns the view into a DataTable holding only the rows and sort the view
                ' exposes, and the report binds to that table.
                lObjReporte.SetDataSource(davCdx.ToTable)

                strRuta = "3"

                lObjReporte.SetParameterValue("NombreEmpresa", modNombreEmpresa)
                lObjReporte.SetParameterValue("DomicilioEmp", modDom.Trim & " " & modNum.Trim)
                lObjReporte.SetParameterValue("ColoniaEmp", modCol)
                lObjReporte.SetParameterValue("CiudadEmp", modCiu.Trim & ", " & modEdo.Trim)
                lObjReporte.SetParameterValue("RfcEmp", modRfc)
                lObjReporte.SetParameterValue("CpEmp", modCodPos)
                lObjReporte.SetParameterValue("PaisEmp", modPai)
                lObjReporte.SetParameterValue("MunicipioEmp", modMun)


                lObjReporte.SetParameterValue("Moneda", mMoneda)
                lObjReporte.SetParameterValue("Iva", mdecIva)
                lObjReporte.SetParameterValue("Piva", modDecPorIva)
                lObjReporte.SetParameterValue("ImporteTexto", modImpTxt)
                lObjReporte.SetParameterValue("Reimpresion", modStaRei)
                lObjReporte.SetParameterValue("Mensaje", modMensaje)
                lObjReporte.SetParameterValue("LugarExp", mLugExp)
                lObjReporte.SetParameterValue("Interes", modInteres)
                lObjReporte.SetParameterValue("Domicilio", mCliDom.Trim & " " & mCliNum.Trim)
                ' The "Colonia" and "CtaPag" parameters carry the receiver's tax regime text and
                ' the CFDI usage text, so the template's labels for these fields do not match
                ' their contents.
                lObjReporte.SetParameterValue("Colonia", mRegFiscalReceptorText)
                lObjReporte.SetParameterValue("Municipio", mCliMun)
                lObjReporte.SetParameterValue("Cp", mCliCp)
                lObjReporte.SetParameterValue("Rfc", mCliRfc)

                lObjReporte.SetParameterValue("Folio", "Versión 4.0")

                'Seteo los parametros del reporte obtenidos de la factura
                lObjReporte.SetParameterValue("Curp", mCliCurp)

                Dim strTimbradaEnDemo As String
                strTimbradaEnDemo = String.Empty
                If mBolProd = False Then
                    strTimbradaEnDemo = " -- TIMBRADA EN DEMO"
                End If


                strFolio = mFeFol.ToString
                ' The folio is left-padded with zeros to eight characters. For example, 123 gives
                ' "00000123", and in demo mode it gives "00000123  -- TIMBRADA EN DEMO". A folio
                ' longer than eight characters gives StrDup a negative count, which raises; the
                ' outer catch then falls back to GetPDFFromSolFac.
                lObjReporte.SetParameterValue("FeFolio", StrDup(8 - Len(strFolio.Trim), "0") & (strFolio & " " & strTimbradaEnDemo).Trim)
                lObjReporte.SetParameterValue("FeSerie", mFeSer)
                lObjReporte.SetParameterValue("mMail", mMail)
                lObjReporte.SetParameterValue("CveCli", mCliCve)
                lObjReporte.SetParameterValue("TimbradoPor", "Timbrado por " & mNomPac)
                lObjReporte.SetParameterValue("RegFis", mRegFis)
                lObjReporte.SetParameterValue("ForPag", mForPag)
                lObjReporte.SetParameterValue("MetPag", mMetPagWeb)
                lObjReporte.SetParameterValue("CtaPag", mUsoCfdiText)
                lObjReporte.SetParameterValue("DomExp", mDomExe.Trim & " " & mNumExe.Trim)
                lObjReporte.SetParameterValue("ColExp", mColExe.Trim)
                lObjReporte.SetParameterValue("CiuExp", mCiuExe.Trim & ", " & mEdoExe.Trim)
                lObjReporte.SetParameterValue("MunExp", mMunExe)
                lObjReporte.SetParameterValue("CpExp", mCpExe)

                ' The padding spaces place the export code after the voucher type in one report
                ' field.
                mTipoDeComprobante &= "            Exportación 01"
                lObjReporte.SetParameterValue("TipoComprobante", mTipoDeComprobante)

                lObjReporte.SetParameterValue("RfcPac", mRfcPac)
                lObjReporte.SetParameterValue("TipRel", mTipRel)
                lObjReporte.SetParameterValue("UuidRel", mUuidRel)

                ' The RESICO template takes its discount as "Dsc" plus ISR fields, and the others
                ' take "Descuento". For example, decTasaIsrResico 1.25 prints "Tasa/Cuota:
                ' 0.0125".
                If resico Then
                    lObjReporte.SetParameterValue("Dsc", mdecDsc)
                    lObjReporte.SetParameterValue("TotIsrRet", decIsrRet)
                    lObjReporte.SetParameterValue("TasaIsr", "Tasa/Cuota:  " & Format(decTasaIsrResico / 100, "#0.0000").ToString)
                    lObjReporte.SetParameterValue("ImpuestoIsr", "Impuesto:  001 ISR")
                Else
                    lObjReporte.SetParameterValue("Descuento", mdecDsc)
                End If

                'V4.0
                If bolIepsVersion Then
                    ' In the IEPS template the "Ciudad" parameter receives a fixed "0.00" instead
                    ' of the client's city and state.
                    lObjReporte.SetParameterValue("Ciudad", "0.00")
                Else
                    lObjReporte.SetParameterValue("Ciudad", mCliCiu.Trim & ", " & mCliEdo.Trim)
                End If
                'V4.0

                strRuta = "10b"

                Dim diskDestOpt As New DiskFileDestinationOptions
                Dim rtfWordOpt As New PdfRtfWordFormatOptions

                ' The PDF is written to mPathPdf & mDoc & ".pdf", the same path Enviar_Correo
                ' attaches and the Base64 step reads.
                diskDestOpt.DiskFileName = mPathPdf & mDoc & ".pdf"
                With lObjReporte.ExportOptions
                    .ExportDestinationType = ExportDestinationType.DiskFile
                    .ExportFormatType = ExportFormatType.PortableDocFormat
                    .DestinationOptions = diskDestOpt
                    .FormatOptions = rtfWordOpt
                End With

                strRuta = "10c"

                ' The printer name is set only as a print option; Export writes to the disk file
                ' configured above.
                lObjReporte.PrintOptions.PrinterName = mStrImpresorRfc

                lObjReporte.Export()

                Call WriteLog("SessionID: " & StrGUID & " -- " & Ip & " -- Archivo PDF generado " & mPathPdf & mDoc & ".pdf" & " || " & mStrImpresorRfc, 0, Nothing)

                'Por que no se puede usar el "using" aqui en este caso?
                lObjReporte.Dispose()
                strRuta = "11"
                End Using
            End If

            ' Failing to read the PDF is logged on its own, so it does not trigger the remote
            ' fallback, and mStr64Pdf keeps its previous value.
            Try
                If File.Exists(mPathPdf & mDoc & ".pdf") Then
                    Dim bytes = File.ReadAllBytes(mPathPdf & mDoc & ".pdf")
                    mStr64Pdf = Convert.ToBase64String(bytes)
                End If
            Catch exPdf64 As Exception
                Call WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- Error Crear_Pdf2 - bytesToBase64 -- " & exPdf64.Message, False, Nothing)
            End Try

        Catch ex As Exception
            ' Any failure while rendering locally, including a failed Load or Export, is logged
            ' with strRuta and then retried through GetPDFFromSolFac.
            Call WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- Error Crear_Pdf2 -- " & strRuta & " - " & strRptFactura & " -- " & ex.Message, False, Nothing)
            GetPDFFromSolFac(mDllUUID) '12-mayo-2025
        End Try

    End Sub
    Private Sub Convierte_DataView_en_Tabla()
        ' Clone copies only the schema. Then each row visible through davCdx is imported, so rows
        ' hidden by the view's filter are left out.
        datTabla = davCdx.Table.Clone
        For intI = 0 To davCdx.Count - 1
            datTabla.ImportRow(davCdx(intI).Row)
        Next intI
    End Sub

    ''' <summary>
    ''' Loads one image file and stores its bytes in the aJpg column of each tabFac row. It uses the
    ''' QR image at strQRCodeImgPath when that file exists, otherwise a fixed image under the system
    ''' drive's root.
    ''' </summary>
    Private Sub Asignar_QRcode_a_vista()
        Dim dr As DataRow

        'QR 
        Dim QrStream As FileStream = Nothing
        Dim QrBinReader As BinaryReader = Nothing

        'En cada renglon de facturas agrega codigo de barras
        For intI = 0 To davFactura.Count - 1
            ' Rows are read from tabFac by index up to davFactura.Count. This relies on davFactura
            ' still being the unfiltered default view of that table.
            dr = dasFactura.Tables("tabFac").Rows(intI)

            Try
                If File.Exists(strQRCodeImgPath) Then
                    QrStream = New FileStream(strQRCodeImgPath, FileMode.Open)
                Else
                    QrStream = New FileStream(IO.Path.GetPathRoot(Environment.SystemDirectory) & "SierraDocs\Imag\" & "sierra6-2.jpg", FileMode.Open)
                End If

                QrBinReader = New BinaryReader(QrStream)
                ' The preallocated array is replaced by the ReadBytes result, which is sized to
                ' what was actually read.
                Dim bytes As Byte() = New Byte(CInt(QrStream.Length)) {}

                bytes = QrBinReader.ReadBytes(Convert.ToInt32(QrStream.Length))

                dr("aJpg") = bytes
            Catch ex As Exception

            Finally
                ' The reader and stream are closed in Finally on every pass, so the file is
                ' released before it is reopened for the next row.
                If QrBinReader IsNot Nothing Then QrBinReader.Close()
                If QrStream IsNot Nothing Then QrStream.Close()
            End Try

        Next intI

        davFactura = New DataView
        ' The view is reset to tabFac's default view, so later steps see the rows with their
        ' images.
        davFactura = dasFactura.Tables("tabFac").DefaultView

    End Sub

    ''' <summary>
    ''' Loads the lines for invoice mintFolio and CSD key mCveRfc into table tabFac. An empty result
    ''' still yields an empty view. Errors are logged and rethrown.
    ''' </summary>
    Private Sub Leer_Factura2()
        Dim strLeer As String
        Try
            cnnBDRFCfactura.ConnectionString = mstrCnnBDRFC
            cnnBDRFCfactura.Open()

            ' The invoice number and client key are inserted into the SQL text through PreparaStr.
            strLeer = "SELECT * FROM vwRfcFactura WHERE aNumeroFactura = " & PreparaStr(CStr(mintFolio)) & " AND aCli = " & PreparaStr(mCveRfc)
            dapFactura.SelectCommand = New SqlCommand(strLeer, cnnBDRFCfactura)
            dasFactura = New DataSet
            dapFactura.Fill(dasFactura, "tabFac")
            If dasFactura IsNot Nothing AndAlso dasFactura.Tables.Count > 0 Then
                davFactura = New DataView
                davFactura = dasFactura.Tables("tabFac").DefaultView
            End If
        Catch ex As Exception
            Call WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- LeerFactura2 - " & ex.Message, False, Nothing)
            Throw
        Finally
            ' The connection is closed and disposed here whether the read succeeds or fails.
            dapFactura.Dispose()
            dasFactura.Dispose()
            cnnBDRFCfactura.Close()
            cnnBDRFCfactura.Dispose()
        End Try

    End Sub

    ''' <summary>
    ''' Sends the invoice PDF and XML from mPathPdf and mPathCfd, each attached only if the file
    ''' exists, so a missing file still sends the mail without it.
    ''' </summary>
    Public Sub Enviar_Correo()
        'enviar correo
        Dim objCorreo As New Mail.MailMessage
        Dim objEnvCorr As New Mail.SmtpClient
        Dim mPdf As String
        Dim mXml As String

        mPdf = mPathPdf & mDoc & ".pdf"
        mXml = mPathCfd & mDoc & ".xml"


        modNombreEmpresa = modNombreEmpresa.Trim

        mCliEma = mDllCorreo
        mCopia = mdllCc

        ' An mSegSmtp of 0 or any value other than 1 turns SSL on; only 1 turns it off. A
        ' non-numeric value makes CInt raise before the send's Try.
        intSsl = CInt(mSegSmtp)
        Select Case intSsl
            Case Is = 0 : bolSsl = True
            Case Is = 1 : bolSsl = False
            Case Else : bolSsl = True
        End Select

        objEnvCorr.Credentials = New System.Net.NetworkCredential(mDeEmi, mPswEmi)
        objEnvCorr.Port = CInt(mPtoSmtp)
        objEnvCorr.Host = mSvrSmtp
        objEnvCorr.EnableSsl = bolSsl

        objCorreo = New Mail.MailMessage

        With objCorreo
            .From = New System.Net.Mail.MailAddress(mDeEmi)
            ' The To address is added only when mCliEma is non-empty, and CC only when mCopia is
            ' non-empty. Either may hold text that MailAddress parsing rejects, which raises
            ' outside the Try.
            If Len(mCliEma) > 0 Then .To.Add(mCliEma)
            If Not String.IsNullOrEmpty(mCopia) Then .CC.Add(mCopia)

            .Subject = "Factura " & mDoc & " de " & modNombreEmpresa & "  " & mAsuEmi
            .Body = mMsgEmi & "  ** Se adjunta Comprobante Fiscal Digital **"

            If File.Exists(mPdf) Then
                Dim mPdfAtt As New Mail.Attachment(mPdf)
                .Attachments.Add(mPdfAtt)
            End If

            If File.Exists(mXml) Then
                Dim mXmlAtt As New Mail.Attachment(mXml)
                .Attachments.Add(mXmlAtt)
            End If
        End With

        ' When character 38 of mVecRfc is "1", a process-wide callback is installed that accepts a
        ' server certificate only when there are no policy errors. Because it lives on
        ' ServicePointManager, it stays in place for later connections too.
        If Microsoft.VisualBasic.Mid(mVecRfc, 38, 1) = "1" Then
            ServicePointManager.ServerCertificateValidationCallback = Function(sender, certificate, chain, sslPolicyErrors) sslPolicyErrors = System.Net.Security.SslPolicyErrors.None
        End If

        Try
            objEnvCorr.Send(objCorreo)
            ' bolInter is set only after a successful send. On failure the error is logged and not
            ' rethrown.
            bolInter = True
            objCorreo.Attachments.Dispose()

            Call WriteLog("SessionID: " & StrGUID & " -- " & Ip & " -- Correo enviado a: " & mCliEma, 0, Nothing)

        Catch ex As Exception
            Call WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- Error al enviar correo: " & ex.Message, False, Nothing)
        Finally
            ' Disposing the message releases the attachment file handles even when Send fails.
            objCorreo.Dispose()
            objEnvCorr.Dispose()
        End Try

    End Sub

    Private Sub Grabar_Mail()
        ' The date is stored as yyyyMMdd text, e.g. "20240105", with the status fixed to "A".
        strFechaG = Format(Today.Date, "yyyyMMdd").ToString
        strAsunto = mFac & " " & mFec & mAsuEmi
        ' The VALUES list is positional, so it must follow RfcEnv's column order: date, status,
        ' client key, name, email, subject, message.
        strFacturas = "INSERT INTO" _
                    & " RfcEnv VALUES (" _
                    & PreparaStr(strFechaG) & "," _
                    & PreparaStr("A") & "," _
                    & PreparaStr(mCliCve) & "," _
                    & PreparaStr(mCliNom) & "," _
                    & PreparaStr(mCliEma) & "," _
                    & PreparaStr(strAsunto) & "," _
                    & PreparaStr(strMensaje) & ")"
        dapFacturas.InsertCommand = New SqlCommand(strFacturas, cnnBDRFC)
        strDatos = strFacturas
        ' The statement is both set on dapFacturas.InsertCommand and copied into strDatos before
        ' Actualiza_datos runs.
        Actualiza_datos()
    End Sub

#End Region

End Class
