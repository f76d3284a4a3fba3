Option Compare Text

Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Xml
Imports Newtonsoft.Json.Linq
Imports CalraRen.DataReaderExtensions

Partial Public Class Rfc_Facturar

    ''' <summary>
    ''' Looks up the concept whose key equals modClaveFacManual and loads its description (column 1)
    ''' into strDesX and its unit (column 3) into strUniX. If no row matches, both keep their
    ''' earlier values. Any failure while opening or querying is swallowed with no log and no
    ''' mBolErr.
    ''' </summary>
    Private Sub Leer_Concepto2()
        Try
            ' The shared connection is opened here and closed in Finally. It must be closed on
            ' entry, because Open on an already open SqlConnection throws, and the outer Catch
            ' would swallow that.
            cnnBDRFC.ConnectionString = mstrCnnBDRFC
            cnnBDRFC.Open()
            strConceptos = "SELECT * FROM rfcConceptos WHERE rfcConceptos_ClaveConcepto = " & PreparaStr(modClaveFacManual)
            cmdConceptos = New SqlClient.SqlCommand(strConceptos, cnnBDRFC)
            dapConceptos.SelectCommand = New SqlClient.SqlCommand(strConceptos, cnnBDRFC)
            darConceptos = cmdConceptos.ExecuteReader
            If darConceptos.HasRows Then
                ' Only the first matching row is read, so any further rows with the same key are
                ' ignored.
                If darConceptos.Read Then
                    Try
                        strDesX = darConceptos.ReadStringOrEmpty(1, "").Trim
                    Catch ex As Exception
                        strDesX = ""
                    End Try
                    Try
                        strUniX = darConceptos.ReadStringOrEmpty(3, "").Trim
                    Catch ex As Exception
                        ' The "PZA" unit is used only when the read throws. Otherwise whatever
                        ' ReadStringOrEmpty returns is kept.
                        strUniX = "PZA"
                    End Try
                End If
            End If
        Catch ex As Exception
        Finally
            cmdConceptos.Dispose()
            dapConceptos.Dispose()
            darConceptos.Close()
            cnnBDRFC.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Loads the client whose RfcClientes_ClaveRfc equals the upper-cased mDllRFC, copying columns
    ''' by ordinal into the str* and txt* fields. mExisteRfc becomes True only when a row was read.
    ''' Grabar_Rfc relies on that flag to choose between INSERT and UPDATE, and it uses mCveRfc
    ''' (column 0) as the UPDATE key.
    ''' </summary>
    Private Sub Leer_Rfc()
        ' Connection setup runs outside the Try, so a failure there is neither logged nor flagged
        ' by this method.
        Asignar_ConexionBD()
        Try
            ' The flag is reset before the query, so a missing row or an exception leaves it
            ' False.
            mExisteRfc = False
            cnnBDRFC.Open()
            strClientes = "SELECT * FROM RfcClientes WHERE RfcClientes_ClaveRfc = " & PreparaStr(mDllRFC.ToUpper)
            cmdClientes = New SqlClient.SqlCommand(strClientes, cnnBDRFC)
            dapClientes.SelectCommand = New SqlClient.SqlCommand(strClientes, cnnBDRFC)
            darClientes = cmdClientes.ExecuteReader
            If darClientes.HasRows Then
                If darClientes.Read Then
                    Try
                        mCveRfc = darClientes.ReadStringOrEmpty(0, "").Trim
                    Catch ex As Exception
                        mCveRfc = ""
                    End Try
                    ' Keys, names and address parts are upper-cased and e-mails are lower-cased.
                    ' The postal code and street number are kept as stored.
                    mCveRfc = mCveRfc.ToUpper
                    mDllRFC = mDllRFC.ToUpper
                    Try
                        strRfc = mDllRFC.Trim
                    Catch ex As Exception
                        strRfc = ""
                    End Try
                    ' txtrfc comes from the requested RFC, not from a database column.
                    txtrfc = strRfc
                    Try
                        mCliCurp = darClientes.ReadStringOrEmpty(2, "").Trim
                    Catch ex As Exception
                        mCliCurp = ""
                    End Try
                    mCliCurp = mCliCurp.ToUpper
                    Try
                        strNom = darClientes.ReadStringOrEmpty(3, "").Trim
                    Catch ex As Exception
                        strNom = ""
                    End Try
                    strNom = strNom.ToUpper
                    txtNom = strNom
                    mDllNombre = strNom
                    Try
                        strDom = darClientes.ReadStringOrEmpty(4, "").Trim
                    Catch ex As Exception
                        strDom = ""
                    End Try
                    strDom = strDom.ToUpper
                    txtDom = strDom
                    Try
                        strCol = darClientes.ReadStringOrEmpty(5, "").Trim
                    Catch ex As Exception
                        strCol = ""
                    End Try
                    strCol = strCol.ToUpper
                    txtCol = strCol
                    Try
                        strCp = darClientes.ReadStringOrEmpty(6, "").Trim
                    Catch ex As Exception
                        strCp = ""
                    End Try
                    txtCp = strCp
                    ' The postal code also serves as the receiver's fiscal domicile.
                    mDomFiscalReceptor = strCp
                    Try
                        mCliFol = darClientes.ReadStringOrEmpty(10, "").Trim
                    Catch ex As Exception
                        mCliFol = ""
                    End Try

                    Try
                        strEma = darClientes.ReadStringOrEmpty(14, "").Trim     'RfcClientes_Email
                    Catch ex As Exception
                        strEma = ""
                    End Try
                    strEma = strEma.ToLower
                    txtEma = strEma
                    ' When bolBuscaRFC is False, the e-mail shown is the one passed in through
                    ' mDllCorreo. strEma still holds the stored address, which Grabar_Rfc later
                    ' writes back.
                    If Not bolBuscaRFC Then
                        txtEma = mDllCorreo
                    End If
                    Try
                        strNum = darClientes.ReadStringOrEmpty(15, "").Trim
                    Catch ex As Exception
                        strNum = ""
                    End Try
                    txtNum = strNum
                    Try
                        strMun = darClientes.ReadStringOrEmpty(16, "").Trim
                    Catch ex As Exception
                        strMun = ""
                    End Try
                    strMun = strMun.ToUpper

                    txtMun = strMun
                    Try
                        strEma2 = darClientes.ReadStringOrEmpty(17, "").Trim
                    Catch ex As Exception
                        strEma2 = ""
                    End Try
                    ' strEma2 is read and lower-cased but is not copied to any txt field here.
                    strEma2 = strEma2.ToLower
                    Try
                        strCiu = darClientes.ReadStringOrEmpty(19, "").Trim  'RfcClientes_Ciudad
                    Catch ex As Exception
                        strCiu = ""
                    End Try
                    strCiu = strCiu.ToUpper
                    txtCiu = strCiu
                    Try
                        strEdo = darClientes.ReadStringOrEmpty(20, "").Trim   'RfcClientes_Estado
                    Catch ex As Exception
                        strEdo = ""

                    End Try
                    strEdo = strEdo.ToUpper
                    txtEdo = strEdo
                    Try
                        strPai = darClientes.ReadStringOrEmpty(21, "").Trim   'RfcClientes_Pais
                    Catch ex As Exception
                        strPai = ""
                    End Try
                    strPai = strPai.ToUpper
                    txtPai = strPai
                    Try
                        ' These two columns use GetString, which throws on DBNull or a non-string
                        ' value. A NULL regime therefore becomes "601", and a NULL column 18
                        ' becomes "100".
                        mRegFiscalReceptor = darClientes.GetString(26).Trim
                    Catch ex As Exception
                        mRegFiscalReceptor = "601"
                    End Try
                    Try
                        strAddenda = darClientes.GetString(18).Trim
                    Catch ex As Exception
                        strAddenda = "100"
                    End Try
                    ' Reached only after a row was read and every column was copied, each with its
                    ' own fallback.
                    mExisteRfc = True
                End If
            End If
        Catch ex As Exception
            WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- Error en Leer_Rfc - " & ex.Message, , ex)
            ' On a connection or query failure mBolErr is raised and mExisteRfc stays False.
            mBolErr = True
        Finally
            dapClientes.Dispose()
            ' The reader is null-checked because Open or ExecuteReader may have thrown before this
            ' call assigned it.
            If darClientes IsNot Nothing Then darClientes.Close()
            cnnBDRFC.Close()
        End Try
    End Sub


    ''' <summary>
    ''' Returns True when no invoice of type "F" exists for the note's folio, so invoicing may go
    ''' ahead. Returns False when such an invoice exists or the lookup fails. For an existing
    ''' invoice it fills the UUID, series, folio, date and receiver name. It then rebuilds the
    ''' stored file name and loads the PDF and XML as Base64 into mStr64Pdf and mStr64Xml.
    ''' </summary>
    Private Function Verifica_Nota(stNota As String) As Boolean
        ' Only the last 13 characters count, and the folio is their first six. Example:
        ' "ABC1234567890123" (16 chars) becomes "1234567890123", giving folio 123456. The note
        ' needs at least six characters, since Substring(0, 6) sits outside any Try.
        If stNota.Length > 13 Then
            stNota = stNota.Substring(stNota.Length - 13)
        End If
        WriteLog("SessionID: " & StrGUID & " -- " & Ip & " -- Verifica_Nota - Busqueda de nota: " & stNota)
        mFolX = stNota
        mFolX = stNota.Substring(0, 6)
        Try
            intFolNotaX = CInt(mFolX)
        Catch ex As Exception
            ' A non-numeric prefix turns into folio 0, and the query then searches for folio "0".
            intFolNotaX = 0
        End Try
        Try
            cnnBDRFC.ConnectionString = mstrCnnBDRFC
            cnnBDRFC.Open()
            ' Ordering by aFactura makes the first row read the lowest invoice number when one
            ' note has several invoices.
            strCdx = "SELECT * FROM vwRfcFacturas WHERE aTipo = " & PreparaStr("F") & " AND aFolioNota = " & PreparaStr(CStr(intFolNotaX)) & " ORDER BY aFactura"
            cmdCdx = New SqlClient.SqlCommand(strCdx, cnnBDRFC)
            dapCdx.SelectCommand = New SqlClient.SqlCommand(strCdx, cnnBDRFC)
            darCdx = cmdCdx.ExecuteReader
            If darCdx.HasRows Then
                If darCdx.Read Then
                    ' View columns are read by ordinal: 47 is the UUID, 24 the series, 0 the
                    ' invoice number, 1 the date and 3 the receiver name.
                    mDllUUID = darCdx(47).ToString.Trim
                    mDllSerie = darCdx(24).ToString.Trim
                    mDllFolio = darCdx(0).ToString.Trim
                    Dim FechaFactura As Date
                    FechaFactura = CDate(darCdx(1))
                    mDllMsg = FechaFactura.ToString("dd-MM-yyyy").Trim
                    mDllStatus = darCdx(3).ToString.Trim
                    ' mDllNombre keeps the raw name. The copy in mDllStatus is passed through
                    ' Elimina_caracteres by swapping it into mCli, and mCli's previous value is
                    ' restored afterwards.
                    mDllNombre = mDllStatus
                    Dim rString As String = mCli
                    mCli = mDllStatus
                    Elimina_caracteres()
                    mDllStatus = mCli
                    mCli = rString
                    ' Example: series "A" and folio "123" give "A00000123", then a space, the date
                    ' as dd-MM-yyyy, a space and the cleaned name. The same base name is looked up
                    ' under mPathPdf with ".pdf" and under mPathCfd with ".xml".
                    mStrXmlPdfFileName = mDllSerie.Trim & mDllFolio.PadLeft(8, "0"c).Trim & " " & mDllMsg & " " & mDllStatus
                    ' ************************ convertir pdf a bytes Inc 06-08-2021
                    Try
                        ' A missing or unreadable file is only logged. The Base64 field keeps its
                        ' previous value and the function still returns False.
                        If File.Exists(mPathPdf & mStrXmlPdfFileName & ".pdf") Then
                            Dim bytes() As Byte = File.ReadAllBytes(mPathPdf & mStrXmlPdfFileName & ".pdf")
                            mStr64Pdf = Convert.ToBase64String(bytes)
                        Else
                            WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- Archivo " & mPathPdf & mStrXmlPdfFileName & ".pdf no se encontro!")
                        End If
                    Catch ex As Exception
                        WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- error pdf-bytes 1 ya fact -- " & ex.Message)
                    End Try
                    ' ************************ convertir xml a bytes Inc 06-08-2021
                    Try
                        If File.Exists(mPathCfd & mStrXmlPdfFileName & ".xml") Then
                            Dim bytesXml() As Byte = File.ReadAllBytes(mPathCfd & mStrXmlPdfFileName & ".xml")
                            mStr64Xml = Convert.ToBase64String(bytesXml)
                        Else
                            WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- Archivo " & mPathCfd & mStrXmlPdfFileName & ".xml no se encontro!")
                        End If
                    Catch ex As Exception
                        WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- error xml-bytes 1 ya fact -- " & ex.Message)
                    End Try
                    Finalizar_Rfc()
                    Return False
                End If
                Finalizar_Rfc()
                Return False
            End If

            ' No invoice row exists for this folio, so True lets the caller continue with
            ' invoicing.
            Finalizar_Rfc()
            Return True

        Catch ex As Exception
            WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- Error en Verifica_Nota - " & ex.Message, , ex)
            mBolErr = True
            Finalizar_Rfc()
            Return False
        Finally
            Finalizar_Rfc()
        End Try

    End Function

    ''' <summary>
    ''' Saves the client data held in the str* fields. When Leer_Rfc found no row, it picks a free
    ''' five-digit client key and INSERTs a new row; otherwise it UPDATEs the row keyed by mCveRfc.
    ''' The statement text goes through strDatos to Actualiza_datos, and failures set mBolErr.
    ''' </summary>
    Private Sub Grabar_Rfc()
        If Not mExisteRfc Then
            mCliCurp = ""
            mCliFol = ""
            ' A 13-character RFC gives type "1"; a 12-character RFC or any other length gives "0".
            Select Case Len(mDllRFC)
                Case 12
                    strTip = "0"
                Case 13
                    strTip = "1"
                Case Else
                    strTip = "0"
            End Select
            intKont = 0
            ' Makes up to six attempts (intKont 0 to 5), each after a random 100–999 ms pause.
            ' Each attempt rechecks the chosen key on a fresh connection so a key taken in the
            ' meantime is caught. If the key is still taken on the attempt where intKont is 5, the
            ' method stops with mBolErr set and nothing is inserted.
            Do
                intNumAle = NumAle.Next(100, 1000)
                System.Threading.Thread.Sleep(intNumAle)
                Asignar_mCveRfc()
                ' bolExisteCli carries over from Asignar_mCveRfc's last Existe_Cli. It is True
                ' when no free key was found, in which case the recheck is skipped.
                If Not bolExisteCli Then
                    strClave = mCveRfc
                    cnnBDRFCCli.ConnectionString = mstrCnnBDRFC
                    cnnBDRFCCli.Open()
                    Existe_Cli()
                    cnnBDRFCCli.Close()
                    cnnBDRFCCli.Dispose()
                    If Not bolExisteCli Then
                        mBolErr = False
                        Exit Do
                    Else
                        If intKont = 5 Then
                            mBolErr = True
                            Exit Sub
                        End If
                    End If
                End If
                intKont = intKont + 1
            Loop Until intKont > 5
            Try
                ' Values are positional, so their order must match the RfcClientes column order.
                ' The fixed "WEB" and "1" and the empty strings fill columns this form does not
                ' collect.
                strClientes = "INSERT INTO RfcClientes VALUES (" & PreparaStr(mCveRfc) & "," & PreparaStr(strRfc) & "," & PreparaStr("") & "," & PreparaStr(strNom) & "," & PreparaStr(strDom) & "," & PreparaStr(strCol) & "," & PreparaStr(strCp) & "," & PreparaStr("") & "," & PreparaStr("") & "," & PreparaStr("WEB") &
                "," & PreparaStr("") & "," & PreparaStr(strTip) & "," & PreparaStr("1") & "," & PreparaStr("") & "," & PreparaStr(strEma) & "," & PreparaStr(strNum) & "," & PreparaStr(strMun) & "," & PreparaStr("") & "," & PreparaStr("") & "," & PreparaStr(strCiu) & "," & PreparaStr(strEdo) & "," & PreparaStr(strPai) & "," & PreparaStr("") & "," & PreparaStr("") & "," & PreparaStr("") & "," & PreparaStr("") & ")"
                dapClientes.InsertCommand = New SqlClient.SqlCommand(strClientes, cnnBDRFC)
                strDatos = strClientes
                Actualiza_datos()
            Catch ex As Exception
                mBolErr = True
            Finally
                dapClientes.Dispose()
            End Try
        Else
            Try
                ' The row is located by RfcClientes_Cli = mCveRfc, the key Leer_Rfc read from
                ' column 0. The RFC column itself is rewritten from strRfc.
                strClientes = "UPDATE RfcClientes SET RfcClientes_ClaveRfc = " & PreparaStr(strRfc) & " ,RfcClientes_Nombre = " & PreparaStr(strNom) & " ,RfcClientes_Domicilio = " & PreparaStr(strDom) & " ,RfcClientes_Colonia = " & PreparaStr(strCol) & " ,RfcClientes_Cp = " & PreparaStr(strCp) & " ,RfcClientes_Email = " & PreparaStr(strEma) & " ,RfcClientes_Num = " & PreparaStr(strNum) & " ,RfcClientes_Mun = " & PreparaStr(strMun) & " ,RfcClientes_Ciudad = " & PreparaStr(strCiu) & " ,RfcClientes_Estado = " & PreparaStr(strEdo) & " ,RfcClientes_Pais = " & PreparaStr(strPai) & " WHERE RfcClientes_Cli = " & PreparaStr(mCveRfc)
                dapClientes.UpdateCommand = New SqlClient.SqlCommand(strClientes, cnnBDRFC)
                strDatos = strClientes
                Actualiza_datos()
            Catch ex As Exception
                mBolErr = True
            Finally
                dapClientes.Dispose()
            End Try
        End If
    End Sub


    ''' <summary>
    ''' Scans keys upward from 1, or from mUltCli + 1 when flagged in mVecRfc, and stores the first
    ''' key with no row in mCveRfc. If every key up to 99999 is taken, mCveRfc is left unchanged.
    ''' </summary>
    Private Sub Asignar_mCveRfc()
        cnnBDRFCCli.ConnectionString = mstrCnnBDRFC
        cnnBDRFCCli.Open()
        intNumIni = 1
        ' Mid is 1-based, so this tests the 29th character of mVecRfc.
        If Mid(mVecRfc, 29, 1) = "1" Then
            intNumIni = mUltCli + 1
        End If
        For intI = intNumIni To 99999


            ' Pads to five digits: 7 gives StrDup(4) + "7" = "00007", and 12345 gives StrDup(0) +
            ' "12345" = "12345".
            strClave = StrDup(5 - Len(intI.ToString.Trim), "0") & intI.ToString.Trim
            ' Each probe is a separate SELECT on cnnBDRFCCli, which must already be open as done
            ' above.
            Existe_Cli()
            If Not bolExisteCli Then
                mCveRfc = strClave
                cnnBDRFCCli.Close()
                cnnBDRFCCli.Dispose()
                Exit Sub
            End If
        Next intI
        cnnBDRFCCli.Close()
        cnnBDRFCCli.Dispose()
    End Sub

    ''' <summary>
    ''' Sets bolExisteCli according to whether any row has RfcClientes_Cli equal to strClave, using
    ''' the already open cnnBDRFCCli. A query error counts as "exists", so callers treat that key as
    ''' unusable and move on.
    ''' </summary>
    Private Sub Existe_Cli()
        Try
            bolExisteCli = False
            strCli = "SELECT * FROM RfcClientes WHERE RfcClientes_Cli = " & PreparaStr(strClave)
            cmdCli = New SqlClient.SqlCommand(strCli, cnnBDRFCCli)
            dapCli.SelectCommand = New SqlClient.SqlCommand(strCli, cnnBDRFCCli)
            darCli = cmdCli.ExecuteReader
            If darCli.HasRows Then
                bolExisteCli = True
            End If
        Catch ex As Exception
            WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- Error en Existe_Cli - " & ex.Message, , ex)
            bolExisteCli = True
        Finally
            cmdCli.Dispose()
            dapCli.Dispose()
            ' The reader must be closed before the next Existe_Cli on the same connection, because
            ' one SqlConnection allows only one open reader unless MARS is enabled.
            darCli.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Runs whatever statement is in strDatos on cnnBDRFC, so callers must set strDatos first. It
    ''' serves both the client INSERT and the UPDATE, and the affected row count is not checked.
    ''' </summary>
    Private Sub Actualiza_datos()
        Try
            cnnBDRFC.ConnectionString = mstrCnnBDRFC
            cnnBDRFC.Open()
            cmdDatos = New SqlClient.SqlCommand(strDatos, cnnBDRFC)
            cmdDatos.ExecuteNonQuery()
        Catch ex As Exception
            WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- Error en Actualiza_datos - " & ex.Message, , ex)
            mBolErr = True
        Finally
            cmdDatos.Dispose()
            cnnBDRFC.Close()
        End Try
    End Sub

    Private Sub Generar_FolioAntesDeTimbrar()

        ' The resulting folio is left in mintFolio, with mBolErr set if it could not be obtained.
        Genera_FolioInterno()      ''Obtiene el Folio para Generar el Xml

    End Sub

    Private Sub Generar_FolioDespuesDeTimbrar()

    End Sub

    ''' <summary>
    ''' Runs the statement in strIncFolio, which must be set beforehand, and takes the first column
    ''' of the first row as the new internal folio. The value is stored in both intFolio and
    ''' mintFolio. An empty result comes back as Nothing, which CInt turns into 0. A DBNull or
    ''' non-numeric value throws, sets mBolErr and leaves mintFolio unchanged.
    ''' </summary>
    Private Sub Genera_FolioInterno()

        Try
            cnnBDRFCfolio.ConnectionString = mstrCnnBDRFC
            cnnBDRFCfolio.Open()
            cmdFolio = New SqlClient.SqlCommand(strIncFolio, cnnBDRFCfolio)
            intFolio = CInt(cmdFolio.ExecuteScalar())
            mintFolio = intFolio
        Catch ex As Exception
            WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- Error en Genera_FolioInterno - " & ex.Message, , ex)
            mBolErr = True
        Finally
            ' The folio connection is closed and disposed on every call, so each folio request
            ' opens it anew.
            cmdFolio.Dispose()
            cnnBDRFCfolio.Close()
            cnnBDRFCfolio.Dispose()
        End Try
    End Sub

End Class
