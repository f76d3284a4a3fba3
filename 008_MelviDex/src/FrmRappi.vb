' Builds and edits a menu of items for the selected store and keeps two copies of it in step:
' lstRappiMenuItems, which is serialized through RappiMenu into mStrMenuJSON, and the
' dtRappiMenuItems table that bsRappiMenuItems binds to DgvMenuRappi. Items come from PLU data
' pushed by the companion FrmPlus window, from manual entry in the editor controls, or from a JSON
' menu fetched over the API. Load reads the configuration, opens setup dialogs when the SQL server
' setting or the branch table is empty, runs InitLoad to bind the combos and rebuild the grid
' table, then calls LoadMenu so the user can pick a menu. Selecting a grid row copies its cells
' back into the editor, and adding an item replaces any entry with the same sku and category id.
' Combo handlers check bolCboStoreId and bolCboCategory, which stay false while a combo is being
' rebound.
Imports Newtonsoft.Json
Public Class FrmRappi
    ''' <summary>
    ''' Primary screen working area, captured in InitLoad and used by CenterForms to place this
    ''' form, alone or with the companion window.
    ''' </summary>
    Public screen As Rectangle

    ''' <summary>
    ''' Companion PLU window, created once for the form's lifetime and kept docked against this
    ''' form's left edge; its PluSendEvent drives FillPluData.
    ''' </summary>
    Private ReadOnly frmPlusPdv As New FrmPlus

    ''' <summary>
    ''' False while FillCboStoreId rebinds CboStore, so selections made during rebinding do not
    ''' overwrite the current store or save the configuration; it is also False until the first
    ''' fill.
    ''' </summary>
    Dim bolCboStoreId As Boolean
    ''' <summary>
    ''' Same guard for the category combo; it also blocks the NMinQty, NMaxQty and NCatPosition
    ''' handlers from building a category while cboCategory is being rebound.
    ''' </summary>
    Dim bolCboCategory As Boolean = False

    ''' <summary>
    ''' Last item built by AddMenuItem.
    ''' </summary>
    Dim RappiMenuItem As New ItemRappiMenu
    ''' <summary>
    ''' Category attached to the next item added; each change rebuilds it as a new object, so items
    ''' added earlier keep the category they were given, and items added between two changes share
    ''' one instance.
    ''' </summary>
    Dim RappiMenuCategory As New CategoryRappiMenu

    ''' <summary>
    ''' Items serialized as RappiMenu.items; AddMenuItem keeps them ordered by category sorting
    ''' position, then by item sorting position.
    ''' </summary>
    Dim lstRappiMenuItems As New List(Of ItemRappiMenu)
    ''' <summary>
    ''' AddMenuItem replaces this with a new empty list for each item, so items built in this form
    ''' carry no children.
    ''' </summary>
    Dim lstRappiMenuChildren As New List(Of ItemRappiMenu)


    ''' <summary>
    ''' Grid row last loaded into the editor, or -1 after ClearTxb; AddMenuItemPress uses it to
    ''' scroll back to and reselect that row.
    ''' </summary>
    Dim dgvIndex As Integer
    Dim jsonSerializerSettings = New JsonSerializerSettings With {
            .NullValueHandling = NullValueHandling.Ignore
        }

    Private Async Sub FrmRappi_Load(sender As Object, e As EventArgs) Handles MyBase.Load

#Region "InitLoad"

        ' Both flags are reset before the configuration is read; bolNoSuc becomes True below only
        ' when no branch rows exist.
        bolNoSuc = False
        bolRestart = False
        ' Location is the assembly's file path. LocalPath keeps it a local path, and the trailing
        ' backslash lets file names be appended directly.
        CurrentDir = System.IO.Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
        CurrentDir = (New Uri(CurrentDir)).LocalPath & "\"
        ' Subscribed once here; FillPluData then runs each time the companion window raises its
        ' event.
        AddHandler frmPlusPdv.PluSendEvent, AddressOf frmPlusPdv_SendEvent
        PrepLogger()

        ' The configuration must be read before the check below, because the check tests
        ' mStrDelSvrSQL.
        Await ReadCfg(True)

        ' With no server setting, the setup dialog runs modally and the configuration is read
        ' again so the value just entered is used.
        If String.IsNullOrEmpty(mStrDelSvrSQL) Then
            Dim frmAppSvr As New FrmAppServer
            frmAppSvr.ShowDialog()
            Await ReadCfg(True)
        End If

        ' Fill cboStore, select current store, fill cboCategories
        InitLoad()

        ' With no branches, the configuration dialog runs modally, then the configuration is
        ' reread and InitLoad runs again so the combos bind to the new rows.
        If dtRappiSuc.Rows.Count = 0 Then
            bolNoSuc = True
            Dim frmConfig As New FrmCfg
            frmConfig.ShowDialog()
            Await ReadCfg(True)
            InitLoad()
        Else
        End If

        ' Try to load menu from the current branch
        If dtRappiSuc.Rows.Count > 0 Then
            ' LoadMenu needs a current branch, so the menu picker opens only when at least one
            ' branch row exists.
            LoadMenu()
        End If
#End Region

    End Sub

    ''' <summary>
    ''' Binds the store and category combos, sets the editor defaults, places the companion window
    ''' and gives the grid a fresh table and binding source. Anything shown in the grid is dropped
    ''' each time this runs.
    ''' </summary>
    Public Sub InitLoad()

        FillCboStoreId()
        FillCboCategories()

        ' Setting the index to -1 and back makes SelectedIndexChanged fire for the current store
        ' now that bolCboStoreId is True, which syncs TxbStoreId, mIntCurSuc and mStoreName and
        ' saves the configuration; when the index is already -1 nothing changes.
        CboStore.Enabled = False
        Dim _index As Integer = CboStore.SelectedIndex
        CboStore.SelectedIndex = -1
        CboStore.SelectedIndex = _index


        ' Index 0 selects the first price table, and in AddMenuItem it maps to AVAILABLE stock and
        ' PRODUCT type.
        CboTablaPrecio.SelectedIndex = 0
        cboStock.SelectedIndex = 0
        cboType.SelectedIndex = 0

        ' The selection is cleared first so that choosing index 0 fires
        ' cboCategory_SelectedIndexChanged and builds RappiMenuCategory for the first category.
        cboCategory.SelectedValue = 0
        cboCategory.SelectedIndex = -1

        If dtRappiMenuCategory.Rows.Count > 0 Then
            cboCategory.SelectedIndex = 0
        End If

        screen = System.Windows.Forms.Screen.PrimaryScreen.WorkingArea
        ' Show creates the window so it appears in Application.OpenForms and LocationChanged keeps
        ' moving it; it is then hidden until BtnCatPlus toggles it. Example: this form at X=500
        ' with a 300-wide companion puts the companion at X=200, top edges aligned.
        frmPlusPdv.Show()
        frmPlusPdv.Location = New Point(Location.X - frmPlusPdv.Width, Location.Y)
        frmPlusPdv.Visible = False
        frmPlusPdv.ShowInTaskbar = False
        ChkDateFrom.Checked = False
        ChkDateTo.Checked = False
        ' Default availability runs from 1 January 00:00 of the current year to 31 December
        ' 23:59:59.999 ten years later, so for year Y the window ends in year Y+10.
        DtpAvailableFrom.Value = New DateTime(Date.Now.Year, 1, 1, 0, 0, 0)
        DtpAvailableTo.Value = New DateTime(Date.Now.Year + 10, 12, 31, 23, 59, 59, 999)
        DtpAvailableFrom.Enabled = False
        DtpAvailableTo.Enabled = False

        dtRappiMenuItems = New DataTable
        bsRappiMenuItems = New BindingSource
        ' Columns are added before binding so DgvFormat sees every column.
        PrepdtRappiMenuItems()

        bsRappiMenuItems.DataSource = dtRappiMenuItems
        DgvMenuRappi.DataSource = bsRappiMenuItems
        DgvFormat(DgvMenuRappi)

    End Sub


    Private Sub frmPlusPdv_SendEvent()
        FillPluData()
    End Sub

    ''' <summary>
    ''' Fills the editor from each record in lstPdvPluData and adds it as an item, then clears the
    ''' editor. Sku and PLU both take the record's plu, and description, image, category, stock and
    ''' type come from whatever the controls already hold.
    ''' </summary>
    Public Sub FillPluData()
        Dim dbl As Decimal
        For Each _PdvPlus As PluTransferData In lstPdvPluData
            TxbSku.Text = _PdvPlus.plu
            TxbPlu.Text = _PdvPlus.plu
            TxbName.Text = _PdvPlus.nomL

            ' Price table index 0 to 8 picks precio1 to precio9. For any other index, such as -1,
            ' dbl keeps its previous value: 0 for the first record and the last price chosen after
            ' that.
            Select Case CboTablaPrecio.SelectedIndex
                Case 0
                    dbl = _PdvPlus.precio1
                Case 1
                    dbl = _PdvPlus.precio2
                Case 2
                    dbl = _PdvPlus.precio3
                Case 3
                    dbl = _PdvPlus.precio4
                Case 4
                    dbl = _PdvPlus.precio5
                Case 5
                    dbl = _PdvPlus.precio6
                Case 6
                    dbl = _PdvPlus.precio7
                Case 7
                    dbl = _PdvPlus.precio8
                Case 8
                    dbl = _PdvPlus.precio9
            End Select


            ' The Decimal becomes text in the current culture; AddMenuItem converts it back with
            ' CDec.
            TxbPrice.Text = dbl

            AddMenuItem()

        Next

        ClearTxb()

    End Sub

    ''' <summary>
    ''' Binds CboStore to dtRappiSuc, showing name and returning storeId, and selects the current
    ''' branch. The guard flag stays False for the whole rebind.
    ''' </summary>
    Public Sub FillCboStoreId()
        bolCboStoreId = False
        If dtRappiSuc.Rows.Count > 0 Then
            ' Detaching the old source first makes the combo take the new DisplayMember and
            ' ValueMember against the fresh table.
            CboStore.DataSource = Nothing
            CboStore.DataSource = dtRappiSuc
            CboStore.DisplayMember = dtRappiSuc.Columns("name").ToString
            CboStore.ValueMember = dtRappiSuc.Columns("storeId").ToString
            ' The match is against the storeId column (bigint, so a Long: Mono matches by type). If
            ' no rows exist, the combo keeps its previous binding.
            CboStore.SelectedValue = CLng(mIntCurSuc)
        End If
        bolCboStoreId = True
    End Sub

    ''' <summary>
    ''' Binds cboCategory to dtRappiMenuCategory, showing name and returning the rappiid column, so
    ''' SelectedValue and RappiMenuCategory.id hold the rappiid.
    ''' </summary>
    Public Sub FillCboCategories()
        bolCboCategory = False
        If dtRappiMenuCategory.Rows.Count > 0 Then
            cboCategory.DataSource = Nothing
            cboCategory.DataSource = dtRappiMenuCategory
            cboCategory.DisplayMember = dtRappiMenuCategory.Columns("name").ToString
            cboCategory.ValueMember = dtRappiMenuCategory.Columns("rappiid").ToString
            ' bolCboCategory is still False here, so this -1 then 0 does not build
            ' RappiMenuCategory; InitLoad and Button1_Click_1 set the index again after the flag
            ' is True.
            cboCategory.SelectedIndex = -1
            cboCategory.SelectedIndex = 0
        End If
        bolCboCategory = True
    End Sub


    ''' <summary>
    ''' Keeps the companion against this form's left edge whenever it is among the open forms,
    ''' whether visible or hidden.
    ''' </summary>
    Private Sub FrmRappi_LocationChanged(sender As Object, e As EventArgs) Handles Me.LocationChanged
        If IsFormOpen(frmPlusPdv) = True Then
            frmPlusPdv.Location = New Point(Location.X - frmPlusPdv.Width, Location.Y)
        End If
    End Sub

    ''' <summary>
    ''' Centers horizontally on the primary working area. With the companion visible, the pair is
    ''' centered: screen 1920, this form 1000, companion 300 gives Left = 960 - 350 = 610, and the
    ''' companion lands at 310, so the pair spans 310 to 1610. Without it, Left = 960 - 500 = 460.
    ''' Only Left is set; LocationChanged then moves the companion. It always returns True.
    ''' </summary>
    Public Function CenterForms() As Boolean
        If frmPlusPdv.Visible Then
            Left = screen.Width / 2 - (Width - frmPlusPdv.Width) / 2
        Else
            Left = screen.Width / 2 - Width / 2
        End If

        Return True
    End Function


    ''' <summary>
    ''' Compares by reference against Application.OpenForms, so only this exact instance counts.
    ''' </summary>
    Public Function IsFormOpen(frm As Form) As Boolean
        Dim bolRes As Boolean
        If Application.OpenForms.OfType(Of Form)().Contains(frm) Then bolRes = True Else bolRes = False
        Return bolRes
    End Function


    ''' <summary>
    ''' Toggles the companion window. It is repositioned when shown, the pair is recentered, and
    ''' focus returns to this form.
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles BtnCatPlus.Click
        If frmPlusPdv.Visible Then
            frmPlusPdv.Visible = False
        Else
            frmPlusPdv.Visible = True
            frmPlusPdv.Location = New Point(Location.X - frmPlusPdv.Width, Location.Y)
        End If
        CenterForms()
        Focus()
    End Sub

    ''' <summary>
    ''' Mirrors this form's window state onto the companion, then recenters, including while
    ''' minimized.
    ''' </summary>
    Private Sub FrmRappi_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        If Me.WindowState = FormWindowState.Minimized Then
            frmPlusPdv.WindowState = FormWindowState.Minimized
        Else
            If WindowState = FormWindowState.Maximized Then
                frmPlusPdv.WindowState = FormWindowState.Maximized
            Else
                frmPlusPdv.WindowState = FormWindowState.Normal
            End If
        End If

        CenterForms()

    End Sub

    ''' <summary>
    ''' On leaving the box, text that parses with Currency styles (symbol, separators) is rewritten
    ''' in the current culture's currency format; text that fails to parse is left as it is.
    ''' </summary>
    Private Sub TxbPrice_Leave(sender As Object, e As EventArgs) Handles TxbPrice.Leave
        Try
            Dim value As Double = 0
            If Double.TryParse(TxbPrice.Text, Globalization.NumberStyles.Currency, Nothing, value) = True Then
                TxbPrice.Text = value.ToString("C")
            End If
        Catch ex As Exception
            WriteLog("TxbPrice.", 3, ex)
        End Try
    End Sub

    ''' <summary>
    ''' After the modal configuration dialog, the store combo is rebound to dtRappiSuc and
    ''' mIntCurSuc is selected again.
    ''' </summary>
    Private Sub BtnCfg_Click(sender As Object, e As EventArgs) Handles BtnCfg.Click
        Dim frmConfig As New FrmCfg
        frmConfig.ShowDialog()
        FillCboStoreId()
    End Sub

    ''' <summary>
    ''' Builds an item from the editor, replaces any item with the same sku and category id,
    ''' reserializes the whole menu into mStrMenuJSON and mirrors the item into the grid table. It
    ''' does nothing unless both sku and name have non-blank text.
    ''' </summary>
    Public Sub AddMenuItem()
        If Not String.IsNullOrEmpty(TxbSku.Text.Trim) AndAlso Not String.IsNullOrEmpty(TxbName.Text.Trim) Then

            Dim stock As String

            ' Only index 0 means AVAILABLE or PRODUCT; any other index, including -1, gives
            ' UNAVAILABLE or TOPPING.
            If cboStock.SelectedIndex = 0 Then
                stock = "AVAILABLE"
            Else
                stock = "UNAVAILABLE"
            End If

            Dim type As String

            If cboType.SelectedIndex = 0 Then
                type = "PRODUCT"
            Else
                type = "TOPPING"
            End If

            Dim name As String
            Dim description As String
            Dim imageUrl As String


            ' Empty boxes become Nothing and others are trimmed. The test runs on untrimmed text,
            ' so a box holding only spaces yields an empty string, not Nothing.
            If String.IsNullOrEmpty(TxbName.Text) = True Then
                name = Nothing
            Else
                name = TxbName.Text.Trim
            End If

            If String.IsNullOrEmpty(TxbDescr.Text) = True Then
                description = Nothing
            Else
                description = TxbDescr.Text.Trim
            End If

            If String.IsNullOrEmpty(TxbImgURL.Text) = True Then
                imageUrl = Nothing
            Else
                imageUrl = TxbImgURL.Text.Trim
            End If

            lstRappiMenuChildren = New List(Of ItemRappiMenu)

            ' TxbPrice must hold text that CDec can convert. The category is the shared
            ' RappiMenuCategory object, and the availability dates are read whether or not their
            ' check boxes are ticked.
            RappiMenuItem = New ItemRappiMenu With {
                .name = name,
                .description = description,
                .sku = TxbSku.Text,
                .plu = TxbPlu.Text,
                .price = CDec(TxbPrice.Text),
                .imageUrl = imageUrl,
                .sortingPosition = Convert.ToInt32(NudSortingPosition.Value),
                .type = type,
                .stock = stock,
                .children = lstRappiMenuChildren,
                .category = RappiMenuCategory,
                .availableFrom = DtpAvailableFrom.Value,
                .availableTo = DtpAvailableTo.Value
                }

            ' Prepare RappiMenuItem
            For Each rmi As ItemRappiMenu In lstRappiMenuItems.ToList
                ' The loop runs over a copy (ToList), so removing from the real list during the
                ' loop is allowed. Example: sku A1 in category 5 replaces the earlier A1 in
                ' category 5, while A1 in category 6 stays.
                If rmi.sku = RappiMenuItem.sku And
                        rmi.category.id = RappiMenuItem.category.id Then
                    lstRappiMenuItems.Remove(rmi)
                End If
            Next
            lstRappiMenuItems.Add(RappiMenuItem)
            RappiMenu.storeid = TxbStoreId.Text
            ' OrderBy and ThenBy are stable, so items with equal positions keep the order in which
            ' they were added.
            lstRappiMenuItems = lstRappiMenuItems.OrderBy(Function(x) x.category.sortingPosition).ThenBy(Function(y) y.sortingPosition).ToList()
            RappiMenu.items = lstRappiMenuItems
            mStrMenuJSON = JsonConvert.SerializeObject(RappiMenu, Formatting.Indented)
            AddToDT(RappiMenuItem)
            ' SP holds the category sorting position, so rows are grouped by category, then item
            ' position, with item.id breaking ties.
            bsRappiMenuItems.Sort = "SP ASC, item.sortingPosition ASC, item.id ASC"

            DgvMenuRappi.Update()
            DgvMenuRappi.RefreshEdit()
            DgvMenuRappi.Refresh()
            DgvMenuRappi.ClearSelection()
        End If
    End Sub

    ''' <summary>
    ''' Writes one item into dtRappiMenuItems, replacing rows with the same sku and category id.
    ''' Values are passed in the column order set by PrepdtRappiMenuItems, 23 in all, so the two
    ''' lists must change together.
    ''' </summary>
    Public Sub AddToDT(item As ItemRappiMenu)
        Try

            ' Verificamos si ya existe el producto en el datatable con el mismo ID en la misma categoria
            ' y si esto pasa borramos el anterior.

            Dim delRow As Object = Nothing

            ' Single quotes are doubled for DataTable filter syntax: sku O'Brien becomes O''Brien
            ' inside the quoted literal.
            For Each dr2Del As DataRow In dtRappiMenuItems.Select("item.sku = '" & Replace(item.sku, "'", "''") & "' AND item.category.id = '" & item.category.id & "'")
                ' The replaced row's item.id is reused for the new row so it keeps its place in
                ' the id tiebreak; with no match delRow stays Nothing and the auto-increment
                ' assigns the next id. If several rows match, the last one's id is kept.
                delRow = dr2Del("item.id")
                ' A row added since the last AcceptChanges is removed outright; any other row is
                ' marked Deleted, which hides it from the bound view.
                dr2Del.Delete()
            Next

            ' The category and children objects go into String columns as their string form.
            ' Categoria and SP copy the category name and sorting position for display and
            ' sorting, and Extras holds the child count, 0 when children is Nothing.
            dtRappiMenuItems.Rows.Add(
                delRow,
                item.sku,
                item.plu,
                item.name,
                item.description,
                item.stock,
                item.type,
                item.price,
                item.category,
                item.category.id,
                item.category.sortingPosition,
                item.category.minQty,
                item.category.maxQty,
                item.imageUrl,
                item.children,
                item.availableFrom,
                item.availableTo,
                item.rappiIds,
                item.sortingPosition,
                item.maxLimit,
                item.category.name,
                item.category.sortingPosition,
                If(item.children Is Nothing, 0, item.children.Count))
        Catch ex As Exception
            dgvIndex = dgvIndex
            WriteLog("AddToDT.", 3, ex)

        End Try

    End Sub

    Private Sub BtnAddMenuItem_Click(sender As Object, e As EventArgs) Handles BtnAddMenuItem.Click
        AddMenuItemPress()
    End Sub

    ''' <summary>
    ''' Acts only while the grid has a selected row, so Enter in the price box does nothing on an
    ''' empty selection. Afterwards the row index held before the add is reselected; after the
    ''' re-sort that position can hold a different item.
    ''' </summary>
    Public Sub AddMenuItemPress()
        If DgvMenuRappi.SelectedRows.Count > 0 Then
            AddMenuItem()
            If dgvIndex >= 0 Then
                DgvMenuRappi.FirstDisplayedScrollingRowIndex = DgvMenuRappi.Rows(dgvIndex).Index
                DgvMenuRappi.Refresh()
                DgvMenuRappi.CurrentCell = DgvMenuRappi.Rows(dgvIndex).Cells(1)
                DgvMenuRappi.Rows(dgvIndex).Selected = True
            End If
        End If
    End Sub

    ''' <summary>
    ''' Adds each column only when it is missing, so calling this again on the same table adds
    ''' nothing. The order of these calls fixes the positional order that AddToDT's Rows.Add depends
    ''' on.
    ''' </summary>
    Public Sub PrepdtRappiMenuItems()
        Try
            ' creamos la columna
            Dim myCol = New DataColumn("item.id", GetType(System.Int32)) With {
                    .ReadOnly = True,
                    .AutoIncrementSeed = 0,
                    .AutoIncrementStep = 1,
                    .AutoIncrement = True
                }


            ' item.id starts at 0 and steps by 1. It is read-only for edits, but Rows.Add can
            ' still supply it, as AddToDT does when replacing a row.
            If Not dtRappiMenuItems.Columns.Contains("item.id") Then dtRappiMenuItems.Columns.Add(myCol)

            If Not dtRappiMenuItems.Columns.Contains("item.sku") Then dtRappiMenuItems.Columns.Add("item.sku", GetType(String))
            If Not dtRappiMenuItems.Columns.Contains("item.plu") Then dtRappiMenuItems.Columns.Add("item.plu", GetType(String))
            If Not dtRappiMenuItems.Columns.Contains("item.name") Then dtRappiMenuItems.Columns.Add("item.name", GetType(String))
            If Not dtRappiMenuItems.Columns.Contains("item.description") Then dtRappiMenuItems.Columns.Add("item.description", GetType(String))
            If Not dtRappiMenuItems.Columns.Contains("item.stock") Then dtRappiMenuItems.Columns.Add("item.stock", GetType(String))
            If Not dtRappiMenuItems.Columns.Contains("item.type") Then dtRappiMenuItems.Columns.Add("item.type", GetType(String))

            If Not dtRappiMenuItems.Columns.Contains("item.price") Then dtRappiMenuItems.Columns.Add("item.price", GetType(Decimal))

            If Not dtRappiMenuItems.Columns.Contains("item.category") Then dtRappiMenuItems.Columns.Add("item.category", GetType(String))
            If Not dtRappiMenuItems.Columns.Contains("item.category.id") Then dtRappiMenuItems.Columns.Add("item.category.id", GetType(Int32))
            If Not dtRappiMenuItems.Columns.Contains("item.category.sortingPosition") Then dtRappiMenuItems.Columns.Add("item.category.sortingPosition", GetType(Int32))
            If Not dtRappiMenuItems.Columns.Contains("item.category.minQty") Then dtRappiMenuItems.Columns.Add("item.category.minQty", GetType(Int32))
            If Not dtRappiMenuItems.Columns.Contains("item.category.maxQty") Then dtRappiMenuItems.Columns.Add("item.category.maxQty", GetType(Int32))

            If Not dtRappiMenuItems.Columns.Contains("item.imageUrl") Then dtRappiMenuItems.Columns.Add("item.imageUrl", GetType(String))
            If Not dtRappiMenuItems.Columns.Contains("item.children") Then dtRappiMenuItems.Columns.Add("item.children", GetType(String))
            If Not dtRappiMenuItems.Columns.Contains("item.availableFrom") Then dtRappiMenuItems.Columns.Add("item.availableFrom", GetType(DateTime))
            If Not dtRappiMenuItems.Columns.Contains("item.availableTo") Then dtRappiMenuItems.Columns.Add("item.availableTo", GetType(DateTime))
            If Not dtRappiMenuItems.Columns.Contains("item.rappiIds") Then dtRappiMenuItems.Columns.Add("item.rappiIds", GetType(String))
            If Not dtRappiMenuItems.Columns.Contains("item.sortingPosition") Then dtRappiMenuItems.Columns.Add("item.sortingPosition", GetType(Int32))
            If Not dtRappiMenuItems.Columns.Contains("item.maxLimit") Then dtRappiMenuItems.Columns.Add("item.maxLimit", GetType(Int32))

            ' Display and sort copies filled by AddToDT: category name, category sorting position
            ' (sort key SP) and number of children.
            If Not dtRappiMenuItems.Columns.Contains("Categoria") Then dtRappiMenuItems.Columns.Add("Categoria", GetType(String))
            If Not dtRappiMenuItems.Columns.Contains("SP") Then dtRappiMenuItems.Columns.Add("SP", GetType(Int32))
            If Not dtRappiMenuItems.Columns.Contains("Extras") Then dtRappiMenuItems.Columns.Add("Extras", GetType(String))

        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Only acts after FillCboStoreId has finished. Each real store change updates TxbStoreId,
    ''' mIntCurSuc, mStoreName and RappiMenu.storeid, reserializes the menu JSON and saves the
    ''' configuration.
    ''' </summary>
    Private Sub CboStore_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CboStore.SelectedIndexChanged


        If bolCboStoreId = True AndAlso CboStore.Items.Count > 0 Then

            TxbStoreId.Text = CboStore.SelectedValue
            mIntCurSuc = CboStore.SelectedValue
            mStoreName = CboStore.Text
            RappiMenu.storeid = mIntCurSuc
            mStrMenuJSON = JsonConvert.SerializeObject(RappiMenu, Formatting.Indented)
            SaveCfgJSON()
        End If

    End Sub

    ''' <summary>
    ''' Reprices from the single pdvPluData record, not from lstPdvPluData. Index 0 to 8 picks
    ''' precio1 to precio9; any other index leaves dbl at 0, so the price box shows 0.
    ''' </summary>
    Private Sub CboTablaPrecio_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CboTablaPrecio.SelectedIndexChanged
        Dim dbl As Decimal
        Try
            Select Case CboTablaPrecio.SelectedIndex
                Case 0
                    dbl = pdvPluData.precio1
                Case 1
                    dbl = pdvPluData.precio2
                Case 2
                    dbl = pdvPluData.precio3
                Case 3
                    dbl = pdvPluData.precio4
                Case 4
                    dbl = pdvPluData.precio5
                Case 5
                    dbl = pdvPluData.precio6
                Case 6
                    dbl = pdvPluData.precio7
                Case 7
                    dbl = pdvPluData.precio8
                Case 8
                    dbl = pdvPluData.precio9
            End Select
            TxbPrice.Text = dbl
        Catch ex As Exception
        End Try
    End Sub

    Private Sub BtnImage_Click(sender As Object, e As EventArgs) Handles BtnImage.Click
        Dim frm As New FrmImage
        frm.Show()
    End Sub

    Private Sub cboCategory_SelectedIndexChanged(sender As Object, e As EventArgs) Handles cboCategory.SelectedIndexChanged

        ' The guard skips rebinding and an empty selection. Assigning NCatPosition.Value here
        ' fires NCatPosition_ValueChanged when the value actually changes, and that handler builds
        ' its own category; the one built just below replaces it.
        If bolCboCategory = True AndAlso Not IsNothing(cboCategory.SelectedValue) Then
            ' Column 3 of the indexed category row supplies the category sorting position; when
            ' the key is missing, NCatPosition keeps its current value.
            If idxRappiMenuCategory.TryGetValue(cboCategory.SelectedValue, drDataRow) Then
                NCatPosition.Value = drDataRow(3)
            End If

            RappiMenuCategory = New CategoryRappiMenu With {
                .name = cboCategory.Text,
                .id = cboCategory.SelectedValue,
                .minQty = Convert.ToInt32(NMinQty.Value),
                .maxQty = Convert.ToInt32(NMaxQty.Value),
                .sortingPosition = Convert.ToInt32(NCatPosition.Value)
            }
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the category from the current controls so that the next item added carries the new
    ''' minimum.
    ''' </summary>
    Private Sub NMinQty_ValueChanged(sender As Object, e As EventArgs) Handles NMinQty.ValueChanged
        If bolCboCategory = True AndAlso Not IsNothing(cboCategory.SelectedValue) Then
            RappiMenuCategory = New CategoryRappiMenu With {
                .name = cboCategory.Text,
                .id = cboCategory.SelectedValue,
                .minQty = Convert.ToInt32(NMinQty.Value),
                .maxQty = Convert.ToInt32(NMaxQty.Value),
                .sortingPosition = Convert.ToInt32(NCatPosition.Value)
            }
        End If
    End Sub

    ''' <summary>
    ''' Same rebuild, carrying the new maximum.
    ''' </summary>
    Private Sub NMaxQty_ValueChanged(sender As Object, e As EventArgs) Handles NMaxQty.ValueChanged
        If bolCboCategory = True AndAlso Not IsNothing(cboCategory.SelectedValue) Then
            RappiMenuCategory = New CategoryRappiMenu With {
                .name = cboCategory.Text,
                .id = cboCategory.SelectedValue,
                .minQty = Convert.ToInt32(NMinQty.Value),
                .maxQty = Convert.ToInt32(NMaxQty.Value),
                .sortingPosition = Convert.ToInt32(NCatPosition.Value)
            }
        End If
    End Sub

    ''' <summary>
    ''' Same rebuild, carrying the new sorting position.
    ''' </summary>
    Private Sub NCatPosition_ValueChanged(sender As Object, e As EventArgs) Handles NCatPosition.ValueChanged
        If bolCboCategory = True AndAlso Not IsNothing(cboCategory.SelectedValue) Then
            RappiMenuCategory = New CategoryRappiMenu With {
                .name = cboCategory.Text,
                .id = cboCategory.SelectedValue,
                .minQty = Convert.ToInt32(NMinQty.Value),
                .maxQty = Convert.ToInt32(NMaxQty.Value),
                .sortingPosition = Convert.ToInt32(NCatPosition.Value)
            }
        End If
    End Sub

    ''' <summary>
    ''' After the category dialog the combo is rebound. The flag is True again here, so going from
    ''' -1 to 0 fires the handler and rebuilds RappiMenuCategory for the first category.
    ''' </summary>
    Private Sub Button1_Click_1(sender As Object, e As EventArgs) Handles Button1.Click
        Dim frm As New FrmCat
        frm.ShowDialog()
        FillCboCategories()
        cboCategory.SelectedIndex = -1
        If cboCategory.Items.Count > 0 Then
            cboCategory.SelectedIndex = 0
        End If
    End Sub

    Private Sub BtnSaveMenu_Click(sender As Object, e As EventArgs) Handles BtnSaveMenu.Click

        Dim frm As New FrmTxtBox
        frm.ShowDialog()

    End Sub

    Private Sub DgvMenuRappi_ColumnWidthChanged(sender As Object, e As DataGridViewColumnEventArgs) Handles DgvMenuRappi.ColumnWidthChanged

    End Sub

    Private Sub BtnToppings_Click(sender As Object, e As EventArgs) Handles BtnToppings.Click
        Dim frm As New FrmToppings
        frm.ShowDialog()
    End Sub

    ''' <summary>
    ''' A header click (row -1) clears the editor; otherwise each selected row is copied into the
    ''' editor, so with several rows selected the last one wins, while dgvIndex comes from the
    ''' current cell. An exception stops copying silently and leaves the controls partly filled.
    ''' </summary>
    Private Sub DgvMenuRappi_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles DgvMenuRappi.CellClick

        If e.RowIndex = -1 Then
            ClearTxb()
        ElseIf DgvMenuRappi.CurrentCell.RowIndex < 0 Then
            ClearTxb()
        Else
            ChkDateFrom.Checked = False
            For Each dgvr As DataGridViewRow In DgvMenuRappi.SelectedRows
                Try
                    dgvIndex = DgvMenuRappi.CurrentCell.RowIndex
                    LblPluId.Text = dgvIndex
                    TxbSku.Text = DGVReadNullAsEmptyString(dgvr, "item.sku")
                    TxbPlu.Text = DGVReadNullAsEmptyString(dgvr, "item.plu")
                    NudSortingPosition.Value = CDec(DGVReadNullAsEmptyString(dgvr, "item.sortingPosition"))
                    cboCategory.SelectedValue = DGVReadNullAsEmptyString(dgvr, "item.category.id")
                    NCatPosition.Value = CDec(DGVReadNullAsEmptyString(dgvr, "item.category.sortingPosition"))
                    NMinQty.Value = CDec(DGVReadNullAsEmptyString(dgvr, "item.category.minQty"))
                    NMaxQty.Value = CDec(DGVReadNullAsEmptyString(dgvr, "item.category.maxQty"))
                    TxbName.Text = DGVReadNullAsEmptyString(dgvr, "item.name")
                    TxbDescr.Text = DGVReadNullAsEmptyString(dgvr, "item.description")
                    cboStock.Text = DGVReadNullAsEmptyString(dgvr, "item.stock")
                    cboType.Text = DGVReadNullAsEmptyString(dgvr, "item.type")
                    TxbPrice.Text = DGVReadNullAsEmptyString(dgvr, "item.price")
                    TxbImgURL.Text = DGVReadNullAsEmptyString(dgvr, "item.imageUrl")
                    ' A DBNull start date leaves the start check box cleared; a stored date ticks
                    ' it, which enables its picker.
                    If IsDBNull(dgvr.Cells("item.availableFrom").Value) Then
                        ChkDateFrom.Checked = False
                    Else
                        ChkDateFrom.Checked = True
                        DtpAvailableFrom.Value = CDate(DGVReadNullAsEmptyDateTimeFrom(dgvr, "item.availableFrom"))
                    End If

                    DtpAvailableFrom.Value = CDate(DGVReadNullAsEmptyDateTimeFrom(dgvr, "item.availableFrom"))
                    DtpAvailableTo.Value = CDate(DGVReadNullAsEmptyDateTimeTo(dgvr, "item.availableTo"))
                Catch ex As Exception

                End Try

            Next
        End If


    End Sub

    ''' <summary>
    ''' Loads the entered row into the editor in the same way as CellClick, but only while some row
    ''' is selected. A negative row index clears the editor instead.
    ''' </summary>
    Private Sub DgvMenuRappi_RowEnter(sender As Object, e As DataGridViewCellEventArgs) Handles DgvMenuRappi.RowEnter
        If DgvMenuRappi.SelectedRows.Count <> 0 Then
            If e.RowIndex >= 0 Then
                ChkDateFrom.Checked = False
                Try
                    Dim dgvr As DataGridViewRow
                    dgvr = DgvMenuRappi.Rows(e.RowIndex)
                    dgvIndex = e.RowIndex
                    LblPluId.Text = dgvIndex
                    TxbSku.Text = DGVReadNullAsEmptyString(dgvr, "item.sku")
                    TxbPlu.Text = DGVReadNullAsEmptyString(dgvr, "item.plu")
                    NudSortingPosition.Value = CDec(DGVReadNullAsEmptyString(dgvr, "item.sortingPosition"))
                    cboCategory.SelectedValue = DGVReadNullAsEmptyString(dgvr, "item.category.id")
                    NCatPosition.Value = CDec(DGVReadNullAsEmptyString(dgvr, "item.category.sortingPosition"))
                    NMinQty.Value = CDec(DGVReadNullAsEmptyString(dgvr, "item.category.minQty"))
                    NMaxQty.Value = CDec(DGVReadNullAsEmptyString(dgvr, "item.category.maxQty"))
                    TxbName.Text = DGVReadNullAsEmptyString(dgvr, "item.name")
                    TxbDescr.Text = DGVReadNullAsEmptyString(dgvr, "item.description")
                    cboStock.Text = DGVReadNullAsEmptyString(dgvr, "item.stock")
                    cboType.Text = DGVReadNullAsEmptyString(dgvr, "item.type")
                    TxbPrice.Text = DGVReadNullAsEmptyString(dgvr, "item.price")
                    TxbImgURL.Text = DGVReadNullAsEmptyString(dgvr, "item.imageUrl")
                    If IsDBNull(dgvr.Cells("item.availableFrom").Value) Then
                        ChkDateFrom.Checked = False
                    Else
                        ChkDateFrom.Checked = True
                        DtpAvailableFrom.Value = CDate(DGVReadNullAsEmptyDateTimeFrom(dgvr, "item.availableFrom"))
                    End If

                    DtpAvailableTo.Value = CDate(DGVReadNullAsEmptyDateTimeTo(dgvr, "item.availableTo"))
                Catch ex As Exception

                End Try
            Else
                ClearTxb()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Restores the editor defaults and sets dgvIndex to -1, so AddMenuItemPress will not reselect
    ''' a row afterwards.
    ''' </summary>
    Public Sub ClearTxb()
        dgvIndex = -1
        TxbSku.Text = String.Empty
        TxbPlu.Text = String.Empty
        NudSortingPosition.Value = 0
        ' Tries to select the category whose value is 0.
        cboCategory.SelectedValue = 0
        NCatPosition.Value = 0
        NMinQty.Value = 0
        NMaxQty.Value = 0
        TxbName.Text = String.Empty
        TxbDescr.Text = String.Empty
        cboStock.SelectedIndex = 0
        cboType.SelectedIndex = 0
        TxbPrice.Text = String.Empty
        TxbImgURL.Text = String.Empty
        ChkDateFrom.Checked = False
        ChkDateTo.Checked = False
        DtpAvailableFrom.Value = New DateTime(Date.Now.Year, 1, 1, 0, 0, 0)
        DtpAvailableTo.Value = New DateTime(Date.Now.Year + 10, 12, 31, 23, 59, 59)

    End Sub

    Private Sub BtnMenus_Click_1(sender As Object, e As EventArgs) Handles BtnMenus.Click
        LoadMenu()
    End Sub

    ''' <summary>
    ''' Opens the menu picker modally, loads the chosen menu by mRappiMenuId from SQL, then restores
    ''' the store selection and shows the menu id and name. As an Async Sub, its callers continue
    ''' without waiting for it.
    ''' </summary>
    Public Async Sub LoadMenu()
        bolRestart = False
        Dim frmMenuList As New FrmMenus
        frmMenuList.ShowDialog()
        ' Application.Exit returns to this method, so it returns at once to keep the menu load
        ' below from starting while the application shuts down.
        If bolRestart Then
            Application.Exit()
            Return
        End If

        Await LoadRappiMenuMSSQL(mRappiMenuId)

        ' Setting SelectedIndex to -1 fires CboStore_SelectedIndexChanged with no selected value,
        ' which can overwrite mIntCurSuc. The id is saved first and restored before it is selected
        ' again as a Long, matching the storeId column type.
        Dim intCurrentStore As Integer = mIntCurSuc

        CboStore.SelectedIndex = -1
        mIntCurSuc = intCurrentStore
        CboStore.SelectedValue = CLng(mIntCurSuc)
        CboStore.Text = mStoreName

        TxbMenuId.Text = mRappiMenuId
        TxbMenuName.Text = mRappiMenuName

    End Sub

    Private Sub NudSortingPosition_ValueChanged(sender As Object, e As EventArgs) Handles NudSortingPosition.ValueChanged

    End Sub

    ''' <summary>
    ''' Enter submits the item only when the price text is numeric; AddMenuItemPress still needs a
    ''' selected grid row.
    ''' </summary>
    Private Sub TxbPrice_KeyDown(sender As Object, e As KeyEventArgs) Handles TxbPrice.KeyDown
        If e.KeyCode = Keys.Enter Then
            If IsNumeric(TxbPrice.Text) Then
                AddMenuItemPress()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Only enables or disables the picker; AddMenuItem reads DtpAvailableFrom.Value either way.
    ''' </summary>
    Private Sub ChkDateFrom_CheckedChanged(sender As Object, e As EventArgs) Handles ChkDateFrom.CheckedChanged
        If ChkDateFrom.Checked = True Then
            DtpAvailableFrom.Enabled = True
        Else
            DtpAvailableFrom.Enabled = False
        End If
    End Sub


    ''' <summary>
    ''' Only enables or disables the picker; AddMenuItem reads DtpAvailableTo.Value either way.
    ''' </summary>
    Private Sub ChkDateTo_CheckedChanged(sender As Object, e As EventArgs) Handles ChkDateTo.CheckedChanged
        If ChkDateTo.Checked = True Then
            DtpAvailableTo.Enabled = True
        Else
            DtpAvailableTo.Enabled = False
        End If
    End Sub

    ''' <summary>
    ''' Fetches the menu for mStoreId. The local RappiMenu string hides the RappiMenu object inside
    ''' this handler. mStrMenuJSON takes the response even when it is empty, but parsing runs only
    ''' for non-empty text.
    ''' </summary>
    Private Async Sub BtnGetMenuRappi_Click(sender As Object, e As EventArgs) Handles BtnGetMenuRappi.Click
        Dim RappiMenu As String = Await Rappi_API_v2.GetRappiMenu(mStoreId)
        mStrMenuJSON = RappiMenu
        If Not String.IsNullOrEmpty(mStrMenuJSON) Then
            RappiMenuJsontoObj(mStrMenuJSON)
        End If
    End Sub


    ''' <summary>
    ''' Replaces the grid contents with the items of a JSON menu. Each item's category is saved and
    ''' the category list reloaded before the item is added to the table. Imported items go only
    ''' into dtRappiMenuItems, not into lstRappiMenuItems. On any exception the previous table and
    ''' binding source are rebound and the message is shown.
    ''' </summary>
    Public Async Sub RappiMenuJsontoObj(menu As String)
        Dim menuItem As ItemRappiMenu
        ' The current table and binding source are kept so the catch block can put them back if
        ' parsing or saving fails.
        Dim dtPrev As DataTable = dtRappiMenuItems
        Dim bsPrev As BindingSource = bsRappiMenuItems
        Try
            dtRappiMenuItems = New DataTable
            bsRappiMenuItems = New BindingSource
            PrepdtRappiMenuItems()
            bsRappiMenuItems.DataSource = dtRappiMenuItems
            DgvMenuRappi.DataSource = bsRappiMenuItems
            DgvFormat(DgvMenuRappi)

            Dim menuDto As New RappiMenuDto
            menuDto = JsonConvert.DeserializeObject(Of RappiMenuDto)(menu)
            ' The mStrMenuJSON text is rewritten as the deserialized DTO serialized again with
            ' indentation.
            mStrMenuJSON = JsonConvert.SerializeObject(menuDto, Formatting.Indented)

            For Each menuItem In menuDto.items
                Dim menuCat As New RappiMenuCat
                ' The local category id is column 0 of the row found by category name, and -1 when
                ' the index is Nothing or the name is not found; the item's own category id is
                ' kept as rappiId.
                If IsNothing(idxRappiMenuCategory) Then
                    menuCat.id = -1
                ElseIf idxRappiMenuCategory.TryGetValue(menuItem.category.name, drDataRow) Then
                    menuCat.id = drDataRow(0)
                Else
                    menuCat.id = -1
                End If
                menuCat.rappiId = menuItem.category.id
                menuCat.name = menuItem.category.name
                menuCat.sortingPosition = menuItem.category.sortingPosition
                Await SaveCategoryMenuMSSQL(menuCat)
                ' The category list is reloaded after every save, so later items are looked up
                ' against categories saved for earlier ones.
                Await LoadRappiCategoryMenusListMSSQL()
                AddToDT(menuItem)
            Next

            ' The category combo is rebound once the loop has finished, so it lists the categories
            ' saved during the import.
            FillCboCategories()
            bsRappiMenuItems.Sort = "SP ASC, item.sortingPosition ASC, item.id ASC"
            DgvMenuRappi.Update()
            DgvMenuRappi.RefreshEdit()
            DgvMenuRappi.Refresh()
            DgvMenuRappi.ClearSelection()
        Catch ex As Exception
            WriteLog("RappiMenuJsontoObj.", 3, ex)
            dtRappiMenuItems = dtPrev
            bsRappiMenuItems = bsPrev
            DgvMenuRappi.DataSource = bsRappiMenuItems
            DgvFormat(DgvMenuRappi)
            MessageBox.Show(ex.Message)
        End Try
    End Sub

End Class
