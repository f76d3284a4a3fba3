''' <summary>
''' Lets the user view, add, edit and delete store records shown in a grid bound to the shared
''' bsRappiSuc source, with the selected row copied into text boxes and two combo boxes. Saving
''' builds a storeIdDto from those controls and hands it to SaveStoreMSSQLDB; deleting passes the
''' store id to DeleteStoreMSSQLDB. After either succeeds, ReadCfg reloads the shared data and the
''' grid is rebound. The combo lists come from the shared tables dtRappiDomains and
''' dtRappiAuthDomains and must be bound before TxbClear sets their indexes. The store id and name
''' reach FrmWebHook through the shared fields mStoreIdWebhook and mStoreIdName.
''' </summary>
Public Class FrmCfg

    Private Sub FrmCfg_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ' Clearing the filter makes every store row visible when the form opens.
        bsRappiSuc.Filter = Nothing
        DgvSucRappi.DataSource = Nothing
        ' DgvFormat runs once on the unbound grid and again after the binding source has created
        ' its columns.
        DgvFormat(DgvSucRappi)
        DgvSucRappi.DataSource = bsRappiSuc
        DgvFormat(DgvSucRappi)
        ' Both lists are bound here, before TxbClear selects items in them by index.
        LoadCboRappiDomains()
        LoadCboRappiAuthDomains()
        TxbClear()
    End Sub

    Private Sub TxbStoreId_TextChanged(sender As Object, e As EventArgs) Handles TxbStoreId.TextChanged
        If IsNumeric(TxbStoreId.Text) Then
        End If
    End Sub

    Private Sub DgvSucRappi_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles DgvSucRappi.CellClick
        ' A row index of -1 is a header click, which clears the fields instead.
        If e.RowIndex <> -1 Then
            If DgvSucRappi.CurrentCell.RowIndex >= 0 Then
                Try

                    TxbClientSecret.Text = Me.DgvSucRappi.Rows(e.RowIndex).Cells("clientSecret").Value
                    TxbStoreId.Text = Me.DgvSucRappi.Rows(e.RowIndex).Cells("storeId").Value
                    TxbAudience.Text = Me.DgvSucRappi.Rows(e.RowIndex).Cells("audience").Value
                    TxbClientId.Text = Me.DgvSucRappi.Rows(e.RowIndex).Cells("clientId").Value
                    TxbPdvServer.Text = Me.DgvSucRappi.Rows(e.RowIndex).Cells("pdvServer").Value
                    TxbIntegrationId.Text = Me.DgvSucRappi.Rows(e.RowIndex).Cells("integrationId").Value
                    TxbName.Text = Me.DgvSucRappi.Rows(e.RowIndex).Cells("name").Value
                    ' The stored rappiURL and rappiAuth values are row ids and select the list row
                    ' with that id.
                    Me.cboRappiDomains.SelectedValue = Me.DgvSucRappi.Rows(e.RowIndex).Cells("rappiURL").Value
                    Me.cboRappiAuthDomains.SelectedValue = Me.DgvSucRappi.Rows(e.RowIndex).Cells("rappiAuth").Value
                    BtnWebhook.Enabled = True
                Catch ex As Exception
                    ' On failure the fields already copied keep their new values and the error is
                    ' logged at level 3.
                    WriteLog("DgvSucRappi CellClick.", 3, ex)
                End Try
            End If
        Else
            TxbClear()
        End If
    End Sub

    ''' <summary>
    ''' This also fires when the selection moves by keyboard, but unlike CellClick it leaves both
    ''' combo boxes unchanged.
    ''' </summary>
    Private Sub DgvSucRappi_RowEnter(sender As Object, e As DataGridViewCellEventArgs) Handles DgvSucRappi.RowEnter
        If DgvSucRappi.SelectedRows.Count <> 0 Then
            If e.RowIndex >= 0 Then
                Try
                    TxbClientSecret.Text = Me.DgvSucRappi.Rows(e.RowIndex).Cells("clientSecret").Value
                    TxbStoreId.Text = Me.DgvSucRappi.Rows(e.RowIndex).Cells("storeId").Value
                    TxbAudience.Text = Me.DgvSucRappi.Rows(e.RowIndex).Cells("audience").Value
                    TxbClientId.Text = Me.DgvSucRappi.Rows(e.RowIndex).Cells("clientId").Value
                    TxbPdvServer.Text = Me.DgvSucRappi.Rows(e.RowIndex).Cells("pdvServer").Value
                    TxbIntegrationId.Text = Me.DgvSucRappi.Rows(e.RowIndex).Cells("integrationId").Value
                    TxbName.Text = Me.DgvSucRappi.Rows(e.RowIndex).Cells("name").Value
                    BtnWebhook.Enabled = True
                Catch ex As Exception
                    WriteLog("DgvSucRappi RowEnter.", 3, ex)
                End Try
            Else
                TxbClear()
            End If
        End If
    End Sub

    Sub TxbClear()
        TxbClientSecret.Clear()
        TxbStoreId.Clear()
        TxbAudience.Clear()
        TxbClientId.Clear()
        TxbPdvServer.Clear()
        TxbIntegrationId.Clear()
        TxbName.Clear()
        ' The domain list is set by position to its sixth item, so it needs at least six rows,
        ' while the auth list takes its first item.
        cboRappiDomains.SelectedIndex = 5
        cboRappiAuthDomains.SelectedIndex = 0
        ' The webhook button stays disabled until a grid row fills the fields.
        BtnWebhook.Enabled = False
    End Sub

    Private Sub BtnNewStore_Click(sender As Object, e As EventArgs) Handles BtnNewStore.Click
        TxbClear()
        ' With no row selected, a following save works from the blank fields and delete exits
        ' early.
        DgvSucRappi.ClearSelection()
    End Sub

    Sub LoadCboRappiDomains()
        ' An empty table leaves the combo box as it was. Setting DataSource to Nothing first drops
        ' the previous binding.
        If dtRappiDomains.Rows.Count > 0 Then
            cboRappiDomains.DataSource = Nothing
            cboRappiDomains.DataSource = dtRappiDomains
            cboRappiDomains.DisplayMember = dtRappiDomains.Columns.Item("country").ToString()
            ' The shown text is the country column and SelectedValue returns the id column.
            cboRappiDomains.ValueMember = dtRappiDomains.Columns.Item("id").ToString()
        End If
    End Sub

    Sub LoadCboRappiAuthDomains()
        If dtRappiAuthDomains.Rows.Count > 0 Then
            cboRappiAuthDomains.DataSource = Nothing
            cboRappiAuthDomains.DataSource = dtRappiAuthDomains
            cboRappiAuthDomains.DisplayMember = dtRappiAuthDomains.Columns.Item("authType").ToString()
            cboRappiAuthDomains.ValueMember = dtRappiAuthDomains.Columns.Item("id").ToString()
        End If
    End Sub

    Private Sub BtnWebhook_Click(sender As Object, e As EventArgs) Handles BtnWebhook.Click
        If IsNumeric(TxbStoreId.Text) Then
            ' The values go through shared fields because FrmWebHook is created without arguments
            ' and shown modally.
            mStoreIdWebhook = CDbl(TxbStoreId.Text)
            mStoreIdName = TxbName.Text.Trim
            Dim ofrm As New FrmWebHook
            ofrm.ShowDialog()
        End If
    End Sub

    Private Async Sub BtnSaveRec_Click(sender As Object, e As EventArgs) Handles BtnSaveRec.Click
        ' A non-numeric store id makes the button do nothing.
        If IsNumeric(TxbStoreId.Text) Then
            mRappiAuth = cboRappiAuthDomains.SelectedIndex
            mRappiURL = cboRappiDomains.SelectedIndex
            Dim bolSaved As Boolean = Await SaveStore()
            ' When bolNoSuc is set and SaveStore succeeds, the flag is cleared and the form
            ' closes.
            If bolSaved AndAlso bolNoSuc Then
                bolNoSuc = False
                Close()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True only after the database save succeeds and the grid has been reloaded; any
    ''' exception is logged and gives False.
    ''' </summary>
    Public Async Function SaveStore() As Task(Of Boolean)
        Dim bla As Boolean = False
        Try
            Dim mStore As New storeIdDto
            ' A blank or non-numeric integration id defaults to the store id, so store 1234 with
            ' an empty box saves integrationId 1234 and the box then shows 1234.
            If Not IsNumeric(TxbIntegrationId.Text) Then TxbIntegrationId.Text = TxbStoreId.Text.Trim
            ' CDbl throws on a non-numeric store id, which the Catch turns into a False result.
            mStore.storeId = CDbl(TxbStoreId.Text.Trim)
            mStore.integrationId = CDbl(TxbIntegrationId.Text.Trim)
            mStore.name = TxbName.Text.Trim
            mStore.clientId = TxbClientId.Text.Trim
            mStore.clientSecret = TxbClientSecret.Text.Trim
            mStore.audience = TxbAudience.Text.Trim
            mStore.pdvServer = TxbPdvServer.Text.Trim
            ' SelectedValue gives the id column of each domain table, not the list position.
            mStore.rappiURL = cboRappiDomains.SelectedValue
            mStore.rappiAuth = cboRappiAuthDomains.SelectedValue
            Dim bolSave As Boolean = Await SaveStoreMSSQLDB(mStore)
            If bolSave Then
                If bolNoSuc Then
                    ' When bolNoSuc is set, the saved store is read back by its id before the
                    ' reload.
                    Await ReadStoreMSSQL(TxbStoreId.Text)
                End If
                TxbClear()
                ' ReadCfg(False) refreshes the shared data, then the grid is rebound so it shows
                ' the new rows with no selection.
                Await ReadCfg(False)
                DgvSucRappi.DataSource = Nothing
                DgvFormat(DgvSucRappi)
                DgvSucRappi.DataSource = bsRappiSuc
                DgvFormat(DgvSucRappi)
                DgvSucRappi.ClearSelection()
                DgvSucRappi.Refresh()
                bla = True
            End If
        Catch ex As Exception
            bla = False
            WriteLog("Error SaveStore.", 3, ex)
        End Try
        Return bla
    End Function

    Private Async Sub BtnDeleteStore_Click(sender As Object, e As EventArgs) Handles BtnDeleteStore.Click
        ' Both a selected grid row and a numeric store id are needed; the id sent is the text box
        ' value.
        If DgvSucRappi.SelectedRows.Count = 0 Then
            Exit Sub
        End If
        If IsNumeric(TxbStoreId.Text) Then
            Dim bolDelete As Boolean = Await DeleteStoreMSSQLDB(TxbStoreId.Text)
            If bolDelete Then
                TxbClear()
                Await ReadCfg(False)
                DgvSucRappi.DataSource = Nothing
                DgvFormat(DgvSucRappi)
                DgvSucRappi.DataSource = bsRappiSuc
                DgvFormat(DgvSucRappi)
                DgvSucRappi.ClearSelection()
                DgvSucRappi.Refresh()
            End If
        End If
    End Sub


End Class
