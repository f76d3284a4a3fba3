Option Compare Text

Imports System.Net.Http
Imports System.Web.HttpUtility
Imports Newtonsoft.Json
Imports System.Data.SqlClient
Imports log4net

Partial Public Class Rfc_Facturar

    ''' <summary>
    ''' Writes one RfcCardex row per entry in davCardex, all under the current folio, client RFC and
    ''' status. The connection is opened once for the whole loop and closed after it; a failure in
    ''' Open is not caught here and ends the call before any row is written.
    ''' </summary>
    Private Sub Grabar_cardex()
        Dim Fecha_Fact As String
        cnnBDRFC.ConnectionString = mstrCnnBDRFC
        cnnBDRFC.Open()
        ' Taken once before the loop so every row written by one call carries the same timestamp,
        ' as text with a 24-hour clock.
        Fecha_Fact = Format(Now, "yyyyMMdd HH:mm:ss").ToString()
        For intI = 0 To davCardex.Count - 1
            ' Each column is read in its own Try, so a missing column or a failed trim or
            ' conversion only blanks that one value. Text falls back to "", amounts to 0, and the
            ' VAT table and SKU status to "0".
            Try
                If Not IsDBNull(davCardex(intI).Item("aClave")) Then
                    strClave = davCardex(intI).Item("aClave").trim()
                Else
                    strClave = ""
                End If
            Catch ex As Exception
                strClave = ""
            End Try
            Try
                If Not IsDBNull(davCardex(intI).Item("aDescripcion")) Then
                    strDes = davCardex(intI).Item("aDescripcion").Trim
                Else
                    strDes = ""
                End If
            Catch ex As Exception
                strDes = ""
            End Try
            Try
                If Not IsDBNull(davCardex(intI).Item("aCantidad")) Then
                    decCan = davCardex(intI).Item("aCantidad")
                Else
                    decCan = 0
                End If
            Catch ex As Exception
                decCan = 0
            End Try
            Try
                If Not IsDBNull(davCardex(intI).Item("aUnitario")) Then
                    decUni = davCardex(intI).Item("aUnitario")
                Else
                    decUni = 0
                End If
            Catch ex As Exception
                decUni = 0
            End Try
            Try
                If Not IsDBNull(davCardex(intI).Item("aUnidad")) Then
                    strUni = davCardex(intI).Item("aUnidad").Trim
                Else
                    strUni = ""
                End If
            Catch ex As Exception
                strUni = ""
            End Try
            Try
                If Not IsDBNull(davCardex(intI).Item("aTabIva2")) Then
                    strTabIva = davCardex(intI).Item("aTabIva2").Trim
                Else
                    strTabIva = "0"
                End If
            Catch ex As Exception
                strTabIva = "0"
            End Try
            Try
                If Not IsDBNull(davCardex(intI).Item("aStaSku")) Then
                    strStaSku = davCardex(intI).Item("aStaSku").Trim
                Else
                    strStaSku = "0"
                End If
            Catch ex As Exception
                strStaSku = "0"
            End Try
            Try
                If Not IsDBNull(davCardex(intI).Item("aSku")) Then
                    strSkuX = davCardex(intI).Item("aSku").trim()
                Else
                    strSkuX = ""
                End If
            Catch ex As Exception
                strSkuX = ""
            End Try
            ' When the SKU status is "0", including when it was null or unreadable, the SKU is
            ' stored as the key instead of the item key, so an empty SKU gives an empty key.
            If strStaSku = "0" Then
                strClave = strSkuX
            End If
            Try
                ' VALUES is positional with no column list, so the order and count of values must
                ' match the RfcCardex table exactly.
                strDatos = "INSERT INTO RfcCardex VALUES (" &
                PreparaStr(intFolio) & "," & PreparaStr(mCliRfc) & "," & PreparaStr(Fecha_Fact) & "," & PreparaStr(mStaFac) & "," & PreparaStr(strClave) & "," &
                PreparaStr(strDes) & "," & PreparaStr(decCan) & "," & PreparaStr(decUni) & "," & PreparaStr(strUni) & "," & PreparaStr(strTabIva) & ")"
                ' The IEPS layout keeps the same ten values and adds eight more columns, filled
                ' with zeros and "00". This statement replaces the shorter one.
                If bolIepsVersion = True Then
                    strDatos = "INSERT INTO RfcCardex VALUES (" &
                    PreparaStr(intFolio) & "," & PreparaStr(mCliRfc) & "," & PreparaStr(Fecha_Fact) & "," & PreparaStr(mStaFac) & "," & PreparaStr(strClave) & "," &
                    PreparaStr(strDes) & "," & PreparaStr(decCan) & "," & PreparaStr(decUni) & "," & PreparaStr(strUni) & "," & PreparaStr(strTabIva) & "," & PreparaStr(0.0) & "," & PreparaStr(0.0) & "," & PreparaStr(0.0) & "," & PreparaStr(0.0) & "," & PreparaStr(0.0) & "," & PreparaStr("00") & "," & PreparaStr(0.0) & "," & PreparaStr(0.0) & ")"
                End If
                dapDatos.InsertCommand = New SqlCommand(strDatos, cnnBDRFC)
                ' Actualiza_datos2 runs whatever strDatos holds on cnnBDRFC, so both must be ready
                ' before this call. Anything else thrown in this block is swallowed, and the loop
                ' goes on to the next row.
                Actualiza_datos2()
            Catch ex As Exception
            End Try
        Next
        cnnBDRFC.Close()
    End Sub

    ''' <summary>
    ''' Turns the two-digit payment code in mMetPagWeb into display text in mMetPagDes, with the
    ''' code repeated before the name; for example "28" gives "28 Tarjeta de débito".
    ''' </summary>
    Private Sub Asignar_MetPag()
        Select Case mMetPagWeb
            Case "01"
                mMetPagDes = "01 Efectivo"
            Case "02"
                mMetPagDes = "02 Cheque nominativo"
            Case "03"
                mMetPagDes = "03 Transferencia electrónica de fondos"
            Case "04"
                mMetPagDes = "04 Tarjeta de crédito"
            Case "05"
                mMetPagDes = "05 Monedero electrónico"
            Case "06"
                mMetPagDes = "06 Dinero electrónico"
            Case "08"
                mMetPagDes = "08 Vales de despensa"
            Case "12"
                mMetPagDes = "12 Dación en pago"
            Case "13"
                mMetPagDes = "13 Pago por subrogación"
            Case "14"
                mMetPagDes = "14 Pago por consignación"
            Case "15"
                mMetPagDes = "15 Condonación"
            Case "17"
                mMetPagDes = "17 Compensación"
            Case "23"
                mMetPagDes = "23 Novación"
            Case "24"
                mMetPagDes = "24 Confusión"
            Case "25"
                mMetPagDes = "25 Remisión de deuda"
            Case "26"
                mMetPagDes = "26 Prescripción o caducidad"
            Case "27"
                mMetPagDes = "27 A satisfacción del acreedor"
            Case "28"
                mMetPagDes = "28 Tarjeta de débito"
            Case "29"
                mMetPagDes = "29 Tarjeta de servicios"
            Case "30"
                mMetPagDes = "30 Aplicacion de anticipos"
            Case "99"
                mMetPagDes = "99 Por Definir"
            ' Any unlisted code, such as "07", an empty string or a single digit "1", falls back
            ' to cash, so mMetPagDes is always set.
            Case Else
                mMetPagDes = "01 Efectivo"
        End Select
    End Sub

    ''' <summary>
    ''' Runs strDatos on cnnBDRFC without opening or closing the connection, which the caller owns.
    ''' A failed statement is logged with the session ID and IP and not rethrown.
    ''' </summary>
    Private Sub Actualiza_datos2()
        Try
            cmdDatos = New SqlCommand(strDatos, cnnBDRFC)
            cmdDatos.ExecuteNonQuery()
        Catch ex As Exception
            WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- Actualiza_datos2: " & ex.Message, False, ex)
        Finally
            ' Disposing in Finally releases the command whether or not the statement succeeded.
            cmdDatos.Dispose()
        End Try
    End Sub
End Class
