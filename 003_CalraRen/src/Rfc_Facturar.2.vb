' Validates a taxpayer ID and runs one invoice from receiver data to a stamped, saved and mailed
' document. Facturacion drives the steps in a fixed order: receiver fields and connection string
' first, then reference and folio, then catalog descriptions, stamping, saving, PDF, email and
' copies. The steps share class fields, and the mBolErr flag carries failure from one step to the
' next. Option Compare Text makes the = and <> string comparisons here case-insensitive.
Option Compare Text

#Region "Imports"

Imports System.Net.Mail
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Security.Cryptography
Imports System.IO
Imports Newtonsoft.Json
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Http
Imports ZXing
Imports System.Drawing
Imports System.Drawing.Text
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging

#End Region

Partial Public Class Rfc_Facturar


    Public Function RFCSearch(ByVal stRFC As String) As Boolean

        stRFC = stRFC.ToUpper

        ' IDs of 12 or 13 characters pass this length check; a 9-character value is rejected at
        ' once.
        If Len(stRFC) < 12 Then 'Para RFC de justo 12 caracteres
            mDllMsg = "RFC no valido!!"
            WriteErrorLog("SessionID: " + StrGUID + " -- " + Ip + " -- " + mDllMsg, False, Nothing)
            mBolProcessError = True
            Return False 'Sorry this is a bad RFC!!
        End If

        ' The last character must be "A" or a single digit, so an ID ending in "Z" is rejected
        ' here before any lookup.
        If Mid(stRFC, Len(stRFC), 1) <> "A" And Not IsNumeric(Mid(stRFC, Len(stRFC), 1)) Then
            mDllMsg = "RFC no valido!!"
            WriteErrorLog("SessionID: " + StrGUID + " -- " + Ip + " -- " + mDllMsg, False, Nothing)
            mBolProcessError = True
            Return False 'Sorry this is a bad RFC!!
        End If

        ' Leer_Rfc sets mExisteRfc. On success the found value in strRfc, not the parameter, is
        ' copied to mDllRFC.
        Leer_Rfc()

        If mExisteRfc = False Then
            ' Each rejection sets mDllMsg, logs it with the session ID and IP, and raises
            ' mBolProcessError.
            mDllMsg = "No se encontro cliente!!"
            WriteErrorLog("SessionID: " + StrGUID + " -- " + Ip + " -- " + mDllMsg, False, Nothing)
            mBolProcessError = True
            Return False
        Else
            mDllRFC = strRfc
            Return True
        End If

    End Function

    ''' <summary>
    ''' Returns False only when the reference or folio cannot be taken or creating and stamping
    ''' fails. A failed email or copy still returns True.
    ''' </summary>
    Public Function Facturacion(ByVal ticket As String) As Boolean

        ' The receiver fields are set first, and the connection string is built before any step
        ' that saves data.
        Asignar_variables_Receptor()
        Asignar_ConexionBD()

        mBolErr = False

        If mBolErr Then
            mDllStatus = "500"
            mDllMsg = "Error al grabar RFC..."
            WriteErrorLog("SessionID: " + StrGUID + " -- " + Ip + " -- " + mDllMsg, False, Nothing)
            Return False
        End If

        mBolErr = False

        ' Both steps run before the check below, so either one can set mBolErr and stop the
        ' invoice.
        Proceso_Referencia()
        Generar_FolioAntesDeTimbrar()

        ' A failed reference or folio number stops the invoice before it is stamped.
        If mBolErr Then
            mDllStatus = "500"
            mDllMsg = "Error al generar folio..."
            WriteErrorLog("SessionID: " + StrGUID + " -- " + Ip + " -- " + mDllMsg, False, Nothing)
            Return False
        End If

        If GetUsoCFDI() Then
            ' Column 2 of the catalog row holds the description. A missing key leaves it empty, so
            ' the text becomes the key plus a trailing space, for example "G03 ".
            If idxUsoCFDI.TryGetValue(mStrUsoCFDICve, rwPlu) Then
                mStrUsoCFDIDesc = rwPlu(2)
            Else
                mStrUsoCFDIDesc = String.Empty
            End If
        End If

        mUsoCfdi = mStrUsoCFDICve 'Para evitar el cambio en DLL de facturación Web.
        mUsoCfdiText = mStrUsoCFDICve + " " + mStrUsoCFDIDesc

        mRegFiscalReceptor = mRegFiscalReceptor
        Dim strDescRegFiscal As String = String.Empty
        If GetRegimenFiscal() Then
            If idxRegimenFiscal.TryGetValue(mRegFiscalReceptor, rwPlu) Then
                strDescRegFiscal = rwPlu(2)
            Else
                strDescRegFiscal = String.Empty
            End If
        End If

        mRegFiscalReceptorText = mRegFiscalReceptor + " " + strDescRegFiscal

        ' resico becomes True only when modRfc trims to 13 characters, the client ID trims to 12,
        ' and mRegFis is "626". Nothing here sets it back to False.
        If modRfc.Trim.Length = 13 And mCliRfc.Trim.Length = 12 And mRegFis = "626" Then
            resico = True
        End If

        ' Success is read only from mBolErr after this call.
        Crear_Factura_y_Timbrar()

        If mBolErr = False Then

            Asignar_MetPag()

            Grabar_factura()

            Grabar_cardex()

            ' The tax analysis reads mStrBDRfcConn, so it must receive the yearly connection
            ' string before GrabarAnalisisImpuestos runs.
            mStrBDRfcConn = mstrCnnBDRFC   'Conexion de BD

            GrabarAnalisisImpuestos(strDocXml, False, False, "")

            ' Flag "1" at position 43 of mVecRfc switches the PDF fields to the second regime and
            ' payment data. In both branches mLugExp moves to mLugExp2 and is replaced by
            ' modCodPos.
            If Mid(mVecRfc, 43, 1) = "1" Then
                mRegFis = mRegFis2
                Asignar_MetPag()
                mForPag = mMetPagDes
                mMetPagWeb = mMetPag2
                mCtaPag = mStrUsoCFDICve + " - " + mStrUsoCFDIDesc
                mLugExp2 = mLugExp
                mLugExp = modCodPos
                mUsoCfdi = mStrUsoCFDICve
            Else
                mCtaPag = "G03" 'Observacion
                mLugExp2 = mLugExp
                mLugExp = modCodPos
                mRfcPac = "" 'Pac que cancela
            End If

            ' The PDF is built only after the fields above are set, because it reads them.
            Crear_Pdf2()

            ' This default stays when Enviar_Correo throws. bolInter then picks the message for a
            ' completed send, and an exception only changes mDllMsg.
            strMensaje = "No se envió correo.  Revise su email - Web."

            Try
                Enviar_Correo()

                If Not bolInter Then
                    strMensaje = "No se envió correo.  Error en internet - Web."
                Else
                    strMensaje = "Documento PDF y XML enviado - Web."
                End If

            Catch ex As Exception
                mDllMsg = "No se envió correo.  Revise su email - Web."
            End Try

            ' The mail record is saved whatever the outcome of the send.
            Grabar_Mail()

            ' Documents are copied only when Valida_Nota returns False.
            If Valida_Nota() = False Then
                Copiar_Docs()

                If mbolErrCop = False Then

                End If
            End If
        Else

            ' Unless position 35 of mVecRfc is "1", the folio taken earlier is recorded as not
            ' stamped.
            If Mid(mVecRfc, 35, 1) <> "1" Then
                Registrar_FolioNoTimbrado()
            End If

            mDllMsg = "Error al generar factura..."
            WriteErrorLog("SessionID: " + StrGUID + " -- " + Ip + " -- " + mDllMsg, False, Nothing)

            Try
                ' The temp folder is removed with all its contents. A failed delete is logged and
                ' does not change the return value.
                Directory.Delete(strBaseTmp, True)
            Catch ex As Exception
                WriteErrorLog("SessionID: " + StrGUID + " -- " + Ip + " -- Delete BaseTmp folder - " + ex.Message, False, Nothing)
            End Try

            Return False

        End If

        ' The images are removed before the temp folder is deleted.
        Borrar_jpg()

        Try
            Directory.Delete(strBaseTmp, True)
        Catch ex As Exception
            WriteErrorLog("SessionID: " + StrGUID + " -- " + Ip + " -- Delete BaseTmp folder - " + ex.Message, False, Nothing)
        End Try

        Return True

    End Function

    ''' <summary>
    ''' Builds a connection to a database chosen by license and current year: "BDRfc_", the license
    ''' key, "_" and the four-digit year. When the year changes, the string points to a new
    ''' database. Pooling is off and the timeout comes from mIntSQLTimeOut.
    ''' </summary>
    Private Sub Asignar_ConexionBD()
        modAno = Today.Year

        strBDRFC = "BDRfc_" & modClaveLicencia & "_" & modAno

        mstrCnnBDRFC = "Data Source=" & mstrSvrSql &
            ";User ID=sa;Password=" & mstrPswSql &
            ";Initial Catalog=" & strBDRFC &
            ";POOLING=FALSE;Connection Timeout=" & mIntSQLTimeOut

    End Sub

    ''' <summary>
    ''' Creates the document folder tree under the root of the system drive. CreateDirectory does
    ''' nothing for folders that already exist, so repeated calls are harmless. The year subfolders
    ''' use modAno, which Asignar_ConexionBD sets.
    ''' </summary>
    Private Sub Verificar_carpeta()

        strDestino = Path.GetPathRoot(Environment.SystemDirectory & "/") & "BDrive"
        System.IO.Directory.CreateDirectory(strDestino)

        strDestino = Path.GetPathRoot(Environment.SystemDirectory & "/") & "BDrive\Zback"
        System.IO.Directory.CreateDirectory(strDestino)

        strDestino = Path.GetPathRoot(Environment.SystemDirectory & "/") & "SierraDocs"
        System.IO.Directory.CreateDirectory(strDestino)

        strDestino = Path.GetPathRoot(Environment.SystemDirectory & "/") & "SierraDocs\FE"
        System.IO.Directory.CreateDirectory(strDestino)

        strDestino = Path.GetPathRoot(Environment.SystemDirectory & "/") & "SierraDocs\FE\Ventas"
        System.IO.Directory.CreateDirectory(strDestino)

        strDestino = Path.GetPathRoot(Environment.SystemDirectory & "/") & "SierraDocs\FE\Ventas\Cer"
        System.IO.Directory.CreateDirectory(strDestino)

        strDestino = Path.GetPathRoot(Environment.SystemDirectory & "/") & "SierraDocs\FE\Ventas\Cfd"
        System.IO.Directory.CreateDirectory(strDestino)

        strDestino = Path.GetPathRoot(Environment.SystemDirectory & "/") & "SierraDocs\FE\Ventas\Pdf"
        System.IO.Directory.CreateDirectory(strDestino)

        strDestino = Path.GetPathRoot(Environment.SystemDirectory & "/") & "SierraDocs\FE\Ventas\Cfd\" & modAno
        System.IO.Directory.CreateDirectory(strDestino)

        strDestino = Path.GetPathRoot(Environment.SystemDirectory & "/") & "SierraDocs\FE\Ventas\Pdf\" & modAno
        System.IO.Directory.CreateDirectory(strDestino)

        strDestino = Path.GetPathRoot(Environment.SystemDirectory & "/") & "SierraDocs\WSDL_Pdv"
        strDestino = mPathDocsPdv
        System.IO.Directory.CreateDirectory(strDestino)

        strDestino = Path.GetPathRoot(Environment.SystemDirectory & "/") & "SierraDocs\WSDL_Pdv\TEMP"
        ' mPathDocsPdv is joined without a separator, so it must end in one for these folders to
        ' land inside it.
        strDestino = mPathDocsPdv & "Rfc\TEMP"
        System.IO.Directory.CreateDirectory(strDestino)

        strDestino = Path.GetPathRoot(Environment.SystemDirectory & "/") & "SierraDocs\WSDL_Pdv\LOGS"
        strDestino = mPathDocsPdv & "Logs"
        System.IO.Directory.CreateDirectory(strDestino)

        strDestino = Path.GetPathRoot(Environment.SystemDirectory & "/") & "SierraDocs\WSDL_Pdv\Docs"
        strDestino = mPathDocsPdv & "Rfc\Docs"
        System.IO.Directory.CreateDirectory(strDestino)

    End Sub

End Class
