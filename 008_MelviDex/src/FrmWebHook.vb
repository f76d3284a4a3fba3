' Lets a user view and change the webhooks registered with the remote API for one store,
' mStoreIdWebhook. On load, stored webhooks are read into the shared dtRappiWebhooks table. A grid
' is bound to dtWebhookEvents, which has one row per WebHook_Events name, and CheckDGVEvents ticks
' each event the store already has. A grid row's index is used as the eventId throughout.
' Selecting a row copies that webhook's fields into the text boxes and enables the fitting buttons
' through ButtonsEnableDisable. Each button starts an Async Sub that calls the API, writes results
' through AddWebhookToDT (table, then database, then reload) and ends with CheckDGVEvents, which
' leaves only Get enabled.
Imports Newtonsoft.Json
Imports System.Linq

Public Class FrmWebHook

    Dim dtWebhookEvents As New DataTable 'table to be formated like an enum for use in forms
    Dim dgvIndex As Integer 'deault table index

    ''' <summary>
    ''' Rebuilds dtWebhookEvents from scratch with a Boolean "s" column and an "event" name column,
    ''' adding one unticked row per WebHook_Events name. Column 0 ("s") is read elsewhere as the
    ''' configured flag. Rows follow System.Enum.GetNames order, and the rest of the form treats a
    ''' row index as the eventId, so row 5 is looked up as eventId 5.
    ''' </summary>
    Sub prepWebhookEventsDt()
        dtWebhookEvents = New DataTable
        If Not dtWebhookEvents.Columns.Contains("s") Then dtWebhookEvents.Columns.Add("s", GetType(Boolean))
        If Not dtWebhookEvents.Columns.Contains("event") Then dtWebhookEvents.Columns.Add("event", GetType(String))
        For Each vEnumName As String In System.Enum.GetNames(GetType(WebHook_Events))
            Dim dr As DataRow = dtWebhookEvents.NewRow()
            dr("s") = False
            dr("event") = vEnumName
            dtWebhookEvents.Rows.Add(dr)
        Next
    End Sub

    ''' <summary>
    ''' Removes every dtRappiWebhooks row with this store and event, then calls AcceptChanges so the
    ''' deleted rows leave the collection instead of staying marked Deleted. It returns True even
    ''' when no row matched. It returns False only if the select or delete threw, after the error
    ''' has been shown and logged.
    ''' </summary>
    Function DeleteWebhookFromDT(storeId As Long, eventId As Integer) As Boolean
        Dim wasDeleted = False
        Try
            Dim DRs() As DataRow
            ' Both ids are numeric, so they go into the filter unquoted; storeId 123 and eventId 2
            ' give "storeId = 123 AND eventId = 2".
            DRs = dtRappiWebhooks.Select("storeId = " & storeId & " AND eventId = " & eventId)
            For Each DR In DRs
                DR.Delete()
            Next
            dtRappiWebhooks.AcceptChanges()
            wasDeleted = True
        Catch ex As Exception
            wasDeleted = False
            MsgBox("Error - " & ex.Message)
            WriteLog("Error DeleteWebhookFromDT.", 3, ex)
        End Try
        Return wasDeleted
    End Function

    ''' <summary>
    ''' Brings the grid's ticks in line with dtRappiWebhooks for one store. All flags are cleared
    ''' first so that events removed since the last call lose their tick. Then each stored row for
    ''' the store ticks the grid row whose index equals its eventId. It ends with no selection and
    ''' only Get enabled, so the user must pick a row again before editing.
    ''' </summary>
    Sub CheckDGVEvents(storeId As Long)

        Try

            For Each DR As DataRow In dtWebhookEvents.Rows
                DR("s") = False
            Next

            For Each DR As DataRow In dtRappiWebhooks.Rows
                If DR("storeId") = storeId Then
                    ' An eventId outside the grid's row range throws here and is reported by the
                    ' Catch, which leaves any later rows unticked.
                    dtWebhookEvents.Rows(DR("eventId"))(0) = True
                End If
            Next
            DGVWebhookEvents.ClearSelection()
            DGVWebhookEvents.Refresh()
            ButtonsEnableDisable(0, 0, 0, 0, 1, 0)
        Catch ex As Exception
            MsgBox("Error CheckDGVEvents - " & ex.Message)
            WriteLog("Error CheckDGVEvents.", 3, ex)
        End Try

    End Sub

    ''' <summary>
    ''' Get needs no selected row; it refreshes the whole store from the remote side.
    ''' </summary>
    Private Sub BtnGet_Click(sender As Object, e As EventArgs) Handles BtnGet.Click
        GetWebhookFromRappi(mStoreIdWebhook)
    End Sub

    Private Sub BtnPost_Click(sender As Object, e As EventArgs) Handles BtnPost.Click
        If DGVWebhookEvents.SelectedRows.Count > 0 Then 'this should never happen - just putting in safeguards
            ' The selected row index is passed as the eventId. PostWebhookToRappi reads TxbURL
            ' before its first Await, so the text has already been used when this Clear runs.
            PostWebhookToRappi(mStoreIdWebhook, TxbURL.Text, DGVWebhookEvents.SelectedRows(0).Index)
            TxbURL.Clear()
        End If
    End Sub

    Private Sub BtnDelete_Click(sender As Object, e As EventArgs) Handles BtnDelete.Click
        If DGVWebhookEvents.SelectedRows.Count > 0 Then 'this should never happen - just putting in safeguards
            DeleteWebhookFromRappi(mStoreIdWebhook, DGVWebhookEvents.SelectedRows(0).Index)
            TxbURL.Clear()
        End If
    End Sub

    Private Sub BtnPutUrl_Click(sender As Object, e As EventArgs) Handles BtnPutUrl.Click
        If DGVWebhookEvents.SelectedRows.Count > 0 Then 'this should never happen - just putting in safeguards
            ' The URL is passed as a value before the box is cleared, so clearing it does not
            ' change the request.
            PutURLToRappi(mStoreIdWebhook, TxbURL.Text, DGVWebhookEvents.SelectedRows(0).Index)
            TxbURL.Clear()
        End If
    End Sub

    Private Sub BtnPutSecretKey_Click(sender As Object, e As EventArgs) Handles BtnPutSecretKey.Click
        If DGVWebhookEvents.SelectedRows.Count > 0 Then 'this should never happen - just putting in safeguards
            PutResetSecretKey(mStoreIdWebhook, DGVWebhookEvents.SelectedRows(0).Index)
            TxbURL.Clear()
        End If
    End Sub

    Private Sub BtnPutChangeStatus_Click(sender As Object, e As EventArgs) Handles BtnPutChangeStatus.Click
        If DGVWebhookEvents.SelectedRows.Count > 0 Then 'this should never happen - just putting in safeguards
            ' The new state is whatever is in TxbState: row selection filled it from the stored
            ' webhook, and the user may have edited it.
            PutChangeStatus(mStoreIdWebhook, DGVWebhookEvents.SelectedRows(0).Index, TxbState.Text)
            TxbURL.Clear()
        End If
    End Sub

    ''' <summary>
    ''' Sets every item of ClbEvents to the given checked state; the API handlers call it with False
    ''' before they show new results.
    ''' </summary>
    Sub ClbEvent_items(bol As Boolean)
        For i As Integer = 0 To ClbEvents.Items.Count - 1
            ClbEvents.SetItemChecked(i, bol)
        Next
    End Sub

    ''' <summary>
    ''' Header clicks (row -1) are ignored. For any other click, the clicked cell becomes current,
    ''' dgvIndex is set to its row, and the detail boxes and buttons are filled the same way
    ''' RowEnter fills them.
    ''' </summary>
    Private Sub DGVWebhookEvents_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles DGVWebhookEvents.CellClick
        If e.RowIndex <> -1 Then
            ' Mono raises CellClick before it moves the current cell and the selection to the
            ' clicked row, so they are moved here first.
            DGVWebhookEvents.CurrentCell = DGVWebhookEvents.Rows(e.RowIndex).Cells(e.ColumnIndex)
            If DGVWebhookEvents.CurrentCell.RowIndex >= 0 Then
                ButtonsEnableDisable(0, 0, 0, 0, 1, 0)
                ' Each pass reads CurrentCell.RowIndex rather than DR, so every selected row does
                ' the same work; with a single selection it runs once.
                For Each DR As DataGridViewRow In DGVWebhookEvents.SelectedRows
                    Try
                        dgvIndex = DGVWebhookEvents.CurrentCell.RowIndex

                        Dim drNew As DataRow()
                        ' The grid row index is used directly as the eventId when looking up this
                        ' store's webhook.
                        drNew = dtRappiWebhooks.Select("storeId = " & mStoreIdWebhook & " AND eventId = " & dgvIndex)

                        ' Everything is enabled first and then narrowed below once the configured
                        ' flag is known. If a later step throws, the Catch falls back to Get only.
                        ButtonsEnableDisable(1, 1, 1, 1, 1, 1)

                        If drNew.Count > 0 Then
                            ' IIf evaluates both branches. That does no harm here, because reading
                            ' a null column yields DBNull rather than throwing, and DBNull is
                            ' shown as an empty box.
                            TxbWebhookSecretKey.Text = IIf(Convert.IsDBNull(drNew(0)("secretKey")), "", drNew(0)("secretKey"))
                            TxbWebhookURL.Text = IIf(Convert.IsDBNull(drNew(0)("url")), "", drNew(0)("url"))
                            TxbLastUpdate.Text = IIf(Convert.IsDBNull(drNew(0)("lastUpdate")), "", drNew(0)("lastUpdate"))
                            TxbState.Text = IIf(Convert.IsDBNull(drNew(0)("state")), "", drNew(0)("state"))
                        Else
                            ClearTxb()
                        End If

                        ' A configured event (column "s" True) allows status, secret, delete, URL
                        ' and Get, but not a second Post. An unconfigured one allows only delete,
                        ' Get and Post; for example, an unticked row 3 gives (0,0,1,0,1,1).
                        If dtWebhookEvents.Rows(dgvIndex)(0) = True Then
                            ButtonsEnableDisable(1, 1, 1, 1, 1, 0)
                        Else
                            ButtonsEnableDisable(0, 0, 1, 0, 1, 1)
                        End If

                    Catch ex As Exception
                        ButtonsEnableDisable(0, 0, 0, 0, 1, 0)
                        ClearTxb()
                    End Try
                Next

            Else
                ButtonsEnableDisable(0, 0, 0, 0, 1, 0)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Does the same fill as CellClick for rows entered by keyboard or by code. It does nothing
    ''' while no row is selected.
    ''' </summary>
    Private Sub DGVWebhookEvents_RowEnter(sender As Object, e As DataGridViewCellEventArgs) Handles DGVWebhookEvents.RowEnter
        If DGVWebhookEvents.SelectedRows.Count <> 0 Then
            If e.RowIndex >= 0 Then
                ButtonsEnableDisable(0, 0, 0, 0, 1, 0)
                Try
                    Dim DR = DGVWebhookEvents.Rows(e.RowIndex)

                    ' dgvIndex is kept for LblWebHookURL_DoubleClick, which builds its suggested
                    ' path from the last row entered or clicked.
                    dgvIndex = e.RowIndex

                    Dim drNew As DataRow()
                    drNew = dtRappiWebhooks.Select("storeId = " & mStoreIdWebhook & " AND eventId = " & dgvIndex)

                    ButtonsEnableDisable(1, 1, 1, 1, 1, 1)

                    If drNew.Count > 0 Then
                        TxbWebhookSecretKey.Text = IIf(Convert.IsDBNull(drNew(0)("secretKey")), "", drNew(0)("secretKey"))
                        TxbWebhookURL.Text = IIf(Convert.IsDBNull(drNew(0)("url")), "", drNew(0)("url"))
                        TxbLastUpdate.Text = IIf(Convert.IsDBNull(drNew(0)("lastUpdate")), "", drNew(0)("lastUpdate"))
                        TxbState.Text = IIf(Convert.IsDBNull(drNew(0)("state")), "", drNew(0)("state"))
                    Else
                        ClearTxb()
                    End If

                    If dtWebhookEvents.Rows(dgvIndex)(0) = True Then
                        ButtonsEnableDisable(1, 1, 1, 1, 1, 0)
                    Else
                        ButtonsEnableDisable(0, 0, 1, 0, 1, 1)
                    End If

                Catch ex As Exception
                    ClearTxb()
                    ButtonsEnableDisable(0, 0, 0, 0, 1, 0)
                End Try
            Else
                ButtonsEnableDisable(0, 0, 0, 0, 1, 0)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Empties the four detail boxes that row selection fills; TxbURL, the input box, is left as it
    ''' is.
    ''' </summary>
    Sub ClearTxb()
        TxbWebhookSecretKey.Text = String.Empty
        TxbWebhookURL.Text = String.Empty
        TxbLastUpdate.Text = String.Empty
        TxbState.Text = String.Empty
    End Sub

    ''' <summary>
    ''' Maps each flag to one button's Enabled property: 0 disables the button and any other value
    ''' enables it. Callers pass the flags in the order status, secret, delete, URL, Get, Post, so
    ''' (0,0,0,0,1,0) leaves only Get usable.
    ''' </summary>
    Public Sub ButtonsEnableDisable(putStatus As Integer, putSecret As Integer, delete As Integer, putUrl As Integer, [get] As Integer, post As Integer)

        If delete = 0 Then
            BtnDelete.Enabled = False
        Else
            BtnDelete.Enabled = True
        End If

        If putUrl = 0 Then
            BtnPutUrl.Enabled = False
        Else
            BtnPutUrl.Enabled = True
        End If

        If [get] = 0 Then
            BtnGet.Enabled = False
        Else
            BtnGet.Enabled = True
        End If

        If post = 0 Then
            BtnPost.Enabled = False
        Else
            BtnPost.Enabled = True
        End If

        If putSecret = 0 Then
            BtnPutSecretKey.Enabled = False
        Else
            BtnPutSecretKey.Enabled = True
        End If

        If putStatus = 0 Then
            BtnPutChangeStatus.Enabled = False
        Else
            BtnPutChangeStatus.Enabled = True
        End If

    End Sub

    ''' <summary>
    ''' Fills TxbWebhookURL with a suggested callback address built from GetMyExternalIP and a path
    ''' segment chosen by dgvIndex; for example, dgvIndex 5 gives an address ending in
    ''' /api/rappi/webhook/ping. An index above 6 leaves the segment empty, so the address ends at
    ''' /webhook/. The value is only displayed; double-clicking LblUrl copies it into TxbURL for
    ''' sending.
    ''' </summary>
    Private Sub LblWebHookURL_DoubleClick(sender As Object, e As EventArgs) Handles LblWebHookURL.DoubleClick
        Dim lstr = String.Empty
        Select Case dgvIndex
            Case 0
                lstr = "new-order"
            Case 1
                lstr = "order-event-cancel"
            Case 2
                lstr = "order-other-event"
            Case 3
                lstr = "menu-approved"
            Case 4
                lstr = "menu-rejected"
            Case 5
                lstr = "ping"
            Case 6
                lstr = "store-connectivity"
            Case Else
                lstr = String.Empty
        End Select

        TxbWebhookURL.Text = "http://" & GetMyExternalIP() & "/api/rappi/webhook/" & lstr
    End Sub

    ''' <summary>
    ''' Toggles the secret key box between masked and plain text.
    ''' </summary>
    Private Sub LblSecretKey_DoubleClick(sender As Object, e As EventArgs) Handles LblSecretKey.DoubleClick
        TxbWebhookSecretKey.UseSystemPasswordChar = Not TxbWebhookSecretKey.UseSystemPasswordChar
    End Sub

    ''' <summary>
    ''' Copies the displayed webhook URL into the editable box that Post and Put URL read.
    ''' </summary>
    Private Sub LblUrl_DoubleClick(sender As Object, e As EventArgs) Handles LblUrl.DoubleClick
        TxbURL.Text = TxbWebhookURL.Text
    End Sub

    ''' <summary>
    ''' Loads the store's webhooks before the grid is built so that CheckDGVEvents can see them. As
    ''' an Async Sub, this handler returns at the Await, so the form can show while that load is
    ''' still running.
    ''' </summary>
    Private Async Sub FrmWebHook_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Me.Text = "Rappi WebHook Tienda:  " & mStoreIdWebhook & "  " & mStoreIdName
        Await LoadStoresWebhooksMSSQL()

        prepWebhookEventsDt()
        DGVWebhookEvents.DataSource = Nothing
        DgvFormat(DGVWebhookEvents)

        ' Binding dtWebhookEvents makes the grid rows follow the table, so ticks set later by
        ' CheckDGVEvents appear without rebinding.
        DGVWebhookEvents.DataSource = dtWebhookEvents
        DgvFormat(DGVWebhookEvents)

        CheckDGVEvents(mStoreIdWebhook)
        ButtonsEnableDisable(0, 0, 0, 0, 1, 0)

    End Sub

    ''' <summary>
    ''' Fetches every webhook the remote side reports, keeps those that list this store, and writes
    ''' each one into dtRappiWebhooks through AddWebhookToDT, under the eventId mapped from the
    ''' event name. Only the first store entry matching intStore is used per event (Exit For). The
    ''' count shown is the number of events that had such an entry. Rows written here carry no
    ''' secret key. CheckDGVEvents sits inside the Try, so it runs only when no exception was
    ''' raised.
    ''' </summary>
    Async Sub GetWebhookFromRappi(intStore As Long)
        Try
            Dim RappiWebhook_Get_Response As List(Of Rappi_Webhook_Get_Response) = Await GetWebhook(intStore)
            Dim RappiResponse_object As List(Of Rappi_Webhook_Get_Response)
            RappiResponse_object = RappiWebhook_Get_Response
            Dim intEventCount As Integer = 0
            ClbEvent_items(False)
            ClearTxb()
            If RappiResponse_object.Count > 0 Then
                intEventCount = 0
                For Each Res In RappiResponse_object
                    For Each RS In Res.stores
                        If RS.store_id = intStore Then
                            Dim dtCase As Integer
                            ' Maps the API's event string to its WebHook_Events value, which
                            ' becomes the eventId stored with the row; for example, "PING" gives
                            ' WebHook_Events.PING.
                            Select Case Res.event
                                Case "NEW_ORDER"
                                    dtCase = WebHook_Events.NEW_ORDER
                                Case "ORDER_EVENT_CANCEL"
                                    dtCase = WebHook_Events.ORDER_EVENT_CANCEL
                                Case "ORDER_OTHER_EVENT"
                                    dtCase = WebHook_Events.ORDER_OTHER_EVENT
                                Case "MENU_APPROVED"
                                    dtCase = WebHook_Events.MENU_APPROVED
                                Case "MENU_REJECTED"
                                    dtCase = WebHook_Events.MENU_REJECTED
                                Case "PING"
                                    dtCase = WebHook_Events.PING
                                Case "STORE_CONNECTIVITY"
                                    dtCase = WebHook_Events.STORE_CONNECTIVITY
                            End Select
                            ' lastUpdate records when this fetch ran, in UTC, not a time reported
                            ' by the API.
                            Dim vData As New Rappi_Webhook_data With
                            {
                                .storeId = RS.store_id,
                                .state = RS.state,
                                .url = RS.url,
                                .lastUpdate = Date.UtcNow,
                                .eventIdName = [Enum].GetName(GetType(WebHook_Events), dtCase)
                            }
                            AddWebhookToDT(vData, dtCase)
                            intEventCount += 1
                            Exit For
                        End If
                    Next
                Next
                If intEventCount = 0 Then
                    MsgBox("No hay webhooks configurados para esta tienda.")
                Else
                    MsgBox("Se encontraron " & intEventCount & " eventos para esta tienda.")
                End If
            Else
                MsgBox("No hay webhooks configurados para esta tienda.")
            End If
            CheckDGVEvents(intStore)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Removes the webhook for one store and event. With ChkDelRappi ticked, the remote DELETE is
    ''' called first; unticked, only the local table and database entry are removed. The database
    ''' delete runs only after the table removal reports success. CheckDGVEvents runs after the Try
    ''' either way, so the grid shows what remains.
    ''' </summary>
    Async Sub DeleteWebhookFromRappi(intStore As Long, eventId As Integer)
        Try
            Dim RappiWebhook_Delete_Response As New Rappi_Webhook_Delete_Response
            If ChkDelRappi.Checked Then
                RappiWebhook_Delete_Response = Await DELETEWebhook(intStore, eventId)
            Else
                RappiWebhook_Delete_Response.status = True 'fake it for the next
            End If
            ClbEvent_items(False)
            ClearTxb()
            ' Any message returned by the API is shown, whether or not status is True.
            If Not String.IsNullOrEmpty(RappiWebhook_Delete_Response.message) Then
                MsgBox(RappiWebhook_Delete_Response.message)
            End If
            If RappiWebhook_Delete_Response.status Then
                If DeleteWebhookFromDT(intStore, eventId) Then
                    Await DeleteWebhookMSSQL(intStore, eventId)
                End If
            End If
        Catch ex As Exception
            MsgBox("Error DeleteWebhookFromRappi - " & ex.Message)
            WriteLog("Error DeleteWebhookFromRappi.", 3, ex)
        End Try
        CheckDGVEvents(intStore)
    End Sub

    ''' <summary>
    ''' Creates a webhook for one store and event. The URL must parse as an absolute address with an
    ''' http or https scheme, so a value with no scheme, or with ftp, is rejected before any call.
    ''' An empty event in the response marks failure; the text shown then comes from mResponseJSON
    ''' when it holds a body, otherwise from mStrResponseMessageError. On success, each returned
    ''' store entry is saved with the new secret, and it is confirmed and added to the table only
    ''' when that save returns True.
    ''' </summary>
    Async Sub PostWebhookToRappi(intStore As Long, url As String, eventId As Integer)
        Try
            Dim uriResult As Uri = Nothing
            Dim isValidUrl = Uri.TryCreate(url.Trim(), UriKind.Absolute, uriResult) AndAlso
                            (uriResult.Scheme = Uri.UriSchemeHttp OrElse uriResult.Scheme = Uri.UriSchemeHttps)

            If isValidUrl Then
                ' The request uses the trimmed text box value, which the caller also passed as
                ' url, so the check above applies to it.
                Dim Rappi_Webhook_Post_Response As Rappi_Webhook_Post_Response = Await POSTWebHook(intStore, TxbURL.Text.Trim(), eventId)
                Dim rappiwh As Rappi_Webhook_Post_Response
                rappiwh = Rappi_Webhook_Post_Response
                If String.IsNullOrEmpty(rappiwh.event) Then
                    Dim RSR As Rappi_message 'command response JSON
                    If String.IsNullOrEmpty(mResponseJSON) Then
                        MsgBox("Mensaje: " & vbCrLf & vbCrLf & mStrResponseMessageError)
                    Else
                        ' A body that is not valid JSON throws here and is reported by the Catch.
                        RSR = JsonConvert.DeserializeObject(Of Rappi_message)(mResponseJSON)
                        MsgBox("Mensaje: " & vbCrLf & vbCrLf & RSR.message)
                    End If
                Else
                    For Each Res In rappiwh.stores
                        Dim rappiData As New Rappi_Webhook_data With {.eventId = eventId, .eventIdName = rappiwh.event, .secretKey = rappiwh.secret, .state = Res.state, .storeId = Res.store_id, .url = Res.url, .lastUpdate = Date.UtcNow}
                        If Await UpdateWebhookMSSQL(rappiData) Then
                            MsgBox("Webhook Creado!" & vbCrLf & vbCrLf & rappiData.storeId & vbCrLf & vbCrLf & rappiData.eventIdName & vbCrLf & vbCrLf & rappiData.url)
                            ' AddWebhookToDT updates the table, then saves the same data again and
                            ' reloads from the database.
                            AddWebhookToDT(rappiData, eventId)
                            ClearTxb()
                        End If
                    Next

                End If
            Else
                MsgBox("URL no esta en el formato correcto.")
            End If

        Catch ex As Exception
            MsgBox("Error PostWebhookToRappi - " & ex.Message)
            WriteLog("Error PostWebhookToRappi.", 3, ex)
        End Try
        CheckDGVEvents(intStore)
    End Sub

    ''' <summary>
    ''' Changes the URL of an existing webhook, with the same URL check as PostWebhookToRappi. A
    ''' response without stores is treated as failure, and mStrResponseMessageError is shown.
    ''' Otherwise state, store and URL come from the response; if several store entries come back,
    ''' the last one wins. The event name comes from eventId, not from the response.
    ''' </summary>
    Async Sub PutURLToRappi(storeId As Long, url As String, eventId As Integer)
        Try
            Dim uriResult As Uri = Nothing
            Dim isValidUrl = Uri.TryCreate(url.Trim(), UriKind.Absolute, uriResult) AndAlso
                            (uriResult.Scheme = Uri.UriSchemeHttp OrElse uriResult.Scheme = Uri.UriSchemeHttps)

            If isValidUrl Then
                Dim rappipp As Rappi_Webhook_Get_Response = New Rappi_Webhook_Get_Response
                rappipp = Await PUTUpdateURLStoresWebhook(storeId, url, eventId)

                Dim rappiData As New Rappi_Webhook_data With {.eventId = eventId}
                If IsNothing(rappipp.stores) Then
                    MsgBox(mStrResponseMessageError)
                Else
                    For Each Res In rappipp.stores
                        rappiData.state = Res.state
                        rappiData.storeId = Res.store_id
                        rappiData.url = Res.url
                    Next
                    rappiData.lastUpdate = Date.UtcNow
                    rappiData.eventIdName = [Enum].GetName(GetType(WebHook_Events), eventId)
                    If Await UpdateWebhookMSSQL(rappiData) Then
                        MsgBox("Webhook Actualizado!" & vbCrLf & vbCrLf & rappiData.storeId & vbCrLf & vbCrLf & rappiData.eventIdName & vbCrLf & vbCrLf & rappiData.url)
                        ' For an existing row, AddWebhookToDT updates only url, state and
                        ' lastUpdate, so the table keeps its previous secret key.
                        AddWebhookToDT(rappiData, eventId)
                        ClearTxb()
                    End If
                End If
            Else
                MsgBox("URL no esta en el formato correcto.")
            End If
        Catch ex As Exception
            MsgBox("Error PutURLToRappi - " & ex.Message)
            WriteLog("Error PutURLToRappi.", 3, ex)
        End Try
        CheckDGVEvents(storeId)
    End Sub

    ''' <summary>
    ''' Asks the API for a new secret key for one store and event. A missing stores list means
    ''' failure; the raw mResponseJSON is shown if present, otherwise mStrResponseMessageError. On
    ''' success, the new secret and the last returned store entry's fields are saved to the database
    ''' and then passed to AddWebhookToDT.
    ''' </summary>
    Async Sub PutResetSecretKey(storeId As Long, eventId As Integer)
        Try
            Dim rappipp As Rappi_Webhook_Post_Response = Await PUTResetSecretKeyStoresWebhook(storeId, eventId)
            Dim rappiData As New Rappi_Webhook_data With {.eventId = eventId}
            If IsNothing(rappipp.stores) Then

                If String.IsNullOrEmpty(mResponseJSON) Then
                    MsgBox("Error actualizando SecretKey:" & vbCrLf & vbCrLf & mStrResponseMessageError)
                Else
                    MsgBox("Error actualizando SecretKey:" & vbCrLf & vbCrLf & mResponseJSON)
                End If
            Else
                For Each Res In rappipp.stores
                    rappiData.state = Res.state
                    rappiData.storeId = Res.store_id
                    rappiData.url = Res.url
                Next
                ' The secret comes from the top level of the response, not from a store entry.
                rappiData.secretKey = rappipp.secret
                rappiData.lastUpdate = Date.UtcNow
                rappiData.eventIdName = [Enum].GetName(GetType(WebHook_Events), eventId)
                If Await UpdateWebhookMSSQL(rappiData) Then
                    MsgBox("SecretKey Actualizado!" & vbCrLf & vbCrLf & rappiData.storeId & vbCrLf & vbCrLf & rappiData.eventIdName)
                    AddWebhookToDT(rappiData, eventId)
                    ClearTxb()
                End If
            End If

        Catch ex As Exception
            MsgBox("Error PutResetSecretKey - " & ex.Message)
            WriteLog("Error PutResetSecretKey.", 3, ex)
        End Try
        CheckDGVEvents(storeId)
    End Sub

    ''' <summary>
    ''' Sends the state typed in TxbState for one store and event, then records the state the API
    ''' returns. The response's event name is mapped to an eventId as in GetWebhookFromRappi, and
    ''' only the first store entry matching storeId is written. The closing message names the event
    ''' from the eventId argument and shows the state from that entry, or nothing if no entry
    ''' matched.
    ''' </summary>
    Async Sub PutChangeStatus(storeId As Long, eventId As Integer, state As String)
        Try
            Dim RappiChangeStatus As String = String.Empty
            Dim rappipp As Rappi_Webhook_Get_Response = Await PUTChangeStatusStoresWebhook(storeId, eventId, state)
            Dim intEventCount As Integer = 0
            ' The checklist and detail boxes are cleared before the response is examined, so they
            ' are empty on failure too.
            ClbEvent_items(False)
            ClearTxb()
            If IsNothing(rappipp.stores) Then
                If String.IsNullOrEmpty(mResponseJSON) Then
                    MsgBox("Error actualizando estado:" & vbCrLf & vbCrLf & mStrResponseMessageError)
                Else
                    MsgBox("Error actualizando estado:" & vbCrLf & vbCrLf & mResponseJSON)
                End If
            Else
                For Each RS In rappipp.stores
                    If RS.store_id = storeId Then
                        Dim dtCase As Integer
                        Select Case rappipp.event
                            Case "NEW_ORDER"
                                dtCase = WebHook_Events.NEW_ORDER
                            Case "ORDER_EVENT_CANCEL"
                                dtCase = WebHook_Events.ORDER_EVENT_CANCEL
                            Case "ORDER_OTHER_EVENT"
                                dtCase = WebHook_Events.ORDER_OTHER_EVENT
                            Case "MENU_APPROVED"
                                dtCase = WebHook_Events.MENU_APPROVED
                            Case "MENU_REJECTED"
                                dtCase = WebHook_Events.MENU_REJECTED
                            Case "PING"
                                dtCase = WebHook_Events.PING
                            Case "STORE_CONNECTIVITY"
                                dtCase = WebHook_Events.STORE_CONNECTIVITY
                        End Select
                        Dim vData As New Rappi_Webhook_data With
                        {.storeId = RS.store_id,
                         .state = RS.state,
                         .url = RS.url,
                         .lastUpdate = Date.UtcNow,
                         .eventIdName = [Enum].GetName(GetType(WebHook_Events), dtCase)
                        }
                        RappiChangeStatus = RS.state
                        AddWebhookToDT(vData, dtCase)
                        intEventCount += 1
                        Exit For
                    End If
                Next
                MsgBox("Estado de evento " & vbCrLf & vbCrLf & [Enum].GetName(GetType(WebHook_Events), eventId) & vbCrLf & vbCrLf & "Se modifico a " & vbCrLf & vbCrLf & RappiChangeStatus)
            End If
        Catch ex As Exception
            MsgBox("Error PutChangeStatus - " & ex.Message)
            WriteLog("Error PutChangeStatus.", 3, ex)
        End Try
        CheckDGVEvents(storeId)
    End Sub

    ''' <summary>
    ''' Inserts or updates the dtRappiWebhooks row for a store and event, then saves it to the
    ''' database and reloads. An existing row gets only url, state and lastUpdate; a new row gets
    ''' every field, including secretKey and eventIdName. The table change runs before the first
    ''' Await, so callers that go straight on to CheckDGVEvents already see it, even though this
    ''' Async Sub cannot be awaited. The save and reload finish later, and their errors are only
    ''' shown and logged here.
    ''' </summary>
    Async Sub AddWebhookToDT(data As Rappi_Webhook_data, eventId As Integer)
        Try
            Dim DRs() As DataRow
            DRs = dtRappiWebhooks.Select("storeId = " & data.storeId & " AND eventId = " & eventId)
            If DRs.Count > 0 Then
                DRs(0)("url") = data.url
                DRs(0)("state") = data.state
                DRs(0)("lastUpdate") = data.lastUpdate
            Else
                Dim drNew = dtRappiWebhooks.NewRow()
                drNew("storeId") = data.storeId
                drNew("eventId") = eventId
                drNew("url") = data.url
                drNew("state") = data.state
                drNew("secretKey") = data.secretKey
                drNew("lastUpdate") = data.lastUpdate
                drNew("eventIdName") = data.eventIdName
                dtRappiWebhooks.Rows.Add(drNew)
            End If
            ' AcceptChanges commits the edit, so the row is no longer marked Added or Modified.
            dtRappiWebhooks.AcceptChanges()
            ' The database copy gets a fresh UTC timestamp and the eventId argument, which takes
            ' the place of any eventId carried in data; the GetWebhookFromRappi and
            ' PutChangeStatus callers never set one.
            Await UpdateWebhookMSSQL(New Rappi_Webhook_data With {
                .storeId = data.storeId,
                .state = data.state,
                .url = data.url,
                .eventId = eventId,
                .eventIdName = data.eventIdName,
                .lastUpdate = Date.UtcNow,
                .secretKey = data.secretKey
            })
            ' The same load the form runs at start is repeated after the save.
            Await LoadStoresWebhooksMSSQL()
        Catch ex As Exception
            MsgBox("Error - " & ex.Message)
            WriteLog("Error AddWebhookToDT.", 3, ex)
        End Try

    End Sub


End Class
