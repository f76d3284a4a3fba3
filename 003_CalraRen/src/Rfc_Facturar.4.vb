' Loads settings and lookup rows from the RFC SQL Server database into the class's shared fields,
' checks the license flags, maps payment-method names to two-digit codes, and packs an invoice's
' PDF and XML into a zip under mPathDocsPdv. Each reader method sets a connection string, opens a
' class-level connection, runs a SELECT * built by concatenating values passed through PreparaStr,
' copies columns by ordinal position into fields, and closes the connection in Finally. Because
' columns are read by position, the column order of each table or view decides which field gets
' which value. Results and failures travel through fields such as mDllMsg and mBolProcessError
' rather than return values, and errors go to the log with the session ID and IP. Valida_Nota must
' run before Copiar_Docs, since the folio, date and cleaned client name it reads become the file
' names Copiar_Docs builds.
Option Compare Text
Option Strict Off
Option Explicit On

Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.HttpContext

Imports System.Data.SQLite

Imports System.Xml
Imports System.IO
Imports System.Security.Cryptography
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Mail

Imports System.Data.OleDb
Imports CrystalDecisions.CrystalReports
Imports CrystalDecisions.Shared
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.CrystalReports.Engine

Imports log4net
Imports log4net.Appender
Imports log4net.Config

Imports File = System.IO.File

Imports DocumentFormat.OpenXml
Imports DocumentFormat.OpenXml.Packaging

Imports Newtonsoft
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq

Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Runtime.Serialization.Formatters

Imports OtpNet
Imports CrystalDecisions.CrystalReports.Engine.ReportDocument
Imports System.ComponentModel.DataAnnotations

