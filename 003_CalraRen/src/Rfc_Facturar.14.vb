Imports System.Data.SqlClient

Partial Public Class Rfc_Facturar

    ''' <summary>
    ''' Records the stamped invoice in RfcFacturas with the same 43-value layout as
    ''' Registrar_FolioNoTimbrado: folio, receiver RFC, date, subtotal, VAT and total, type "F", the
    ''' stamp's UUID, the series in place of "Z", the client, the ticket's folio and its date, as
    ''' vwRfcFacturas and vwTkt find an invoiced ticket.
    ''' </summary>
    Private Sub Grabar_factura()
        ' SQL Server reads yyyyMMdd the same way under any language or date format setting.
        strFechaG = Format(Now, "yyyyMMdd HH:mm:ss").ToString()
        Me.strFacturas = "INSERT INTO RfcFacturas VALUES (" _
        & PreparaStr(Me.intFolio.ToString()) & "," _
        & PreparaStr(mCliRfc) & "," _
        & PreparaStr(strFechaG) & "," _
        & PreparaStr(mdecSubTotal.ToString(Globalization.CultureInfo.InvariantCulture)) & "," _
        & PreparaStr(mdecIva.ToString(Globalization.CultureInfo.InvariantCulture)) & "," _
        & PreparaStr(mdecTotal.ToString(Globalization.CultureInfo.InvariantCulture)) & "," _
        & PreparaStr(0) & "," _
        & PreparaStr(0) & "," _
        & PreparaStr(0) & "," _
        & PreparaStr("F") & "," _
        & PreparaStr(0) & "," _
        & PreparaStr(mUuid) & "," _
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
        & PreparaStr(mFeSer) & "," _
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
        & PreparaStr(Me.intTkt) & "," _
        & PreparaStr(Format(Me.mDatFecTkt.Date, "yyyyMMdd HH:mm:ss").ToString()) & "," _
        & PreparaStr(0) & "," _
        & PreparaStr(0) _
        & ")"
        Me.dapFacturas.InsertCommand = New SqlCommand(Me.strFacturas, Me.cnnBDRFC)
        Me.strDatos = Me.strFacturas
        Actualiza_datos()
    End Sub

End Class
