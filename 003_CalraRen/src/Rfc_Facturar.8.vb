' Builds a CFDI 4.0 invoice as XML in the SAT cfd/4 namespace and leaves it parsed in
' CFDICompleto, writing it in one forward pass with an XmlWriter into a StringWriter. Header
' attributes come from class fields; then one Concepto is written for each row of davCardex, with
' its IVA traslado and, when resico is set, an ISR retention. The same pass writes display text
' back into each davCardex row. Per-rate bases and amounts gathered in a local table feed the
' closing Impuestos summary. SubTotal and Total are only known after the loop, so their
' provisional values are overwritten in the parsed document at the end.
Option Compare Text

Imports System.ServiceModel
Imports System.Data
Imports System.Data.OleDb
Imports System.Math
Imports System.IO
Imports System.Security.Cryptography.X509Certificates
Imports System.Text
Imports System.Security.Cryptography
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports System.Net.Http
Imports System.Dynamic
Imports System.Web
Imports System.Data.SQLite
Imports ZXing
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Xml

Partial Public Class Rfc_Facturar

    ''' <summary>
    ''' Works through shared class fields rather than parameters. It needs davCardex loaded, mVecRfc
    ''' at least 61 characters long and strAddenda non-empty. Its results are CFDICompleto, mdecIva,
    ''' mdecTotal and the extra text columns of each davCardex row. Any exception ends it with
    ''' mDllStatus "500".
    ''' </summary>
    Public Sub CreaCFDI40_XMLWriter()

        '*** 1. "mxML" has to be filled with the XML for the invoice before this step
        '***
        '*** 2. It will redim (rewrite) the XML completely with the tax included
        '*** Get the info for folio and trans and facturar

        mMoneda = "MXN"
        ' These fields are set for other code; the header attributes below write "MXN", "1" and
        ' "I" as literals and do not read them.
        Vars.mTipCam = "1"
        mTipoDeComprobante = "I"
        Vars.modEdoEmp = modEdo

        ' Starting rate only; each row replaces it from aPorcIva, with zero when it is null.
        decPorcIva = 16

        ' One row per distinct rate (tasa as a fraction, so 16 becomes 0.16), summing the net base
        ' and tax of every line at that rate for the summary Traslados.
        Dim dtIva As DataTable
        dtIva = New DataTable
        Dim xRow As DataRow
        Dim decCarTraslado As Decimal
        Dim decIvaX As Decimal

        dtIva.Columns.Add(New DataColumn("tabla", GetType(String)))
        dtIva.Columns.Add(New DataColumn("tasa", GetType(Decimal)))
        dtIva.Columns.Add(New DataColumn("base", GetType(Decimal)))
        dtIva.Columns.Add(New DataColumn("imp", GetType(Decimal)))

        decCarTraslado = 0
        ' decIvaX sums each line's rounded tax and becomes mdecIva after the loop.
        decIvaX = 0

        Try

            ' Totals are class fields that keep values from earlier calls, so they are zeroed
            ' before accumulating.
            decTotal = 0
            decIsrRet = 0

            Dim decIsr As Decimal

            ' The whole document is written into this buffer and only parsed into CFDICompleto
            ' after the writer is closed.
            Dim sw As StringWriter = New StringWriter()

            Dim PREFIX As String = "cfdi"
            Dim CFDI_NAMESPACE As String = "http://www.sat.gob.mx/cfd/4"

            Dim aSettings As XmlWriterSettings = New XmlWriterSettings()
            aSettings.Indent = True
            aSettings.IndentChars = "    "
            ' When the target is a StringWriter the Encoding setting does not govern the output,
            ' so the declaration is written by hand on the next line to state UTF-8.
            aSettings.Encoding = Encoding.UTF8

            ' Local time in the sortable "s" pattern, to the second and without a time-zone
            ' offset.
            mFeFecDoc = Date.Now().ToString("s")

            Dim aWriter As XmlWriter = XmlWriter.Create(sw, aSettings)
            aWriter.WriteProcessingInstruction("xml", "version='1.0' encoding='UTF-8'")

            aWriter.WriteStartElement(PREFIX, "Comprobante", CFDI_NAMESPACE)
            ' Writing the xsi attribute also declares the xsi prefix on the root element.
            aWriter.WriteAttributeString("xsi", "schemaLocation", "http://www.w3.org/2001/XMLSchema-instance", "http://www.sat.gob.mx/cfd/4/cfdv40.xsd")

            aWriter.WriteAttributeString("Version", "4.0")
            aWriter.WriteAttributeString("Fecha", mFeFecDoc)
            aWriter.WriteAttributeString("Folio", intFolio)
            aWriter.WriteAttributeString("Serie", mFeSer)
            ' Sello, Certificado and NoCertificado are written empty; this method never gives them
            ' a value.
            aWriter.WriteAttributeString("Sello", "")
            aWriter.WriteAttributeString("Certificado", "")
            ' FormaPago takes only the first two characters of mMetPagWeb.
            aWriter.WriteAttributeString("FormaPago", Mid(mMetPagWeb, 1, 2))
            aWriter.WriteAttributeString("Moneda", "MXN")
            aWriter.WriteAttributeString("Exportacion", "01")
            aWriter.WriteAttributeString("TipoCambio", "1")
            aWriter.WriteAttributeString("NoCertificado", "")
            aWriter.WriteAttributeString("TipoDeComprobante", "I")
            aWriter.WriteAttributeString("MetodoPago", mMetPag)
            aWriter.WriteAttributeString("LugarExpedicion", modCodPos)
            aWriter.WriteAttributeString("CondicionesDePago", "CONTADO")

            ' Descuento, SubTotal and Total here are provisional; they are replaced near the end.
            ' Descuento only exists when mdecDsc is positive, and the later overwrite uses the
            ' same test.
            If mdecDsc > 0 Then
                aWriter.WriteAttributeString("Descuento", mdecDsc.ToString("##0.00"))
            End If

            aWriter.WriteAttributeString("SubTotal", mdecSubtotalx.ToString("##0.00"))
            aWriter.WriteAttributeString("Total", mdecTotal.ToString("##0.00"))

            Dim nombreEmisor As String
            Dim nombreReceptor As String

            ' Substring is zero-based, so this reads the 61st flag character, while Mid elsewhere
            ' is one-based (flag 13 is the 13th character). Substring throws on a shorter string,
            ' whereas Mid returns an empty string.
            If mVecRfc.Substring(60, 1) = "1" Then
                ' Modo sin validación - no limpiar
                SubsFunc_Generic.WriteDebugLog("Skipping nombreEmisor cleanup")

                nombreEmisor = modNombreEmpresa
            Else
                ' Modo con validación - limpiar siempre
                nombreEmisor = SubsFunc.CleanNamesSocMerc(modNombreEmpresa)
            End If

            ' Only the first character of strAddenda decides whether the receiver name is cleaned;
            ' an empty strAddenda throws into the outer Catch.
            If strAddenda.Substring(0, 1) = "1" Then
                ' Modo sin validación - no limpiar
                SubsFunc_Generic.WriteDebugLog("Skipping nombreReceptor cleanup")
                nombreReceptor = mCliNom
            Else
                ' Modo con validación - limpiar siempre
                nombreReceptor = SubsFunc.CleanNamesSocMerc(mCliNom)
            End If

            aWriter.WriteStartElement(PREFIX, "Emisor", CFDI_NAMESPACE)
            aWriter.WriteAttributeString("Rfc", modRfc)
            aWriter.WriteAttributeString("Nombre", nombreEmisor)
            aWriter.WriteAttributeString("RegimenFiscal", mRegFis)
            aWriter.WriteEndElement()

            aWriter.WriteStartElement(PREFIX, "Receptor", CFDI_NAMESPACE)
            aWriter.WriteAttributeString("Rfc", mCliRfc)
            aWriter.WriteAttributeString("Nombre", nombreReceptor)
            aWriter.WriteAttributeString("UsoCFDI", mUsoCfdi)
            aWriter.WriteAttributeString("DomicilioFiscalReceptor", mDomFiscalReceptor)
            aWriter.WriteAttributeString("RegimenFiscalReceptor", mRegFiscalReceptor)
            aWriter.WriteEndElement()

            ' Conceptos stays open for the whole loop and is closed after it.
            aWriter.WriteStartElement(PREFIX, "Conceptos", CFDI_NAMESPACE)

            decTotIva = 0
            decTotal = 0
            decTotSub = 0

            ' Both connections use mstrCnnBDRFC and stay open across the loop, where Leer_Iva,
            ' Leer_CveSat and Leer_UniSat are called. They are closed after the loop or in the
            ' Catch.
            cnnBDRFCIva.ConnectionString = mstrCnnBDRFC
            cnnBDRFCIva.Open()

            ' Ends up as the last positive rate met in the loop; zero-rate lines leave it
            ' unchanged.
            decUltPorIva = 0

            cnnBDWeb.ConnectionString = mstrCnnBDRFC
            cnnBDWeb.Open()

            ' One Concepto per row, in the view's order. An empty view gives an empty Conceptos,
            ' an empty dtIva and an empty summary Traslados.
            For i1 As Integer = 0 To davCardex.Count - 1

                Dim dr() As DataRow
                ' Line values are class fields, so each is reset to keep one row's values from
                ' leaking into the next.
                decExt = 0
                decUni = 0
                decUni2X = 0
                decIva = 0
                decDsc2X = 0
                decIsr = 0

                ' Every column is read the same way: a DBNull or a failing read, such as a missing
                ' column, leaves the default in the Else and Catch branches.
                Try
                    If IsDBNull(davCardex.Item(i1).Item("aClave")) = False Then
                        strClave = davCardex.Item(i1).Item("aClave")
                    Else
                        strClave = ""
                    End If
                Catch ex As Exception
                    strClave = ""
                End Try
                Try
                    If IsDBNull(davCardex.Item(i1).Item("aDescripcion")) = False Then
                        strDescripcion = davCardex.Item(i1).Item("aDescripcion")
                    Else
                        strDescripcion = ""
                    End If
                Catch ex As Exception
                    strDescripcion = ""
                End Try
                ' All periods are removed from the description, so "1.5 L" is written as "15 L".
                strDescripcion = strDescripcion.Replace(".", "")

                Try
                    If IsDBNull(davCardex.Item(i1).Item("aCantidad")) = False Then
                        decCan = davCardex.Item(i1).Item("aCantidad")
                    Else
                        decCan = 0
                    End If
                Catch ex As Exception
                    decCan = 0
                End Try
                Try
                    If IsDBNull(davCardex.Item(i1).Item("aUnidad")) = False Then
                        strUni = davCardex.Item(i1).Item("aUnidad")
                    Else
                        strUni = ""
                    End If
                Catch ex As Exception
                    strUni = ""
                End Try

                Try
                    If IsDBNull(davCardex.Item(i1).Item("aUnitario")) = False Then
                        decUni = davCardex.Item(i1).Item("aUnitario")
                    Else
                        decUni = 0
                    End If
                Catch ex As Exception
                    decUni = 0
                End Try
                Try
                    If IsDBNull(davCardex.Item(i1).Item("aExtension")) = False Then
                        decExt = davCardex.Item(i1).Item("aExtension")
                    Else
                        decExt = 0
                    End If
                Catch ex As Exception
                    decExt = 0
                End Try
                Try
                    If IsDBNull(davCardex.Item(i1).Item("aTabIva")) = False Then
                        strTabIva = davCardex.Item(i1).Item("aTabIva")
                    Else
                        strTabIva = "0"
                    End If
                Catch ex As Exception
                    strTabIva = "0"
                End Try
                ' An empty aTabIva is treated like a missing one and becomes "0".
                If strTabIva = "" Then
                    strTabIva = "0"
                End If
                Try
                    If IsDBNull(davCardex.Item(i1).Item("aStaSku")) = False Then
                        strStaSku = davCardex.Item(i1).Item("aStaSku")
                    Else
                        strStaSku = "0"
                    End If
                Catch ex As Exception
                    strStaSku = "0"
                End Try
                ' strTabIva2 goes through CInt below; non-numeric text there throws and aborts the
                ' whole invoice in the outer Catch.
                Try
                    If IsDBNull(davCardex.Item(i1).Item("aTabIva2")) = False Then
                        strTabIva2 = davCardex.Item(i1).Item("aTabIva2")
                    Else
                        strTabIva2 = "0"
                    End If
                Catch ex As Exception
                    strTabIva2 = "0"
                End Try
                Try
                    If IsDBNull(davCardex.Item(i1).Item("aUni2")) = False Then
                        decUni2X = davCardex.Item(i1).Item("aUni2")
                    Else
                        decUni2X = 0
                    End If
                Catch ex As Exception
                    decUni2X = 0
                End Try
                Try
                    If IsDBNull(davCardex.Item(i1).Item("aDsc2")) = False Then
                        ' When aDsc2 is null, decDsc2X keeps the 0 it was given at the top of the
                        ' loop.
                        decDsc2X = davCardex.Item(i1).Item("aDsc2")
                    Else
                        strStaSku = 0
                    End If
                Catch ex As Exception
                    decDsc2X = 0
                End Try
                'Tax amount per product
                Try
                    ' aPorcIva is a percentage such as 16. It replaces the rate for every row, so
                    ' a null gives this line a zero rate.
                    If IsDBNull(davCardex.Item(i1).Item("aPorcIva")) = False Then
                        decPorcIva = davCardex.Item(i1).Item("aPorcIva")
                    Else
                        decPorcIva = 0
                    End If
                Catch ex As Exception
                    decPorcIva = 0
                End Try
                ' With flag 44 set, SAT product and unit keys come from each row; otherwise every
                ' line gets the same mCveSat and mUniSat.
                If Mid(mVecRfc, 44, 1) = "1" Then
                    Try
                        If IsDBNull(davCardex.Item(i1).Item("aCveSat")) = False Then
                            strCveSat = davCardex.Item(i1).Item("aCveSat")
                        Else
                            strCveSat = ""
                        End If
                    Catch ex As Exception
                        strCveSat = ""
                    End Try
                    Try
                        If IsDBNull(davCardex.Item(i1).Item("aUniSat")) = False Then
                            strUniSat = davCardex.Item(i1).Item("aUniSat")
                        Else
                            strUniSat = ""
                        End If
                    Catch ex As Exception
                        strUniSat = ""
                    End Try
                    Try
                        If IsDBNull(davCardex.Item(i1).Item("aDesCveSat")) = False Then
                            strCveSatDes = davCardex.Item(i1).Item("aDesCveSat")
                        Else
                            strCveSatDes = ""
                        End If
                    Catch ex As Exception
                        strCveSatDes = ""
                    End Try
                    Try
                        If IsDBNull(davCardex.Item(i1).Item("aDesUniSat")) = False Then
                            strUniSatDes = davCardex.Item(i1).Item("aDesUniSat")
                        Else
                            strUniSatDes = ""
                        End If
                    Catch ex As Exception
                        strUniSatDes = ""
                    End Try
                Else
                    strCveSat = mCveSat
                    strUniSat = mUniSat
                End If

                ' Leer_Iva runs after this row's aPorcIva has been read and before decPorcIva is
                ' used, so the shared fields it works on belong to this line.
                If Mid(mVecRfc, 13, 1) = "1" Then
                    strClaveIva = mTab
                    Call Leer_Iva()
                End If

                If decPorcIva > 0 Then
                    decUltPorIva = decPorcIva
                End If

                ' When mTab matches the line's aTabIva2, aTabIva is overwritten with mCar;
                ' otherwise it is cleared. A failing write is ignored.
                If mTab = CInt(strTabIva2) Then
                    Try
                        davCardex.Item(i1).Item("aTabIva") = mCar
                    Catch ex As Exception

                    End Try
                Else
                    Try
                        davCardex.Item(i1).Item("aTabIva") = ""
                    Catch ex As Exception

                    End Try
                End If

                ' With flag 13 set, the price comes from aUnitario; otherwise from aUni2.
                ' Math.Round on Decimal rounds midpoints to even, so 2.00005 becomes 2.0000.
                ' Example: cantidad 3 and unitario 10.12346 give 10.1235 and decExt 30.3705.
                If Mid(mVecRfc, 13, 1) = "1" Then
                    decUni = Round(decUni, 4)
                    decExt = decCan * decUni
                    decExt = Round(decExt, 4)

                    'Preserve value for prices without tax
                    decIva = mdecIva
                    ' Tax is charged on the extension less the line discount: decExt 100, aDsc2 10
                    ' and rate 16 give 14.4.
                    decIva = (decExt - decDsc2X) * decPorcIva / 100
                Else
                    decUni = Round(decUni2X, 4)
                    decExt = decCan * decUni
                    decExt = Round(decExt, 4)
                    ' The rounded aUni2 is written back over aUnitario, so the row shows the price
                    ' actually invoiced.
                    davCardex.Item(i1).Item("aUnitario") = decUni

                    decIva = (decExt - decDsc2X) * decPorcIva / 100
                End If

                decIva = Round(decIva, 4)

                ' Records the index and tax of the last line with a nonzero rate.
                If decPorcIva <> 0 Then
                    intUltIva = i1
                    decUltIva = decIva
                End If

                ' bolIvaCero is only ever set to True in this method.
                If decIva = 0 Then
                    bolIvaCero = True
                End If
                ' decTotSub sums net line amounts; the header discount is added back after the
                ' loop. decTotal built here is replaced by the final formula.
                decTotSub += decExt - decDsc2X
                decTotIva += decIva

                decTotal = decTotal + decExt + decIva

                ' Finds the dtIva row for this rate. A row is only added when none matches, so at
                ' most one is returned. Two 16% lines with net bases 100 and 50 end as one row
                ' with base 150 and imp 24. The tabla value is that of the first line at the rate.
                dr = dtIva.Select("tasa = '" & decPorcIva / 100 & "'")
                If dr.Length = 0 Then
                    Dim nr As DataRow
                    nr = dtIva.NewRow
                    nr.Item("tabla") = strTabIva2
                    nr.Item("tasa") = decPorcIva / 100
                    nr.Item("base") = decExt - decDsc2X
                    nr.Item("imp") = decIva
                    dtIva.Rows.Add(nr)
                Else
                    For Each xRow In dr
                        xRow.Item("base") += decExt - decDsc2X
                        xRow.Item("imp") += decIva
                    Next
                End If

                If bolIvaCero = True Then
                    decCarTraslado = decCarTraslado + decExt - decDsc2X
                End If

                aWriter.WriteStartElement(PREFIX, "Concepto", CFDI_NAMESPACE)
                aWriter.WriteAttributeString("ClaveProdServ", strCveSat)
                aWriter.WriteAttributeString("NoIdentificacion", strClave)
                ' Quantity is always written with four decimals.
                aWriter.WriteAttributeString("Cantidad", Format((decCan), "##0.0000").ToString)
                aWriter.WriteAttributeString("ClaveUnidad", strUniSat)
                aWriter.WriteAttributeString("Unidad", strUni)
                aWriter.WriteAttributeString("Descripcion", strDescripcion)

                ' Holds the discount written on this Concepto: the header discount on the first
                ' line under flag 13, otherwise the line's aDsc2.
                Dim decDsc As Decimal

                decDsc = 0

                ' With flag 13 set, the header discount mdecDsc is carried by the first line:
                ' spread over its quantity in the price and written as its Descuento. With
                ' cantidad 1, unitario 100 and mdecDsc 10, this gives ValorUnitario 110, Importe
                ' 110, Descuento 10 and, below, Base 100.
                If Mid(mVecRfc, 13, 1) = "1" Then

                    If i1 = 0 AndAlso mdecDsc > 0 Then
                        decDsc = mdecDsc
                    End If
                    ' The zero-quantity check avoids dividing by zero; such a line gets the plain
                    ' price.
                    decUni2X = decUni + If(decCan = 0, 0D, decDsc / decCan)
                    aWriter.WriteAttributeString("ValorUnitario", Format((decUni2X), "##0.0000").ToString())
                    aWriter.WriteAttributeString("Importe", Format(((decCan * decUni) + decDsc), "##0.0000").ToString())

                    If decDsc > 0 Then
                        aWriter.WriteAttributeString("Descuento", decDsc.ToString("##0.0000"))
                    End If
                Else
                    ' Without flag 13, only the line's own aDsc2 discount appears, and
                    ' ValorUnitario is the rounded aUni2.
                    aWriter.WriteAttributeString("ValorUnitario", Format((decUni), "##0.0000".ToString()))
                    aWriter.WriteAttributeString("Importe", Format((decCan * decUni), "##0.0000").ToString())

                    If decDsc2X > 0 Then
                        aWriter.WriteAttributeString("Descuento", decDsc2X.ToString("##0.0000"))
                        decDsc = decDsc2X
                    End If
                End If

                ' ObjetoImp is "02" for every line, so each Concepto carries a Traslado even at a
                ' zero rate, where TasaOCuota is 0.000000 and Importe 0.
                Dim tokenImpObj = "02" 'Asignación directa a "02"

                aWriter.WriteAttributeString("ObjetoImp", tokenImpObj)

                aWriter.WriteStartElement(PREFIX, "Impuestos", CFDI_NAMESPACE)

                aWriter.WriteStartElement(PREFIX, "Traslados", CFDI_NAMESPACE)

                aWriter.WriteStartElement(PREFIX, "Traslado", CFDI_NAMESPACE)

                ' decUni2X holds the price before the line discount in both branches: decUni plus
                ' the line's share of mdecDsc per unit with flag 13 set, otherwise the unrounded
                ' aUni2. The line discount is then taken off here.
                aWriter.WriteAttributeString("Base", Format(((decCan * decUni2X) - decDsc), "##0.0000").ToString())
                aWriter.WriteAttributeString("Impuesto", "002")
                aWriter.WriteAttributeString("TipoFactor", "Tasa")
                ' The rate goes as a fraction with six decimals: 16 becomes 0.160000.
                aWriter.WriteAttributeString("TasaOCuota", Format((decPorcIva / 100), "0.000000").ToString())
                aWriter.WriteAttributeString("Importe", Format((decIva), "##0.0000").ToString())

                aWriter.WriteEndElement()
                aWriter.WriteEndElement()

                ''INICIO RESICO
                '''Si tiene ISR retenido por RESICO
                If resico = True Then
                    'Subtotal del concepto (decCan * decUni, sin iva) menos descuento, por 0.0125 es la retencion del concepto
                    decIsr = CDec(Convert.ToDouble((decCan * decUni) - decDsc2X) * 0.0125)
                    ' Retention is computed through Double on the net line amount: a base of 1000
                    ' gives 12.5. The sum stays unrounded and is later subtracted from Total.
                    decIsrRet += decIsr

                    'Creación de los nodos de la retención
                    aWriter.WriteStartElement(PREFIX, "Retenciones", CFDI_NAMESPACE)

                    aWriter.WriteStartElement(PREFIX, "Retencion", CFDI_NAMESPACE)

                    aWriter.WriteAttributeString("Base", Format((decCan * decUni) - decDsc2X, "##0.0000").ToString())
                    aWriter.WriteAttributeString("Impuesto", "001")
                    aWriter.WriteAttributeString("TipoFactor", "Tasa")
                    aWriter.WriteAttributeString("TasaOCuota", Format((decTasaIsrResico / 100), "0.000000").ToString())
                    aWriter.WriteAttributeString("Importe", Format((decIsr), "##0.0000").ToString())

                    aWriter.WriteEndElement()
                    aWriter.WriteEndElement()
                End If
                ''FIN RESICO

                aWriter.WriteEndElement()

                ' Closes Concepto; the line above closes the line's Impuestos.
                aWriter.WriteEndElement()

                Call Leer_CveSat()
                ' The stored text uses strDesc as it stands after Leer_CveSat; the same holds for
                ' Leer_UniSat on the next label.
                davCardex.Item(i1).Item("aDesCveSat") = "Clave producto: " & strCveSat & "  " & strDesc

                Call Leer_UniSat()
                ' The display label shows "01" for a zero-tax line and "02" otherwise, although
                ' the XML always carries ObjetoImp "02".
                If decIva = 0 Then
                    davCardex.Item(i1).Item("aDesUniSat") = "Clave unidad: " & strUniSat & "  " & strDesc & "     Impuesto: 01"
                Else
                    davCardex.Item(i1).Item("aDesUniSat") = "Clave unidad: " & strUniSat & "  " & strDesc & "     Impuesto: 02"
                End If

                davCardex.Item(i1).Item("aTraslados") = "Impuestos Trasladados:"
                ' Display values use two decimals against four in the XML, and the base always
                ' nets only aDsc2.
                davCardex.Item(i1).Item("aBase") = "Base: " & (Format(((decCan * decUni) - decDsc2X), "##0.00")).ToString()
                davCardex.Item(i1).Item("aTipoFactor") = "Tipo de factor:  Tasa"
                davCardex.Item(i1).Item("aTasaOCuota") = "Tasa/Cuota:  " & (Format((decPorcIva / 100), "0.000000")).ToString()
                davCardex.Item(i1).Item("aImpuesto") = "Impuesto:  002" & "  IVA"
                davCardex.Item(i1).Item("aImporte") = "Importe:  " & (Format((decIva), "##0.00")).ToString()
                ' The discount label follows the same flag-13 choice as the Descuento written on
                ' the Concepto.
                If Mid(mVecRfc, 13, 1) = "1" Then
                    If decDsc > 0 Then
                        davCardex.Item(i1).Item("aDescuento") = "Descuento: " & (Format((decDsc), "##0.00")).ToString()
                    Else
                        davCardex.Item(i1).Item("aDescuento") = ""
                    End If
                Else
                    If decDsc2X > 0 Then
                        davCardex.Item(i1).Item("aDescuento") = "Descuento: " & (Format((decDsc2X), "##0.00")).ToString()
                    Else
                        davCardex.Item(i1).Item("aDescuento") = ""
                    End If

                End If
                ' aIsrRet is only set when resico is on; otherwise the row keeps whatever it held.
                If resico = True Then
                    davCardex.Item(i1).Item("aIsrRet") = decIsr
                End If
                decIvaX += decIva

            Next
            cnnBDWeb.Close()
            cnnBDWeb.Dispose()

            cnnBDRFCIva.Close()
            cnnBDRFCIva.Dispose()

            ' Closes Conceptos.
            aWriter.WriteEndElement()
            ' mdecIva receives the unrounded sum of line taxes.
            mdecIva = decIvaX

            aWriter.WriteStartElement(PREFIX, "Impuestos", CFDI_NAMESPACE)

            ' The unrounded tax sum is written with two decimals; this value is not revised later,
            ' unlike SubTotal and Total.
            aWriter.WriteAttributeString("TotalImpuestosTrasladados", decTotIva.ToString("##0.00"))

            ' The retention summary appears only when some line produced a positive retention.
            If decIsrRet > 0 Then
                aWriter.WriteAttributeString("TotalImpuestosRetenidos", decIsrRet.ToString("#0.00"))
                'CREACION DE LOS NODOS DE RETENCION TOTAL DEL CFDI
                aWriter.WriteStartElement(PREFIX, "Retenciones", CFDI_NAMESPACE)
                aWriter.WriteStartElement(PREFIX, "Retencion", CFDI_NAMESPACE)
                aWriter.WriteAttributeString("Impuesto", "001")
                aWriter.WriteAttributeString("Importe", decIsrRet.ToString("##0.00"))
                aWriter.WriteEndElement()
                aWriter.WriteEndElement()
            End If

            aWriter.WriteStartElement(PREFIX, "Traslados", CFDI_NAMESPACE)
            Dim decBase As Decimal
            Dim decImporte As Decimal
            Dim decTasa As Decimal

            ' One Traslado per distinct rate, in the order rates first appeared. A row that fails
            ' is logged and skipped so the rest of the summary is still written.
            For Each drX As DataRow In dtIva.Rows
                Try
                    decBase = drX.Item("base")
                    decImporte = drX.Item("imp")
                    decTasa = drX.Item("tasa")

                    aWriter.WriteStartElement(PREFIX, "Traslado", CFDI_NAMESPACE)

                    aWriter.WriteAttributeString("Base", decBase.ToString("##0.00"))
                    aWriter.WriteAttributeString("Impuesto", "002")
                    aWriter.WriteAttributeString("Importe", decImporte.ToString("##0.00"))
                    aWriter.WriteAttributeString("TipoFactor", "Tasa")
                    aWriter.WriteAttributeString("TasaOCuota", decTasa.ToString("0.000000"))
                    aWriter.WriteEndElement()
                Catch ex As Exception
                    SubsFunc_Generic.WriteErrorLog("SessionID: " + StrGUID + " -- " + Ip + " -- CreaCFDI40_XMLWriter dtIva.Rows -- " + ex.Message, False, Nothing)
                End Try
            Next
            ' Closes the summary Traslados; the next two calls close the header Impuestos and then
            ' Comprobante.
            aWriter.WriteEndElement()

            aWriter.WriteEndElement()

            aWriter.WriteEndElement()

            aWriter.WriteEndDocument()

            ' Flush and Close must come before sw.ToString so that the buffer holds the complete
            ' document.
            aWriter.Flush()
            aWriter.Close()

            ' PreserveWhitespace is false by default, so the indentation from aSettings does not
            ' survive as whitespace nodes.
            CFDICompleto.LoadXml(sw.ToString())
            CFDICompleto.PreserveWhitespace = False
            ' decTotSub held net line amounts; adding the header discount back gives the gross
            ' SubTotal. With flag 13, one line of 1 at 100 and mdecDsc 10: decTotSub 100 becomes
            ' 110, IVA 16, and Total 110 - 10 + 16 = 116.
            decTotSub = decTotSub + mdecDsc

            ' The three amounts pass through claRedondeo.Redondeo with 2 before Total is derived
            ' from them; decIsrRet is subtracted as it stands.
            decTotSub = claRedondeo.Redondeo(decTotSub, 2)
            decTotIva = claRedondeo.Redondeo(decTotIva, 2)
            mdecDsc = claRedondeo.Redondeo(mdecDsc, 2)
            decTotal = decTotSub - mdecDsc + decTotIva - decIsrRet
            ' The caller reads the recomputed total from mdecTotal.
            mdecTotal = decTotal

            If mdecDsc > 0 Then
                ' GetElementsByTagName with the namespace finds the root. The attribute exists
                ' because a positive rounded value implies a positive value at the earlier test.
                CFDICompleto.GetElementsByTagName("Comprobante", "http://www.sat.gob.mx/cfd/4")(0).Attributes("Descuento").Value = mdecDsc.ToString("##0.00")
            End If
            CFDICompleto.GetElementsByTagName("Comprobante", "http://www.sat.gob.mx/cfd/4")(0).Attributes("SubTotal").Value = decTotSub.ToString("##0.00")
            CFDICompleto.GetElementsByTagName("Comprobante", "http://www.sat.gob.mx/cfd/4")(0).Attributes("Total").Value = decTotal.ToString("##0.00")

        Catch ex As Exception
            ' Failure is reported only through mDllStatus and mDllMsg. If it happens before the
            ' document is parsed, CFDICompleto is not reloaded.
            mDllStatus = "500"
            mDllMsg = ex.Message
            cnnBDWeb.Close()
            cnnBDWeb.Dispose()
            cnnBDRFCIva.Close()
            cnnBDRFCIva.Dispose()
        End Try

    End Sub

End Class