Partial Public Class Rfc_Facturar

    ''' <summary>
    ''' Reads the first row of RfcVersion into mVersionBD; when the table has no rows, mVersionBD
    ''' keeps whatever value it already held.
    ''' </summary>
    Public Sub Leer_VectorVersion()

        Try

            cnnBDRFC.ConnectionString = mstrCnnBDRFC
            cnnBDRFC.Open()

            strParametros = "SELECT * FROM RfcVersion"

            cmdParametros = New SqlClient.SqlCommand(strParametros, cnnBDRFC)
            dapParametros.SelectCommand = New SqlClient.SqlCommand(strParametros, cnnBDRFC)
            darParametros = cmdParametros.ExecuteReader

            If darParametros.HasRows Then
                If darParametros.Read() Then
                    'Vector Version
                    Try
                        ' Only column 0 is used; if reading it fails, the fallback is a string of
                        ' 100 "0" characters rather than an empty string.
                        mVersionBD = darParametros.ReadStringOrEmpty(0).Trim
                    Catch ex As Exception
                        mVersionBD = StrDup(100, "0")
                    End Try
                End If
            End If
            cmdParametros.Dispose()
            dapParametros.Dispose()
            darParametros.Close()

            ' Exit Sub inside the Try still runs the Finally block, so the shared connection is
            ' closed on this path as well as after a logged error.
            Exit Sub

        Catch ex As Exception
            SubsFunc_Generic.WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- Vector version: " & ex.Message.ToString, False)
        Finally
            cnnBDRFC.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Only sets mDllMsg and logs it: a licence code of "0" gives the not-authorized message, and
    ''' "1" gives an expiry message once mdatFecOpe has passed; for any other code, or an unexpired
    ''' licence, mDllMsg keeps its previous value, so callers should clear it first.
    ''' </summary>
    Public Sub Autorizar_Sistema()

        Select Case mSisDem

            Case "0"
                Select Case mSisAut

                    Case "0"
                        mDllMsg = "Sistema de Facturación Web, no autorizado..."
                        SubsFunc_Generic.WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- " & mDllMsg, False)

                    Case "1"
                        ' The comparison is strict, so an mdatFecOpe equal to today still passes
                        ' and only a date before today counts as expired.
                        If mdatFecOpe < Today.Date Then
                            mDllMsg = "La licencia expiró..."
                            SubsFunc_Generic.WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- " & mDllMsg, False)
                        End If

                End Select

            ' Same checks as the branch above; only the expiry text differs, naming the demo
            ' licence.
            Case "1"
                Select Case mSisAut

                    Case "0"
                        mDllMsg = "Sistema de Facturación Web, no autorizado..."
                        SubsFunc_Generic.WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- " & mDllMsg, False)

                    Case "1"
                        If mdatFecOpe < Today.Date Then
                            mDllMsg = "La licencia Demo expiró..."
                            SubsFunc_Generic.WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- " & mDllMsg, False)
                        End If

                End Select
        End Select
    End Sub

    ''' <summary>
    ''' Looks up the concept whose key is "0000" and copies columns 4 to 8 into the SAT-related
    ''' fields.
    ''' </summary>
    Public Sub Leer_Concepto0000()

        Try

            ' Only bolExisteRegistro, mCveSat and mUniSat are reset here; mCtaPred, mCveSatDes and
            ' mUniSatDes keep earlier values when no "0000" row exists, and nothing in this method
            ' sets bolExisteRegistro to True.
            bolExisteRegistro = False
            mCveSat = ""
            mUniSat = ""

            cnnBDRFC.ConnectionString = mstrCnnBDRFC
            cnnBDRFC.Open()

            strConceptos = "SELECT * FROM rfcConceptos WHERE rfcConceptos_ClaveConcepto = " & "0000".PreparaStr

            cmdConceptos = New SqlClient.SqlCommand(strConceptos, cnnBDRFC)
            dapConceptos.SelectCommand = New SqlClient.SqlCommand(strConceptos, cnnBDRFC)
            darConceptos = cmdConceptos.ExecuteReader

            If darConceptos.HasRows Then
                If darConceptos.Read() Then
                    'Clave Prodserv
                    Try
                        mCveSat = darConceptos.ReadStringOrEmpty(4).Trim
                    Catch ex As Exception
                        mCveSat = ""
                    End Try
                    'Clave Uni
                    Try
                        mUniSat = darConceptos.ReadStringOrEmpty(5).Trim
                    Catch ex As Exception
                        mUniSat = ""
                    End Try
                    'Clave Producto Predial Aduana
                    Try
                        mCtaPred = darConceptos.ReadStringOrEmpty(6).Trim
                    Catch ex As Exception
                        mCtaPred = ""
                    End Try
                    'Clave Satd
                    Try
                        mCveSatDes = darConceptos.ReadStringOrEmpty(7).Trim
                    Catch ex As Exception
                        mCveSatDes = ""
                    End Try
                    'Clave Unid
                    Try
                        mUniSatDes = darConceptos.ReadStringOrEmpty(8).Trim
                    Catch ex As Exception
                        mUniSatDes = ""
                    End Try
                End If
            End If
            cmdConceptos.Dispose()
            dapConceptos.Dispose()
            darConceptos.Close()

            Exit Sub

        Catch ex As Exception
            SubsFunc_Generic.WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- Leer Concepto000: " & ex.Message, False)
        Finally
            cnnBDRFC.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Resolves the city key in strCveCiu into city, state and country names stored in strCiuX,
    ''' strEdoX and strPaiX; when no row matches, those three keep their previous values.
    ''' </summary>
    Public Sub Leer_Ciudad()

        Try

            cnnBDRFCCiu.ConnectionString = mstrCnnBDRFC
            cnnBDRFCCiu.Open()

            strCiudades = "SELECT * FROM RfcCiudades WHERE RfcCiudades_ClaveCiudad = " & strCveCiu.PreparaStr
            cmdCiudades = New SqlClient.SqlCommand(strCiudades, cnnBDRFCCiu)
            dapCiudades.SelectCommand = New SqlClient.SqlCommand(strCiudades, cnnBDRFCCiu)
            darCiudades = cmdCiudades.ExecuteReader

            If darCiudades.HasRows Then
                If darCiudades.Read() Then
                    Try
                        strCiuX = darCiudades.ReadStringOrEmpty(1).Trim  'Ciudad
                    Catch ex As Exception
                        strCiuX = ""
                    End Try
                    Try
                        strEdoX = darCiudades.ReadStringOrEmpty(2).Trim  'Estado
                    Catch ex As Exception
                        strEdoX = ""
                    End Try
                    Try
                        strPaiX = darCiudades.ReadStringOrEmpty(3).Trim  'Pais
                    Catch ex As Exception
                        strPaiX = ""
                    End Try
                End If
            End If
            cmdCiudades.Dispose()
            dapCiudades.Dispose()
            darCiudades.Close()

        Catch ex As Exception
            SubsFunc_Generic.WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- Leer Ciudades: " & ex.Message, False)
        Finally
            ' This method uses its own connection object, and it is disposed here as well as
            ' closed.
            cnnBDRFCCiu.Close()
            cnnBDRFCCiu.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Turns the payment-method text in mMetPag into a two-digit code in mMetPagDes.
    ''' </summary>
    Private Sub Asignar_mMetPagDes()
        ' Option Compare Text makes these string matches ignore case, so the mixed-case spellings
        ' already match any casing; the upper-case Case lines still matter for spellings without
        ' accents, for example "TARJETA DE DEBITO" gives "28".
        Select Case mMetPag
            Case "Efectivo"
                mMetPagDes = "01"
            Case Is = "EFECTIVO"
                mMetPagDes = "01"

            Case "Tarjeta de Crédito"
                mMetPagDes = "04"
            Case Is = "TARJETA DE CREDITO"
                mMetPagDes = "04"

            Case "Tarjeta de Débito"
                mMetPagDes = "28"
            Case Is = "TARJETA DE DEBITO"
                mMetPagDes = "28"

            Case "Cheque nominativo"
                mMetPagDes = "02"
            Case Is = "CHEQUE NOMINATIVO"
                mMetPagDes = "02"

            Case "Transferencia electrónica de fondos"
                mMetPagDes = "03"
            Case Is = "TRANSFERENCIA ELECTRONICA DE FONDOS"
                mMetPagDes = "03"

            Case "Tarjeta de Servicio"
                mMetPagDes = "29"
            Case Is = "TARJETA DE SERVICIO"
                mMetPagDes = "29"

            Case "Otros"
                mMetPagDes = "99"
            Case Is = "OTROS"
                mMetPagDes = "99"
            Case Is = "NO IDENTIFICADO"
                mMetPagDes = "99"

            Case "Monedero electrónico"
                mMetPagDes = "05"
            Case Is = "MONEDERO ELECTRONICO"
                mMetPagDes = "05"

            Case "Dinero electrónico"
                mMetPagDes = "06"
            Case Is = "DINERO ELECTRONICO"
                mMetPagDes = "06"

            Case "Vales de despensa"
                mMetPagDes = "08"
            Case Is = "VALES DE DESPENSA"
                mMetPagDes = "08"

            ' Any unrecognized text, including an empty mMetPag, maps to "01", the same code as
            ' cash.
            Case Else
                mMetPagDes = "01"
        End Select

    End Sub

    ''' <summary>
    ''' Removes the zip named from mArch and the PDF named from mArchTemp in the Rfc\Docs folder,
    ''' ignoring any file-system error.
    ''' </summary>
    Private Sub Borrar_Zip()
        Try
            'Borra zip
            If File.Exists(mPathDocsPdv & "Rfc\Docs\" & mArch & ".zip") Then
                File.Delete(mPathDocsPdv & "Rfc\Docs\" & mArch & ".zip")
            End If
        Catch ex As Exception
        End Try

        Try
            'Borra pdf
            If File.Exists(mPathDocsPdv & "Rfc\Docs\" & mArchTemp & ".pdf") Then
                File.Delete(mPathDocsPdv & "Rfc\Docs\" & mArchTemp & ".pdf")
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Deletes the temporary logo named after mFacAnt in the Rfc folder; errors are ignored.
    ''' </summary>
    Private Sub Borrar_jpg()
        Try
            'Borra logo temporal
            If File.Exists(mPathDocsPdv & "Rfc\" & mFacAnt & ".jpg") Then
                File.Delete(mPathDocsPdv & "Rfc\" & mFacAnt & ".jpg")
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Fills table "tabCdx" of dasCardex from vwRfcCardex and exposes its DefaultView through
    ''' davCardex.
    ''' </summary>
    Private Sub Carga_FormatoGrid()

        Try

            ' Clearing first stops repeated calls from adding rows to the existing tabCdx table.
            dasCardex.Clear()

            cnnBDRFC.ConnectionString = mstrCnnBDRFC
            cnnBDRFC.Open()

            ' The filter is the fixed key 'AAAA', so the view gets the full column layout plus
            ' only rows that carry that key.
            strCardex = "SELECT * FROM vwRfcCardex WHERE aClave='AAAA'"
            dapCardex.SelectCommand = New SqlClient.SqlCommand(strCardex, cnnBDRFC)
            dapCardex.Fill(dasCardex, "tabCdx")
            davCardex = New DataView
            davCardex = dasCardex.Tables("tabCdx").DefaultView
            dapCdx.Dispose()

        Catch ex As Exception
            SubsFunc_Generic.WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- CargaFormatoGrid: " & ex.Message, False)
        Finally
            cnnBDRFC.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Computes an EAN-13 style check digit: digits are weighted 3,1,3,... starting from the
    ''' rightmost one, and any non-digit character is skipped without changing the weight sequence.
    ''' </summary>
    Shared Function ChecksumEAN13(ByVal barcode As String) As Integer
        Dim sum As Integer = 0
        Dim factor As Integer = 3
        Dim digit As Char

        ' Worked example: for "400638133393" the weighted sum is 89, so the result is (10 - 9) Mod
        ' 10 = 1.
        For Each digit In barcode.Reverse
            If digit >= "0" And digit <= "9" Then
                sum = sum + Val(digit) * factor
                If factor = 3 Then factor = 1 Else factor = 3
            End If
        Next
        ' The outer Mod 10 turns a sum that is already a multiple of ten into 0 instead of 10.
        Return (10 - sum Mod 10) Mod 10
    End Function

    ''' <summary>
    ''' Looks up the first type "F" invoice whose note folio equals mFolX and loads its folio, date,
    ''' cleaned client name and total into intFactX, datFechX, strNombX and decTotaX.
    ''' </summary>
    Private Function Valida_Nota() As Boolean

        Try
            ' A non-numeric mFolX becomes 0, so the query then searches for note folio 0.
            intFolNotaX = CInt(mFolX)
        Catch
            intFolNotaX = 0
        End Try

        Try
            cnnBDRFC.ConnectionString = mstrCnnBDRFC
            cnnBDRFC.Open()

            strCdx = "SELECT * FROM vwRfcFacturas WHERE aTipo = " & "F".PreparaStr & " AND aFolioNota = " & CStr(intFolNotaX).PreparaStr & " ORDER BY aFactura"

            cmdCdx = New SqlClient.SqlCommand(strCdx, cnnBDRFC)
            dapCdx.SelectCommand = New SqlClient.SqlCommand(strCdx, cnnBDRFC)
            darCdx = cmdCdx.ExecuteReader

            If darCdx.HasRows Then

                If darCdx.Read Then

                    'Folio del documento
                    Try
                        intFactX = darCdx.GetInt32(0)
                    Catch
                        intFactX = 0
                    End Try
                    'Fecha del documento
                    Try
                        datFechX = darCdx.GetDateTime(1)
                    Catch
                        ' This fallback assigns a short date string to a date field, which Option
                        ' Strict Off converts back to today's date.
                        datFechX = Today.Date.ToShortDateString
                    End Try

                    'Nombre del cliente
                    Try
                        strNombX = darCdx.ReadStringOrEmpty(3).Trim  'Nombre
                    Catch
                        strNombX = ""
                    End Try
                    'Asignamos el nombre a la variable de digiales
                    mCli = strNombX
                    'Elimina caracteres especiales
                    Elimina_caracteres()
                    'Asignamnos la devución de la funcion a nombre de cliente
                    strNombX = mCli
                    'Total del documento
                    Try
                        decTotaX = darCdx.GetDecimal(8)   'Total
                    Catch
                        decTotaX = 0.0
                    End Try

                    ' In this path Finalizar_Rfc runs here and again at the end; closing and
                    ' disposing twice is allowed for these ADO.NET objects.
                    Finalizar_Rfc()

                Else
                    ' Rows were reported but none could be read, which counts as a process error.
                    Finalizar_Rfc()

                    mBolProcessError = True
                    Return False
                End If
            Else
                Finalizar_Rfc()

                ' No matching invoice also returns True, but the output fields are not cleared
                ' beforehand, so they keep values from any earlier call; the caller cannot tell
                ' "found" from "not found" by the return value alone.
                Return True
            End If

        Catch ex As Exception
            SubsFunc_Generic.WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- Valida Nota: " & ex.Message, False)
            Finalizar_Rfc()

            mBolProcessError = True
            Return False
        End Try

        Finalizar_Rfc()

        Return True
    End Function

    ''' <summary>
    ''' Builds the document base name, copies the invoice PDF and XML into Rfc\Docs, zips them,
    ''' removes the loose copies, and sets mbolErrCop when no zip results.
    ''' </summary>
    Private Sub Copiar_Docs()

        mbolErrCop = False
        ' The folio is left-padded with zeros to eight digits: series "A", folio 123 and client
        ' "CLIENTE" give "A00000123 dd-MM-yyyy CLIENTE"; a folio longer than eight digits makes
        ' the StrDup count negative, and that exception is not caught here.
        mArch = mFeSer & StrDup(8 - Len(intFactX.ToString.Trim), "0") & intFactX.ToString.Trim & " " & Format(datFechX, "dd-MM-yyyy") & " " & strNombX
        ' mArchTemp holds only the series and the zero padding, without the folio digits.
        mArchTemp = mFeSer & StrDup(8 - Len(intFactX.ToString.Trim), "0")

        Try
            'Borra zip
            If File.Exists(mPathDocsPdv & "Rfc\Docs\" & mArch & ".zip") Then
                File.Delete(mPathDocsPdv & "Rfc\Docs\" & mArch & ".zip")
            End If
        Catch ex As Exception
        End Try

        Try
            'Borra pdf
            If File.Exists(mPathDocsPdv & "Rfc\Docs\" & mArchTemp & ".pdf") Then
                File.Delete(mPathDocsPdv & "Rfc\Docs\" & mArchTemp & ".pdf")
            End If
        Catch ex As Exception
        End Try

        Try
            'Copiando PDF
            FileCopy(mPathPdf & mArch & ".pdf", mPathDocsPdv & "Rfc\Docs\" & mArch & ".pdf")
        Catch
        End Try

        Try
            'Copiando XML
            FileCopy(mPathCfd & mArch & ".xml", mPathDocsPdv & "Rfc\Docs\" & mArch & ".xml")
        Catch
        End Try

        Try
            'Comprimiendo PDF y XML
            Using zip = System.IO.Compression.ZipFile.Open(mPathDocsPdv & "Rfc\Docs\" & mArch & ".zip", System.IO.Compression.ZipArchiveMode.Create)
                System.IO.Compression.ZipFileExtensions.CreateEntryFromFile(zip, mPathDocsPdv & "Rfc\Docs\" & mArch & ".pdf", mArch & ".pdf")
                System.IO.Compression.ZipFileExtensions.CreateEntryFromFile(zip, mPathDocsPdv & "Rfc\Docs\" & mArch & ".xml", mArch & ".xml")
            End Using
        Catch
        End Try

        Try
            'Eliminando pdf
            If File.Exists(mPathDocsPdv & "Rfc\Docs\" & mArch & ".pdf") Then
                File.Delete(mPathDocsPdv & "Rfc\Docs\" & mArch & ".pdf")
            End If
        Catch
        End Try

        Try
            'Eliminando xml
            If File.Exists(mPathDocsPdv & "Rfc\Docs\" & mArch & ".xml") Then
                File.Delete(mPathDocsPdv & "Rfc\Docs\" & mArch & ".xml")
            End If
        Catch
        End Try

        ' Every step above swallows its own errors, so the only failure signal is whether the zip
        ' file exists at the end.
        If Not File.Exists(mPathDocsPdv & "Rfc\Docs\" & mArch & ".zip") Then
            mbolErrCop = True
        End If

    End Sub

    ''' <summary>
    ''' Shared cleanup for the invoice lookup; cmdCdx and dapCdx must already exist, because only
    ''' darCdx is checked for Nothing.
    ''' </summary>
    Public Sub Finalizar_Rfc()
        'Descarga los datos del objeto de acceso
        cmdCdx.Dispose()
        dapCdx.Dispose()
        If darCdx IsNot Nothing Then darCdx.Close()

        'Cierra la conexión
        cnnBDRFC.Close()
    End Sub

    ''' <summary>
    ''' Replaces punctuation, including every character Windows forbids in file names, with spaces
    ''' in mCli, so the name can be used in the file names built by Copiar_Docs.
    ''' </summary>
    Public Sub Elimina_caracteres()

        'Elimna caracteres especiales
        mCli = Replace(mCli, ".", " ")
        mCli = Replace(mCli, "-", " ")
        mCli = Replace(mCli, ",", " ")
        mCli = Replace(mCli, "'", " ")
        mCli = Replace(mCli, "\", " ")
        mCli = Replace(mCli, "/", " ")
        mCli = Replace(mCli, ":", " ")
        mCli = Replace(mCli, "*", " ")
        mCli = Replace(mCli, "?", " ")
        mCli = Replace(mCli, "<", " ")
        mCli = Replace(mCli, ">", " ")
        mCli = Replace(mCli, "|", " ")
        mCli = Replace(mCli, """", " ")
        ' This is a single pass: "A.-B" becomes "A  B" and then "A B", but three or more removed
        ' characters in a row still leave a double space.
        mCli = Replace(mCli, "  ", " ")
    End Sub

    ''' <summary>
    ''' Sets bolExisteFac when vwTkt has a row for ticket intTkt; on a query error it logs the
    ''' error, stores the message in mDllMsg and sets mBolProcessError.
    ''' </summary>
    Private Sub Leer_TktMul()

        bolExisteFac = False

        Try

            cnnBDRFCfolio.ConnectionString = mstrCnnBDRFC
            cnnBDRFCfolio.Open()

            strFolioF = "SELECT * FROM vwTkt WHERE aTkt = " & CStr(intTkt).PreparaStr
            cmdFolioF = New SqlClient.SqlCommand(strFolioF, cnnBDRFCfolio)
            dapFolioF.SelectCommand = New SqlClient.SqlCommand(strFolioF, cnnBDRFCfolio)
            darFolioF = cmdFolioF.ExecuteReader

            ' Read is called first, so HasRows only confirms a row that was actually fetched.
            If darFolioF.Read AndAlso darFolioF.HasRows Then
                bolExisteFac = True
            End If

        Catch ex As Exception
            'Si hubo un error, manejarlo
            mDllMsg = ex.Message.ToString
            SubsFunc_Generic.WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- Leer TktMul: " & mDllMsg, False)
            mBolProcessError = True
        Finally
            If cmdFolioF IsNot Nothing Then cmdFolioF.Dispose()
            dapFolioF.Dispose()
            If darFolioF IsNot Nothing Then darFolioF.Close()
            cnnBDRFCfolio.Close()
            cnnBDRFCfolio.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Reads the branch row for mSuc from RfcSuc into mNomSuc and mPathSvrVta, and sets mExisteRfc
    ''' only when that row is read.
    ''' </summary>
    Private Sub Leer_SvrVtas()
        ' Runs before the connection string in mstrCnnBDRFC is assigned to the connection below.
        Asignar_ConexionBD()

        Try
            'Reinicia variable que controla si hubo o no clientes registrados
            mExisteRfc = False
            'Carga tabla con la información
            cnnBDRFC.ConnectionString = mstrCnnBDRFC
            cnnBDRFC.Open()

            strClientes = "SELECT * FROM RfcSuc WHERE RfcSuc_Cve = " & mSuc.PreparaStr

            cmdClientes = New SqlClient.SqlCommand(strClientes, cnnBDRFC)
            dapClientes.SelectCommand = New SqlClient.SqlCommand(strClientes, cnnBDRFC)
            darClientes = cmdClientes.ExecuteReader

            If darClientes.HasRows Then
                If darClientes.Read() Then
                    'Nombre suc
                    Try
                        mNomSuc = darClientes.ReadStringOrEmpty(1).Trim
                    Catch ex As Exception
                        mNomSuc = ""
                    End Try
                    'PathSvrVta
                    Try
                        mPathSvrVta = darClientes.ReadStringOrEmpty(2).Trim
                    Catch ex As Exception
                        mPathSvrVta = ""
                    End Try
                    'Actualiza var que controla la existencia
                    mExisteRfc = True
                End If
            End If

        Catch ex As Exception
            'Si hubo un error, manejarlo
            mDllMsg = ex.Message.ToString
            SubsFunc_Generic.WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- Leer SvrVtas: " & mDllMsg, False)
            mBolProcessError = True
        Finally
            dapClientes.Dispose()
            If darClientes IsNot Nothing Then darClientes.Close()
            cnnBDRFC.Close()
        End Try
    End Sub

End Class
