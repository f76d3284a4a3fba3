' Reads one sale ticket, chosen by the folio in mFolX, from the BDWeb database and loads it into
' the invoicing state. Leer_Ticket reads the header amounts from WebCta into fields and Vars,
' works out the discount ratio, the payment method and the location, and builds strcnnBDWeb.
' Leer_Plus then reuses that connection string, so it expects Leer_Ticket to have run first.
' Leer_Plus appends line items to davCardex, checks the vwPag payments for credit, and, when
' bolLeeNotas is set, copies items, discounts and payments into Vars tables. Most database
' failures are logged and flagged in mBolProcessError instead of being thrown, and Option Compare
' Text makes string comparisons with = case-insensitive.
Option Compare Text

Imports System.Data.SqlClient

Partial Public Class Rfc_Facturar

    ''' <summary>
    ''' Reads the WebCta header row for the folio and copies its amounts into fields. Numeric
    ''' columns are read by ordinal position, so a change to the column order of WebCta shifts which
    ''' amount lands in which field.
    ''' </summary>
    Private Sub Leer_Ticket()
        'LEER TICKET
        Vars.mdecPorDsc = 0

        mMetPagWeb = "01 Efectivo"

        'acceso a BDWeb
        strBDWeb = "BDWeb"
        ' The result is kept in strcnnBDWeb, and every later query in Leer_Plus opens cnnBDWeb
        ' with it. Pooling is off, so each Open makes a new physical connection.
        strcnnBDWeb = "Data Source=" & mPathSvrVta & ";User ID=sa;Password=" & mstrPswSql & ";" & "Initial Catalog=" & strBDWeb & ";POOLING=FALSE;Connection Timeout=" & Vars.mIntSQLTimeOut
        Try
            ' bolExisteTkt becomes True only after a row has been read, so a missing folio or an
            ' early error leaves it False.
            bolExisteTkt = False
            cnnBDWeb.ConnectionString = strcnnBDWeb
            cnnBDWeb.Open()
            strDatos = "SELECT * FROM WebCta WHERE WebCta_Fol = @Fol"
            cmdDatos = New SqlCommand(strDatos, cnnBDWeb)
            ' If(mFolX, "") sends an empty string when the folio is Nothing, so the parameter
            ' always has a value.
            cmdDatos.Parameters.AddWithValue("@Fol", If(mFolX, ""))
            dapDatos.SelectCommand = New SqlCommand(strDatos, cnnBDWeb)
            dapDatos.SelectCommand.Parameters.AddWithValue("@Fol", If(mFolX, ""))
            DarDatos = cmdDatos.ExecuteReader
            ' Only the first matching row is read, and any further rows with the same folio are
            ' ignored.
            If DarDatos.HasRows Then
                If DarDatos.Read Then
                    Try
                        ' Each amount has its own Try because GetDecimal throws on DBNull or a
                        ' non-decimal column, so a bad column zeroes just that one field.
                        mdecSubtotalx = DarDatos.GetDecimal(3)
                    Catch ex As Exception
                        mdecSubtotalx = 0
                    End Try
                    Try
                        mdecDsc = DarDatos.GetDecimal(4)
                    Catch ex As Exception
                        mdecDsc = 0
                    End Try
                    Try
                        mdecSubTotal = DarDatos.GetDecimal(5)
                    Catch ex As Exception
                        mdecSubTotal = 0
                    End Try
                    Try
                        mdecIva = DarDatos.GetDecimal(6)
                    Catch ex As Exception
                        mdecIva = 0
                    End Try
                    Try
                        mdecTotal = DarDatos.GetDecimal(7)
                    Catch ex As Exception
                        mdecTotal = 0
                    End Try
                    Try
                        mdecPro = DarDatos.GetDecimal(8)
                    Catch ex As Exception
                        mdecPro = 0
                    End Try
                    Try
                        mdecSub2 = DarDatos.GetDecimal(10)
                    Catch ex As Exception
                        mdecSub2 = 0
                    End Try
                    Try
                        mdecDsc2 = DarDatos.GetDecimal(11)
                    Catch ex As Exception
                        mdecDsc2 = 0
                    End Try
                    ' The discount ratio comes from columns 11 and 10: for example, mdecDsc2 of 15
                    ' over mdecSub2 of 150 gives 0.1. The guard keeps a zero or missing second
                    ' subtotal from causing a division by zero.
                    If mdecSub2 > 0 Then
                        Vars.mdecPorDsc = mdecDsc2 / mdecSub2
                    Else
                        Vars.mdecPorDsc = 0
                    End If
                    Try
                        mMetPagWeb = DarDatos.ReadStringOrEmpty(13, "").Trim
                    Catch ex As Exception
                        mMetPagWeb = "01 Efectivo"
                    End Try
                    Try
                        mLoc = DarDatos.ReadStringOrEmpty(15, "").Trim
                    Catch ex As Exception
                        mLoc = "1"
                    End Try
                    ' Val of an empty or non-numeric location gives 0, so "" or "0" becomes 1.
                    ' After this line the location is never below 1.
                    If Val(mLoc) < 1 Then mLoc = 1
                    bolExisteTkt = True
                    ' Columns 3 to 8 are read again here without per-field guards, so a NULL
                    ' throws to the outer Catch, which logs "Leer Ticket 1" and sets
                    ' mBolProcessError while bolExisteTkt is already True. mDllRFC gets the total
                    ' with two decimals, so 1234.5 becomes "1234.50".
                    If bolLeeNotas Then
                        Vars.mBNSuma = DarDatos.GetDecimal(3)
                        Vars.mBNDesc = DarDatos.GetDecimal(4)
                        Vars.mBNSubTotal = DarDatos.GetDecimal(5)
                        Vars.mBNIva = DarDatos.GetDecimal(6)
                        Vars.mBNTotal = DarDatos.GetDecimal(7)
                        Vars.mBNPropinas = DarDatos.GetDecimal(8)
                        mDllRFC = Vars.mBNTotal.ToString("0.00")
                    End If
                End If
            End If
            DarDatos.Close()
        Catch ex As Exception
            ' The method never rethrows, so callers must check mBolProcessError. The log line
            ' carries the session id and IP to tie it to a request.
            mDllMsg = ex.Message.ToString
            SubsFunc_Generic.WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- Leer Ticket 1 - " & mDllMsg, False, Nothing)
            mBolProcessError = True
        Finally
            ' Cleanup has its own Try, so an error while disposing is logged separately under
            ' "Leer Ticker 2" instead of escaping the method.
            Try
                cmdDatos.Dispose()
                dapDatos.Dispose()
                cnnBDWeb.Close()
                cnnBDWeb.Dispose()
            Catch ex As Exception
                mDllMsg = ex.Message.ToString
                SubsFunc_Generic.WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- Leer Ticker 2 - " & mDllMsg, False, Nothing)
                mBolProcessError = True
            End Try
        End Try
    End Sub

    ''' <summary>
    ''' Appends line items for the folio to davCardex and then reads the folio's payments. Rows are
    ''' added with AddNew, so any rows davCardex already holds are kept. When bolLeeNotas is set, it
    ''' also builds the item, discount and payment tables in Vars.
    ''' </summary>
    Private Sub Leer_Plus()
        ' Character 13 of mVecRfc selects the mode. "1" bills the whole ticket as one line under
        ' the generic key modClaveFacManual; any other value copies each ticket detail row.
        If Mid(mVecRfc, 13, 1) = "1" Then ' Si factura con clave generica
            strPluX = modClaveFacManual
            decCanX = 1
            Leer_Concepto2()
            ' This Open and the two sums sit outside any Try that catches connection errors, so a
            ' failure to connect here reaches the caller.
            cnnBDWeb.ConnectionString = strcnnBDWeb
            cnnBDWeb.Open()
            strSum = "SELECT SUM(aNet) FROM vwCta WHERE aFol = @Fol"
            cmdSum = New SqlCommand(strSum, cnnBDWeb)
            cmdSum.Parameters.AddWithValue("@Fol", If(mFolX, ""))
            Try
                ' SUM over no rows returns DBNull, and converting it to Decimal throws, so a folio
                ' with no vwCta rows gives 0 here.
                decUniX = cmdSum.ExecuteScalar
            Catch ex As Exception
                decUniX = 0
            End Try
            strSum = "SELECT SUM(aIva) FROM vwCta WHERE aFol = @Fol"
            cmdSum = New SqlCommand(strSum, cnnBDWeb)
            cmdSum.Parameters.AddWithValue("@Fol", If(mFolX, ""))
            Try
                mdecIva = cmdSum.ExecuteScalar
            Catch ex As Exception
                mdecIva = 0
            End Try
            cnnBDWeb.Close()
            cnnBDWeb.Dispose()
            ' The quantity is fixed at 1, so the extension equals the unit amount: a net sum of
            ' 580.00 gives unit and extension 580.00. The IVA sum replaces the mdecIva that
            ' Leer_Ticket read from WebCta.
            decExtX = decUniX
            strTabIva = ""

            Try
                ' The generic line fills only the first seven columns, and the others keep the
                ' table defaults. strDesX and strUniX are not set in this branch, so they hold
                ' whatever they held before, including after Leer_Concepto2. Any error while
                ' adding the row is ignored.
                With Me.davCardex.AddNew
                    .BeginEdit()
                    .Item("aClave") = strPluX
                    .Item("aDescripcion") = strDesX
                    .Item("aCantidad") = decCanX
                    .Item("aUnitario") = decUniX
                    .Item("aExtension") = decExtX
                    .Item("aUnidad") = strUniX
                    .Item("aTabIva") = strTabIva
                    .EndEdit()
                End With
            Catch ex As Exception

            End Try
            Vars.strDesXC = strDesX
            Vars.decCanXC = decCanX
            Vars.decUniXC = decUniX
            Vars.decExtXC = decExtX
            Vars.strUniXC = strUniX
        Else ' Lee detalle del ticket
            Try
                bolExisteTkt = False
                cnnBDWeb.ConnectionString = strcnnBDWeb
                cnnBDWeb.Open()
                strCdx = "SELECT * FROM vwCdx WHERE aFol = @Fol"
                dapCdx.SelectCommand = New SqlCommand(strCdx, cnnBDWeb)
                dapCdx.SelectCommand.Parameters.AddWithValue("@Fol", If(mFolX, ""))
                ' If the fill fails, the Catch replaces davCdx with an empty view, so the loop
                ' below runs no times.
                dasCdx = New DataSet
                dapCdx.Fill(dasCdx, "tabCdx")
                If Not dasCdx Is Nothing Then
                    davCdx = New DataView
                    davCdx = dasCdx.Tables("tabCdx").DefaultView
                End If
            Catch ex As Exception
                mDllMsg = ex.Message.ToString
                SubsFunc_Generic.WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- Leer Plus 1 - " & mDllMsg, False, Nothing)
                mBolProcessError = True
                davCdx = New DataView
            Finally
                Me.cmdCdx.Dispose()
                Me.dapCdx.Dispose()
                Me.cnnBDWeb.Close()
                Me.cnnBDWeb.Dispose()
            End Try

            ' Rows are taken from the table by index. DefaultView has no sort or filter here, so
            ' index intI in the view matches row intI in the table. Each field has its own Try
            ' because converting DBNull to a string or Decimal throws, so a NULL or missing column
            ' falls back to "" or 0 instead of dropping the row.
            For intI = 0 To Me.davCdx.Count - 1
                Try
                    dr1 = Me.dasCdx.Tables("tabCdx").Rows(intI)
                    ' Obtiene clave plu
                    Try
                        strPluX = dr1.Item("aPlu")
                    Catch ex As Exception
                        strPluX = ""
                    End Try
                    ' Obtiene la descripcion
                    Try
                        strDesX = dr1.Item("aDes").Trim
                    Catch ex As Exception
                        strDesX = ""
                    End Try
                    ' Obtiene la cantidad
                    Try
                        decCanX = dr1.Item("aCan")
                    Catch ex As Exception
                        decCanX = 0
                    End Try
                    ' Obtiene unitario
                    Try
                        decUniX = dr1.Item("aUniNet")
                    Catch ex As Exception
                        decUniX = 0
                    End Try
                    ' Calcula la extension
                    Try
                        ' The extension is computed rather than read from the view, for example 3
                        ' × 12.50 = 37.50. An overflow falls back to 0.
                        decExtX = decCanX * decUniX
                    Catch ex As Exception
                        decExtX = 0
                    End Try
                    ' Obtiene unidad
                    Try
                        strUniX = dr1.Item("aUnd").Trim
                    Catch ex As Exception
                        strUniX = ""
                    End Try
                    ' Obtiene tipo IVA
                    Try
                        ' ToString turns a NULL aCar into an empty string without reaching the
                        ' Catch.
                        strTabIva = dr1.Item("aCar").ToString
                    Catch ex As Exception
                        strTabIva = ""
                    End Try
                    ' Obtiene status producto
                    Try
                        strStaSku = dr1.Item("aStaSku").Trim
                    Catch ex As Exception
                        strStaSku = ""
                    End Try

                    Try
                        strCveSat = dr1.Item("aCveSat").Trim
                    Catch ex As Exception
                        strCveSat = ""
                    End Try
                    Try
                        strUniSat = dr1.Item("aUniSat").Trim
                    Catch ex As Exception
                        strUniSat = ""
                    End Try
                    Try
                        ' Unlike the other text fields, this one falls back to "0" rather than an
                        ' empty string.
                        strTabIva2 = dr1.Item("aTabIva")
                    Catch ex As Exception
                        strTabIva2 = "0"
                    End Try
                    Try
                        strCveSatDes = dr1.Item("aCveSatDes").Trim
                    Catch ex As Exception
                        strCveSatDes = ""
                    End Try
                    Try
                        strUniSatDes = dr1.Item("aUniSatDes").Trim
                    Catch ex As Exception
                        strUniSatDes = ""
                    End Try
                    Try
                        decPorcIva = dr1.Item("aPorcIva")
                    Catch ex As Exception
                        decPorcIva = 0
                    End Try

                    Try
                        ' aSku goes through CDec before it is stored in strSkuX, so a NULL or
                        ' non-numeric value gives 0.
                        strSkuX = CDec(dr1.Item("aSku"))
                    Catch ex As Exception
                        strSkuX = 0
                    End Try
                    Try
                        decUni2X = dr1.Item("aUni2")
                    Catch ex As Exception
                        decUni2X = 0
                    End Try
                    Try
                        decDsc2X = dr1.Item("aDsc2")
                    Catch ex As Exception
                        decDsc2X = 0
                    End Try
                    ' mCtaPred is cleared for every detail row, so aCtaPred is always stored empty
                    ' by this loop.
                    mCtaPred = ""

                    Try
                        ' A failure to add one row is ignored, and the loop moves on to the next
                        ' detail row.
                        With Me.davCardex.AddNew
                            .BeginEdit()
                            .Item("aClave") = strPluX
                            .Item("aDescripcion") = strDesX
                            .Item("aCantidad") = decCanX
                            .Item("aUnitario") = decUniX
                            .Item("aExtension") = decExtX
                            .Item("aUnidad") = strUniX
                            .Item("aTabIva") = strTabIva
                            .Item("aCveSat") = strCveSat
                            .Item("aUniSat") = strUniSat
                            .Item("aCtaPred") = mCtaPred
                            .Item("aStaSku") = strStaSku
                            .Item("aTabIva2") = strTabIva2
                            .Item("aDesCveSat") = strCveSatDes
                            .Item("aDesUniSat") = strUniSatDes
                            .Item("aPorcIva") = decPorcIva
                            .Item("aSku") = strSkuX
                            .Item("aUni2") = decUni2X
                            .Item("aDsc2") = decDsc2X
                            .EndEdit()
                        End With
                    Catch ex As Exception

                    End Try
                Catch ex As Exception
                End Try

            Next intI
        End If
        ' The payment check uses its own local adapter, DataSet and view, so it leaves davCdx and
        ' dasCdx as the detail branch left them.
        Dim mdaCdx As New DataView
        Dim mdaDsX As New DataSet
        Dim mdaDaX As New SqlDataAdapter
        ' Verifica si se incluyo la formas de pago para credito
        Try
            Me.cnnBDWeb.ConnectionString = Me.strcnnBDWeb
            Me.cnnBDWeb.Open()
            strCdx = "SELECT * FROM vwPag WHERE aFol = @Fol"
            mdaDaX.SelectCommand = New SqlCommand(strCdx, cnnBDWeb)
            mdaDaX.SelectCommand.Parameters.AddWithValue("@Fol", If(mFolX, ""))
            mdaDsX = New DataSet
            mdaCdx = New DataView
            mdaDaX.Fill(mdaDsX, "tabCdx")
            If Not mdaDsX Is Nothing Then
                mdaCdx = New DataView
                mdaCdx = mdaDsX.Tables("tabCdx").DefaultView
            End If

            ' Any payment whose aPlu starts with "93" sets bolCxc and ends the search. bolCxc is
            ' never set back to False here, so a True from an earlier call remains.
            For Each dr As DataRowView In mdaCdx
                If dr.Row.Item("aPlu").ToString.StartsWith("93") Then
                    bolCxc = True
                    Exit For
                End If
            Next

        Catch ex As Exception
            mDllMsg = ex.Message.ToString
            SubsFunc_Generic.WriteErrorLog("SessionID: " & StrGUID & " -- " & Ip & " -- Leer Plus 2 - " & mDllMsg, False, Nothing)
            mBolProcessError = True
            ' bolErrPag marks a failure to read payments apart from the general mBolProcessError.
            bolErrPag = True
        Finally
            Me.cmdCdx.Dispose()
            mdaDaX.Dispose()
            Me.cnnBDWeb.Close()
            Me.cnnBDWeb.Dispose()
        End Try

        If bolLeeNotas Then
            '   Determinación de descuentos
            Dim lstDescuentos As New List(Of String)
            Vars.mBNdtArticulos = New DataTable
            Vars.mBNdtArticulos.Columns.Add("descripcion", GetType(String))
            Vars.mBNdtArticulos.Columns.Add("cantidad", GetType(Decimal))
            Vars.mBNdtArticulos.Columns.Add("unitario", GetType(Decimal))
            Vars.mBNdtArticulos.Columns.Add("extension", GetType(Decimal))
            Vars.mBNdtArticulos.Columns.Add("grabado", GetType(String))

            ' Every row in davCardex is copied, including rows added before this call. The
            ' "grabado" column takes the aTabIva value.
            For Each dr As DataRowView In Me.davCardex
                Dim drrX As DataRow = dr.Row
                Dim drxRow As DataRow = Vars.mBNdtArticulos.NewRow()
                drxRow("descripcion") = drrX.Item("aDescripcion")
                drxRow("cantidad") = drrX.Item("aCantidad")
                drxRow("unitario") = drrX.Item("aUnitario")
                drxRow("extension") = drrX.Item("aExtension")
                drxRow("grabado") = drrX.Item("aTabIva")
                Vars.mBNdtArticulos.Rows.Add(drxRow)
            Next

            Try
                Me.cnnBDWeb.ConnectionString = Me.strcnnBDWeb
                Me.cnnBDWeb.Open()
                strCdx = "SELECT * FROM vwDsc WHERE aFol = @Fol"
                Me.dapCdx.SelectCommand = New SqlCommand(strCdx, cnnBDWeb)
                Me.dapCdx.SelectCommand.Parameters.AddWithValue("@Fol", If(mFolX, ""))
                Me.dasCdx = New DataSet
                ' davCdx is replaced with an empty view before Fill, so a failed Fill leaves the
                ' loop below with no rows. Errors in this block are not logged and do not set
                ' mBolProcessError.
                Me.davCdx = New DataView
                Me.dapCdx.Fill(Me.dasCdx, "tabCdx")
                If Not Me.dasCdx Is Nothing Then
                    Me.davCdx = New DataView
                    Me.davCdx = Me.dasCdx.Tables("tabCdx").DefaultView
                End If
            Catch ex As Exception

            Finally
                Me.cmdCdx.Dispose()
                Me.dapCdx.Dispose()
                Me.cnnBDWeb.Close()
                Me.cnnBDWeb.Dispose()
            End Try

            Vars.mBNdtDescuentos = New DataTable
            Vars.mBNdtDescuentos.Columns.Add("descripcion", GetType(String))
            Vars.mBNdtDescuentos.Columns.Add("unitario", GetType(Decimal))

            For Each dr As DataRowView In Me.davCdx
                Dim drrX As DataRow = dr.Row
                ' Rows are deduplicated by aReg: the first row for each register is kept and later
                ' rows with the same aReg are dropped.
                If Not lstDescuentos.Contains(drrX.Item("aReg")) Then
                    lstDescuentos.Add(drrX.Item("aReg"))
                    Dim drxRow As DataRow = Vars.mBNdtDescuentos.NewRow()
                    drxRow("descripcion") = drrX.Item("aDes")
                    drxRow("unitario") = drrX.Item("aImp")
                    Vars.mBNdtDescuentos.Rows.Add(drxRow)
                End If
            Next

            ''''''''''''''''''''''''''''''''''''''''''''''''''''
            '   Determinación de formas de pago
            ''''''''''''''''''''''''''''''''''''''''''''''''''''
            Try
                Me.cnnBDWeb.ConnectionString = Me.strcnnBDWeb
                Me.cnnBDWeb.Open()
                strCdx = "SELECT * FROM vwPag WHERE aFol = @Fol"
                Me.dapCdx.SelectCommand = New SqlCommand(strCdx, cnnBDWeb)
                Me.dapCdx.SelectCommand.Parameters.AddWithValue("@Fol", If(mFolX, ""))
                Me.dasCdx = New DataSet
                ' The payments are read the same way as the discounts, so a failed Fill here also
                ' yields an empty mBNdtPagos without logging.
                Me.davCdx = New DataView
                Me.dapCdx.Fill(Me.dasCdx, "tabCdx")
                If Not Me.dasCdx Is Nothing Then
                    Me.davCdx = New DataView
                    Me.davCdx = Me.dasCdx.Tables("tabCdx").DefaultView
                End If
            Catch ex As Exception

            Finally
                Me.cmdCdx.Dispose()
                Me.dapCdx.Dispose()
                Me.cnnBDWeb.Close()
                Me.cnnBDWeb.Dispose()
            End Try

            Vars.mBNdtPagos = New DataTable
            Vars.mBNdtPagos.Columns.Add("descripcion", GetType(String))
            Vars.mBNdtPagos.Columns.Add("unitario", GetType(Decimal))

            For Each dr As DataRowView In Me.davCdx
                Dim drrX As DataRow = dr.Row
                If Not lstDescuentos.Contains(drrX.Item("aReg")) Then
                    lstDescuentos.Add(drrX.Item("aReg"))
                    Dim drxRow As DataRow = Vars.mBNdtPagos.NewRow()
                    drxRow("descripcion") = drrX.Item("aDes")
                    drxRow("unitario") = drrX.Item("aImp")
                    Vars.mBNdtPagos.Rows.Add(drxRow)
                End If
            Next
        End If

    End Sub

End Class
