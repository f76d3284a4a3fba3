' Builds the JSON for one sales board, grouping its item rows into tabs by the first digit of
' their PLU id. Each tab carries its category PLU record and its items, and each item carries its
' full PLU record. GetTableros_TableroId loads the PLU, category and board-item tables into class
' fields and indexes PLUs and categories by their first column. It then walks the digits 1 to 9 to
' build TableroWrapper objects, which Json.NET serializes. Request details are copied into Vars
' first so the closing log entry can report them.
Option Compare Text

Imports System.Data.SQLite
Imports System.IO
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Newtonsoft.Json

Partial Public Class BackendPdv
    ''' <summary>
    ''' Returns the indented JSON array of tabs, or an empty string when the config cannot be read
    ''' or any step throws.
    ''' </summary>
    Public Async Function GetTableros_TableroId(tableroId As String, stip As String, stguid As String, uri As String, method As String) As Task(Of String)
        ' These shared values are what both WriteBackendLog calls at the end interpolate, so they
        ' must be set before anything can fail.
        Vars.mIp = stip
        Vars.mStrGUID = stguid
        Vars.mStrUri = uri
        Vars.mMethod = method

        ' Fresh tables so a failed load cannot leave rows from a previous request in the class
        ' fields.
        dtItemTableros = New DataTable
        dtCategorias = New DataTable
        dtPlu = New DataTable
        Dim strJSON As String = String.Empty
        Dim lstCategorias As New List(Of String)
        Dim lstTableros As New List(Of TableroWrapper)
        Dim lstIds As New List(Of String)

        Try
            If Not ReadBackEndCFGJSONFILE(False) Then Return strJSON

            ' The continuation only runs once the load task has finished, so .Result does not
            ' block. A faulted load rethrows here and lands in the Catch.
            dtPlu = Await GetPluAsync(0, "", "", True).ContinueWith(Function(task) task).Result
            dtCategorias = Await GetPluAsync(2, "", "", True).ContinueWith(Function(task) task).Result

            dtItemTableros = Await GetItemTablerosAsync_TableroId(tableroId, True).ContinueWith(Function(task) task).Result

            ' Keyed by column 0 so each item's plu_id becomes a dictionary lookup instead of a
            ' Select per row.
            idxPlu = BuildIndex(dtPlu, 0)
            idxCategorias = BuildIndex(dtCategorias, 0)

            lstTableros.Clear()
            lstCategorias.Clear()
            lstIds.Clear()

            Dim drDr() As DataRow

            ' A tab exists only for a digit that starts at least one item's plu_id. For example,
            ' "305" yields tab "3", while ids starting with 0 or a letter never appear in the
            ' output.
            For x As Integer = 1 To 9
                drDr = dtItemTableros.Select("plu_id LIKE '" & x & "%'", Nothing)
                If drDr.Count > 0 Then
                    lstCategorias.Add(x)
                End If
            Next
            ' Digits are added in ascending order and are single characters, so the string sort
            ' keeps the order 1 to 9.
            lstCategorias.Sort()

            For Each lstcat In lstCategorias
                Dim thisTab As New TableroWrapper
                Dim pl1 As New PLUVista
                Dim pl As New PLUVista
                Dim dtTemp As New DataTable
                Dim itV As New ItemTableroVista
                Dim lstItV As New List(Of ItemTableroVista)

                ' Category rows use Field(Of Decimal) and Field(Of Boolean), which throw on
                ' DBNull, so a null price or flag here aborts the whole request. With no matching
                ' row, pl1 stays an empty PLUVista.
                drDr = dtCategorias.Select("id = '" & lstcat & "'", Nothing)
                If drDr.Count > 0 Then
                    pl1 = New PLUVista With {
                        .id = drDr(0).Field(Of String)(0),
                        .nombre_largo = drDr(0).Field(Of String)(1),
                        .nombre_corto = drDr(0).Field(Of String)(2),
                        .precio1 = drDr(0).Field(Of Decimal)(3),
                        .precio2 = drDr(0).Field(Of Decimal)(4),
                        .precio3 = drDr(0).Field(Of Decimal)(5),
                        .precio4 = drDr(0).Field(Of Decimal)(6),
                        .precio5 = drDr(0).Field(Of Decimal)(7),
                        .precio6 = drDr(0).Field(Of Decimal)(8),
                        .precio7 = drDr(0).Field(Of Decimal)(9),
                        .precio8 = drDr(0).Field(Of Decimal)(10),
                        .precio9 = drDr(0).Field(Of Decimal)(11),
                        .tabla_iva = drDr(0).Field(Of String)(12),
                        .tabla_sig = drDr(0).Field(Of String)(13),
                        .vec = drDr(0).Field(Of String)(14),
                        .mod = drDr(0).Field(Of String)(15),
                        .can = drDr(0).Field(Of String)(16),
                        .txt = drDr(0).Field(Of String)(17),
                        .category = drDr(0).Field(Of Boolean)(18)
                    }
                End If
                ' The same pl1 instance is also attached to every item of this tab as
                ' categoria_plu.
                thisTab.categoria = pl1

                ' Items of this tab, ordered by id. With no match dtTemp stays a new table with no
                ' rows, so the loop below is skipped and the tab gets an empty item list.
                drDr = dtItemTableros.Select("plu_id LIKE '" & lstcat & "%'", "id")
                If drDr.Count > 0 Then dtTemp = drDr.CopyToDataTable

                For Each drItTab As DataRow In dtTemp.Rows
                    pl = New PLUVista
                    ' lstIds spans every tab, so only the first item row per plu_id, in id order,
                    ' is emitted.
                    If Not lstIds.Contains(drItTab("plu_id")) Then
                        ' On a miss pl stays an empty PLUVista. Unlike the category mapping, each
                        ' column is checked for DBNull, so nulls become Nothing instead of
                        ' throwing.
                        If idxPlu.TryGetValue(drItTab("plu_id"), drDataRow) Then
                            If IsDBNull(drDataRow(0)) Then pl.id = Nothing Else pl.id = drDataRow(0)
                            If IsDBNull(drDataRow(1)) Then pl.nombre_largo = Nothing Else pl.nombre_largo = drDataRow(1)
                            If IsDBNull(drDataRow(2)) Then pl.nombre_corto = Nothing Else pl.nombre_corto = drDataRow(2)
                            If IsDBNull(drDataRow(3)) Then pl.precio1 = Nothing Else pl.precio1 = drDataRow(3)
                            If IsDBNull(drDataRow(4)) Then pl.precio2 = Nothing Else pl.precio2 = drDataRow(4)
                            If IsDBNull(drDataRow(5)) Then pl.precio3 = Nothing Else pl.precio3 = drDataRow(5)
                            If IsDBNull(drDataRow(6)) Then pl.precio4 = Nothing Else pl.precio4 = drDataRow(6)
                            If IsDBNull(drDataRow(7)) Then pl.precio5 = Nothing Else pl.precio5 = drDataRow(7)
                            If IsDBNull(drDataRow(8)) Then pl.precio6 = Nothing Else pl.precio6 = drDataRow(8)
                            If IsDBNull(drDataRow(9)) Then pl.precio7 = Nothing Else pl.precio7 = drDataRow(9)
                            If IsDBNull(drDataRow(10)) Then pl.precio8 = Nothing Else pl.precio8 = drDataRow(10)
                            If IsDBNull(drDataRow(11)) Then pl.precio9 = Nothing Else pl.precio9 = drDataRow(11)
                            If IsDBNull(drDataRow(12)) Then pl.tabla_iva = Nothing Else pl.tabla_iva = drDataRow(12)
                            If IsDBNull(drDataRow(13)) Then pl.tabla_sig = Nothing Else pl.tabla_sig = drDataRow(13)
                            If IsDBNull(drDataRow(14)) Then pl.vec = Nothing Else pl.vec = drDataRow(14)
                            If IsDBNull(drDataRow(15)) Then pl.mod = Nothing Else pl.mod = drDataRow(15)
                            If IsDBNull(drDataRow(16)) Then pl.can = Nothing Else pl.can = drDataRow(16)
                            If IsDBNull(drDataRow(17)) Then pl.txt = Nothing Else pl.txt = drDataRow(17)
                            If IsDBNull(drDataRow(18)) Then pl.category = Nothing Else pl.category = drDataRow(18)
                        End If

                        ' Columns 11 and 12 of the item row are skipped; their slots are filled by
                        ' the looked-up PLU and the tab's category objects.
                        itV = New ItemTableroVista With {
                            .id = drItTab.Field(Of String)(0),
                            .tablero_id = drItTab.Field(Of String)(1),
                            .boton = drItTab.Field(Of String)(2),
                            .plu_id = drItTab.Field(Of String)(3),
                            .nombre = drItTab.Field(Of String)(4),
                            .img = drItTab.Field(Of String)(5),
                            .nombre_largo = drItTab.Field(Of String)(6),
                            .nombre_corto = drItTab.Field(Of String)(7),
                            .letra_blanca = drItTab.Field(Of Integer)(8),
                            .letra_negrita = drItTab.Field(Of Integer)(9),
                            .tamanio_letra = drItTab.Field(Of Integer)(10),
                            .plu_vista = pl,
                            .categoria_plu = pl1,
                            .imagen = drItTab.Field(Of Boolean)(13)
                        }

                        ' An item without an image path is always flagged as having no image,
                        ' whatever column 13 said.
                        If String.IsNullOrEmpty(itV.img) Then
                            itV.imagen = vbFalse
                        Else
                            ' Bitmap files are dropped entirely: the path is cleared and the flag
                            ' turned off, while other extensions keep column 13's flag.
                            If Path.GetExtension(itV.img).ToLower = ".bmp" Then
                                itV.img = Nothing
                                itV.imagen = vbFalse
                            End If
                        End If
                        lstItV.Add(itV)
                        ' Recorded only after the item is added, so later rows with the same
                        ' plu_id hit the Contains check above.
                        lstIds.Add(itV.plu_id)
                    End If
                Next
                thisTab.items_tablero = lstItV
                lstTableros.Add(thisTab)
            Next

            ' Assigned only here, so any earlier exception leaves the returned string empty.
            strJSON = JsonConvert.SerializeObject(lstTableros, Formatting.Indented).ToString

            WriteBackendLog($"{Vars.mStrGUID} -- {Vars.mIp} -- {Vars.mMethod} -- {Vars.mStrUri} -- OK.", 0, Nothing)
        Catch ex As Exception
            ' Level 3 with the exception object, against level 0 with no exception on success.
            WriteBackendLog($"{Vars.mStrGUID} -- {Vars.mIp} -- {Vars.mMethod} -- {Vars.mStrUri} -- ERROR: ", 3, ex)
        End Try

        Return strJSON
    End Function
End Class
