' Utility routines for a WinForms front end that style grids, log, tidy and index DataTables,
' convert Unix times, read grid cells without failing on nulls, look up the public IP, and load
' the domains lookup table. The async loader ties several of them together. It checks the
' database, fills a DataTable on a worker thread, indexes the table with BuildIndex, binds it to a
' BindingSource and reports failures through WriteLog. The loader replaces the module-level table,
' index and binding source each time it runs.
Imports System.Data.SqlClient
Imports System.IO
Imports System.Data.SQLite
Imports Newtonsoft.Json

Partial Module VarsFuncsRappi

    ''' <summary>
    ''' Applies one fixed look to the grid, then adjusts columns by lowercased name, so a single
    ''' routine serves many grids whose data share column names. It should run after the columns
    ''' exist, because columns added later get none of the per-column settings.
    ''' </summary>
    Public Sub DgvFormat(ByVal dgv As DataGridView)
        ' The Catch below is empty, so an exception partway through is swallowed and leaves the
        ' grid with only the settings applied before it.
        Try
            dgv.ReadOnly = True
            dgv.AllowUserToAddRows = False
            dgv.SelectionMode = DataGridViewSelectionMode.FullRowSelect
            dgv.MultiSelect = False
            ' Only the grid named DGVPlusList allows several selected rows. This grid-name check
            ' is case-sensitive, unlike the lowercased column checks below.
            If dgv.Name = "DGVPlusList" Then dgv.MultiSelect = True

            dgv.AllowUserToResizeColumns = True
            dgv.AllowUserToResizeRows = False

            dgv.AdvancedCellBorderStyle.Left = DataGridViewAdvancedCellBorderStyle.[Single]
            dgv.AdvancedCellBorderStyle.Right = DataGridViewAdvancedCellBorderStyle.[Single]
            dgv.AdvancedCellBorderStyle.Bottom = DataGridViewAdvancedCellBorderStyle.None
            dgv.AdvancedCellBorderStyle.Top = DataGridViewAdvancedCellBorderStyle.None

            dgv.RowTemplate.ReadOnly = False
            dgv.RowTemplate.Height = 20
            dgv.RowTemplate.Resizable = DataGridViewTriState.[False]

            dgv.RowsDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
            dgv.RowsDefaultCellStyle.Font = New Font("Consolas", 8, FontStyle.Regular)

            dgv.RowHeadersDefaultCellStyle.Font = New Font("Consolas", 8, FontStyle.Regular)
            dgv.RowHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

            dgv.RowHeadersVisible = False
            ' The width only matters if row headers are shown again, since the line before hides
            ' them.
            dgv.RowHeadersWidth = CInt("55")

            dgv.ColumnHeadersDefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter
            dgv.ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing

            dgv.ColumnHeadersVisible = True

            Dim defaultCellStyle1 As New DataGridViewCellStyle With {
                .BackColor = Color.GreenYellow
            }
            dgv.AlternatingRowsDefaultCellStyle = defaultCellStyle1

            If dgv.Name = "DGVWebhookEvents" Then dgv.ColumnHeadersVisible = False


            ' Checks run in order for each column, so when two lines set the same property for one
            ' name the later one wins. For example, a "name" column is set to width 134 and then
            ' 200, and keeps 200.
            For Each column As DataGridViewColumn In dgv.Columns
                If column.Name.ToLower = "storeid" Then column.Width = 79
                If column.Name.ToLower = "name" Then column.Width = 134
                If column.Name.ToLower = "storename" Then column.Width = 134

                If column.Name.ToLower = "integrationid" Then column.Visible = False
                If column.Name.ToLower = "clientid" Then column.Visible = False
                If column.Name.ToLower = "clientsecret" Then column.Visible = False
                If column.Name.ToLower = "audience" Then column.Visible = False
                If column.Name.ToLower = "pdvserver" Then column.Visible = False
                If column.Name.ToLower = "appserver" Then column.Visible = False
                If column.Name.ToLower = "sqltimeout" Then column.Visible = False

                If column.Name.ToLower = "id" Then column.Width = 25
                If column.Name.ToLower = "name" Then column.Width = 200
                If column.Name.ToLower = "sortingposition" Then column.Width = 25
                If column.Name.ToLower = "rappiid" Then column.Width = 25

                ' Each DisplayIndex assignment shifts the positions of the other columns, so the
                ' final order also depends on the order in which the columns are visited.
                If column.Name.ToLower = "sortingposition" Then column.DisplayIndex = 0
                If column.Name.ToLower = "name" Then column.DisplayIndex = 1
                If column.Name.ToLower = "id" Then column.DisplayIndex = 2

                If column.Name.ToLower = "id" Then column.Visible = False
                If column.Name.ToLower = "rappiid" Then column.HeaderText = "id"
                If column.Name.ToLower = "sortingposition" Then column.HeaderText = "p"
                If column.Name.ToLower = "name" Then column.HeaderText = "Nombre"

                ' Columns with the "item." prefix get Spanish headers and fixed widths here, and
                ' their remaining fields are hidden further down.
                If column.Name.ToLower = "item.sku" Then column.HeaderText = "SKU"
                If column.Name.ToLower = "item.plu" Then column.HeaderText = "PLU"
                If column.Name.ToLower = "item.name" Then column.HeaderText = "Nombre"
                If column.Name.ToLower = "item.price" Then column.HeaderText = "Precio"
                If column.Name.ToLower = "extras" Then column.HeaderText = "Ex"

                If column.Name.ToLower = "item.sku" Then column.Width = 60
                If column.Name.ToLower = "item.plu" Then column.Width = 40
                If column.Name.ToLower = "item.name" Then column.Width = 130
                If column.Name.ToLower = "item.price" Then column.Width = 60
                If column.Name.ToLower = "categoria" Then column.Width = 130
                If column.Name.ToLower = "extras" Then column.Width = 20

                If column.Name.ToLower = "item.description" Then column.Visible = False
                If column.Name.ToLower = "item.stock" Then column.Visible = False
                If column.Name.ToLower = "item.category" Then column.Visible = False
                If column.Name.ToLower = "item.children" Then column.Visible = False
                If column.Name.ToLower = "item.type" Then column.Visible = False
                If column.Name.ToLower = "item.imageurl" Then column.Visible = False
                If column.Name.ToLower = "item.availablefrom" Then column.Visible = False
                If column.Name.ToLower = "item.availableto" Then column.Visible = False
                If column.Name.ToLower = "item.rappiids" Then column.Visible = False
                If column.Name.ToLower = "item.maxlimit" Then column.Visible = False
                If column.Name.ToLower = "item.sortingposition" Then column.Visible = False
                If column.Name.ToLower = "item.category.id" Then column.Visible = False
                If column.Name.ToLower = "item.category.sortingposition" Then column.Visible = False
                If column.Name.ToLower = "item.category.minqty" Then column.Visible = False
                If column.Name.ToLower = "item.category.maxqty" Then column.Visible = False
                If column.Name.ToLower = "item.id" Then column.Visible = False
                If column.Name.ToLower = "sp" Then column.Visible = False
                ' es necesario ya que estamos utilizando fuente consolas
                If column.Name.ToLower = "item.price" Then column.DefaultCellStyle.Format = "N2"
                ' Right alignment lines up the N2 decimals in the fixed-width font, so 5 shows as
                ' 5.00 directly under 12.50.
                If column.Name.ToLower = "item.price" Then column.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight

                ' If a grid has both columns, this can take position 0 from the sortingposition
                ' column placed there above.
                If column.Name.ToLower = "categoria" Then column.DisplayIndex = 0
                If column.Name.ToLower = "menuname" Then column.Width = 200
                If column.Name.ToLower = "date" Then column.Visible = False


                ' The URL, auth and token columns are hidden whatever grid they appear in, so
                ' those values never show on screen.
                If column.Name.ToLower = "s" Then column.Width = 20
                If column.Name.ToLower = "event" Then column.Width = 118
                If column.Name.ToLower = "rappiurl" Then column.Visible = False
                If column.Name.ToLower = "rappiauth" Then column.Visible = False
                If column.Name.ToLower = "rappiaccesstoken" Then column.Visible = False
                If column.Name.ToLower = "rappiaccesstokenexpirationdate" Then column.Visible = False
                If column.Name.ToLower = "rappiaccesstokenjson" Then column.Visible = False
            Next

            ' For this grid the name width is set back to 134 after the loop above left it at 200.
            If dgv.Name = "DgvSucRappi" Then
                For Each column As DataGridViewColumn In dgv.Columns
                    If column.Name.ToLower = "name" Then column.Width = 134
                Next
            End If

            ' Clearing the selection means no row looks chosen right after binding.
            dgv.ClearSelection()
            dgv.Refresh()

            Exit Sub

        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Orders menu items by the sortingPosition of their category, then by their own
    ''' sortingPosition, returning negative, zero or positive as Sort expects. For example, category
    ''' 1 with item 5 sorts before category 2 with item 0. An item whose category is Nothing makes
    ''' the call throw.
    ''' </summary>
    Public Function Comparer(ByVal x As ItemRappiMenu, ByVal y As ItemRappiMenu) As Integer
        Dim result As Integer = x.category.sortingPosition.CompareTo(y.category.sortingPosition)

        If result = 0 Then
            result = x.sortingPosition.CompareTo(y.sortingPosition)

        End If
        Return result
    End Function

    ''' <summary>
    ''' Maps type 0 to 4 onto the logger's Debug, Info, Warn, Error and Fatal. The exception ex1 is
    ''' passed only for 3 and 4, and any other type value logs nothing.
    ''' </summary>
    Public Sub WriteLog(ByVal str As String, Optional ByVal type As Integer = 0, Optional ByVal ex1 As Exception = Nothing)
        Try
            Select Case type
                Case 0
                    logger.Debug(str)
                    Exit Select
                Case 1
                    logger.Info(str)
                    Exit Select
                Case 2
                    logger.Warn(str)
                    Exit Select
                Case 3
                    logger.[Error](str, ex1)
                    Exit Select
                Case 4
                    logger.Fatal(str, ex1)
                    Exit Select
            End Select
        Catch ex As Exception

            ' When the logger itself throws, the message and that logger exception (not ex1) are
            ' appended to a fallback file under mPathDocsPdv's Logs folder. CreateDirectory does
            ' nothing when the folder already exists, and an error in this block is not caught.
            Directory.CreateDirectory(mPathDocsPdv & "Logs")
            Dim strFecha As String = System.DateTime.Now.ToString("yyyy/MM/dd HH:mm:ss:ffff")
            Dim sw As New StreamWriter(mPathDocsPdv & "Logs\MelviDex_Error_NotLogger.log", True)
            sw.WriteLine("<<- " & strFecha & " ->> Msg: " & str & " -- Error : " & ex.Message)
            sw.Close()
        End Try

    End Sub
    ''' <summary>
    ''' Maps the text of one column to its row for quick lookups. When keys repeat, the last row
    ''' wins, because the indexer overwrites where Add would throw. A DBNull key makes CStr throw.
    ''' </summary>
    Public Function BuildIndex(table As DataTable, keyColumnIndex As Integer) As Dictionary(Of String, DataRow)
        Dim ret As New Dictionary(Of String, DataRow)(table.Rows.Count)
        For Each row As DataRow In table.Rows
            ret(CStr(row(keyColumnIndex))) = row
        Next
        Return ret
    End Function
    ''' <summary>
    ''' Works in place and returns the same table instance. In every string column except
    ''' PdvPlu_Cve, DBNull becomes "" and surrounding spaces are removed, so " ABC " becomes "ABC".
    ''' Columns of other types are left alone.
    ''' </summary>
    Friend Function Trim_Datatable(ByVal dt As DataTable) As DataTable
        For Each r As DataRow In dt.Rows
            For Each yourColumn As DataColumn In dt.Columns
                If yourColumn.ColumnName <> "PdvPlu_Cve" Then
                    ' This compares the column's type with String, so only text columns are
                    ' touched.
                    If yourColumn.DataType = Type.GetType("System.String") Then
                        If IsDBNull(r(yourColumn.ColumnName)) Then
                            r(yourColumn.ColumnName) = ""
                        Else
                            ' Trim is resolved late-bound on the Object value, which works here
                            ' because the column is known to hold strings.
                            r(yourColumn.ColumnName) = r(yourColumn.ColumnName).trim
                        End If
                    End If
                End If
            Next
        Next
        Return dt
    End Function

    ''' <summary>
    ''' Counts whole seconds from 1970-01-01 to the given value as clock time, with no UTC
    ''' conversion. It first subtracts an hour when the value falls in local daylight saving time.
    ''' For example, midnight one day after the epoch, outside daylight saving, gives "86400".
    ''' </summary>
    Public Function TimeToUnix(ByVal dteDate As DateTime) As String
        Dim datDiffDayLight As Boolean = dteDate.IsDaylightSavingTime
        If datDiffDayLight Then
            dteDate = DateAdd(DateInterval.Hour, -1, dteDate)
        End If

        Dim strTime As String = DateDiff(DateInterval.Second, New Date(1970, 1, 1), dteDate).ToString
        Return strTime
    End Function
    ''' <summary>
    ''' Reverses TimeToUnix by adding the seconds to 1970-01-01, then adding back an hour when the
    ''' result is in daylight saving time. Val reads only the leading number and gives 0 for
    ''' non-numeric text, so bad input maps to the epoch instead of throwing.
    ''' </summary>
    Public Function UnixToTime(ByVal strUnixTime As String) As DateTime
        Dim dteTime As DateTime = DateAdd(DateInterval.Second, Val(strUnixTime), New Date(1970, 1, 1))
        If dteTime.IsDaylightSavingTime Then
            dteTime = DateAdd(DateInterval.Hour, 1, dteTime)
        End If
        Return dteTime
    End Function

    ''' <summary>
    ''' Returns "" for DBNull and for any failure, such as a column name the grid does not have.
    ''' Other values are converted to String implicitly.
    ''' </summary>
    Public Function DGVReadNullAsEmptyString(row As DataGridViewRow, columnName As String) As String
        Try
            If IsDBNull(row.Cells(columnName).Value) Then Return ""
            Return row.Cells(columnName).Value
        Catch ex As Exception
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' The fallback is midnight on 1 January of the current year in yyyy-MM-ddTHH:mm:ss.fff form. A
    ''' non-null cell is returned through implicit conversion instead, so a DateTime value comes
    ''' back in the culture's format rather than this one.
    ''' </summary>
    Public Function DGVReadNullAsEmptyDateTimeFrom(row As DataGridViewRow, columnName As String) As String
        Try
            If IsDBNull(row.Cells(columnName).Value) Then Return New DateTime(DateTime.Now.Year, 1, 1, 0, 0, 0, 0).ToString("yyyy-MM-ddTHH:mm:ss.fff")
            Return row.Cells(columnName).Value
        Catch ex As Exception
            Return New DateTime(DateTime.Now.Year, 1, 1, 0, 0, 0, 0).ToString("yyyy-MM-ddTHH:mm:ss.fff")
        End Try
    End Function
    ''' <summary>
    ''' Mirrors the "from" reader, but the open end defaults to the last millisecond of 31 December,
    ''' ten years after the current year.
    ''' </summary>
    Public Function DGVReadNullAsEmptyDateTimeTo(row As DataGridViewRow, columnName As String) As String
        Try
            If IsDBNull(row.Cells(columnName).Value) Then Return New DateTime(DateTime.Now.Year + 10, 12, 31, 23, 59, 59, 999).ToString("yyyy-MM-ddTHH:mm:ss.fff")
            Return row.Cells(columnName).Value
        Catch ex As Exception
            Return New DateTime(DateTime.Now.Year + 10, 12, 31, 23, 59, 59, 999).ToString("yyyy-MM-ddTHH:mm:ss.fff")
        End Try
    End Function

    ''' <summary>
    ''' Downloads a public IP-echo page and returns the first dotted-quad pattern found in it. Any
    ''' failure returns String.Empty, including a page with no match, where Matches(0) throws. The
    ''' download blocks the calling thread.
    ''' </summary>
    Public Function GetMyExternalIP() As String
        Try
            Dim myStringWebResource As String = Nothing
            Dim myWebClient As New Net.WebClient()
            Dim myWebResource As String = "http://checkip.dyndns.org/"
            myStringWebResource = myWebClient.DownloadString(myWebResource)
            ' Search for the ip in the html
            Dim myRegex = New System.Text.RegularExpressions.Regex("\d{1,3}\.\d{1,3}\.\d{1,3}\.\d{1,3}")

            Dim result As String = myRegex.Matches(myStringWebResource)(0).ToString
            Return result
        Catch ex As Exception
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' Reloads the domains table only when the database exists. It returns True on success and
    ''' False, after logging, when the database is missing or the query fails.
    ''' </summary>
    Public Async Function LoadRappiDomainsMSSQL() As Task(Of Boolean)
        If Await CheckDatabaseExists(mStrDelSvrSQL, "BDDel") Then
            Try
                ' New objects replace the old ones before the fill, so after a failure the fields
                ' hold an empty table and a Nothing index, not the previous data.
                bsRappiDomains = New BindingSource
                dtRappiDomains = New DataTable
                idxRappiDomains = Nothing

                Dim sqlCte As String = "SELECT * FROM rappiDomains ORDER BY id"

                Using cnxBDDel As New SqlConnection(mStrBDDelConn)
                    Dim da As New SqlDataAdapter(sqlCte, cnxBDDel)
                    ' Fill runs on a pool thread so the awaiting caller is not blocked. The
                    ' adapter opens and closes the connection itself, and Using disposes it after
                    ' the await.
                    Await Task.Run(Function() da.Fill(dtRappiDomains))
                End Using

                ' The index stays Nothing when no rows come back, so lookups must check for
                ' Nothing. Keys are taken from the first column of the result.
                If dtRappiDomains.Rows.Count > 0 Then idxRappiDomains = BuildIndex(dtRappiDomains, 0)

                ' Clearing the filter before rebinding makes all rows visible.
                bsRappiDomains.Filter = Nothing
                bsRappiDomains.DataSource = dtRappiDomains

                Return True
            Catch ex As Exception
                WriteLog("Error loading LoadRappiDomainsMSSQL.", 3, ex)
                Return False
            End Try
        Else
            WriteLog("Database BDDel not found.", 2)
            Return False
        End If
    End Function

End Module
