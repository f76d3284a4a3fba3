' A Windows Forms test client for a point-of-sale web API. PrepData first fetches the sale-type,
' item and tax catalogs with a bearer token and indexes them in memory. AddPlu and AddCta fill
' shared DataTables and running totals with order lines and payments, and AddCta also builds the
' order object and its JSON. SendData then rebuilds the same order from those fields and posts it
' through OrderPOST. Every API call first passes through GetValidationTokens, which refreshes or
' renews the token held in the module-level variables and persists it with SaveSettingsDat.
Imports System.Net
Imports System.Net.Security
Imports System.Text
Imports System.IO
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports Newtonsoft
Imports Newtonsoft.Json

Public Class FrmMain

    ''' <summary>
    ''' Order lines being built. PrepDataTables recreates it with the columns plu, cantidad,
    ''' unitario, subtotal, iva and tablaIva, and AddCta turns its rows into PluOrden objects.
    ''' </summary>
    Private dtPlus As New DataTable
    Private dtPagos As New DataTable
    Private dtCliente As New DataTable

    ''' <summary>
    ''' Filtered item catalog that random lines are drawn from. Its index below maps the first
    ''' column, as a string, to its row.
    ''' </summary>
    Private dtPlusCat As New DataTable
    ''' <summary>
    ''' Built by BuildIndex, so a duplicate key keeps only the last row with that key. Stays Nothing
    ''' until PrepData has read the item catalog, so lookups before that throw and are caught by the
    ''' callers.
    ''' </summary>
    Private idxPluCat As Dictionary(Of String, DataRow)
    Private dtPagosCat As New DataTable
    Private idxPagosCat As Dictionary(Of String, DataRow)
    Private dtTpoVta As New DataTable
    Private idxTpoVta As Dictionary(Of String, DataRow)
    Private dtIVA As New DataTable
    Private idxIVA As Dictionary(Of String, DataRow)


    Private ord As New OrdenarNota
    ''' <summary>
    ''' Shared scratch row that receives the output of each TryGetValue lookup. It is overwritten by
    ''' the item lookup and then by the tax lookup in the same method.
    ''' </summary>
    Private rwPlu As DataRow = Nothing

    ''' <summary>
    ''' When True, each line's IVA is forced to 0 instead of subtotal times the rate of its tax
    ''' table.
    ''' </summary>
    Private bolIvaInc As Boolean = False

    ''' <summary>
    ''' Display text of the lines, one padded line per item, shown in TxbPlus.
    ''' </summary>
    Private strPlus As String

    Private strPagos As String

    Private strFolioPaypal As String
    Private strNota As String
    Private strCajero As String
    Private strAbre As String
    Private intTpoVta As Integer
    Private intStaAbi As Integer
    Private decTotSub As Decimal
    Private decTotIva As Decimal
    Private decCreditos As Decimal
    Private decCambio As Decimal
    ''' <summary>
    ''' Set only at the end of Form1_Load, so the TextChanged handlers that check it do not copy
    ''' values into the globals while the form is being filled.
    ''' </summary>
    Private bolInit As Boolean = False
    Private lstPagosOrden As New List(Of PagoOrden)
    Private lstPlusOrden As New List(Of PluOrden)
    Private lstCliente As New List(Of ClienteOrden)
    ''' <summary>
    ''' Running line number for items added through AddPlu. It is reset whenever the order is
    ''' cleared.
    ''' </summary>
    Private intCountPlus As Integer

