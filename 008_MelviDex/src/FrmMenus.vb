''' <summary>
''' Lets the user pick a store and one of its menus, or create a new menu, and hands the choice back
''' through shared variables before closing. A combo box bound to dtRappiSuc sets a row filter on
''' bsRappiMenus, which feeds the grid. Selecting a row copies its values into the text boxes, and
''' EnterSelectedMenu or BtnAdd_Click then copy them into the shared variables and call Close.
''' OnFormClosing tells a Close call apart from any other close and exits the application in the
''' other case. InitData runs on load and again after the settings dialog, since that dialog may
''' change the store list.
''' </summary>
Public Class FrmMenus
    ''' <summary>
    ''' Kept False while InitData rebinds the combo so the SelectedIndexChanged handler skips its
    ''' clearing and config saving during binding.
    ''' </summary>
    Dim bolCbo As Boolean = False
    Dim bolClose As Boolean = True
    Private Sub FrmMenus_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        DGVRappiMenus.DataSource = Nothing
        DgvFormat(DGVRappiMenus)
        DGVRappiMenus.DataSource = bsRappiMenus
        DgvFormat(DGVRappiMenus)
        InitData()
    End Sub
    Private Sub DGVRappiMenus_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles DGVRappiMenus.CellClick
        ' A row index of -1 means the column header was clicked, so the detail fields are cleared
        ' and only Add stays enabled.
        If e.RowIndex <> -1 Then
            If DGVRappiMenus.CurrentCell.RowIndex >= 0 Then
                Dim date1 As Date = DGVRappiMenus.Rows(e.RowIndex).Cells("date").Value
                ' The grid date is treated as UTC and shown in local time; with a local offset of
                ' UTC-6, 18:30 becomes 12:30.
                date1 = TimeZoneInfo.ConvertTimeFromUtc(date1, TimeZoneInfo.Local)
                TxbMenuDate.Text = date1.ToString("yyyy-MM-dd HH:mm:ss")
                TxbStoreId.Text = DGVRappiMenus.Rows(e.RowIndex).Cells("storeId").Value
                TxbMenuId.Text = DGVRappiMenus.Rows(e.RowIndex).Cells("id").Value
                TxbMenuName.Text = DGVRappiMenus.Rows(e.RowIndex).Cells("menuName").Value
                btnOpen.Enabled = True
                BtnDelete.Enabled = True
                BtnAdd.Enabled = False
                bolClose = False
            End If
        Else
            TxbMenuDate.Clear()
            TxbStoreId.Clear()
            TxbMenuId.Clear()
            TxbMenuName.Clear()
            btnOpen.Enabled = False
            BtnDelete.Enabled = False
            BtnAdd.Enabled = True
            bolClose = True
        End If
    End Sub
    Private Sub DGVRappiMenus_RowEnter(sender As Object, e As DataGridViewCellEventArgs) Handles DGVRappiMenus.RowEnter
        ' Runs only once some row is already selected, so the first RowEnter raised after binding
        ' does not fill the detail fields.
        If DGVRappiMenus.SelectedRows.Count <> 0 Then
            If e.RowIndex >= 0 Then
                Dim date1 As Date = DGVRappiMenus.Rows(e.RowIndex).Cells("date").Value
                date1 = TimeZoneInfo.ConvertTimeFromUtc(date1, TimeZoneInfo.Local)
                TxbMenuDate.Text = date1.ToString("yyyy-MM-dd HH:mm:ss")
                TxbStoreId.Text = DGVRappiMenus.Rows(e.RowIndex).Cells("storeId").Value
                TxbMenuId.Text = DGVRappiMenus.Rows(e.RowIndex).Cells("id").Value
                TxbMenuName.Text = DGVRappiMenus.Rows(e.RowIndex).Cells("menuName").Value
                btnOpen.Enabled = True
                BtnDelete.Enabled = True
                BtnAdd.Enabled = False
                bolClose = False
            Else
                TxbMenuDate.Clear()
                TxbStoreId.Clear()
                TxbMenuId.Clear()
                TxbMenuName.Clear()
                btnOpen.Enabled = False
                BtnDelete.Enabled = False
                BtnAdd.Enabled = True
                bolClose = True
            End If
        End If
    End Sub
    Private Sub DGVRappiMenus_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles DGVRappiMenus.CellDoubleClick
        EnterSelectedMenu()
    End Sub
    Private Sub CboStore_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CboStore.SelectedIndexChanged
        ' Skipped during InitData's rebinding; afterwards every user change of store clears the
        ' details, filters the grid and saves the configuration.
        If bolCbo Then
            TxbStoreId.Clear()
            TxbMenuId.Clear()
            TxbMenuDate.Clear()
            TxbMenuName.Clear()
            btnOpen.Enabled = False
            BtnDelete.Enabled = False
            BtnAdd.Enabled = True
            Try
                If Not CboStore.SelectedValue = Nothing Then
                    ' Builds a filter such as "storeId = 5" so the grid lists only that store's
                    ' menus; any error leaves the previous filter in place.
                    bsRappiMenus.Filter = "storeId = " & CboStore.SelectedValue
                    bolClose = False
                End If
            Catch ex As Exception
            End Try
            mIntCurSuc = CboStore.SelectedValue
            mStoreName = CboStore.Text
            TxbStoreId.Text = CboStore.SelectedValue
            mStoreId = CboStore.SelectedValue
            SaveCfgJSON()
        End If
        DGVRappiMenus.ClearSelection()
    End Sub
    Private Sub btnOpen_Click(sender As Object, e As EventArgs) Handles btnOpen.Click
        EnterSelectedMenu()
    End Sub
    Private Sub Button1_Click(sender As Object, e As EventArgs)
        Application.Exit()
    End Sub

    Private Sub Label13_DoubleClick(sender As Object, e As EventArgs) Handles Label13.DoubleClick
        ' Asks for confirmation before deleting the local SQLite file and the BDDel server
        ' database, then sets bolRestart and closes.
        If MessageBox.Show("Deseas eliminar Bases de datos BDDel y GallaDexDeliveries?", "Borrar BD", MessageBoxButtons.YesNo) = DialogResult.Yes Then
            Try
                System.IO.File.Delete(mSQLiteDataDBFile)
            Catch ex As Exception

            End Try
            DeleteDatabaseMSSQL(mStrDelSvrSQL, "BDDel")
            bolRestart = True
            ' Close puts a method named Close on the stack, so OnFormClosing lets the form close
            ' without exiting the application.
            Close()
        End If
    End Sub
    Sub InitData()
        bolCbo = False
        CboStore.DataSource = Nothing
        CboStore.DataSource = dtRappiSuc
        CboStore.DisplayMember = dtRappiSuc.Columns("name").ToString
        CboStore.ValueMember = dtRappiSuc.Columns("storeId").ToString
        ' Re-enabled before SelectedValue is set so that a change of selection here runs the
        ' handler and saves the configuration.
        bolCbo = True
        ' The stored store id is converted with CLng before it is matched against the combo's
        ' storeId values.
        CboStore.SelectedValue = CLng(mIntCurSuc)
        Try
            If Not CboStore.SelectedValue = Nothing Then
                bsRappiMenus.Filter = "storeId = " & CboStore.SelectedValue
            End If
        Catch ex As Exception
        End Try
        mIntCurSuc = CboStore.SelectedValue
        mStoreName = CboStore.Text
        TxbStoreId.Text = CboStore.SelectedValue
        mStoreId = CboStore.SelectedValue
        DGVRappiMenus.ClearSelection()
        btnOpen.Enabled = False
        BtnDelete.Enabled = False
        BtnAdd.Enabled = True
    End Sub
    Private Sub BtnCfg_Click(sender As Object, e As EventArgs) Handles BtnCfg.Click
        Dim FrmCfg As New FrmCfg
        FrmCfg.ShowDialog()
        InitData()
    End Sub

    Protected Overrides Sub OnFormClosing(e As FormClosingEventArgs)
        ' Scans the call stack for any method named Close; the window's close box or Alt+F4 leaves
        ' none, so the application exits instead of returning to the caller.
        Dim stackFrames As StackFrame() = New StackTrace().GetFrames()
        Dim doesItContains As Boolean = stackFrames.Any(Function(x) x.GetMethod().Name = "Close")
        If Not doesItContains Then
            Application.Exit()
        End If
    End Sub
    Sub EnterSelectedMenu()
        ' A blank or non-numeric id, such as when no row is selected, leaves the form open and the
        ' shared values unchanged.
        If IsNumeric(TxbMenuId.Text) Then
            mRappiMenuId = TxbMenuId.Text
            mIntCurSuc = CboStore.SelectedValue
            mStoreName = CboStore.Text
            mRappiMenuName = TxbMenuName.Text.Trim
            mRappiMenuDate = TxbMenuDate.Text.Trim
            Close()
        End If
    End Sub
    Private Sub FrmMenus_KeyDown(sender As Object, e As KeyEventArgs) Handles MyBase.KeyDown
        If DGVRappiMenus.SelectedRows.Count > 0 AndAlso e.KeyCode = Keys.Enter Then
            EnterSelectedMenu()
        End If
    End Sub
    Private Async Sub BtnAdd_Click(sender As Object, e As EventArgs) Handles BtnAdd.Click
        Dim strDateMenu As String
        If Not String.IsNullOrEmpty(TxbMenuName.Text) Then
            strDateMenu = TxbMenuName.Text.Trim
        Else
            ' With no name typed, a timestamped name with milliseconds is used, for example "Rappi
            ' 2000-01-31 14:05:09.123".
            strDateMenu = "Rappi " & DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss.fff")
        End If
        ' Id 0 is sent with the new menu; the integer returned by the awaited save is then used as
        ' the menu id.
        TxbMenuId.Text = "0"
        Dim rapMenu As RappiMenuDT = New RappiMenuDT() With {
                    .id = TxbMenuId.Text,
                    .date = Date.UtcNow,
                .menuName = strDateMenu,
                .storeName = mStoreName,
                .storeid = mStoreId
                }
        Dim i As Integer = Await SaveRappiMenuListMSSQLDB(rapMenu)
        mRappiMenuId = i
        mIntCurSuc = CboStore.SelectedValue
        mStoreName = CboStore.Text
        mRappiMenuName = rapMenu.menuName
        ' The menu is saved with a UTC time but handed back in local time, in the same format the
        ' grid selection uses.
        mRappiMenuDate = TimeZoneInfo.ConvertTimeFromUtc(rapMenu.date, TimeZoneInfo.Local).ToString("yyyy-MM-dd HH:mm:ss")
        Close()
    End Sub
End Class
