' Shows the client codes assigned to one user as a sorted grid, and lets the operator add or
' remove codes and save the list back. The codes live in the shared comma-separated string
' mClientsList. Each change is made on the local list, joined back into that string, and saved
' with SQLiteUpdateClients. ShowClients then rebuilds the grid from the string. Clicking a grid
' row copies its code into the text box, so the delete button can remove that code.
Imports System.Windows.Forms
Imports System.Data.SQLite
Imports System.Drawing

Public Class FrmClientsLst

    ''' <summary>
    ''' Working copy of the codes. ShowClients rebuilds it from mClientsList each time, so any edit
    ''' must be joined back into mClientsList first or it is lost.
    ''' </summary>
    Dim clientsLst As List(Of String) = New List(Of String)

#Region "Base"
    Private Sub FrmClientsLst_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        TxbUserName.Text = mStrUsername
        TxbUserID.Text = mIntUserId
        ShowClients()
        TxbUserClients.Focus()
    End Sub

#End Region

    Sub ShowClients()

        ' Starting from a new empty list means an empty or missing mClientsList shows an empty
        ' grid rather than one blank row.
        clientsLst = New List(Of String) ' clean list

        If Not String.IsNullOrEmpty(mClientsList) Then

            ' The split does no trimming. For example, "000012,000003" becomes two entries, which
            ' the sort below orders as 000003 and 000012.
            clientsLst = mClientsList.Split(",").ToList

        End If

        clientsLst.Sort()

        ' Unbinding first makes the grid drop the previous binding before the new list is
        ' attached.
        DgvUsers.DataSource = Nothing

        dgvFormat(DgvUsers)

        ' Each string is wrapped in an object with a value property so the grid shows the text
        ' itself as a column named value.
        DgvUsers.DataSource = clientsLst.Select(Function(s) New With {.value = s}).ToList()

        ' Formatting runs again after binding so the column loop in dgvFormat sees the newly
        ' created columns.
        dgvFormat(DgvUsers)

    End Sub

    Private Sub BtnSucAdicionales_Click(sender As Object, e As EventArgs) Handles BtnSucAdicionales.Click

        Dim userClient = TxbUserClients.Text.Trim

        If IsNumeric(userClient) Then
            userClient = GetDigits(userClient)
            ' Normalizes to six digits. For example, "0042" trims to "42", then pads to "000042".
            ' All zeros becomes "000000". Codes longer than six digits are kept whole.
            userClient = userClient.TrimStart("0"c).PadLeft(6, "0")
            ' Duplicates are skipped, so nothing is saved when the code already exists.
            If Not clientsLst.Contains(userClient) Then
                clientsLst.Add(userClient)
                clientsLst.Sort()
                mClientsList = String.Join(",", clientsLst)
                SQLiteUpdateClients(Vars.mIntUserId)
            End If
        End If

        TxbUserClients.Clear()

        ShowClients()
        TxbUserClients.Focus()

    End Sub

    Private Sub BtnDel_Click(sender As Object, e As EventArgs) Handles BtnDel.Click

        Try
            If Not String.IsNullOrEmpty(TxbUserClients.Text) Then
                ' Remove needs an exact string match; text that is not in the list leaves it
                ' unchanged. Clicking a grid row fills the box with the stored six-digit form.
                clientsLst.Remove(TxbUserClients.Text)
                clientsLst.Sort()
                mClientsList = String.Join(",", clientsLst)
                Vars.SQLiteUpdateClients(Vars.mIntUserId)
            End If
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try

        TxbUserClients.Clear()

        ShowClients()
        TxbUserClients.Focus()

    End Sub


    Private Sub DgvUsers_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles DgvUsers.CellClick

        ' A row index of -1 means the column header was clicked, so the box is cleared instead of
        ' filled.
        If e.RowIndex <> -1 Then
            If (DgvUsers.CurrentCell.RowIndex >= 0) Then
                TxbUserClients.Text = DgvUsers.Rows(e.RowIndex).Cells(0).Value.ToString()
            End If
        Else
            TxbUserClients.Clear()
        End If

    End Sub

    Sub dgvFormat(dgv As DataGridView)
        Try
            dgv.ReadOnly = True
            dgv.AllowUserToAddRows = False
            dgv.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            dgv.MultiSelect = False
            dgv.AllowUserToResizeColumns = True
            dgv.AllowUserToResizeRows = False
            dgv.AdvancedCellBorderStyle.Left = DataGridViewAdvancedCellBorderStyle.Single
            dgv.AdvancedCellBorderStyle.Right = DataGridViewAdvancedCellBorderStyle.Single
            dgv.AdvancedCellBorderStyle.Bottom = DataGridViewAdvancedCellBorderStyle.None
            dgv.AdvancedCellBorderStyle.Top = DataGridViewAdvancedCellBorderStyle.None
            dgv.RowTemplate.ReadOnly = False
            dgv.RowTemplate.Height = 20
            dgv.RowTemplate.Resizable = DataGridViewTriState.False
            '--------------------------------------------------------------------------
            dgv.RowsDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            dgv.RowsDefaultCellStyle.Font = New Font("Consolas", 8, FontStyle.Regular)
            dgv.RowHeadersDefaultCellStyle.Font = New Font("Consolas", 8, FontStyle.Regular)
            dgv.RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
            dgv.RowHeadersVisible = False
            dgv.RowHeadersWidth = 55
            '--------------------------------------------------------------------------
            dgv.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            dgv.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
            dgv.ColumnHeadersVisible = True
            '--------------------------------------------------------------------------
            Dim CellStyle As New DataGridViewCellStyle()
            CellStyle.BackColor = Color.GreenYellow
            ' Alternate rows get a yellow-green background to separate adjacent codes.
            dgv.AlternatingRowsDefaultCellStyle = CellStyle

            ' Column names are matched case-insensitively. Columns whose names match none of these
            ' rules keep their default width and visibility.
            For Each col As DataGridViewColumn In dgv.Columns
                If col.Name.ToLower = "id" Then col.Width = 30
                If col.Name.ToLower = "username" Then col.Width = 85
                If col.Name.ToLower = "email" Then col.Width = 120
                If col.Name.ToLower = "status" Then col.Width = 20
                If col.Name.ToLower = "status" Then col.HeaderText = "st"
                If col.Name.ToLower = "password" Then col.Visible = False
                If col.Name.ToLower = "email" Then col.Visible = False
                If col.Name.ToLower = "role" Then col.Visible = False
                If col.Name.ToLower = "lastaccess" Then col.Visible = False
                If col.Name.ToLower = "laststatus" Then col.Visible = False
                If col.Name.ToLower = "lastipaddr" Then col.Visible = False
                If col.Name.ToLower = "roleid" Then col.Visible = False
                If col.Name.ToLower = "emailconfirmed" Then col.Visible = False
                If col.Name.ToLower = "clientslist" Then col.Visible = False
            Next
            dgv.ClearSelection() '//-- deseleccionamos los registros para que no salga pintada la primera fila a modo de enfoque
            dgv.Refresh()
        Catch ex As Exception
        End Try

    End Sub

End Class
