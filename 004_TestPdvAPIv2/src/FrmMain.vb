' Drives a test client for an order web API. PrepData loads sales types, PLUs, IVA rates and
' employees into DataTables, each with a string-keyed index, and resets the order state only when
' all four loads succeed. Order lines are then added by hand through the Flag setter and AddPlu,
' or picked at random by AddCta, which also creates random payments and turns the working tables
' into an OrdenarNota and its JSON. SendData rebuilds that object from the current fields, posts
' it through OrderPOST and shows the server's reply. Before talking to the server, each load, post
' and test request calls GetValidationTokens to obtain a bearer token. Totals, display text and
' order lists live in form fields shared by these methods, so the catalogs must be loaded and
' PrepDataTables run before any line is added.
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Text
Imports Newtonsoft.Json
Imports System.Net
Imports System.Net.Security
Imports System.IO

Public Class FrmMain
    ''' <summary>
    ''' Working table of order lines. It has columns only after PrepDataTables, which replaces it
    ''' with an empty table on every call; before that, adding a row fails.
    ''' </summary>
    Dim dtPlus As New DataTable
    Dim dtPagos As New DataTable
    Dim dtCliente As New DataTable
    ''' <summary>
    ''' Product catalog: five-digit PLUs that do not start with 9, 88 or 89, filled by PrepData and
    ''' indexed in idxPluCat by the text of its first column.
    ''' </summary>
    Dim dtPlusCat As New DataTable
    Dim idxPluCat As Dictionary(Of String, DataRow)
    ''' <summary>
    ''' Payment catalog: five-digit PLUs that start with 91 or 92, indexed in idxPagosCat the same
    ''' way.
    ''' </summary>
    Dim dtPagosCat As New DataTable
    Dim idxPagosCat As Dictionary(Of String, DataRow)
    ''' <summary>
    ''' Sales types, IVA rates and employees each get an index built by BuildIndex on column 0.
    ''' </summary>
    Dim dtTpoVta As New DataTable
    Dim idxTpoVta As Dictionary(Of String, DataRow)
    Dim dtIVA As New DataTable
    Dim idxIVA As Dictionary(Of String, DataRow)
    Dim dtEmployee As New DataTable
    Dim idxEmployee As Dictionary(Of String, DataRow)
    Dim ord As New OrdenarNota
    ''' <summary>
    ''' Shared output row for every TryGetValue lookup. AddPlu and AddCta first use it for the
    ''' catalog row and then for the IVA row, so after a lookup it holds whichever row was found
    ''' last.
    ''' </summary>
    Dim rwPlu As DataRow = Nothing
    ''' <summary>
    ''' When True, each line's IVA amount is 0 because prices already include it. The value is
    ''' refreshed from ChkIvaInc.
    ''' </summary>
    Dim bolIvaInc As Boolean = False
    ''' <summary>
    ''' strPlus and strPagos hold the fixed-width listings shown in TxbPlus and TxbPagos and are
    ''' rebuilt for each order.
    ''' </summary>
    Dim strPlus As String
    Dim strPagos As String
    Dim strFolioPaypal As String
    Dim strNota As String
    Dim strCajero As String
    Dim strAbre As String
    Dim intTpoVta As Integer
    Dim intStaAbi As Integer
    Dim decTotSub As Decimal
    Dim decTotIva As Decimal
    Dim decCreditos As Decimal
    Dim decCambio As Decimal
    ''' <summary>
    ''' Stays False until Form1_Load has filled the boxes. While it is False, the TextChanged
    ''' handlers below do not copy box contents into the module-level settings.
    ''' </summary>
    Dim bolInit As Boolean = False
    ''' <summary>
    ''' These lists become the order's pagos, plus and cliente arrays. AddCta rebuilds them from
    ''' dtPagos, dtPlus and the client panel.
    ''' </summary>
    Dim lstPagosOrden As List(Of PagoOrden) = New List(Of PagoOrden)
    Dim lstPlusOrden As List(Of PluOrden) = New List(Of PluOrden)
    Dim lstCliente As List(Of ClienteOrden) = New List(Of ClienteOrden)
    ''' <summary>
    ''' Numbers lines added through AddPlu. A value of 0 means the next added line starts a new
    ''' listing with the header row.
    ''' </summary>
    Dim intCountPlus As Integer

    ''' <summary>
    ''' Backing field for Flag. It is True only while the setter runs.
    ''' </summary>
    Dim _flag As Boolean

    ''' <summary>
    ''' Creates the documents folder, seeds defaults and then calls ReadSettingsDat; the boxes show
    ''' whatever values are present after that call. Buttons that need catalogs or a built order
    ''' stay disabled until PrepData and AddCta enable them.
    ''' </summary>
    Private Sub Form1_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        System.IO.Directory.CreateDirectory(mPathDocsPdv)
        ' For each repeated assignment, only the second value is in effect when ReadSettingsDat
        ' runs.
        mStrWebApiSvr = "https://localhost/api/v2"
        mStrWebApiSvr = "http://127.0.0.1:9000/v2"

        mStrAPIUser = "1070"
        mStrAPIPass = ""
        mStrAbr = "1072"
        mStrAbr = "1071"
        mStrTerminal = "05"

        ReadSettingsDat()

        TxbServidor.Text = mStrWebApiSvr
        TxbUser.Text = mStrAPIUser
        TxbPass.Text = mStrAPIPass
        TxbAbr.Text = mStrAbr
        TxbCaj.Text = mStrCaj
        TxbTerminal.Text = mStrTerminal
        BtnAdd.Enabled = False
        BtnRequest.Enabled = False
        BtnSend.Enabled = False
        BtnCatPlus.Enabled = False
        BtnTest.Visible = False
        ChkIvaInc.Checked = True
        ChkPagos.Checked = False
        ChkEmp.Checked = False
        ' Set only after the boxes are filled, so their TextChanged handlers do not write trimmed
        ' copies back during loading.
        bolInit = True

        ' The client panel starts disabled and follows ChkClients from then on.
        TxbSta(PnlClients.Controls, False)
    End Sub


    Private Sub BtnPrepData_Click(sender As Object, e As EventArgs) Handles BtnPrepData.Click
        PrepData()
    End Sub

    ''' <summary>
    ''' Loads the four catalogs one after another. Each load has its own Try and HttpClient, so a
    ''' failure is logged and the next load still runs, and intCount counts the successes. As an
    ''' Async Sub it returns to the click handler at the first Await, and the button stays disabled
    ''' until the end, so a second load cannot start while one is in flight.
    ''' </summary>
    Private Async Sub PrepData()
        Dim intCount As Integer = 0
        BtnPrepData.Enabled = False
        BtnPrepData.Text = "Cancelar"
        ' Persists the settings typed so far before any request reads them.
        SaveSettingsDat()
        LstResults.Items.Clear()
        ' Each catalog is replaced by an empty table first, so a failed load leaves an empty table
        ' rather than the previous data.
        dtPlusCat = New DataTable
        dtTpoVta = New DataTable
        dtIVA = New DataTable
        dtPagosCat = New DataTable

        'Tipos de venta
        Try
            ' If GetValidationTokens returns False, this section is skipped and intCount cannot
            ' reach 4.
            If GetValidationTokens() Then
                LstAddText("Leyendo TiposVta")
                Using client As New HttpClient
                client.BaseAddress = New Uri(mStrWebApiSvr + "/salestype")
                With client
                    .DefaultRequestHeaders.Accept.Clear()
                    .DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
                    ' Each request may take up to 160 seconds before the client gives up.
                    .Timeout = New TimeSpan(0, 0, 160)
                    .DefaultRequestHeaders.Add("Authorization", "Bearer " + mStrToken)
                End With
                Try
                    Try
                        ' ServicePointManager settings are process-wide. They are set here, before
                        ' the first request, and remain in effect for later connections made
                        ' through the framework's networking stack.
                        ServicePointManager.SecurityProtocol = SecurityProtocolType.Tls12
                        ServicePointManager.Expect100Continue = True
                        ServicePointManager.DefaultConnectionLimit = 9999
                        ' The callback returns True only when sslErrors is None, so a certificate
                        ' with any policy error is refused.
                        ServicePointManager.ServerCertificateValidationCallback = Function(s, cert, chain, sslErrors) sslErrors = SslPolicyErrors.None
                        Dim response As HttpResponseMessage = Await client.GetAsync("")
                        If response.IsSuccessStatusCode Then
                            Dim strJson As String = Await response.Content.ReadAsStringAsync()
                            ' The raw JSON is kept in mStrTpoVtaJSON; the parsed list is then
                            ' converted to a DataTable and indexed on column 0.
                            mStrTpoVtaJSON = strJson
                            Dim lstTpoVta As List(Of TiposDeVenta) = JsonConvert.DeserializeObject(Of List(Of TiposDeVenta))(strJson, JSONDecimalSettingsIndented)
                            dtTpoVta = ListOfToDatatable(lstTpoVta)
                            idxTpoVta = BuildIndex(dtTpoVta, 0)
                            LstAddText("Se Recibieron " & lstTpoVta.Count & " Tpos Vta!!")
                            intCount += 1
                            ' The combo displays Des and exposes Cve as SelectedValue, which the
                            ' change handlers convert into intTpoVta.
                            With CboTpoVta
                                .DisplayMember = "Des"
                                .ValueMember = "Cve"
                                .DataSource = dtTpoVta
                            End With
                        Else
                            ' A non-success status is logged as its number and name, for example
                            ' "401 Unauthorized", and does not count toward intCount.
                            LstAddText("Error al leer Tpos Venta: " & CInt(response.StatusCode) & " " & response.StatusCode.ToString)
                        End If
                    Catch ex As HttpRequestException
                        LstAddText(ex.InnerException.Message)
                    End Try
                Catch ex As Exception
                    LstAddText(ex.Message)
                End Try
                End Using
            End If
        Catch ex As WebException
            ' The body is read only when a response exists and ContentLength is not 0; an unknown
            ' length of -1 also passes. BtnAdd is disabled in every case.
            If ex.Response IsNot Nothing AndAlso ex.Response.ContentLength <> 0 Then
                Using stream As Stream = ex.Response.GetResponseStream()
                    Using reader As New StreamReader(stream)
                        LstAddText(ex.Message)
                        LstAddText(CStr(CInt(ex.Status)))
                        LstAddText(reader.ReadToEnd())
                    End Using
                End Using
            End If
            BtnAdd.Enabled = False
        End Try

        'PLUs
        Try
            If GetValidationTokens() Then
                LstAddText("Leyendo PLUs")
                Using client As New HttpClient
                client.BaseAddress = New Uri(mStrWebApiSvr + "/plu")
                With client
                    .DefaultRequestHeaders.Accept.Clear()
                    .DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
                    .Timeout = New TimeSpan(0, 0, 160)
                    .DefaultRequestHeaders.Add("Authorization", "Bearer " + mStrToken)
                End With
                Try
                    Try
                        Dim response As HttpResponseMessage = Await client.GetAsync("")
                        If response.IsSuccessStatusCode Then
                            Dim strJson As String = Await response.Content.ReadAsStringAsync()
                            Dim lstPlus As List(Of PluV2) = JsonConvert.DeserializeObject(Of List(Of PluV2))(strJson, JSONDecimalSettingsIndented)
                            mStrCatPluJSON = strJson
                            Dim dtCat As New DataTable
                            ' The full PLU list is converted twice: dtCat is used for filtering
                            ' here, and dtCatalogoPlus keeps every PLU, payment PLUs included, at
                            ' module level.
                            dtCatalogoPlus = New DataTable
                            dtCat = ListOfToDatatable(lstPlus)
                            dtCatalogoPlus = ListOfToDatatable(lstPlus)
                            ' Examples for this filter: "12345" becomes a product, while "91001",
                            ' "88123", "90000" and the four-digit "1234" do not. Results are
                            ' sorted by Plu.
                            Dim rows As DataRow() = dtCat.Select("Plu NOT LIKE '9%' AND Plu NOT LIKE '88%' AND Plu NOT LIKE '89%' AND LEN(Plu) = 5", "Plu")
                            ' CopyToDataTable throws on an empty array, hence the check. With no
                            ' matches, the empty table created at the start of PrepData stays in
                            ' place and the index is empty.
                            If rows.Count > 0 Then
                                dtPlusCat = rows.CopyToDataTable()
                            End If
                            idxPluCat = BuildIndex(dtPlusCat, 0)
                            ' Payment PLUs are five characters long and start with 91 or 92, for
                            ' example "91001" or "92010".
                            rows = dtCat.Select(" (Plu LIKE '91%' OR Plu LIKE '92%') AND LEN(Plu) = 5", "Plu")
                            If rows.Count > 0 Then
                                dtPagosCat = rows.CopyToDataTable()
                            End If
                            idxPagosCat = BuildIndex(dtPagosCat, 0)
                            LstAddText("Se recibieron " & lstPlus.Count & " PLUs!!")
                            intCount += 1
                            ' Enables the catalog grid viewer once the PLUs are in.
                            BtnCatPlus.Enabled = True
                        Else
                            LstAddText("Error al leer PLUs: " & CInt(response.StatusCode) & " " & response.StatusCode.ToString)
                        End If
                    Catch ex As HttpRequestException
                        LstAddText(ex.InnerException.Message)
                    End Try
                Catch ex As Exception
                    LstAddText(ex.Message)
                End Try
                End Using
            End If
        Catch ex As WebException
            If ex.Response IsNot Nothing AndAlso ex.Response.ContentLength <> 0 Then
                Using stream As Stream = ex.Response.GetResponseStream()
                    Using reader As New StreamReader(stream)
                        LstAddText(ex.Message)
                        LstAddText(CStr(CInt(ex.Status)))
                        LstAddText(reader.ReadToEnd())
                    End Using
                End Using
            End If
            BtnAdd.Enabled = False
        End Try

        'Tabla Iva
        Try
            If GetValidationTokens() Then
                LstAddText("Leyendo TablaIva")
                Using client As New HttpClient
                client.BaseAddress = New Uri(mStrWebApiSvr + "/tax")
                With client
                    .DefaultRequestHeaders.Accept.Clear()
                    .DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
                    .Timeout = New TimeSpan(0, 0, 160)
                    .DefaultRequestHeaders.Add("Authorization", "Bearer " + mStrToken)
                End With
                Try
                    Try
                        Dim response As HttpResponseMessage = Await client.GetAsync("")
                        If response.IsSuccessStatusCode Then
                            Dim strJson As String = Await response.Content.ReadAsStringAsync()
                            Dim lstIva As List(Of Iva) = JsonConvert.DeserializeObject(Of List(Of Iva))(strJson, JSONDecimalSettingsIndented)
                            mStrTabIvaJSON = strJson
                            dtIVA = ListOfToDatatable(lstIva)
                            idxIVA = BuildIndex(dtIVA, 0)
                            LstAddText("Se Recibieron " & lstIva.Count & " TiposIva!!")
                            ' BtnAdd is enabled by a successful IVA or employee load and disabled
                            ' again by any WebException handler.
                            BtnAdd.Enabled = True
                            intCount += 1
                        Else
                            LstAddText("Error al leer tipos IVA: " & CInt(response.StatusCode) & " " & response.StatusCode.ToString)
                        End If
                    Catch ex As HttpRequestException
                        LstAddText(ex.InnerException.Message)
                    End Try
                Catch ex As Exception
                    LstAddText(ex.Message)
                End Try
                End Using
            End If
        Catch ex As WebException
            If ex.Response IsNot Nothing AndAlso ex.Response.ContentLength <> 0 Then
                Using stream As Stream = ex.Response.GetResponseStream()
                    Using reader As New StreamReader(stream)
                        LstAddText(ex.Message)
                        LstAddText(CStr(CInt(ex.Status)))
                        LstAddText(reader.ReadToEnd())
                    End Using
                End Using
            End If
            BtnAdd.Enabled = False
        End Try

        'Empleados
        Try
            If GetValidationTokens() Then
                LstAddText("Leyendo Empleados")
                Using client As New HttpClient
                client.BaseAddress = New Uri(mStrWebApiSvr + "/server")
                With client
                    .DefaultRequestHeaders.Accept.Clear()
                    .DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
                    .Timeout = New TimeSpan(0, 0, 160)
                    .DefaultRequestHeaders.Add("Authorization", "Bearer " + mStrToken)
                End With
                Try
                    Try
                        Dim response As HttpResponseMessage = Await client.GetAsync("")
                        If response.IsSuccessStatusCode Then
                            Dim strJson As String = Await response.Content.ReadAsStringAsync()
                            Dim lstEmp As List(Of Server) = JsonConvert.DeserializeObject(Of List(Of Server))(strJson, JSONDecimalSettingsIndented)
                            mStrCatEmpJSON = strJson
                            dtEmployee = ListOfToDatatable(lstEmp)
                            idxEmployee = BuildIndex(dtEmployee, 0)
                            LstAddText("Se Recibieron " & lstEmp.Count & " Empleados!!")
                            BtnAdd.Enabled = True
                            intCount += 1
                        Else
                            LstAddText("Error al leer Empleados: " & CInt(response.StatusCode) & " " & response.StatusCode.ToString)
                        End If
                    Catch ex As HttpRequestException
                        LstAddText(ex.InnerException.Message)
                    End Try
                Catch ex As Exception
                    LstAddText(ex.Message)
                End Try
                End Using
            End If
        Catch ex As WebException
            If ex.Response IsNot Nothing AndAlso ex.Response.ContentLength <> 0 Then
                Using stream As Stream = ex.Response.GetResponseStream()
                    Using reader As New StreamReader(stream)
                        LstAddText(ex.Message)
                        LstAddText(CStr(CInt(ex.Status)))
                        LstAddText(reader.ReadToEnd())
                    End Using
                End Using
            End If
            BtnAdd.Enabled = False
        End Try

        ' Only when all four catalogs loaded are the totals, lists and working tables reset.
        ' Otherwise the previous order state is kept and only the button is restored.
        If intCount >= 4 Then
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
            Randomize()
            ' Rnd is below 1, so this gives 1 to 9999. For example, 0.5 gives Int(4999.5) + 1 =
            ' 5000, and 0 gives 1, shown as "0001".
            Dim intCta As Integer = CInt(Int(9999 * Rnd())) + 1
            TxbCta.Text = intCta.ToString.PadLeft(4, "0")
        End If
        BtnPrepData.Enabled = True
        BtnPrepData.Text = "Iniciar"
    End Sub

    Private Sub TxbServidor_TextChanged(sender As Object, e As EventArgs) Handles TxbServidor.TextChanged
        ' Later requests build their URLs from this trimmed value.
        If bolInit = True Then mStrWebApiSvr = TxbServidor.Text.Trim
    End Sub


    ''' <summary>
    ''' Maps the text of each row's key column to that row, relying on implicit conversion of the
    ''' cell to String. When keys repeat, the later row replaces the earlier one, so the index can
    ''' hold fewer entries than the table has rows.
    ''' </summary>
    Function BuildIndex(table As DataTable, keyColumnIndex As Integer) As Dictionary(Of String, DataRow)
        Dim index As New Dictionary(Of String, DataRow)(table.Rows.Count)
        For Each row As DataRow In table.Rows
            index(row(keyColumnIndex)) = row
        Next
        Return index
    End Function

    Private Delegate Sub lstAddInvoker(ByVal srt As String)
    Public Sub LstAddText(str As String)
        ' When called from a non-UI thread, the method queues itself on the list's thread with
        ' BeginInvoke and returns at once, so the item appears later.
        If LstResults.InvokeRequired Then
            LstResults.BeginInvoke(New lstAddInvoker(AddressOf LstAddText), str)
        Else
            ' A line looks like "14:03:07.123456 //> text", with microseconds so that close events
            ' can be told apart.
            Dim time = DateTime.Now.ToString("HH:mm:ss.ffffff")
            LstResults.Items.Add(time + " //> " + str)
            ' Scrolling to the last item keeps the newest entry visible.
            LstResults.TopIndex = LstResults.Items.Count - 1
        End If
    End Sub

    Private Delegate Sub lstAddRangeInvoker(ByVal srt As String)
    Public Sub LstAddRangeText(str As String)
        If LstResults.InvokeRequired Then
            ' Uses the same thread hand-off as LstAddText.
            LstResults.BeginInvoke(New lstAddRangeInvoker(AddressOf LstAddRangeText), str)
        Else
            Dim time = DateTime.Now.ToString("HH:mm:ss.ffffff")
            ' A timestamp header line comes first, followed by the text split at vbCrLf into
            ' separate items.
            LstResults.Items.Add(time + " //>")
            Try
                LstResults.Items.AddRange(str.Split(vbCrLf))
                LstResults.TopIndex = LstResults.Items.Count - 1
            Catch ex As Exception
                ' If splitting or adding fails, for example when str is Nothing, the text is added
                ' as one item followed by " Error".
                LstResults.Items.Add(str + " Error")
            End Try
        End If
    End Sub

    Private Sub BtnAdd_Click(sender As Object, e As EventArgs) Handles BtnAdd.Click
        AddCta()
    End Sub

    ''' <summary>
    ''' Adds one order line from mStrPluAdd, which must hold "plu,unitario,cantidad,mod"; for
    ''' example, "12345,25.50,2,0" gives a subtotal of 51.00. Callers fill mStrPluAdd and then set
    ''' Flag to True. idxPluCat and idxIVA must be loaded and dtPlus must have its columns.
    ''' </summary>
    Sub AddPlu()
        Try
            ' If the string has fewer than four fields, indexing throws, the exception is
            ' swallowed at the end, and no line is added.
            Dim strPlu As String = mStrPluAdd.Split(",")(0)
            Dim decUnitario As Decimal = CDec(mStrPluAdd.Split(",")(1))
            Dim intCant As Integer = CInt(mStrPluAdd.Split(",")(2))
            Dim strMod As String = mStrPluAdd.Split(",")(3)
            ' CDec and CInt parse with the current culture, so the decimal separator in mStrPluAdd
            ' must match it.
            Dim decSub As Decimal = CInt(intCant) * decUnitario

            'Obtiene Iva
            Dim iva As String
            Dim tabIva As Integer
            Dim decIva As Decimal
            ' The IVA table number comes from the catalog's tabla_iva column; a PLU missing from
            ' the catalog gets "0".
            If idxPluCat.TryGetValue(strPlu, rwPlu) Then
                iva = rwPlu("tabla_iva").ToString
            Else
                iva = 0
            End If
            ' A blank tabla_iva means table 0.
            If iva = "" Or iva = Nothing Or iva = String.Empty Then
                tabIva = 0
            Else
                ' Converts the text to Integer; non-numeric text throws and the line is dropped.
                tabIva = iva
            End If

            ' The key is the table number as text. Column 1 of the IVA row is used as a
            ' percentage, and 0 applies when the table is unknown.
            If idxIVA.TryGetValue(tabIva, rwPlu) Then
                decIva = rwPlu(1)
            Else
                decIva = 0
            End If

            Dim decIvaMonto As Decimal
            ' For example, a subtotal of 51.00 at 16 gives 51.00 × 0.16 = 8.16; with IVA included,
            ' the amount is 0.
            If bolIvaInc Then
                decIvaMonto = 0
            Else
                decIvaMonto = (decSub * (decIva / 100))
            End If

            ' A mod value of "1" stores cantidad 0 while the subtotal and totals keep the
            ' quantity-based amount. For example, "12399,5.00,3,1" stores cantidad 0 and subtotal
            ' 15.00.
            If strMod = "1" Then intCant = 0
            'Llena datatable
            Dim dRow As DataRow = dtPlus.NewRow
            dRow("plu") = strPlu
            dRow("cantidad") = intCant
            dRow("unitario") = decUnitario
            dRow("subtotal") = decSub
            dRow("iva") = decIvaMonto
            dRow("tablaIva") = tabIva

            dtPlus.Rows.Add(dRow)

            decTotSub += decSub
            decTotIva += decIvaMonto

            ' When the counter is 0, the listing restarts with the column header.
            If intCountPlus = 0 Then strPlus = " 0. PLU   Can  Unitario  Subtotal    Iva" + vbCrLf
            intCountPlus += 1
            ' Produces a row such as " 1. 12345  2     25.50     51.00      8.16", with N2
            ' formatting in the current culture.
            strPlus += intCountPlus.ToString.PadLeft(2, " ") + ". " +
                                             dRow("plu") + "  " + intCant.ToString +
                                             "  " + decUnitario.ToString("N2").PadLeft(8, " ") +
                                             "  " + decSub.ToString("N2").PadLeft(8, " ") +
                                             "  " + decIvaMonto.ToString("N2").PadLeft(8, " ") + vbCrLf

            ' Refreshes every display box from the running totals and listings.
            TxbCuenta.Text = TxbPref.Text + TxbCta.Text
            TxbPlus.Text = strPlus
            TxbPagos.Text = strPagos
            TxbSubTotal.Text = decTotSub.ToString("N2")
            TxbIva.Text = decTotIva.ToString("N2")
            TxbCambio.Text = decCambio.ToString("N2")
            TxbCreditos.Text = decCreditos.ToString("N2")
            ' Cleared only on success; after a failure, the previous string is left in place.
            mStrPluAdd = String.Empty
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Builds the order to post from dtPlus and dtPagos. In random mode those tables are refilled
    ''' here; otherwise dtPlus holds the lines AddPlu added since the last PrepDataTables. The
    ''' result is stored in ord and mStrJsonRequest, and Request and Send are enabled.
    ''' </summary>
    Sub AddCta()
        SaveSettingsDat()
        Try
            ' The lists are replaced rather than cleared, so a second call does not append to the
            ' previous order.
            strPagos = String.Empty
            lstPagosOrden = New List(Of PagoOrden)
            lstPlusOrden = New List(Of PluOrden)
            lstCliente = New List(Of ClienteOrden)
            Dim oClienteOrden As New ClienteOrden

            'Llena Cliente
            If ChkClients.Checked Then
                ' The client entry is added only when ChkClients is checked; otherwise the order
                ' carries an empty client list.
                oClienteOrden = New ClienteOrden() With {
                    .clave = TxbClave.Text.Trim,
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
                    .memo4 = TxbMemo4.Text.Trim
                }
                lstCliente.Add(oClienteOrden)
            End If

            ' A new account number is drawn on every call. Changing TxbCta fires
            ' TxbCta_TextChanged, which updates strNota.
            Randomize()
            Dim intCta As Integer = CInt(Int(9999 * Rnd())) + 1
            TxbCta.Text = intCta.ToString.PadLeft(4, "0")


            'PLUs
            If ChkRandomPlus.Checked Then
                ' Random mode discards all totals and any lines added by hand, then rebuilds the
                ' tables.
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
                ' PrepDataTables returns False only if building the tables throws; in that case no
                ' lines or payments are generated.
                If PrepDataTables() Then
                    Randomize()
                    ' Between 1 and 10 lines are added.
                    Dim intMaxPlu As Integer = CInt(Int(10 * Rnd())) + 1
                    strPlus = " 0. PLU   Can  Unitario  Subtotal    Iva" + vbCrLf
                    For contPlu As Integer = 1 To intMaxPlu
                        Try
                            ' Because Rnd is below 1, the index falls between 0 and Count − 1.
                            Dim intRow As Integer = CInt(Int(dtPlusCat.Rows.Count * Rnd()))
                            ' Modifier rows (Mod = "1") are never chosen. Decrementing contPlu
                            ' before Continue For repeats the same position, so intMaxPlu
                            ' non-modifier lines are still added.
                            If dtPlusCat.Rows(intRow)("Mod") = "1" Then
                                contPlu -= 1
                                Continue For
                            End If
                            Dim strPlu As String = dtPlusCat.Rows(intRow)("Plu")
                            Dim decUnitario As Decimal
                            Dim iva As String
                            Dim tabIva As Integer
                            Dim decIva As Decimal

                            If idxPluCat.TryGetValue(strPlu, rwPlu) Then
                                ' The unit price is the catalog's precio1 column, or 0 when the
                                ' PLU has no catalog row.
                                decUnitario = rwPlu("precio1")
                            Else
                                decUnitario = 0
                            End If

                            If idxPluCat.TryGetValue(strPlu, rwPlu) Then
                                iva = rwPlu("tabla_iva").ToString
                            Else
                                iva = 0
                            End If

                            If iva = "" Or iva = Nothing Or iva = String.Empty Then
                                tabIva = 0
                            Else
                                tabIva = iva
                            End If

                            If idxIVA.TryGetValue(tabIva, rwPlu) Then
                                decIva = rwPlu(1)
                            Else
                                decIva = 0
                            End If


                            ' The quantity ranges from 1 to 5.
                            Dim intCant As Integer = Int(5 * Rnd() + 1)
                            ' For example, a price of 12.50 with quantity 3 gives 37.50, plus 6.00
                            ' IVA at 16 when IVA is not included.
                            Dim decSub As Decimal = intCant * decUnitario
                            Dim decIvaMonto As Decimal
                            If bolIvaInc Then
                                decIvaMonto = 0
                            Else
                                decIvaMonto = (decSub * (decIva / 100))
                            End If


                            Dim dRow As DataRow = dtPlus.NewRow
                            dRow("plu") = strPlu
                            dRow("cantidad") = intCant
                            dRow("unitario") = decUnitario
                            dRow("subtotal") = decSub
                            dRow("iva") = decIvaMonto
                            dRow("tablaIva") = tabIva
                            dtPlus.Rows.Add(dRow)

                            decTotSub += decSub
                            decTotIva += decIvaMonto

                            strPlus += contPlu.ToString.PadLeft(2, " ") + ". " +
                                                             dRow("plu") + "  " + intCant.ToString +
                                                             "  " + decUnitario.ToString("N2").PadLeft(8, " ") +
                                                             "  " + decSub.ToString("N2").PadLeft(8, " ") +
                                                             "  " + decIvaMonto.ToString("N2").PadLeft(8, " ") + vbCrLf

                        Catch ex As Exception
                            ' A failing line is reported and skipped. contPlu is not decremented
                            ' in this case, so the order ends up with one line fewer.
                            MsgBox("PLUS: " + ex.Message)
                        End Try
                    Next
                    'PAGOS
                    strPagos = String.Empty
                    ' There are 1 to 3 payments. arrPagos uses indices 1 to intMaxPagos; index 0
                    ' is never filled.
                    Dim intMaxPagos As Integer = CInt(Int(3 * Rnd())) + 1
                    Dim arrPagos(0 To intMaxPagos) As Decimal
                    Dim decTotal As Decimal = decTotSub + decTotIva
                    Dim decRestante As Decimal
                    decRestante = decTotal
                    ' Only the payments before the last are random; with a single payment this
                    ' loop does not run.
                    For cont As Integer = 1 To intMaxPagos - 1
                        ' Each payment except the last is a random amount in cents plus 1.00. With
                        ' decRestante 100.00, Floor(10000 * Rnd) / 100 + 1 gives a value from 1.00
                        ' to 100.99, capped at decRestante.
                        arrPagos(cont) = Math.Min(CDec(Math.Floor(CSng((((decRestante * 100)) - 1 + 1)) * Rnd()) / 100) + 1, decRestante)
                        decRestante -= arrPagos(cont)
                    Next
                    ' The last payment takes the remainder, so the payments add up exactly to the
                    ' total. For example, with a total of 100.00, a first payment of 37.42 leaves
                    ' 62.58. The cap keeps the remainder at 0 or above.
                    arrPagos(intMaxPagos) = decRestante


                    ' Amounts are always computed, but payments are recorded only when ChkPagos is
                    ' checked.
                    If ChkPagos.Checked Then
                        For contPag As Integer = 1 To intMaxPagos
                            ' Each payment draws a random payment PLU, and repeats are allowed.
                            Dim numPago As Integer = CInt(Int(dtPagosCat.Rows.Count * Rnd()))
                            Dim strPago As String = dtPagosCat.Rows(numPago)("Plu")

                            Dim dRow As DataRow = dtPagos.NewRow
                            dRow("plu") = strPago
                            dRow("unitario") = arrPagos(contPag)
                            dtPagos.Rows.Add(dRow)

                            strPagos += contPag.ToString.PadLeft(2, " ") + ". " +
                                                             dRow("plu") + "  " + arrPagos(contPag).ToString("N2").PadLeft(8, " ") + vbCrLf
                        Next

                        decCambio = 0
                        ' With payments recorded, the credits equal the full total and the change
                        ' is 0.
                        decCreditos = decTotSub + decTotIva
                    End If
                End If
            End If

            'Revisa dtPagos
            Dim objPagos As PagoOrden
            ' Every row dtPagos holds at this point becomes a payment in the order.
            For Each row As DataRow In dtPagos.Rows
                objPagos = New PagoOrden() With {
                    .plu = row.Field(Of String)("plu"),
                    .unitario = row.Field(Of Decimal)("unitario")
                }
                lstPagosOrden.Add(objPagos)
            Next

            'Revisa dtPlus
            Dim objPlus As PluOrden
            ' cantidad is read as Decimal and tablaIva as String, matching the column types set in
            ' PrepDataTables.
            For Each row As DataRow In dtPlus.Rows
                objPlus = New PluOrden() With {
                    .plu = row.Field(Of String)("plu"),
                    .unitario = row.Field(Of Decimal)("unitario"),
                    .cantidad = row.Field(Of Decimal)("cantidad"),
                    .iva = row.Field(Of Decimal)("iva"),
                    .subTotal = row.Field(Of Decimal)("subtotal"),
                    .tablaIva = row.Field(Of String)("tablaIva")
                }
                lstPlusOrden.Add(objPlus)
            Next

            ' Order header fields are read from the form here, the same way the change handlers
            ' do.
            strNota = TxbPref.Text + TxbCta.Text
            strAbre = TxbAbr.Text
            strCajero = TxbCaj.Text
            intTpoVta = CInt(CboTpoVta.SelectedValue)
            strFolioPaypal = "3L2208944M0742513"
            ' The folio sent is a new 17-character string of random letters and digits, and it is
            ' also appended to the payment listing.
            strFolioPaypal = GenerateString(17)
            strPagos += vbCrLf + "folioPaypal: " + strFolioPaypal
            ' staAbierto is 0 when the credits cover subtotal plus IVA. For example, 116.00
            ' against 100.00 + 16.00 gives 0. Without recorded payments the credits stay 0, so any
            ' positive total gives 1.
            If decCreditos >= (decTotSub + decTotIva) Then intStaAbi = 0 Else intStaAbi = 1


            ord = New OrdenarNota() With
                {
                    .cambio = decCambio,
                    .cliente = lstCliente,
                    .creditos = decCreditos,
                    .iva = decTotIva,
                    .nota = strNota,
                    .pagos = lstPagosOrden,
                    .plus = lstPlusOrden,
                    .staAbierto = intStaAbi,
                    .subtotal = decTotSub,
                    .tipoVenta = intTpoVta,
                    .folioPaypal = strFolioPaypal
                }
            ' mesero and cajero are set only when ChkEmp is checked and the box is not empty;
            ' otherwise OrdenarNota keeps its own values.
            If ChkEmp.Checked Then
                If strAbre <> String.Empty Then
                    ord.mesero = strAbre
                End If
                If strCajero <> String.Empty Then
                    ord.cajero = strCajero
                End If
            End If
            ' The indented JSON is stored in mStrJsonRequest before the buttons that use it are
            ' enabled.
            mStrJsonRequest = JsonConvert.SerializeObject(ord, Newtonsoft.Json.Formatting.Indented).ToString
            BtnRequest.Enabled = True
            BtnSend.Enabled = True
            LstAddText("POST Request Listo !!")

            TxbCuenta.Text = TxbPref.Text + TxbCta.Text
            TxbPlus.Text = strPlus
            TxbPagos.Text = strPagos
            TxbSubTotal.Text = decTotSub.ToString("N2")
            TxbIva.Text = decTotIva.ToString("N2")
            TxbCambio.Text = decCambio.ToString("N2")
            TxbCreditos.Text = decCreditos.ToString("N2")
        Catch ex As Exception
            ' Any failure is shown in a message box; lines and totals already accumulated stay as
            ' they are.
            MsgBox(ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Fills the string one character at a time, choosing a letter or a digit with equal chance and
    ''' then a random character of that kind. For example, GenerateString(17) returns 17 characters
    ''' drawn from A–Z and 0–9.
    ''' </summary>
    Function GenerateString(intL As Integer) As String
        Dim iUpperCase As Char() = "ABCDEFGHIJKLMNOPQRSTUVWXYZ".ToCharArray()
        Dim iNumbers As Char() = "0123456789".ToCharArray()

        Dim length As Integer = intL

        Dim rdm As Random = New Random()
        Dim temp As String = String.Empty

        While temp.Length < length
            Dim pos As Integer = rdm.Next(0, 2)
            If pos = 0 Then
                temp += iUpperCase(rdm.Next(0, iUpperCase.Length))
            Else
                temp += iNumbers(rdm.Next(0, iNumbers.Length))
            End If
        End While

        Return temp
    End Function

    ''' <summary>
    ''' Posts JSON to /order by blocking on Result, so the calling UI thread waits up to the
    ''' 160-second timeout. It returns the response body whatever the status code is. On
    ''' WebException or AggregateException it returns the error message instead, so the caller
    ''' receives either JSON or plain text, and any other exception reaches the caller.
    ''' </summary>
    Function OrderPOST(orderData As String) As String
        Dim strResultStatus As String = String.Empty
        Dim strResultData As String = String.Empty
        Try
            ' The Boolean result is not checked; the request goes out with whatever mStrToken
            ' holds.
            GetValidationTokens()

            Dim client As New HttpClient
            client.BaseAddress = New Uri(mStrWebApiSvr + "/order")
            client.DefaultRequestHeaders.Accept.Clear()
            client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
            client.Timeout = New TimeSpan(0, 0, 160)
            client.DefaultRequestHeaders.Add("Authorization", "Bearer " + mStrToken)

            Dim requestContent As HttpContent = New StringContent(orderData, Encoding.UTF8, "application/json")
            ' Replaces the content type that StringContent set, so the header reads plain
            ' "application/json" without a charset parameter.
            requestContent.Headers.ContentType = New MediaTypeHeaderValue("application/json")
            Dim postResult = client.PostAsync("", requestContent).Result

            Dim jsonResult = postResult.Content.ReadAsStringAsync().Result
            Dim status = postResult.IsSuccessStatusCode
            ' The response and client are disposed here after the body has been read.
            postResult.Dispose()
            client.Dispose()

            Return jsonResult
        Catch ex As System.Net.WebException
            strResultData = ex.Message
            Return strResultData
        Catch ex As AggregateException
            strResultData = ex.GetBaseException().Message
            Return strResultData
        End Try
    End Function

    ''' <summary>
    ''' Replaces the client, line and payment tables with empty ones that have fixed schemas.
    ''' AddPlu, AddCta and the order building read these exact column names. Returns True unless
    ''' construction throws.
    ''' </summary>
    Function PrepDataTables() As Boolean
        Try
            dtCliente = New DataTable With {.TableName = "cliente"}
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

            dtPlus = New DataTable With {.TableName = "plus"}
            dtPlus.Columns.Add("plu", Type.GetType("System.String"))
            ' cantidad is Decimal even though the quantities written into it are integers.
            dtPlus.Columns.Add("cantidad", Type.GetType("System.Decimal"))
            dtPlus.Columns.Add("unitario", Type.GetType("System.Decimal"))
            dtPlus.Columns.Add("subtotal", Type.GetType("System.Decimal"))
            dtPlus.Columns.Add("iva", Type.GetType("System.Decimal"))
            dtPlus.Columns.Add("tablaIva", Type.GetType("System.String"))

            dtPagos = New DataTable With {.TableName = "pagos"}
            dtPagos.Columns.Add("plu", Type.GetType("System.String"))
            dtPagos.Columns.Add("unitario", Type.GetType("System.Decimal"))

            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Rebuilds ord from the fields instead of reusing the JSON made by AddCta, so changes made
    ''' afterwards through TxbCta, TxbAbr, TxbCaj, CboTpoVta or ChkEmp are included in the posted
    ''' order.
    ''' </summary>
    Sub SendData()
        SaveSettingsDat()

        ord = New OrdenarNota() With
            {
                .cambio = decCambio,
                .cliente = lstCliente,
                .creditos = decCreditos,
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
            If strAbre <> String.Empty Then
                ord.mesero = strAbre
            End If
            If strCajero <> String.Empty Then
                ord.cajero = strCajero
            End If
        End If
        mStrJsonRequest = JsonConvert.SerializeObject(ord, Newtonsoft.Json.Formatting.Indented).ToString
        ' The call blocks until the post completes and yields either the reply JSON or an error
        ' message.
        mStrJsonResponse = OrderPOST(mStrJsonRequest).ToString
        LstAddText("POST Resultado: ")

        'Deserializa respuesta
        LstAddRangeText(mStrJsonResponse)
        Dim objResponse As OrdenarResponse = Nothing
        Try
            ' A reply that is not valid JSON, such as an error message, is logged. objResponse
            ' then stays Nothing and the method returns without touching the result boxes.
            objResponse = JsonConvert.DeserializeObject(Of OrdenarResponse)(
                         mStrJsonResponse, JSONDecimalSettings)
        Catch ex As Exception
            LstAddText(ex.Message)
        End Try
        If objResponse Is Nothing Then Return
        ' Send stays enabled after any status other than "201" (the v2 order route's success), so
        ' the same order can be posted again.
        If objResponse.status = "201" Then
            BtnSend.Enabled = False
        Else
            BtnSend.Enabled = True
        End If
        TxbCuenta.Text = objResponse.nota
        TxbFolio.Text = objResponse.folio
        ' The "r" format gives RFC 1123 text in GMT form.
        TxbDate.Text = objResponse.time.ToString("r")
        TxbStatus.Text = objResponse.status
    End Sub

    Private Sub TxbTel_TextChanged(sender As Object, e As EventArgs) Handles TxbTel.TextChanged
        ' While the phone number is typed, the client key follows it.
        TxbClave.Text = TxbTel.Text
    End Sub

    Private Sub BtnRequest_Click(sender As Object, e As EventArgs) Handles BtnRequest.Click
        Dim frm As New FrmTxb(0)
        frm.Show()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles BtnSend.Click
        SendData()
    End Sub

    Private Sub ChkIvaInc_CheckedChanged(sender As Object, e As EventArgs) Handles ChkIvaInc.CheckedChanged
        ' Affects only lines added later; lines already in dtPlus keep their IVA amounts.
        bolIvaInc = ChkIvaInc.Checked
    End Sub

    ''' <summary>
    ''' This handler and the three like it keep strNota, strAbre, strCajero and intTpoVta matching
    ''' the form, which is what SendData posts.
    ''' </summary>
    Private Sub TxbCta_TextChanged(sender As Object, e As EventArgs) Handles TxbCta.TextChanged
        strNota = TxbPref.Text + TxbCta.Text
        strAbre = TxbAbr.Text
        strCajero = TxbCaj.Text
        intTpoVta = CInt(CboTpoVta.SelectedValue)
    End Sub

    Private Sub TxbUser_TextChanged(sender As Object, e As EventArgs) Handles TxbUser.TextChanged
        ' This handler and the two below are guarded by bolInit and copy trimmed text into the
        ' module-level settings.
        If bolInit = True Then mStrAPIUser = TxbUser.Text.Trim
    End Sub

    Private Sub TxbPass_TextChanged(sender As Object, e As EventArgs) Handles TxbPass.TextChanged
        If bolInit = True Then mStrAPIPass = TxbPass.Text.Trim
    End Sub

    Private Sub TxbTerminal_TextChanged(sender As Object, e As EventArgs) Handles TxbTerminal.TextChanged
        If bolInit = True Then mStrTerminal = TxbTerminal.Text.Trim
    End Sub

    ''' <summary>
    ''' Saves the settings and then runs the test request against /getplus.
    ''' </summary>
    Private Async Sub Button1_Click_1(sender As Object, e As EventArgs) Handles BtnTest.Click
        SaveSettingsDat()
        Await PostAsync("123")
    End Sub

    ''' <summary>
    ''' Sends a GET with no body to /getplus using the bearer token. On success the response text
    ''' goes to the log; otherwise the status is shown in a message box. jsonString is not sent.
    ''' </summary>
    Private Async Function PostAsync(jsonString As String) As Task
        GetValidationTokens()
        Dim client As New HttpClient With {.BaseAddress = New Uri(mStrWebApiSvr + "/getplus")}
        client.DefaultRequestHeaders.Accept.Clear()
        client.DefaultRequestHeaders.Accept.Add(New MediaTypeWithQualityHeaderValue("application/json"))
        client.Timeout = New TimeSpan(0, 0, 160)
        client.DefaultRequestHeaders.Add("Authorization", "Bearer " + mStrToken)

        Dim response As HttpResponseMessage = Await client.GetAsync("")
        If response.IsSuccessStatusCode Then
            Dim strResponse As String = Await response.Content.ReadAsStringAsync()
            LstAddRangeText(strResponse)
        Else
            MsgBox(CInt(response.StatusCode) & " " & response.StatusCode.ToString)
        End If
    End Function

    Private Sub Button1_Click_2(sender As Object, e As EventArgs) Handles Button1.Click
        Dim frm As New FrmTxb(1)
        frm.Show()
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Dim frm As New FrmTxb(2)
        frm.Show()
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        Dim frm As New FrmTxb(3)
        frm.Show()
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        Dim frm As New FrmTxb(4)
        frm.Show()
    End Sub

    Private Sub BtnAuth_Click(sender As Object, e As EventArgs) Handles BtnAuth.Click
        Dim frm As New FrmTxb(5)
        frm.Show()
    End Sub

    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles BtnCatPlus.Click
        Dim frm As New FrmDgv(1, 1)
        frm.Show()
    End Sub

    ''' <summary>
    ''' Resets the order state the same way a successful PrepData does, but without fetching
    ''' catalogs. It empties the working tables and the display boxes and re-enables the load
    ''' button.
    ''' </summary>
    Private Sub BtnCleanPLUs_Click(sender As Object, e As EventArgs) Handles BtnCleanPLUs.Click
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
        strPlus = String.Empty
        strPagos = String.Empty
        BtnPrepData.Enabled = True
        BtnPrepData.Text = "Iniciar"
        TxbPlus.Text = strPlus
        TxbPagos.Text = strPagos
        TxbSubTotal.Text = decTotSub.ToString("N2")
        TxbIva.Text = decTotIva.ToString("N2")
        TxbCambio.Text = decCambio.ToString("N2")
        TxbCreditos.Text = decCreditos.ToString("N2")
        ' Clears the pending hand-entered line so a later Flag set cannot add it again.
        mStrPluAdd = String.Empty
    End Sub

    Private Sub TxbAbr_TextChanged(sender As Object, e As EventArgs) Handles TxbAbr.TextChanged
        strNota = TxbPref.Text + TxbCta.Text
        strAbre = TxbAbr.Text
        strCajero = TxbCaj.Text
        ' The value is also copied into the module-level mStrAbr.
        mStrAbr = strAbre
        intTpoVta = CInt(CboTpoVta.SelectedValue)
    End Sub

    Private Sub ChkClients_CheckedChanged(sender As Object, e As EventArgs) Handles ChkClients.CheckedChanged
        ' Enables or disables every input in the client panel to match the checkbox.
        TxbSta(PnlClients.Controls, ChkClients.Checked)
    End Sub

    Private Sub Button5_Click_1(sender As Object, e As EventArgs) Handles Button5.Click
        Dim frm As New FrmTxb(6)
        frm.Show()
    End Sub

    Private Sub TxbCaj_TextChanged(sender As Object, e As EventArgs) Handles TxbCaj.TextChanged
        strNota = TxbPref.Text + TxbCta.Text
        strAbre = TxbAbr.Text
        strCajero = TxbCaj.Text
        ' The value is also copied into the module-level mStrCaj.
        mStrCaj = strCajero
        intTpoVta = CInt(CboTpoVta.SelectedValue)
    End Sub

    Private Sub CboTpoVta_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CboTpoVta.SelectedIndexChanged
        strNota = TxbPref.Text + TxbCta.Text
        strAbre = TxbAbr.Text
        strCajero = TxbCaj.Text
        intTpoVta = CInt(CboTpoVta.SelectedValue)
    End Sub

    Private Sub LstResults_DoubleClick(sender As Object, e As EventArgs) Handles LstResults.DoubleClick
        ' Shows the full text of the selected log line in a message box.
        MsgBox(LstResults.SelectedItem)
    End Sub

    ''' <summary>
    ''' Returns True when mStrToken is usable: the stored token is still valid, has been refreshed,
    ''' or has been replaced by a new one obtained with user, password and terminal. Otherwise it
    ''' logs and returns False. mStrTokenExpire holds seconds since the Unix epoch in UTC.
    ''' </summary>
    Public Function GetValidationTokens() As Boolean
        Try
            Dim eposixTime As New DateTime(1970, 1, 1, 0, 0, 0, DateTimeKind.Utc)
            Dim expireTimeSpan As TimeSpan
            Try
                ' A missing or non-numeric expiry becomes 0, that is, the epoch itself, which
                ' forces renewal.
                expireTimeSpan = TimeSpan.FromSeconds(mStrTokenExpire)
            Catch ex As Exception
                expireTimeSpan = TimeSpan.FromSeconds(0)
            End Try
            Dim expireTime = eposixTime.Add(expireTimeSpan)

            ' A token is renewed once the clock is within 30 seconds of its expiry or past it. For
            ' example, expiry at 1000 s and now at 960 s keeps the token; at 971 s it is
            ' renewed.
            If System.DateTime.UtcNow.AddSeconds(30) > expireTime Then
                'Valida si se puede refrescar
                Dim tokenResponse As New TokenResponse
                ' A refresh is attempted only when a refresh token is stored; otherwise the status
                ' of the fresh TokenResponse decides, and anything other than "200" falls through
                ' to a new login.
                If Not String.IsNullOrEmpty(mStrRefresh_Token) Then
                    tokenResponse = Tokens.RefreshToken(mStrWebApiSvr + "/authenticate", mStrRefresh_Token, 0)
                End If
                If tokenResponse.Status = "200" Then
                    mStrToken = tokenResponse.Token
                    mStrTokenExpire = tokenResponse.Expire
                    mStrRefresh_Token = tokenResponse.Refresh_Token
                    mStrTokenJSONResponse = tokenResponse.JSONResponse
                    ' The new token, expiry and refresh token are saved straight away along with
                    ' the other settings.
                    SaveSettingsDat()
                    LstAddText("Refrescando token.")
                    Return True
                Else
                    ' Falls back to a full login with the stored user, password and terminal.
                    tokenResponse = Tokens.GetNewToken(mStrWebApiSvr + "/authenticate", mStrAPIUser, mStrAPIPass, False, 1, mStrTerminal)
                    If tokenResponse.Status = "200" Then
                        mStrToken = tokenResponse.Token
                        mStrTokenExpire = tokenResponse.Expire
                        mStrRefresh_Token = tokenResponse.Refresh_Token
                        mStrTokenJSONResponse = tokenResponse.JSONResponse
                        SaveSettingsDat()
                        LstAddText("Nuevo token generado.")
                        Return True
                    Else
                        LstAddText("Token: " + tokenResponse.Status + " " + tokenResponse.Message)
                        Return False
                    End If
                End If
            Else
                LstAddText("Token valido hasta " + expireTime.ToLocalTime().ToString("yyyy/MM/dd HH:mm:ss"))
                Return True
            End If
        Catch ex As Exception
            ' Any exception during renewal is logged and yields False.
            LstAddText(ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Recursively enables or disables text boxes, combo boxes and check boxes inside a container.
    ''' Every other control, such as a panel or a group box, is not changed itself but is descended
    ''' into. Control.Controls is never Nothing, so every such control is searched, and an empty
    ''' collection simply ends the recursion there.
    ''' </summary>
    Public Sub TxbSta(ctlcol As Control.ControlCollection, bol As Boolean)
        For Each ctl As Control In ctlcol
            If TypeOf ctl Is TextBox Then
                CType(ctl, TextBox).Enabled = bol
            ElseIf TypeOf ctl Is ComboBox Then
                CType(ctl, ComboBox).Enabled = bol
            ElseIf TypeOf ctl Is CheckBox Then
                CType(ctl, CheckBox).Enabled = bol
            Else
                If (ctl.Controls IsNot Nothing) OrElse (ctl.Controls.Count <> 0) Then
                    TxbSta(ctl.Controls, bol)
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' Setting the property to True raises FlagChanged and then calls AddPlu, so handlers run
    ''' before the line is added. The value then drops back to False, so each later assignment of
    ''' True adds another line, while assigning False does nothing.
    ''' </summary>
    Public Property Flag As Boolean
        Get
            Return Me._flag
        End Get
        Set(value As Boolean)
            If Not Me._flag = value Then
                Me._flag = value

                OnFlagChanged(EventArgs.Empty)
                AddPlu()
                ' Resetting here means the getter reads False outside the setter.
                _flag = False
            End If
        End Set
    End Property

    ''' <summary>
    ''' Raised only from the Flag setter, just before AddPlu runs.
    ''' </summary>
    Public Event FlagChanged As EventHandler
    Protected Overridable Sub OnFlagChanged(ByVal e As EventArgs)
        RaiseEvent FlagChanged(Me, e)
    End Sub

End Class
