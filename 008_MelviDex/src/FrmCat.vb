''' <summary>
''' Form for maintaining menu categories held in the shared table dtRappiMenuCategory, shown in a
''' grid through bsRappiMenuCategory sorted by sorting position. Clicking or entering a grid row
''' copies its id, Rappi id, name and position into the edit fields. The add button, or Enter in the
''' name or position field, sends those fields to SaveCategoryMenuMSSQL, and the delete button
''' passes the id to DeleteCategoryMenuMSSQL. After a successful change, ShowCatData reloads the
''' data and rebinds the grid, and the position field is preset to one past the highest stored
''' position.
''' </summary>
Public Class FrmCat

    ''' <summary>
    ''' Guards SaveCat against running again while an awaited save is still pending, such as from a
    ''' button click plus an Enter key.
    ''' </summary>
    Private isSavingCat As Boolean

    Private Sub FrmCat_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        If dtRappiMenuCategory.Rows.Count > 0 Then
            bsRappiMenuCategory.Sort = "sortingPosition"
        End If

        ' Unbinding before rebinding makes the grid rebuild its columns from the binding source;
        ' DgvFormat runs on both the empty and the bound grid.
        DGVItemCat.DataSource = Nothing
        DgvFormat(DGVItemCat)
        DGVItemCat.DataSource = bsRappiMenuCategory
        DgvFormat(DGVItemCat)

        NCatSortingPosition.Value = LastPositionValue() + 1

    End Sub


    Private Sub BtnAdd_Click(sender As Object, e As EventArgs) Handles BtnAdd.Click
        SaveCat()
    End Sub

    Public Function LastPositionValue() As Integer
        Try
            ' MAX over an empty table yields DBNull, so the next default position becomes 1. With
            ' positions 1, 3 and 7, it returns 7 and the form suggests 8.
            objDec = dtRappiMenuCategory.Compute("MAX(sortingPosition)", Nothing)
            If IsDBNull(objDec) Then
                LastPositionValue = 0
            Else
                LastPositionValue = objDec
            End If
        Catch ex As Exception
            LastPositionValue = 0
        End Try


    End Function


    Private Sub BtnDelete_Click(sender As Object, e As EventArgs) Handles BtnDelete.Click
        ' Nothing is deleted unless the id field holds a number.
        If IsNumeric(TxbCatId.Text) Then
            If DeleteCategoryMenuMSSQL(TxbCatId.Text) Then
                ShowCatData()
                NCatSortingPosition.Value = LastPositionValue() + 1
            End If
        End If
    End Sub

    Private Sub DGVItemCat_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles DGVItemCat.CellClick
        ' A header click gives row index -1 and is ignored.
        If e.RowIndex <> -1 Then
            If DGVItemCat.CurrentCell.RowIndex >= 0 Then
                TxbCatId.Text = DGVItemCat.Rows(e.RowIndex).Cells(0).Value.ToString
                TxbRappiId.Text = DGVItemCat.Rows(e.RowIndex).Cells(1).Value.ToString
                TxbCatName.Text = DGVItemCat.Rows(e.RowIndex).Cells(2).Value.ToString
                ' Cells 0 to 3 are read as id, Rappi id, name and sorting position; a non-integer
                ' position would throw here.
                NCatSortingPosition.Value = CInt(DGVItemCat.Rows(e.RowIndex).Cells(3).Value.ToString)
            End If
        End If
    End Sub

    Private Sub DGVItemCat_RowEnter(sender As Object, e As DataGridViewCellEventArgs) Handles DGVItemCat.RowEnter
        If DGVItemCat.SelectedRows.Count <> 0 Then
            If e.RowIndex >= 0 Then
                TxbCatId.Text = DGVItemCat.Rows(e.RowIndex).Cells(0).Value.ToString
                TxbRappiId.Text = DGVItemCat.Rows(e.RowIndex).Cells(1).Value.ToString
                TxbCatName.Text = DGVItemCat.Rows(e.RowIndex).Cells(2).Value.ToString
                NCatSortingPosition.Value = CInt(DGVItemCat.Rows(e.RowIndex).Cells(3).Value.ToString)
            End If
        End If
    End Sub


    Private Sub TxbCatName_KeyDown(sender As Object, e As KeyEventArgs) Handles TxbCatName.KeyDown
        Select Case e.KeyData
            Case Keys.Enter
                SaveCat()
        End Select
    End Sub

    Private Sub NCatSortingPosition_KeyDown(sender As Object, e As KeyEventArgs) Handles NCatSortingPosition.KeyDown
        Select Case e.KeyData
            Case Keys.Enter
                SaveCat()
        End Select
    End Sub

    Public Async Sub SaveCat()
        If isSavingCat Then Return
        isSavingCat = True
        Try
        Dim oCat = New RappiMenuCat

        ' An empty id is replaced with -1 so the numeric check passes and the record is sent with
        ' id -1.
        If TxbCatId.Text = String.Empty Then
            TxbCatId.Text = -1
        End If

        ' If the Rappi id is not numeric, nothing is saved and no message is shown.
        If IsNumeric(TxbCatId.Text) And IsNumeric(TxbRappiId.Text) Then

            oCat.id = CType(TxbCatId.Text, Integer)
            oCat.rappiId = TxbRappiId.Text
            oCat.name = TxbCatName.Text.Trim
            oCat.sortingPosition = Convert.ToInt32(NCatSortingPosition.Value)
            ' The category list is reloaded and redisplayed only when the save reports success.
            If Await SaveCategoryMenuMSSQL(oCat) Then
                Await LoadRappiCategoryMenusListMSSQL()
                ShowCatData()
            End If
            TxbCatName.Focus()
            NCatSortingPosition.Value = LastPositionValue() + 1
        End If
        Finally
            isSavingCat = False
        End Try
    End Sub


    ''' <summary>
    ''' Clears the edit fields, awaits ReadCfg(False), then rebuilds the index and rebinds the grid.
    ''' </summary>
    Public Async Sub ShowCatData()
        TxbCatId.Clear()
        TxbCatName.Clear()
        NCatSortingPosition.Value = 1
        Await ReadCfg(False)

        ' The index is left as Nothing when the table is empty.
        idxRappiMenuCategory = Nothing

        If dtRappiMenuCategory.Rows.Count > 0 Then
            bsRappiMenuCategory.Sort = "sortingPosition"
            idxRappiMenuCategory = BuildIndex(dtRappiMenuCategory, 2)
        End If

        DGVItemCat.DataSource = Nothing
        DgvFormat(DGVItemCat)
        DGVItemCat.DataSource = bsRappiMenuCategory
        DgvFormat(DGVItemCat)

    End Sub


End Class
