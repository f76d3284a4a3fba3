' Builds a CFDI 4.0 invoice, then signs, validates and stamps it, and afterwards prepares totals,
' the amount in words and status fields. Crear_Factura_y_Timbrar must set the GUID temp folder and
' file paths first, because Timbrar40 reads them. Timbrar40 then builds, strips, signs, validates
' and stamps the XML in that order. Any failure sets mBolErr, and the caller returns before
' touching totals.
Option Strict Off
Option Explicit On

Imports System.Xml

Partial Public Class Rfc_Facturar



    Public Sub Crear_Factura_y_Timbrar()

        ' Each run's temporary files go under their own GUID folder.
        strBaseTmp = mPathDocsPdv & "Rfc\TEMP\" & StrGUID

        mFac = strReferencia

        mFec = Format(Now(), "dd-MM-yyyy").ToString()

        mCli = mCliNom

        Elimina_caracteres()

        mDoc = mFeSer & mFac & " " & mFec & " " & mCli

        cfdiXmlTemp = mPathDocsPdv & "Rfc\TEMP\" & StrGUID & "\Rfc\TEMP\" & mFac & ".nt.xml"
        ' The stamped XML takes the document's name, as the PDF, the mail and the already-invoiced
        ' lookup expect it.
        cfdiXmlTimb = mPathCfd & mDoc & ".xml"
        ' The stamped file is also the one the tax analysis reads back after saving.
        strDocXml = cfdiXmlTimb

        okValida = False

        CfdiXML = New XmlDocument()
        CFDITimbrado = New XmlDocument()

        Timbrar40()

        If mBolErr Then
            Exit Sub
        End If

        'Aquí empezamos con la lógica

        modDecPorIva = modDecIva

        ' A zero rate falls back to 16.
        If modDecPorIva = 0 Then modDecPorIva = New Decimal(16) 'Ahora sólo en Piezas con 0% de I.V.A.

        decIva = decTotIva

        mdecTotal = Math.Round(mdecTotal, 2)
        ' The total is rebuilt from subtotal plus VAT and then rounded, e.g. 100.004 + 16.00 =
        ' 116.004, which becomes 116.00.
        decTotal = CDec(CDec(decTotSub) + CDec(decTotIva))

        modDecIva = decTotIva

        decTotal = Math.Round(decTotal, 2)

        With claImpTxt
            .Clase_DblImporte = CDbl(mdecTotal)
            .Clase_StrImporte = ""
            .Clase_StrMoneda = "P"
            .Clase_ConvierteImporteAtexto()
        End With

        modImpTxt = claImpTxt.Clase_StrImporte

        modStaRei = "A"

        ' Only the final value "W" survives.
        modStaRei = "W"
        mMail = "Documento PDF y XML enviado a: " & mCliEma

        mCliCve = mCveRfc
        mNomPac = "Solución Factible"
        mCtaPag = "0000"

        mBolErr = False

    End Sub

    Private Sub Timbrar40()

        CreateBaseFiles(True, strBaseTmp)

        CertificadoPac = mUsuPac.Trim
        ClaveCertPac = mPswPac.Trim

        ' The case-insensitive replace also turns ".CER" into ".pfx".
        mcertificadoSello = Replace(mFeRutCer, ".cer", ".pfx", 1, -1, CompareMethod.Text)
        mclaveCertSello = mFeSelPsw

        mPathBase = mPathDocsPdv & "Rfc\TEMP\" & StrGUID & "\Rfc\Base40\"

        CfdiBase = mPathBase & "cfdi-base40.xml"
        xsltCadenaoriginal = mPathBase & "cadenaoriginal_4_0.xslt"
        esquemaCFDv4 = mPathBase & "cfdv40.xsd"

        bolTimbrar = False

        CFDICompleto = New XmlDocument()

        CreaCFDI40_XMLWriter()
        RemueveBlancos40()
        FirmaCFDI40()

        ' The caller clears okValida beforehand, so stamping runs only if the build or sign steps
        ' set it.
        If okValida Then

            If Valida40() Then

                ' The unstamped, signed XML is saved before stamping.
                CFDICompleto.Save(cfdiXmlTemp)

                'Aquí empezamos a timbrar
                TimbraCFDI40()

            Else

                mBolErr = True

            End If

        Else

            mBolErr = True
        End If

    End Sub

End Class
