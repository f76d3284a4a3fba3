''' <summary>
''' A product picker: when built with type 1, it binds the dtCatalogoPlus table to DGVData through a
''' BindingSource, shows only the Cve, NomL, Pre1 and Mod columns with set widths and formats, and
''' lets CboFilter narrow rows by the pattern of Cve. A keypad of buttons builds a quantity string
''' capped at 999. Clicking a row computes price times quantity into the labels and writes a
''' comma-joined line to mStrPluAdd. Confirming with Button12 or a double-click raises FrmMain.Flag
''' and clears the keypad and labels. The three column lists must be filled before FormatoDgv runs,
''' because its per-column checks read them.
''' </summary>
Public Class FrmDgv

    ''' <summary>
    ''' Sits between the table and the grid, so the combo can apply row filters without rebinding,
    ''' and the grid row count then shows the filtered view.
    ''' </summary>
    ReadOnly bsData As New BindingSource
    ''' <summary>
    ''' Only 1 takes the binding path in Load; any other value is overwritten with 2, and the grid
    ''' is left unbound.
    ''' </summary>
    Dim intType As Integer
    ''' <summary>
    ''' Filter index applied once the grid is bound; the optional constructor argument makes it 0
    ''' (no filter) by default.
    ''' </summary>
    ReadOnly intCbo As Integer
    ''' <summary>
    ''' Typed quantity as text; Nothing or empty means quantity 1 in the cell click handler.
    ''' </summary>
    Dim strCant As String

    ''' <summary>
    ''' Header texts compared case-insensitively: columns missing from listVisible are hidden,
    ''' listN2 columns get two-decimal format, and listRight columns are right-aligned.
    ''' </summary>
    ReadOnly listVisible As List(Of String) = New List(Of String)()
    ReadOnly listN2 As List(Of String) = New List(Of String)()
    ReadOnly listRight As List(Of String) = New List(Of String)()

    Public Sub New(type As Integer, Optional plus As Integer = 0)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        intType = type
        intCbo = plus
    End Sub

    Private Sub FrmDgv_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Try

            ' Clearing before the adds means the lists hold exactly these entries even if Load
            ' runs again.
            listVisible.Clear()
            listN2.Clear()
            listRight.Clear()

            listVisible.Add("Cve")
            listVisible.Add("NomL")
            listVisible.Add("Pre1")
            listVisible.Add("Mod")
            listN2.Add("Pre1")
            listRight.Add("Pre1")

            Me.ShowIcon = False
            ' When this changes the index, the filter handler runs and clears bsData.Filter before
            ' any binding happens.
            CboFilter.SelectedIndex = 0
            If intType = 1 Then 'Plus
                bsData.DataSource = Nothing
                bsData.DataSource = dtCatalogoPlus

                ' Formatting runs once on the emptied grid and again after binding; the second
                ' call is the one that sees the columns generated from bsData, where hiding,
                ' formats and widths take effect.
                DGVData.DataSource = Nothing
                FormatoDgv(DGVData, Color.GreenYellow, 0, True)
                DGVData.DataSource = bsData
                FormatoDgv(DGVData, Color.GreenYellow, 0, True)

                CboFilter.Visible = True
                ' Set after binding, so the chosen filter acts on the loaded rows. An index
                ' outside the combo's items throws into the empty Catch, but the count below still
                ' runs.
                CboFilter.SelectedIndex = intCbo
            Else
                intType = 2
            End If
        Catch ex As Exception
        End Try
        ' Kept outside the Try so the count label updates even when loading fails.
        LblCount.Text = DGVData.Rows.Count.ToString("#,##0")
    End Sub

    ''' <summary>
    ''' Font 1 selects Courier New and any other value selects Consolas. With bolReadOnly False, the
    ''' columns at index 10, 11 and 20 stay editable; this form always passes True, so the whole
    ''' grid is read-only.
    ''' </summary>
    Sub FormatoDgv(dgv1 As DataGridView, colColor As Color, Optional font As Integer = 0, Optional bolReadOnly As Boolean = True)
        Try
            If font = 1 Then
                dgv1.Font = New Font("Courier New", 8, FontStyle.Regular)
            Else
                dgv1.Font = New Font("Consolas", 8, FontStyle.Regular)
            End If
            dgv1.ReadOnly = True
            dgv1.AllowUserToAddRows = False
            dgv1.AllowUserToDeleteRows = False
            If bolReadOnly = False Then
                dgv1.ReadOnly = False
                For i = 0 To dgv1.Columns.Count - 1
                    If dgv1.Columns.Count > i Then
                        If i = 10 OrElse i = 11 OrElse i = 20 Then
                            dgv1.Columns(i).ReadOnly = False
                        Else
                            dgv1.Columns(i).ReadOnly = True
                        End If
                    End If
                Next
            End If
            dgv1.MultiSelect = False
            dgv1.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            dgv1.AllowUserToResizeColumns = True
            dgv1.AllowUserToResizeRows = False
            dgv1.AdvancedCellBorderStyle.Left = DataGridViewAdvancedCellBorderStyle.Single
            dgv1.AdvancedCellBorderStyle.Right = DataGridViewAdvancedCellBorderStyle.Single
            dgv1.AdvancedCellBorderStyle.Bottom = DataGridViewAdvancedCellBorderStyle.None
            dgv1.AdvancedCellBorderStyle.Top = DataGridViewAdvancedCellBorderStyle.None
            dgv1.RowTemplate.ReadOnly = False
            dgv1.RowTemplate.Height = 20
            dgv1.RowTemplate.Resizable = DataGridViewTriState.[False]
            dgv1.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            dgv1.ColumnHeadersHeight = 20
            dgv1.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
            dgv1.ColumnHeadersVisible = True
            dgv1.RowHeadersVisible = False
            Dim style As New DataGridViewCellStyle
            style.BackColor = colColor
            dgv1.AlternatingRowsDefaultCellStyle = style
            For Each clm As DataGridViewColumn In dgv1.Columns
                If ColumnsVisible(clm.HeaderText) = False Then
                    clm.Visible = False
                End If

                If ColumnsN2(clm.HeaderText) Then
                    clm.DefaultCellStyle.Format = "N2"
                End If

                If ColumnsRight(clm.HeaderText) Then
                    clm.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                End If
            Next
            ' Widths are looked up by column Name, so each applies only when the bound table has a
            ' column of that name.
            If dgv1.Columns.Contains("Cve") = True Then
                dgv1.Columns("Cve").Width = 40
            End If
            If dgv1.Columns.Contains("NomL") = True Then
                dgv1.Columns("NomL").Width = 225
            End If
            If dgv1.Columns.Contains("Pre1") = True Then
                dgv1.Columns("Pre1").Width = 68
            End If
            If dgv1.Columns.Contains("Mod") = True Then
                dgv1.Columns("Mod").Width = 16
            End If
            ' Leaves no row preselected; the click handler then exits until the user picks a row.
            dgv1.ClearSelection()
        Catch ex As Exception
        End Try
    End Sub

    Function ColumnsVisible(col As String) As Boolean
        If listVisible.Contains(col, StringComparer.CurrentCultureIgnoreCase) Then
            Return True
        Else
            Return False
        End If
    End Function

    Function ColumnsN2(col As String) As Boolean
        If listN2.Contains(col, StringComparer.CurrentCultureIgnoreCase) Then
            Return True
        Else
            Return False
        End If
    End Function

    Function ColumnsRight(col As String) As Boolean
        If listRight.Contains(col, StringComparer.CurrentCultureIgnoreCase) Then
            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' DataView filter expressions on Cve: index 1 keeps codes of length 5 or more not starting
    ''' with 9, and index 2 keeps those starting with 9. For example, "91234" passes index 2,
    ''' "12345" passes index 1, and "123" passes neither. The count is refreshed afterwards.
    ''' </summary>
    Private Sub CboFilter_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CboFilter.SelectedIndexChanged
        DGVData.ClearSelection()
        Select Case CboFilter.SelectedIndex
            Case 0
                bsData.Filter = Nothing
            Case 1
                bsData.Filter = "Cve NOT LIKE '9%' And LEN(Cve) >= 5"
            Case 2
                bsData.Filter = "Cve LIKE '9%' And LEN(Cve) >= 5"
        End Select
        LblCount.Text = DGVData.Rows.Count.ToString("#,##0")
    End Sub

    ''' <summary>
    ''' Each digit button appends its digit and then round-trips the text through CInt, which drops
    ''' leading zeros before the 999 cap. For example, "0" then 5 gives "05", which becomes "5";
    ''' "999" then 9 gives "9999", which is capped back to "999".
    ''' </summary>
    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        strCant &= "1"
        strCant = CInt(strCant)
        If CInt(strCant) > 999 Then strCant = "999"
        LblCant.Text = strCant
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        strCant &= "2"
        strCant = CInt(strCant)
        If CInt(strCant) > 999 Then strCant = "999"
        LblCant.Text = strCant
    End Sub

    Private Sub Button3_Click(sender As Object, e As EventArgs) Handles Button3.Click
        strCant &= "3"
        strCant = CInt(strCant)
        If CInt(strCant) > 999 Then strCant = "999"
        LblCant.Text = strCant
    End Sub

    Private Sub Button4_Click(sender As Object, e As EventArgs) Handles Button4.Click
        strCant &= "4"
        strCant = CInt(strCant)
        If CInt(strCant) > 999 Then strCant = "999"
        LblCant.Text = strCant
    End Sub

    Private Sub Button5_Click(sender As Object, e As EventArgs) Handles Button5.Click
        strCant &= "5"
        strCant = CInt(strCant)
        If CInt(strCant) > 999 Then strCant = "999"
        LblCant.Text = strCant
    End Sub

    Private Sub Button6_Click(sender As Object, e As EventArgs) Handles Button6.Click
        strCant &= "6"
        strCant = CInt(strCant)
        If CInt(strCant) > 999 Then strCant = "999"
        LblCant.Text = strCant
    End Sub

    Private Sub Button7_Click(sender As Object, e As EventArgs) Handles Button7.Click
        strCant &= "7"
        strCant = CInt(strCant)
        If CInt(strCant) > 999 Then strCant = "999"
        LblCant.Text = strCant
    End Sub

    Private Sub Button8_Click(sender As Object, e As EventArgs) Handles Button8.Click
        strCant &= "8"
        strCant = CInt(strCant)
        If CInt(strCant) > 999 Then strCant = "999"
        LblCant.Text = strCant
    End Sub

    Private Sub Button9_Click(sender As Object, e As EventArgs) Handles Button9.Click
        strCant &= "9"
        strCant = CInt(strCant)
        If CInt(strCant) > 999 Then strCant = "999"
        LblCant.Text = strCant
    End Sub

    Private Sub Button10_Click(sender As Object, e As EventArgs) Handles Button10.Click
        ' A lone 0 stays "0", which the click handler takes as quantity 0 rather than the default
        ' 1, giving a total of 0.
        strCant &= "0"
        strCant = CInt(strCant)
        If CInt(strCant) > 999 Then strCant = "999"
        LblCant.Text = strCant
    End Sub

    ''' <summary>
    ''' Backspace drops the last character; on Nothing or empty text, Substring throws and the Catch
    ''' resets the quantity to empty.
    ''' </summary>
    Private Sub Button11_Click(sender As Object, e As EventArgs) Handles Button11.Click
        Try
            strCant = strCant.Substring(0, strCant.Length - 1)
        Catch ex As Exception
            strCant = ""
        End Try
        LblCant.Text = strCant
    End Sub

    ''' <summary>
    ''' Reads the four named cells of the first selected row. The total is price times quantity; for
    ''' example, Pre1 12.50 with quantity "3" gives 37.50. mStrPluAdd becomes Cve, price, quantity
    ''' and Mod joined by commas. Any conversion failure, such as a null cell, is swallowed and
    ''' leaves the labels and mStrPluAdd unchanged.
    ''' </summary>
    Private Sub DGVData_CellClick(sender As Object, e As DataGridViewCellEventArgs) Handles DGVData.CellClick
        If DGVData.SelectedRows.Count = 0 Then Exit Sub
        Try
            Dim pstrCveProd As String = DGVData.SelectedRows(0).Cells("Cve").Value
            Dim pstrNomLargo As String = DGVData.SelectedRows(0).Cells("NomL").Value
            Dim pdecPrecio As Decimal = DGVData.SelectedRows(0).Cells("Pre1").Value
            Dim pintCantidad As Integer
            Dim pdecTotal As Decimal
            Dim pstrMod As String = DGVData.SelectedRows(0).Cells("Mod").Value
            ' In VB, Nothing compares equal to "", so a never-typed quantity also defaults to 1.
            If strCant = "" Then
                pintCantidad = 1
            Else
                pintCantidad = strCant
            End If
            pdecTotal = pdecPrecio * pintCantidad
            Label1.Text = pstrCveProd
            Label2.Text = pstrNomLargo
            Label3.Text = pintCantidad
            Label4.Text = pdecTotal
            mStrPluAdd = pstrCveProd & "," & pdecPrecio & "," & pintCantidad & "," & pstrMod
        Catch ex As Exception
        End Try
    End Sub

    Private Sub Button12_Click(sender As Object, e As EventArgs) Handles Button12.Click
        ' Both confirm paths raise FrmMain.Flag and reset the keypad, so the next pick defaults to
        ' quantity 1. Here mStrPluAdd is rebuilt from the selected row and the typed quantity.
        If DGVData.SelectedRows.Count = 0 Then Exit Sub
        ' The handler never reads its arguments, so passing Nothing recomputes mStrPluAdd from the
        ' current row and the typed quantity before they are cleared below.
        DGVData_CellClick(DGVData, Nothing)
        DGVData.ClearSelection()
        ' The flag is raised only after mStrPluAdd is rebuilt, and the reset must come after that
        ' so the typed quantity is used first.
        FrmMain.Flag = True
        strCant = String.Empty
        LblCant.Text = String.Empty
        Label1.Text = String.Empty
        Label2.Text = String.Empty
        Label3.Text = String.Empty
        Label4.Text = String.Empty
    End Sub

    ''' <summary>
    ''' Nothing is recomputed here; this relies on the CellClick raised by the same double-click
    ''' having already filled mStrPluAdd.
    ''' </summary>
    Private Sub DGVData_CellDoubleClick(sender As Object, e As DataGridViewCellEventArgs) Handles DGVData.CellDoubleClick
        FrmMain.Flag = True
        strCant = String.Empty
        LblCant.Text = String.Empty
        Label1.Text = String.Empty
        Label2.Text = String.Empty
        Label3.Text = String.Empty
        Label4.Text = String.Empty
    End Sub
End Class