#Region "EventFlag"

    Private _flag As Boolean
    ''' <summary>
    ''' Setting a new value raises FlagChanged, adds the item described by mStrPluAdd, and then
    ''' resets the backing field to False. Each later assignment of True therefore triggers another
    ''' add, while an assignment of False does nothing.
    ''' </summary>
    Public Property Flag As Boolean
        Get
            Return _flag
        End Get
        Set(value As Boolean)
            If _flag = value Then Return
            _flag = value
            OnFlagChanged(EventArgs.Empty)
            AddPlu()
            ' Written straight to the field so that the reset does not re-enter the setter and add
            ' the item a second time.
            _flag = False
        End Set
    End Property

    Public Event FlagChanged As EventHandler

    Protected Overridable Sub OnFlagChanged(e As EventArgs)
        RaiseEvent FlagChanged(Me, e)
    End Sub

#End Region

    ''' <summary>
    ''' Defaults are assigned before ReadSettingsDat runs, so any value it loads takes precedence.
    ''' The second assignments to mStrWebApiSvr and mStrAbr replace the first ones.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        mStrWebApiSvr = "https://localhost/api"
        mStrWebApiSvr = "http://api-server.example:10500/api"
        mStrAPIUser = "demo"
        mStrAPIPass = "YOUR_API_PASSWORD"
        mStrAbr = "1072"

        mStrAbr = "1071"

        ReadSettingsDat()

        TxbServidor.Text = mStrWebApiSvr
        TxbUser.Text = mStrAPIUser
        TxbPass.Text = mStrAPIPass
        TxbAbr.Text = mStrAbr
        TxbCaj.Text = mStrCaj

        BtnAdd.Enabled = False
        BtnRequest.Enabled = False
        BtnSend.Enabled = False
        BtnCatPlus.Enabled = False
        BtnTest.Visible = False

        ChkIvaInc.Checked = True
        ChkPagos.Checked = False
        ChkEmp.Checked = False
        ' Only from here on do the TextChanged handlers that test bolInit write user edits back
        ' into the global settings.
        bolInit = True
    End Sub

    Private Sub BtnPrepData_Click(sender As Object, e As EventArgs) Handles BtnPrepData.Click
        PrepData()
    End Sub

    Private Sub TxbServidor_TextChanged(sender As Object, e As EventArgs) Handles TxbServidor.TextChanged
        If bolInit Then mStrWebApiSvr = TxbServidor.Text.Trim()
    End Sub

    ''' <summary>
    ''' Maps each row's key column, converted with CStr, to the row itself. With duplicate keys the
    ''' later row overwrites the earlier one instead of throwing, and an empty table gives an empty
    ''' dictionary.
    ''' </summary>
    Public Function BuildIndex(table As DataTable, keyColumnIndex As Integer) As Dictionary(Of String, DataRow)
        Dim indexDictionary As New Dictionary(Of String, DataRow)(table.Rows.Count)
        For Each row As DataRow In table.Rows
            indexDictionary(CStr(row(keyColumnIndex))) = row
        Next
        Return indexDictionary
    End Function

    ''' <summary>
    ''' Can be called from any thread. Off the UI thread it re-queues itself with BeginInvoke and
    ''' returns at once, so the order of lines follows the order in which the UI thread handles the
    ''' queued calls.
    ''' </summary>
    Public Sub LstAddText(str As String)
        If LstResults.InvokeRequired Then
            LstResults.BeginInvoke(New lstAddInvoker(AddressOf LstAddText), str)
        Else
            ' Timestamp with microsecond digits, so that entries made close together can still be
            ' told apart.
            Dim strDateLine As String = DateTime.Now.ToString("HH:mm:ss.ffffff")
            LstResults.Items.Add(strDateLine & " //> " & str)
            ' Scrolls so the newest entry stays visible.
            LstResults.TopIndex = LstResults.Items.Count - 1
        End If
    End Sub
    Private Delegate Sub lstAddInvoker(ByVal srt As String)

    ''' <summary>
    ''' Writes a timestamp header, then the text split into separate list entries. If splitting or
    ''' adding fails, the whole text is written as one entry with " Error" appended.
    ''' </summary>
    Public Sub LstAddRangeText(str As String)
        If LstResults.InvokeRequired Then
            LstResults.BeginInvoke(New lstAddRangeInvoker(AddressOf LstAddRangeText), str)
        Else
            Dim strDateLine As String = DateTime.Now.ToString("HH:mm:ss.ffffff")
            LstResults.Items.Add(strDateLine & " //>")
            Try
                LstResults.Items.AddRange(str.Split(vbCrLf))
                LstResults.TopIndex = LstResults.Items.Count - 1
            Catch ex As Exception
                LstResults.Items.Add(str & " Error")
            End Try
        End If
    End Sub
    Private Delegate Sub lstAddRangeInvoker(ByVal srt As String)

    Private Sub BtnAdd_Click(sender As Object, e As EventArgs) Handles BtnAdd.Click
        AddCta()
    End Sub

    ''' <summary>
    ''' Parses mStrPluAdd as "plu,price,quantity,mod" and appends one line. For example,
    ''' "12345,10.50,2,0" with a 16 rate in the item's tax table and bolIvaInc False gives subtotal
    ''' 21.00 and IVA 3.36. Any parse or lookup failure is swallowed silently, and mStrPluAdd is
    ''' then left unchanged.
    ''' </summary>
    Public Sub AddPlu()
        Try
            Dim strPLU As String = mStrPluAdd.Split(",")(0)
            Dim decPre As Decimal = CDec(mStrPluAdd.Split(",")(1))
            Dim intCtd As Integer = CInt(mStrPluAdd.Split(",")(2))
            Dim strMod As String = mStrPluAdd.Split(",")(3)

            ' The subtotal is computed before the mod check below, so a mod "1" line keeps price
            ' times quantity as its subtotal even though its stored quantity becomes 0.
            Dim decSub As Decimal = intCtd * decPre
            Dim strTabIva As String = ""
            Dim intTabIva As Integer
            Dim decTabIva As Decimal
            Dim decIva As Decimal

            ' An item missing from the filtered catalog falls back to tax table 0.
            If idxPluCat.TryGetValue(strPLU, rwPlu) Then
                strTabIva = rwPlu("TabIva").ToString
            Else
                strTabIva = 0
            End If

            ' An empty TabIva value also maps to table 0. Any other non-numeric text makes the
            ' conversion throw and the whole line is dropped.
            If strTabIva = "" OrElse strTabIva = Nothing OrElse strTabIva = String.Empty Then
                intTabIva = 0
            Else
                intTabIva = strTabIva
            End If

            ' The Integer key is converted to the dictionary's String key. The second column of
            ' the tax row is read as a percentage, and an unknown table gives a rate of 0.
            If idxIVA.TryGetValue(intTabIva, rwPlu) Then
                decTabIva = CDec(rwPlu(1))
            Else
                decTabIva = 0
            End If


            If bolIvaInc Then
                decIva = 0
            Else
                decIva = decSub * (decTabIva / 100)
            End If

            If strMod = "1" Then
                intCtd = 0
            End If

            Dim drPlu As DataRow = dtPlus.NewRow
            drPlu("plu") = strPLU
            drPlu("cantidad") = intCtd
            drPlu("unitario") = decPre
            drPlu("subtotal") = decSub
            drPlu("iva") = decIva
            drPlu("tablaIva") = intTabIva
            dtPlus.Rows.Add(drPlu)

            ' Running totals shared with AddCta and SendData. They are only reset by AddCta's
            ' random mode, BtnCleanPLUs and a full PrepData.
            decTotSub += decSub
            decTotIva += decIva

            intCountPlus += 1
            strPlus &= (intCountPlus.ToString.PadLeft(2, " ") & ". ") & drPlu("plu") & "  " & intCtd.ToString & "  " & decPre.ToString("N2").PadLeft(8, " ") & "  " & decSub.ToString("N2").PadLeft(8, " ") & "  " & decIva.ToString("N2").PadLeft(8, " ") & vbNewLine
            TxbCuenta.Text = TxbCta.Text
            TxbPlus.Text = strPlus
            TxbPagos.Text = strPagos
            TxbSubTotal.Text = decTotSub.ToString("N2")
            TxbIva.Text = decTotIva.ToString("N2")
            TxbCambio.Text = decCambio.ToString("N2")
            TxbCreditos.Text = decCreditos.ToString("N2")

            ' Cleared only on success, so the same pending item can be retried.
            mStrPluAdd = String.Empty
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Builds the order for the next send. It saves settings, rebuilds the customer from the form,
    ''' and gives the order a new random number. Optionally it generates random lines and payments.
    ''' Finally it converts whatever is in dtPlus and dtPagos into the OrdenarNota that it
    ''' serializes into mStrJsonRequest.
    ''' </summary>
    Public Sub AddCta()
        SaveSettingsDat()

        Try

            ' Payment text and the order lists are cleared even in manual mode, while dtPlus rows
            ' added by AddPlu are kept and sent.
            strPagos = String.Empty
            lstPagosOrden = New List(Of PagoOrden)
            lstPlusOrden = New List(Of PluOrden)
            lstCliente = New List(Of ClienteOrden)

            Dim ocliente As New ClienteOrden() With {.clave = TxbClave.Text.Trim,
                                                    .nombre = TxbNombre.Text.Trim,
                                                    .domicilio = TxbDomicilio.Text.Trim,
                                                    .colonia = TxbColonia.Text.Trim,
                                                    .ciudad = TxbCiudad.Text.Trim,
                                                    .cp = TxbCP.Text.Trim,
                                                    .correo = TxbCorreo.Text.Trim,
                                                    .tel = TxbTel.Text.Trim,
                                                    .cel = TxbCel.Text.Trim,
                                                    .memo1 = TxbMemo1.Text.Trim,
                                                    .memo2 = TxbMemo2.Text.Trim,
                                                    .memo3 = TxbMemo3.Text.Trim,
                                                    .memo4 = TxbMemo4.Text.Trim}
            lstCliente.Add(ocliente)

            Randomize()
            ' Rnd is in [0,1), so floor(9999*Rnd) lies in 0..9998 and the number in 1..9999. For
            ' example, 42 is shown as "SO0042".
            Dim intNota As Integer = CInt(Math.Floor(9999 * Rnd())) + 1
            TxbCta.Text = "SO" + intNota.ToString.PadLeft(4, "0")


            ' Random mode discards any manually added lines: totals are zeroed and PrepDataTables
            ' replaces dtPlus and dtPagos with empty tables.
            If ChkRandomPlus.Checked Then

                bolIvaInc = ChkIvaInc.Checked
                BtnRequest.Enabled = False
                BtnSend.Enabled = False
                mStrJsonResponse = String.Empty
                decTotSub = 0
                decTotIva = 0
                decCambio = 0
                decCreditos = 0
                intCountPlus = 0
                strPlus = String.Empty
                strPagos = String.Empty

                If PrepDataTables() Then
                    '**********************
                    ' GENERA CUENTAS
                    '**********************
                    Randomize()
                    ' Between 1 and 10 lines are generated.
                    Dim intUpperPlusRows As Integer = CInt(Math.Floor(10 * Rnd())) + 1
                    For irPlus As Integer = 1 To intUpperPlusRows
                        Try
                            ' A random row index in 0..Count-1. An empty catalog gives index 0,
                            ' which throws and is reported in the message box for that iteration.
                            Dim intRowPluCat As Integer = CInt(Math.Floor(dtPlusCat.Rows.Count * Rnd()))
                            If dtPlusCat.Rows(intRowPluCat).Item("Mod") = "1" Then
                                ' Decrementing the loop counter before Continue For makes the loop
                                ' redo this slot, so rows with Mod "1" are never picked and the
                                ' line count is kept.
                                irPlus -= 1
                                Continue For
                            End If
                            Dim strPLU As String = dtPlusCat.Rows(intRowPluCat).Item("Cve")
                            Dim decPre As Decimal
                            ' Lines use the Pre1 column as their unit price, or 0 if the key is
                            ' not indexed.
                            If idxPluCat.TryGetValue(strPLU, rwPlu) Then
                                decPre = rwPlu("Pre1")
                            Else
                                decPre = 0
                            End If

                            Dim strTabIva As String = ""
                            Dim intTabIva As Integer
                            Dim decTabIva As Decimal
                            Dim decIva As Decimal

                            If idxPluCat.TryGetValue(strPLU, rwPlu) Then
                                strTabIva = rwPlu("TabIva").ToString
                            Else
                                strTabIva = 0
                            End If

                            If strTabIva = "" OrElse strTabIva = Nothing OrElse strTabIva = String.Empty Then
                                intTabIva = 0
                            Else
                                intTabIva = strTabIva
                            End If


                            If idxIVA.TryGetValue(intTabIva, rwPlu) Then
                                decTabIva = CDec(rwPlu(1))
                            Else
                                decTabIva = 0
                            End If

                            ' Quantity is 1 to 5.
                            Dim intCtd As Integer = CInt(Int((5 * Rnd()) + 1))
                            Dim decSub As Decimal = intCtd * decPre
                            If bolIvaInc Then
                                decIva = 0
                            Else
                                decIva = decSub * (decTabIva / 100)
                            End If

                            Dim drPlu As DataRow = dtPlus.NewRow
                            drPlu("plu") = strPLU
                            drPlu("cantidad") = intCtd
                            drPlu("unitario") = decPre
                            drPlu("subtotal") = decSub
                            drPlu("iva") = decIva
                            drPlu("tablaIva") = intTabIva
                            dtPlus.Rows.Add(drPlu)

                            decTotSub += decSub
                            decTotIva += decIva

                            ' The loop counter numbers these lines, so numbering restarts at 1 for
                            ' each random order.
                            strPlus &= (irPlus.ToString.PadLeft(2, " ") & ". ") & drPlu("plu") & "  " & intCtd.ToString & "  " & decPre.ToString("N2").PadLeft(8, " ") & "  " & decSub.ToString("N2").PadLeft(8, " ") & "  " & decIva.ToString("N2").PadLeft(8, " ") & vbNewLine
                        Catch ex As Exception
                            MsgBox("PLUS: " + ex.Message)
                        End Try
                    Next

                    '******************************************
                    ' GENERA CUENTAS
                    '******************************************
                    strPagos = String.Empty
                    ' Splits the order total into 1 to 3 payments. The array is sized uppPago+1
                    ' and used from index 1, leaving index 0 unused.
                    Dim uppPago As Integer = CInt(Math.Floor(3 * Rnd())) + 1
                    Dim decPagos(uppPago) As Decimal
                    Dim decReserva As Decimal
                    decReserva = decTotSub + decTotIva

                    For irPago As Integer = 1 To uppPago - 1
                        Dim decPago As Decimal
                        ' Picks a random amount up to the remaining balance in cents, plus 1. For
                        ' example, with 150.00 left and Rnd 0.5: floor(15000*0.5)/100 + 1 = 76.00,
                        ' which leaves 74.00.
                        decPago = CDec(Math.Floor(CSng(decReserva * 100 - 1 + 1) * Rnd()) / 100) + 1
                        ' Math.Min caps the extra 1 so no payment exceeds the balance, although a
                        ' later payment can then become 0.
                        decPagos(irPago) = Math.Min(decPago, decReserva)
                        decReserva -= decPagos(irPago)
                    Next irPago
                    ' The last payment takes whatever is left, so the payments always add up to
                    ' subtotal plus IVA. With a single payment it is the whole total.
                    decPagos(uppPago) = decReserva

                    ' Payments are attached only when ChkPagos is checked. Otherwise credits stay
                    ' 0 and the order is sent as open whenever its total is above 0.
                    If ChkPagos.Checked Then
                        ' AGREGA PAGOS
                        For irPago As Integer = 1 To uppPago
                            ' Each payment uses a random key from the payment catalog, the
                            ' 5-character codes starting with 91 or 92.
                            Dim intRowPagoCat As Integer = CInt(Math.Floor(dtPagosCat.Rows.Count * Rnd()))
                            Dim strPLU As String = dtPagosCat.Rows(intRowPagoCat).Item("Cve")
                            Dim drPagos As DataRow = dtPagos.NewRow
                            drPagos("plu") = strPLU
                            drPagos("unitario") = decPagos(irPago)

                            dtPagos.Rows.Add(drPagos)
                            strPagos &= (irPago.ToString.PadLeft(2, " ") & ". ") & drPagos("plu") & "  " & decPagos(irPago).ToString("N2").PadLeft(8, " ") & vbNewLine
                        Next irPago
                        decCambio = 0
                        ' Credits equal the full total, so the check further down marks the order
                        ' as closed.
                        decCreditos = decTotSub + decTotIva

                    End If

                End If
            End If

            '*********************************
            '     ENVIA DATOS
            '*********************************

            For Each dr As DataRow In dtPagos.Rows
                ' dtPagos holds rows only in random mode with payments, because every path through
                ' this method either clears it or leaves it as PrepDataTables made it.
                Dim pagoOrden As New PagoOrden() With {.plu = dr.Field(Of String)("plu"),
                                                       .unitario = dr.Field(Of Decimal)("unitario")}
                lstPagosOrden.Add(pagoOrden)
            Next

            For Each dr As DataRow In dtPlus.Rows
                ' cantidad is read as Decimal because dtPlus declares that column as Decimal, and
                ' tablaIva is read as String for the same reason.
                Dim plusOrden As New PluOrden() With {.plu = dr.Field(Of String)("plu"),
                                                      .unitario = dr.Field(Of Decimal)("unitario"),
                                                      .cantidad = dr.Field(Of Decimal)("cantidad"),
                                                      .iva = dr.Field(Of Decimal)("iva"),
                                                      .subTotal = dr.Field(Of Decimal)("subtotal"),
                                                      .tablaIva = dr.Field(Of String)("tablaIva")}
                lstPlusOrden.Add(plusOrden)
            Next

            strNota = TxbCta.Text
            strAbre = TxbAbr.Text
            strCajero = TxbCaj.Text
            ' SelectedValue is the Cve of the chosen sale type, bound in PrepData.
            intTpoVta = CboTpoVta.SelectedValue
            strFolioPaypal = "3L2208944M0742513"

            ' The 17-character random value replaces the fixed one assigned just above.
            strFolioPaypal = GenerateString(17)

            strPagos &= vbNewLine & "folioPaypal: " & strFolioPaypal


            ' staAbierto is 0 when payments cover subtotal plus IVA, else 1. An order with a total
            ' of 0 and no payments counts as covered.
            If decCreditos >= (decTotSub + decTotIva) Then
                intStaAbi = 0
            Else
                intStaAbi = 1
            End If

            ord = New OrdenarNota() With {
                                          .cambio = decCambio,
                                          .cliente = lstCliente,
                                          .creditos = decCreditos, 'pagos 
                                          .iva = decTotIva,
                                          .nota = strNota,
                                          .pagos = lstPagosOrden,
                                          .plus = lstPlusOrden,
                                          .staAbierto = intStaAbi,
                                          .subtotal = decTotSub,
                                          .tipoVenta = intTpoVta,
                                          .folioPaypal = strFolioPaypal
                                          }


            ' Waiter and cashier are included only when the checkbox is on and the fields are not
            ' empty.
            If ChkEmp.Checked Then
                If strAbre <> String.Empty Then ord.mesero = strAbre
                If strCajero <> String.Empty Then ord.cajero = strCajero
            End If

            ' Stored globally. SendData rebuilds and re-serializes the order from the same fields
            ' before posting.
            mStrJsonRequest = JsonConvert.SerializeObject(ord, Formatting.Indented).ToString

            ' Sending and viewing the request become possible only after a request has been built.
            BtnRequest.Enabled = True
            BtnSend.Enabled = True

            LstAddText("POST Request Listo !!")

            TxbCuenta.Text = TxbCta.Text
            TxbPlus.Text = strPlus
            TxbPagos.Text = strPagos
            TxbSubTotal.Text = decTotSub.ToString("N2")
            TxbIva.Text = decTotIva.ToString("N2")
            TxbCambio.Text = decCambio.ToString("N2")
            TxbCreditos.Text = decCreditos.ToString("N2")


        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a string of intL characters, each one a letter or a digit with equal chance, then a
    ''' random pick within that set. A new Random is created for each call.
    ''' </summary>
    Function GenerateString(intL As Integer) As String

        Dim arrayletras() As Char = "ABCDEFGHIJKLMNOPQRSTUVWXYZ".ToCharArray()
        Dim arrayNumeros() As Char = "0123456789".ToCharArray()
        Dim RandomAleatorio As New Random
        Dim folio As String = String.Empty

        While folio.Length < intL
            If (RandomAleatorio.Next(0, 2) = 0) Then
                folio &= arrayletras(RandomAleatorio.Next(0, arrayletras.Length))
            Else
                folio &= arrayNumeros(RandomAleatorio.Next(0, arrayNumeros.Length))
            End If
        End While

        Return folio

    End Function

    ''' <summary>
    ''' Posts the JSON to mStrWebApiSvr + "/ordenar" and blocks until the body arrives, for up to
    ''' 160 seconds. The body is returned for success and error status codes alike, and a
    ''' WebException returns only its message.
    ''' </summary>
    Public Function OrderPOST(orderData As String) As String
        Try
            ' Makes sure mStrToken is current before it is put into the Authorization header
            ' below.
            GetValidationTokens()
            Using client = New HttpClient()
            client.BaseAddress = New Uri(mStrWebApiSvr + "/ordenar")

            client.DefaultRequestHeaders.Accept.Clear()
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
            client.Timeout = New TimeSpan(0, 0, 160)
            client.DefaultRequestHeaders.Add("Authorization", "Bearer " & mStrToken)
            Dim content = New StringContent(orderData, Encoding.UTF8, "application/json")

            content.Headers.ContentType = New MediaTypeHeaderValue("application/json")

            ' An empty relative URI posts to the base address itself. The .Result call waits
            ' synchronously on the calling thread.
            Dim response = client.PostAsync("", content).Result

            Dim result = response.Content.ReadAsStringAsync().Result

            Dim strRespuesta = If(response.IsSuccessStatusCode, result, result)

            Return strRespuesta
            End Using
        Catch we As WebException
            Return we.Message
        End Try

    End Function
    ''' <summary>
    ''' Replaces the customer, line and payment tables with new, empty ones that have the column
    ''' types the rest of the form expects. It returns False only if building them throws.
    ''' </summary>
    Function PrepDataTables() As Boolean
        Try

            dtCliente = New DataTable() With {.TableName = "cliente"}
            dtCliente.Columns.Add("clave", Type.GetType("System.String"))
            dtCliente.Columns.Add("nombre", Type.GetType("System.String"))
            dtCliente.Columns.Add("domicilio", Type.GetType("System.String"))
            dtCliente.Columns.Add("colonia", Type.GetType("System.String"))
            dtCliente.Columns.Add("ciudad", Type.GetType("System.String"))
            dtCliente.Columns.Add("cp", Type.GetType("System.String"))
            dtCliente.Columns.Add("correo", Type.GetType("System.String"))
            dtCliente.Columns.Add("tel", Type.GetType("System.String"))
            dtCliente.Columns.Add("cel", Type.GetType("System.String"))
            dtCliente.Columns.Add("memo1", Type.GetType("System.String"))
            dtCliente.Columns.Add("memo2", Type.GetType("System.String"))
            dtCliente.Columns.Add("memo3", Type.GetType("System.String"))
            dtCliente.Columns.Add("memo4", Type.GetType("System.String"))


            dtPlus = New DataTable() With {.TableName = "plus"}
            dtPlus.Columns.Add("plu", Type.GetType("System.String"))
            dtPlus.Columns.Add("cantidad", Type.GetType("System.Decimal"))
            dtPlus.Columns.Add("unitario", Type.GetType("System.Decimal"))
            dtPlus.Columns.Add("subtotal", Type.GetType("System.Decimal"))
            dtPlus.Columns.Add("iva", Type.GetType("System.Decimal"))
            dtPlus.Columns.Add("tablaIva", Type.GetType("System.String"))

            dtPagos = New DataTable() With {.TableName = "pagos"}
            dtPagos.Columns.Add("plu", Type.GetType("System.String"))
            dtPagos.Columns.Add("unitario", Type.GetType("System.Decimal"))

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds the order from the fields that AddCta and the TextChanged handlers keep, posts it,
    ''' logs the raw reply, and shows the parsed nota, folio, time and status. A reply that does not
    ''' parse as OrdenarResponse throws to BtnSend's handler, which shows the message.
    ''' </summary>
    Sub SendData()
        SaveSettingsDat()

        ord = New OrdenarNota() With {
                                          .cambio = decCambio,
                                          .cliente = lstCliente,
                                          .creditos = decCreditos, 'pagos 
                                          .iva = decTotIva,
                                          .nota = strNota,
                                          .pagos = lstPagosOrden,
                                          .plus = lstPlusOrden,
                                          .staAbierto = intStaAbi,
                                          .subtotal = decTotSub,
                                          .tipoVenta = intTpoVta,
                                          .folioPaypal = strFolioPaypal
                                          }


        If ChkEmp.Checked Then
            If strAbre <> String.Empty Then ord.mesero = strAbre
            If strCajero <> String.Empty Then ord.cajero = strCajero
        End If

        mStrJsonRequest = JsonConvert.SerializeObject(ord, Formatting.Indented).ToString
        ' Blocks on the UI thread for the whole HTTP round trip.
        mStrJsonResponse = OrderPOST(mStrJsonRequest).ToString

        LstAddText("POST Resultado: ")
        LstAddRangeText(mStrJsonResponse)

        Dim resp As OrdenarResponse = JsonConvert.DeserializeObject(Of OrdenarResponse)(mStrJsonResponse, JSONDecimalSettings)

        ' A status of "200" disables Send so the same order is not posted twice, while any other
        ' status leaves it enabled for a retry.
        If resp.status = "200" Then
            BtnSend.Enabled = False
        Else
            BtnSend.Enabled = True
        End If

        TxbCuenta.Text = resp.nota
        TxbFolio.Text = resp.folio
        ' The "r" format gives an RFC 1123 date string.
        TxbDate.Text = resp.time.ToString("r")
        TxbStatus.Text = resp.status
    End Sub

    Private Sub TxbTel_TextChanged(sender As Object, e As EventArgs) Handles TxbTel.TextChanged
        ' The customer key mirrors the phone number.
        TxbClave.Text = TxbTel.Text
    End Sub

    Private Sub BtnRequest_Click(sender As Object, e As EventArgs) Handles BtnRequest.Click
        ' The argument selects what the viewer form shows. The Button1..4 and BtnAuth handlers
        ' below pass 1 to 5.
        Dim frm As FrmTxb = New FrmTxb(0)
        frm.Show()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles BtnSend.Click
        Try
            SendData()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Sub ChkIvaInc_CheckedChanged(sender As Object, e As EventArgs) Handles ChkIvaInc.CheckedChanged
        bolIvaInc = ChkIvaInc.Checked
    End Sub

    Private Sub TxbCta_TextChanged(sender As Object, e As EventArgs) Handles TxbCta.TextChanged
        ' These handlers re-read the order header fields from the form on each change, so SendData
        ' always uses the values currently on screen.
        strNota = TxbCta.Text
        strAbre = TxbAbr.Text
        strCajero = TxbCaj.Text
        intTpoVta = CboTpoVta.SelectedValue
    End Sub

    Private Sub TxbUser_TextChanged(sender As Object, e As EventArgs) Handles TxbUser.TextChanged
        If bolInit Then mStrAPIUser = TxbUser.Text.Trim()
    End Sub

    Private Sub TxbPass_TextChanged(sender As Object, e As EventArgs) Handles TxbPass.TextChanged
        If bolInit Then mStrAPIPass = TxbPass.Text.Trim()
    End Sub

    Private Sub Button1_Click_2(sender As Object, e As EventArgs) Handles Button1.Click
        Dim frm As FrmTxb = New FrmTxb(1)
        frm.Show()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim frm As FrmTxb = New FrmTxb(2)
        frm.Show()
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Dim frm As FrmTxb = New FrmTxb(3)
        frm.Show()
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        Dim frm As FrmTxb = New FrmTxb(4)
        frm.Show()
    End Sub

    Private Sub BtnAuth_Click(sender As Object, e As EventArgs) Handles BtnAuth.Click
        Dim frm As FrmTxb = New FrmTxb(5)
        frm.Show()
    End Sub

    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles BtnCatPlus.Click
        Dim frm As FrmDgv = New FrmDgv(1, 1)
        frm.Show()
    End Sub


    Private Sub BtnCleanPLUs_Click(sender As Object, e As EventArgs) Handles BtnCleanPLUs.Click
        SaveSettingsDat()

        ' Clears the order in progress: totals, counters and lists are zeroed, and empty tables
        ' replace dtPlus and dtPagos. The catalogs and their indexes are kept.
        bolIvaInc = ChkIvaInc.Checked
        BtnRequest.Enabled = False
        BtnSend.Enabled = False
        mStrJsonResponse = String.Empty
        decTotSub = 0
        decTotIva = 0
        decCambio = 0
        decCreditos = 0
        intCountPlus = 0
        lstPagosOrden = New List(Of PagoOrden)
        lstPlusOrden = New List(Of PluOrden)
        lstCliente = New List(Of ClienteOrden)

        PrepDataTables()

        strPlus = String.Empty
        strPagos = String.Empty
        TxbPlus.Text = strPlus
        TxbPagos.Text = strPagos
        BtnPrepData.Enabled = True
        BtnPrepData.Text = "Iniciar"
    End Sub

    Private Sub TxbAbr_TextChanged(sender As Object, e As EventArgs) Handles TxbAbr.TextChanged
        strNota = TxbCta.Text
        strAbre = TxbAbr.Text
        strCajero = TxbCaj.Text
        ' Also copied to the global, so SaveSettingsDat stores it.
        mStrAbr = strAbre
        intTpoVta = CboTpoVta.SelectedValue
    End Sub

    Private Sub TxbCaj_TextChanged(sender As Object, e As EventArgs) Handles TxbCaj.TextChanged
        strNota = TxbCta.Text
        strAbre = TxbAbr.Text
        strCajero = TxbCaj.Text
        mStrCaj = strCajero
        intTpoVta = CboTpoVta.SelectedValue
    End Sub

    Private Sub CboTpoVta_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CboTpoVta.SelectedIndexChanged
        strNota = TxbCta.Text
        strAbre = TxbAbr.Text
        strCajero = TxbCaj.Text
        intTpoVta = CboTpoVta.SelectedValue
    End Sub

    Private Sub LstResults_DoubleClick(sender As Object, e As EventArgs) Handles LstResults.DoubleClick
        MsgBox(LstResults.SelectedItem)
    End Sub

    ''' <summary>
    ''' Treats mStrTokenExpire as seconds since the Unix epoch. If the token is close to expiry it
    ''' first tries the refresh token, then falls back to user and password. Each success stores the
    ''' new token, expiry and refresh token and saves settings. It returns False if both attempts
    ''' fail or anything throws.
    ''' </summary>
    Function GetValidationTokens() As Boolean
        Try

            Dim currentTime As DateTime = New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)
            Dim addTime As TimeSpan
            Try
                ' A value that cannot be converted gives 0 seconds, so tokenTime becomes the epoch
                ' and a refresh is always attempted.
                addTime = TimeSpan.FromSeconds(mStrTokenExpire)
            Catch ex As Exception
                addTime = TimeSpan.FromSeconds(0)
            End Try

            Dim tokenTime As DateTime = currentTime.Add(addTime)

            ' The token counts as expired from 30 seconds before its expiry time.
            If DateTime.UtcNow.AddSeconds(30) > tokenTime Then

                Dim tknRsp As TokenResponse = New TokenResponse
                tknRsp = RefreshToken(mStrWebApiSvr + "/gettoken", mStrRefresh_Token)

                If tknRsp.Status = "200" Then
                    mStrToken = tknRsp.Token
                    mStrTokenExpire = tknRsp.Expire
                    mStrRefresh_Token = tknRsp.Refresh_Token
                    mStrTokenJSONResponse = tknRsp.JSONResponse

                    SaveSettingsDat()

                    LstAddText("Refrescando token.")
                    Return True
                Else
                    ' The refresh token was rejected, so it logs in again with the stored
                    ' credentials.
                    tknRsp = GetNewToken(mStrWebApiSvr + "/gettoken", mStrAPIUser, mStrAPIPass, False)
                    If tknRsp.Status = "200" Then
                        mStrToken = tknRsp.Token
                        mStrTokenExpire = tknRsp.Expire
                        mStrRefresh_Token = tknRsp.Refresh_Token
                        mStrTokenJSONResponse = tknRsp.JSONResponse

                        SaveSettingsDat()

                        LstAddText("Nuevo token generado.")
                        Return True
                    Else
                        Return False
                    End If
                End If
            Else
                ' The expiry is logged in local time.
                LstAddText("Token valido hasta " + tokenTime.ToLocalTime.ToString("yyyy/MM/dd HH:mm:ss"))
                Return True
            End If
        Catch ex As Exception
            LstAddText(ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Async: each Await returns control to the UI, and the three catalogs are read in sequence
    ''' (sale types, items, tax tables). Each read has its own token check and error handling, so
    ''' one failure does not stop the others. The form is re-armed only when all three succeed.
    ''' </summary>
    Private Async Sub PrepData()
        ' Counts successful catalog reads; 3 means all succeeded.
        Dim intCatalogosOk As Integer = 0
        BtnPrepData.Enabled = False
        BtnPrepData.Text = "Cancelar"
        SaveSettingsDat()
        LstResults.Items.Clear()
        ' Fresh empty tables, so a failed read leaves an empty catalog and not stale data from an
        ' earlier run.
        dtPlusCat = New DataTable
        dtTpoVta = New DataTable
        dtIVA = New DataTable
        dtPagosCat = New DataTable

        '**********************
        ' TIPOS DE VENTA
        '**********************
        Try
            GetValidationTokens()
            LstAddText("Leyendo TiposVta")
            Using client As New HttpClient()
            client.BaseAddress = New Uri(mStrWebApiSvr + "/gettpovta")
            With client
                .DefaultRequestHeaders.Accept.Clear()
                .DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
                .Timeout = New TimeSpan(0, 0, 160)
                .DefaultRequestHeaders.Add("Authorization", "Bearer " & mStrToken)
            End With
            Try
                ' Sets a process-wide server-certificate check that passes only when no SSL policy
                ' errors are reported. It stays in effect for every later request in the process,
                ' not just this client.
                ServicePointManager.ServerCertificateValidationCallback = Function(snd, cert, chain, sslErrors) sslErrors = SslPolicyErrors.None
                Dim response As HttpResponseMessage = Await client.GetAsync("")
                If response.IsSuccessStatusCode Then
                    Dim strJson As String = Await response.Content.ReadAsStringAsync()
                    Dim tpoVtaResp As TiposVentaResponse = JsonConvert.DeserializeObject(Of TiposVentaResponse)(strJson, JSONDecimalSettings)
                    mStrTpoVtaJSON = strJson
                    Dim lstTpoVta As New List(Of TiposDeVenta)
                    If tpoVtaResp.status = "200" Then
                        lstTpoVta = tpoVtaResp.tiposVenta
                        dtTpoVta = ListOfToDatatable(lstTpoVta)
                        ' Indexed by the first column, as a string.
                        idxTpoVta = BuildIndex(dtTpoVta, 0)
                        LstAddText("Se Recibieron " & tpoVtaResp.count & " Tpos Vta!!")
                        intCatalogosOk += 1
                        ' Binding the data source fires SelectedIndexChanged, which copies the
                        ' selected Cve into intTpoVta.
                        With CboTpoVta
                            .DisplayMember = "Des"
                            .ValueMember = "Cve"
                            .DataSource = dtTpoVta
                        End With
                    Else
                        LstAddText("Error al leer Tpos Venta, status: " & tpoVtaResp.status)
                    End If
                Else
                    LstAddText("Error al leer Tpos Venta: " & CInt(response.StatusCode) & " " & response.StatusCode.ToString)
                End If
            Catch ex As HttpRequestException
                LstAddText(ex.InnerException.Message)
            Catch ex As Exception
                LstAddText(ex.Message)
            End Try
            End Using
        Catch ex As WebException
            ' Writes the status and response body to the log only when the exception carries a
            ' response with content.
            If ex.Response IsNot Nothing AndAlso ex.Response.ContentLength <> 0 Then
                Using stream = ex.Response.GetResponseStream()
                    Using reader = New StreamReader(stream)
                        LstAddText(ex.Message)
                        LstAddText(CStr(CInt(ex.Status)))
                        LstAddText(reader.ReadToEnd())
                    End Using
                End Using
            End If
            BtnAdd.Enabled = False
        End Try

        '**********************
        ' PLUS
        '**********************
        Try
            GetValidationTokens()
            LstAddText("Leyendo PLUs")
            Using client As New HttpClient()
            client.BaseAddress = New Uri(mStrWebApiSvr + "/getplus")
            With client
                .DefaultRequestHeaders.Accept.Clear()
                .DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
                .Timeout = New TimeSpan(0, 0, 160)
                .DefaultRequestHeaders.Add("Authorization", "Bearer " & mStrToken)
            End With
            Try
                Dim response As HttpResponseMessage = Await client.GetAsync("")
                If response.IsSuccessStatusCode Then
                    Dim strJson As String = Await response.Content.ReadAsStringAsync()
                    Dim plusResp As PlusResponse = JsonConvert.DeserializeObject(Of PlusResponse)(strJson, JSONDecimalSettings)
                    mStrCatPluJSON = strJson
                    Dim lstPlus As New List(Of Plu)
                    Dim dtCatalogo As New DataTable
                    ' Holds the complete, unfiltered item catalog, while dtCatalogo is used only
                    ' for filtering below.
                    dtCatalogoPlus = New DataTable
                    If plusResp.status = "200" Then
                        lstPlus = plusResp.plus
                        dtCatalogo = ListOfToDatatable(lstPlus)
                        dtCatalogoPlus = ListOfToDatatable(lstPlus)
                        ' Sellable items: 5-character codes that do not start with 9, 88 or 89,
                        ' sorted by Cve.
                        Dim rowsSel() As DataRow = dtCatalogo.Select("Cve NOT LIKE '9%' AND Cve NOT LIKE '88%' AND Cve NOT LIKE '89%' AND LEN(Cve) = 5", "Cve")
                        ' CopyToDataTable throws on an empty array, so with no match dtPlusCat
                        ' stays the empty table created at the start and its index is empty.
                        If rowsSel.Count > 0 Then
                            dtPlusCat = rowsSel.CopyToDataTable()
                        End If
                        idxPluCat = BuildIndex(dtPlusCat, 0)
                        ' Payment methods: 5-character codes starting with 91 or 92.
                        rowsSel = dtCatalogo.Select(" (Cve LIKE '91%' OR Cve LIKE '92%') AND LEN(Cve) = 5", "Cve")
                        If rowsSel.Count > 0 Then
                            dtPagosCat = rowsSel.CopyToDataTable()
                        End If
                        idxPagosCat = BuildIndex(dtPagosCat, 0)
                        LstAddText("Se recibieron " & plusResp.count & " PLUs!!")
                        intCatalogosOk += 1
                        BtnCatPlus.Enabled = True
                    Else
                        LstAddText("Error al leer PLUs, status: " & plusResp.status)
                    End If
                Else
                    LstAddText("Error al leer PLUs: " & CInt(response.StatusCode) & " " & response.StatusCode.ToString)
                End If
            Catch ex As HttpRequestException
                LstAddText(ex.InnerException.Message)
            Catch ex As Exception
                LstAddText(ex.Message)
            End Try
            End Using
        Catch ex As WebException
            If ex.Response IsNot Nothing AndAlso ex.Response.ContentLength <> 0 Then
                Using stream = ex.Response.GetResponseStream()
                    Using reader = New StreamReader(stream)
                        LstAddText(ex.Message)
                        LstAddText(CStr(CInt(ex.Status)))
                        LstAddText(reader.ReadToEnd())
                    End Using
                End Using
            End If
            BtnAdd.Enabled = False
        End Try

        '**********************
        ' TABLA IVA
        '**********************
        Try
            GetValidationTokens()
            LstAddText("Leyendo TablaIva")
            Using client As New HttpClient()
            client.BaseAddress = New Uri(mStrWebApiSvr + "/gettabiva")
            With client
                .DefaultRequestHeaders.Accept.Clear()
                .DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
                .Timeout = New TimeSpan(0, 0, 160)
                .DefaultRequestHeaders.Add("Authorization", "Bearer " & mStrToken)
            End With
            Try
                Dim response As HttpResponseMessage = Await client.GetAsync("")
                If response.IsSuccessStatusCode Then
                    Dim strJson As String = Await response.Content.ReadAsStringAsync()
                    Dim ivaResp As TablaIvaResponse = JsonConvert.DeserializeObject(Of TablaIvaResponse)(strJson, JSONDecimalSettings)
                    mStrTabIvaJSON = strJson
                    Dim lstIva As New List(Of Iva)
                    If ivaResp.status = "200" Then
                        lstIva = ivaResp.iva
                        dtIVA = ListOfToDatatable(lstIva)
                        idxIVA = BuildIndex(dtIVA, 0)
                        LstAddText("Se Recibieron " & ivaResp.count & " TiposIva!!")
                        ' Add is enabled as soon as the tax tables load, even if an earlier
                        ' catalog failed.
                        BtnAdd.Enabled = True
                        intCatalogosOk += 1
                    Else
                        LstAddText("Error al leer Cat IVA, status: " & ivaResp.status)
                    End If
                    ' A new order number is drawn on any successful HTTP reply here, even if the
                    ' tax status is not "200".
                    Randomize()
                    Dim intNota As Integer = CInt(Math.Floor(9999 * Rnd())) + 1
                    TxbCta.Text = "SO" + intNota.ToString.PadLeft(4, "0")
                Else
                    LstAddText("Error al leer tipos IVA: " & CInt(response.StatusCode) & " " & response.StatusCode.ToString)
                End If
            Catch ex As HttpRequestException
                LstAddText(ex.InnerException.Message)
            Catch ex As Exception
                LstAddText(ex.Message)
            End Try
            End Using
        Catch ex As WebException
            If ex.Response IsNot Nothing AndAlso ex.Response.ContentLength <> 0 Then
                Using stream = ex.Response.GetResponseStream()
                    Using reader = New StreamReader(stream)
                        LstAddText(ex.Message)
                        LstAddText(CStr(CInt(ex.Status)))
                        LstAddText(reader.ReadToEnd())
                    End Using
                End Using
            End If
            BtnAdd.Enabled = False
        End Try

        ' Same reset as BtnCleanPLUs, applied only when all three catalogs loaded.
        If intCatalogosOk >= 3 Then
            SaveSettingsDat()
            bolIvaInc = ChkIvaInc.Checked
            BtnRequest.Enabled = False
            BtnSend.Enabled = False
            mStrJsonResponse = String.Empty
            decTotSub = 0
            decTotIva = 0
            decCambio = 0
            decCreditos = 0
            intCountPlus = 0
            lstPagosOrden = New List(Of PagoOrden)
            lstPlusOrden = New List(Of PluOrden)
            lstCliente = New List(Of ClienteOrden)
            PrepDataTables()
        End If

        ' Runs on every path, so the button is always restored after the reads.
        BtnPrepData.Enabled = True
        BtnPrepData.Text = "Iniciar"
    End Sub

    ''' <summary>
    ''' Handler for BtnTest, which Form1_Load hides.
    ''' </summary>
    Private Async Sub Button1_Click_1(sender As Object, e As EventArgs) Handles BtnTest.Click
        SaveSettingsDat()
        Await PostAsync("123")
    End Sub

    ''' <summary>
    ''' Sends a GET to the item-catalog endpoint with the current token. It logs the body line by
    ''' line on success and shows the status code in a message box otherwise. The jsonString
    ''' argument is not sent.
    ''' </summary>
    Private Async Function PostAsync(jsonString As String) As Task
        GetValidationTokens()
        ' This client is not disposed after the call, unlike the ones in PrepData and OrderPOST.
        Dim client As New HttpClient() With {.BaseAddress = New Uri(mStrWebApiSvr + "/getplus")}
        client.DefaultRequestHeaders.Accept.Clear()
        client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
        client.Timeout = New TimeSpan(0, 0, 160)
        client.DefaultRequestHeaders.Add("Authorization", "Bearer " & mStrToken)

        Dim response As HttpResponseMessage = Await client.GetAsync("")
        If response.IsSuccessStatusCode Then
            Dim strResult As String = Await response.Content.ReadAsStringAsync()
            LstAddRangeText(strResult)
        Else
            MsgBox(CInt(response.StatusCode) & " " & response.StatusCode.ToString)
        End If
    End Function

End Class
