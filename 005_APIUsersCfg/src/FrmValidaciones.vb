' Reads rows from a SQLite database and shows them in a read-only grid. The constructor's type
' picks the table to read. GetValidations fills a new DataTable off the UI thread and binds it to
' the grid through a BindingSource, and DGVTokensFormat styles the grid and every column whose
' name it knows. Loading is driven by the UTC check box: the Load handler checks it, and each
' later change of the box reloads the data. While the box is checked, CellFormatting converts
' displayed DateTime values to local time without changing the bound data.
Imports System.Data.SQLite
Imports System.Drawing
Imports System.Windows.Forms
Imports WebApi_VarsSubsFunc

Public Class FrmValidaciones
    ''' <summary>
    ''' The grid binds to this source, not to the table directly, and GetValidations points it at
    ''' the newest table on each load.
    ''' </summary>
    Private ReadOnly bsData As BindingSource = New BindingSource
    ''' <summary>
    ''' A new table replaces this one on every load, so rows from an earlier query never pile up.
    ''' </summary>
    Private dtValidaciones As DataTable = New DataTable
    ''' <summary>
    ''' Picks the query in GetValidations: 0 reads the validations table, 1 reads cardex_swagger,
    ''' and any other value loads nothing. It is set only in the constructor.
    ''' </summary>
    Private ReadOnly intType As Integer

    ''' <summary>
    ''' Type defaults to 0, so a form built with no argument shows the validations table.
    ''' </summary>
    Public Sub New(Optional type As Integer = 0)

        ' Esta llamada es exigida por el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        intType = type
    End Sub
    ''' <summary>
    ''' Setting the box raises CheckedChanged only if its state actually changes, and that handler
    ''' does the load; if the box already starts checked, this line triggers no load.
    ''' </summary>
    Private Sub FrmValidaciones_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        ChkUtc.Checked = True
    End Sub

    ''' <summary>
    ''' Called twice per load. The first call comes while the grid has no data source, so only the
    ''' grid-wide settings matter and the column loop finds only columns that already exist. The
    ''' second call comes after binding, so the loop reaches the generated columns and sets their
    ''' widths, headers, alignment and formats.
    ''' </summary>
    Public Sub DGVTokensFormat()

        Try

            With DGVTokens
                .ReadOnly = True 'solo lectura
                .AllowUserToAddRows = False 'no permite agregar filas
                .SelectionMode = DataGridViewSelectionMode.FullRowSelect 'selecciona todo un renglon
                .MultiSelect = False 'multilinea=falso
                .AllowUserToResizeColumns = True 'permite redimencionar columanas 
                .AllowUserToResizeRows = False 'no permite redimencionar renglones 
                .AdvancedCellBorderStyle.Left = DataGridViewAdvancedCellBorderStyle.Single 'estilo avanzado sencillo
                .AdvancedCellBorderStyle.Right = DataGridViewAdvancedCellBorderStyle.Single 'estilo avanzado sencillo
                .AdvancedCellBorderStyle.Bottom = DataGridViewAdvancedCellBorderStyle.None 'estilo avanzado sin linea
                .AdvancedCellBorderStyle.Top = DataGridViewAdvancedCellBorderStyle.None 'estilo avanzado sin linea
                .RowTemplate.ReadOnly = False 'permite edición
                .RowTemplate.Height = 20 'altura de renglón
                .RowTemplate.Resizable = DataGridViewTriState.False 'estado de resizable
                .RowsDefaultCellStyle.Font = New Font("Consolas", 8, FontStyle.Regular) 'fuente filas
                .RowHeadersDefaultCellStyle.Font = New Font("Consolas", 8, FontStyle.Regular) 'fuente cabecera de filas
                .RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight 'alinea cabecera a la derecha
                .RowHeadersVisible = False 'visible cabecera renlguines?
                .RowHeadersWidth = "55" 'anchura cabecera renglon
                .ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter 'centra titulo columna
                .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing 'tamaño columna
                .ColumnHeadersVisible = True 'visible cabecera columnas?
                ' Every other row gets a coloured background so neighbouring rows are easy to tell
                ' apart.
                .AlternatingRowsDefaultCellStyle = New DataGridViewCellStyle With {.BackColor = Color.GreenYellow}
                'cebrea de datagrid

                For Each columna As DataGridViewColumn In DGVTokens.Columns

                    ' Each setting applies only to a column with exactly that name; columns not
                    ' listed here keep their default layout.
                    If columna.Name = "id" Then columna.HeaderText = "#"
                    If columna.Name = "id" Then columna.Width = 54 'tamaño width
                    If columna.Name = "id" Then columna.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight 'alinea contenido a la derecha
                    If columna.Name = "userid" Then columna.HeaderText = "id"
                    If columna.Name = "userid" Then columna.Width = 20
                    If columna.Name = "userid" Then columna.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    If columna.Name = "username" Then columna.Width = 60
                    If columna.Name = "role" Then columna.Width = 100
                    If columna.Name = "email" Then columna.Width = 100
                    If columna.Name = "ipaddr" Then columna.Width = 100
                    If columna.Name = "ipaddr" Then columna.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    If columna.Name = "refresh_token" Then columna.Width = 220
                    If columna.Name = "status" Then columna.Width = 30
                    If columna.Name = "status" Then columna.HeaderText = "st"
                    If columna.Name = "status" Then columna.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
                    If columna.Name = "statusMsg" Then columna.Width = 100
                    If columna.Name = "requestUri" Then columna.Width = 120
                    If columna.Name = "date" Then columna.Width = 130
                    ' The pattern applies when the cell holds a date and shows year/month/day
                    ' followed by 24-hour time with seconds.
                    If columna.Name = "date" Then columna.ValueType = GetType(Date)
                    If columna.Name = "date" Then columna.DefaultCellStyle.Format = "yyyy/MM/dd HH:mm:ss"
                    If columna.Name = "date" Then columna.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    If columna.Name = "nbf_date" Then columna.Width = 130
                    If columna.Name = "nbf_date" Then columna.ValueType = GetType(Date)
                    If columna.Name = "nbf_date" Then columna.DefaultCellStyle.Format = "yyyy/MM/dd HH:mm:ss"
                    If columna.Name = "nbf_date" Then columna.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    If columna.Name = "iat_date" Then columna.Width = 130
                    If columna.Name = "iat_date" Then columna.ValueType = GetType(Date)
                    If columna.Name = "iat_date" Then columna.DefaultCellStyle.Format = "yyyy/MM/dd HH:mm:ss"
                    If columna.Name = "iat_date" Then columna.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    If columna.Name = "exp_date" Then columna.Width = 130
                    If columna.Name = "exp_date" Then columna.ValueType = GetType(Date)
                    If columna.Name = "exp_date" Then columna.DefaultCellStyle.Format = "yyyy/MM/dd HH:mm:ss"
                    If columna.Name = "exp_date" Then columna.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    ' exp, iat and nbf are typed as Integer and right-aligned, unlike the *_date
                    ' columns, which are typed as dates.
                    If columna.Name = "exp" Then columna.Width = 80
                    If columna.Name = "exp" Then columna.ValueType = GetType(Integer)
                    If columna.Name = "exp" Then columna.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    If columna.Name = "iat" Then columna.Width = 80
                    If columna.Name = "iat" Then columna.ValueType = GetType(Integer)
                    If columna.Name = "iat" Then columna.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    If columna.Name = "nbf" Then columna.Width = 80
                    If columna.Name = "nbf" Then columna.ValueType = GetType(Integer)
                    If columna.Name = "nbf" Then columna.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    If columna.Name = "iss" Then columna.Width = 140
                    If columna.Name = "aud" Then columna.Width = 140
                    If columna.Name = "jti" Then columna.Width = 240
                    If columna.Name = "token" Then columna.Width = 300
                Next

                ' No row stays highlighted after a reload.
                .ClearSelection()
                .Refresh()

            End With

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Only the displayed text changes; the DataTable keeps the values as they were read.
    ''' </summary>
    Private Sub DGVTokens_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles DGVTokens.CellFormatting
        ' Ajustar la zona horaria si el valor es de tipo datetime
        If ChkUtc.Checked AndAlso e.Value IsNot Nothing AndAlso TypeOf e.Value Is DateTime Then
            Dim datetimeValue As DateTime = CType(e.Value, DateTime)

            ' Example: on a machine at UTC-6, an Unspecified value of 12:00 is taken as 12:00 UTC
            ' and shown as 06:00. A Utc value is converted the same way, and a Local value is
            ' shown unchanged.
            Select Case datetimeValue.Kind
                Case DateTimeKind.Local
                    Exit Select
                Case DateTimeKind.Unspecified
                    e.Value = DateTime.SpecifyKind(datetimeValue, DateTimeKind.Utc).ToLocalTime()
                    Exit Select
                Case DateTimeKind.Utc
                    e.Value = datetimeValue.ToLocalTime()
                    Exit Select
            End Select
        End If
    End Sub
    ''' <summary>
    ''' Checking or unchecking the box re-queries the database, which also repaints the grid with or
    ''' without the local-time conversion.
    ''' </summary>
    Private Sub ChkUtc_CheckedChanged(sender As Object, e As EventArgs) Handles ChkUtc.CheckedChanged
        Call GetValidations()
    End Sub
    ''' <summary>
    ''' Declared Async Sub so the form stays responsive. Fill runs on a worker thread, and after the
    ''' Await the code resumes on the UI thread, where the binding changes must be made. If the
    ''' database file does not exist, nothing is loaded.
    ''' </summary>
    Public Async Sub GetValidations()
        Dim sqlstr As String
        If IO.File.Exists(mStrSQLiteDBFile) Then

            Try
                dtValidaciones = New DataTable

                Select Case intType
                    Case 0

                        Try
                            sqlstr = "SELECT * from validations ORDER By id ASC;"
                            Using Cmd As New SQLiteConnection(strSQLiteConnString)

                                Dim dataAdapter = New SQLiteDataAdapter(sqlstr, Cmd)
                                ' The adapter opens and closes the connection itself when it is
                                ' closed, so no explicit Open is needed.
                                Await Task.Run(Function() dataAdapter.Fill(dtValidaciones))

                                ' Clearing both sources first detaches the grid from the old table
                                ' before the new one is bound.
                                bsData.DataSource = Nothing
                                bsData.DataSource = dtValidaciones
                                DGVTokens.DataSource = Nothing
                                DGVTokensFormat()
                                ' Binding generates the columns that the second DGVTokensFormat
                                ' call then styles.
                                DGVTokens.DataSource = bsData
                                DGVTokensFormat()

                            End Using
                        Catch ex As Exception
                        End Try


                    ' Same steps as case 0 but against cardex_swagger; here, errors are caught
                    ' only by the outer Try.
                    Case 1

                        sqlstr = "SELECT * from cardex_swagger ORDER By id ASC;"
                        Using Cmd As New SQLiteConnection(strSQLiteConnString)

                            Dim dataAdapter = New SQLiteDataAdapter(sqlstr, Cmd)
                            Await Task.Run(Function() dataAdapter.Fill(dtValidaciones))

                            bsData.DataSource = Nothing
                            bsData.DataSource = dtValidaciones
                            DGVTokens.DataSource = Nothing
                            DGVTokensFormat()
                            DGVTokens.DataSource = bsData
                            DGVTokensFormat()

                        End Using

                End Select

            Catch ex As Exception

            End Try

        End If
    End Sub
End Class
