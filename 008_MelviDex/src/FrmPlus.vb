' Shows the catalog in dtCatPlusGallaDex as a filtered product grid, then turns the user's
' selected rows into PluTransferData items and raises PluSendEvent. The working table, binding
' source, index and outgoing list are shared variables from VarsFuncsRappi rather than form
' fields. The grid is filled on load and again after a successful refresh, so sending only sees
' rows that LoadPlusPdv has bound.
Imports MelviDex.VarsFuncsRappi
Imports System.Windows.Forms

Public Class FrmPlus
    Public Event PluSendEvent()
    Dim stPlu As String
    ''' <summary>
    ''' al Cargar el Formulario
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub FrmPlus_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        LoadPlusPdv()
    End Sub
    ''' <summary>
    ''' Carga Listado de Productos
    ''' </summary>
    Public Sub LoadPlusPdv()
        dtPdvPlus = New DataTable
        bsPdvPlus = New BindingSource
        idxPdvPlus = Nothing
        dtPdvPlus = dtCatPlusGallaDex.Clone
        For Each drPdvPlu As DataRow In dtCatPlusGallaDex.Rows
            Try
                ' If PdvPlu_Vec is longer than 46 characters, the row is kept only when its 47th
                ' character (index 46) is "0". Shorter values keep the row.
                If drPdvPlu("PdvPlu_Vec").ToString.Length > 46 Then
                    If drPdvPlu("PdvPlu_Vec").Substring(46, 1) = "0" Then
                        dtPdvPlus.ImportRow(drPdvPlu)
                    End If
                Else
                    dtPdvPlus.ImportRow(drPdvPlu)
                End If
            Catch ex As Exception
                ' If reading the flag fails, the row is still kept rather than dropped.
                dtPdvPlus.ImportRow(drPdvPlu)
            End Try
        Next
        ' With no rows, bsPdvPlus is left without a data source, so the grid shows nothing.
        If dtPdvPlus.Rows.Count > 0 Then
            idxPdvPlus = BuildIndex(dtPdvPlus, 0)
            bsPdvPlus.DataSource = dtPdvPlus
            ' The filter hides codes starting with 887, 888, 889, 89 or 9, and keeps only rows
            ' whose PdvPlu_Mod is '0'.
            bsPdvPlus.Filter = "PdvPlu_Cve NOT LIKE '887%' AND PdvPlu_Cve NOT LIKE '888%' AND PdvPlu_Cve NOT LIKE '889%' AND PdvPlu_Cve NOT LIKE '89%' AND PdvPlu_Cve NOT LIKE '9%' AND PdvPlu_Mod = '0'"
        End If
        ' Clearing the data source first makes the grid rebind to the newly created BindingSource.
        ' DgvFormat is applied both unbound and bound.
        DGVPlusList.DataSource = Nothing
        DgvFormat(DGVPlusList)
        DGVPlusList.DataSource = bsPdvPlus
        DgvFormat(DGVPlusList)
    End Sub
    ''' <summary>
    ''' Envia Productos Seleccionados al Servidor Rappi
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub BtnSend_Click(sender As Object, e As EventArgs) Handles BtnSend.Click
        lstPdvPluData = New List(Of PluTransferData)
        For Each dgrPdvPlus As DataGridViewRow In DGVPlusList.SelectedRows
            Try
                pdvPluData = New PluTransferData
                stPlu = dgrPdvPlus.Cells("PdvPlu_Cve").Value.trim
                ' Only five-character codes are filled in. Other lengths still add the blank
                ' object created above.
                If stPlu.Length = 5 Then
                    pdvPluData = New PluTransferData With {
                            .plu = dgrPdvPlus.Cells("PdvPlu_Cve").Value,
                            .nomC = dgrPdvPlus.Cells("PdvPlu_NomC").Value,
                            .nomL = dgrPdvPlus.Cells("PdvPlu_NomL").Value
                            }
                    ' A value that fails to parse leaves that price at 0, so no exception is
                    ' raised.
                    Decimal.TryParse(dgrPdvPlus.Cells("PdvPlu_Pre1").Value, pdvPluData.precio1)
                    Decimal.TryParse(dgrPdvPlus.Cells("PdvPlu_Pre2").Value, pdvPluData.precio2)
                    Decimal.TryParse(dgrPdvPlus.Cells("PdvPlu_Pre3").Value, pdvPluData.precio3)
                    Decimal.TryParse(dgrPdvPlus.Cells("PdvPlu_Pre4").Value, pdvPluData.precio4)
                    Decimal.TryParse(dgrPdvPlus.Cells("PdvPlu_Pre5").Value, pdvPluData.precio5)
                    Decimal.TryParse(dgrPdvPlus.Cells("PdvPlu_Pre6").Value, pdvPluData.precio6)
                    Decimal.TryParse(dgrPdvPlus.Cells("PdvPlu_Pre7").Value, pdvPluData.precio7)
                    Decimal.TryParse(dgrPdvPlus.Cells("PdvPlu_Pre8").Value, pdvPluData.precio8)
                    Decimal.TryParse(dgrPdvPlus.Cells("PdvPlu_Pre9").Value, pdvPluData.precio9)
                    Decimal.TryParse(dgrPdvPlus.Cells("PdvPlu_TabIva").Value, pdvPluData.tabIva)
                End If
                lstPdvPluData.Add(pdvPluData)
            Catch ex As Exception
                ' A failing row is reported and logged under its code, then skipped, and the loop
                ' continues.
                MsgBox(ex.Message)
                WriteLog("Error sending " & stPlu, 3, ex)
            End Try
        Next
        lstPdvPluData = lstPdvPluData.OrderBy(Function(x) x.plu).ThenBy(Function(y) y.plu).ToList

        ' The event carries no arguments, so the prepared list is left in lstPdvPluData for
        ' whoever handles it.
        If lstPdvPluData.Count > 0 Then
            RaiseEvent PluSendEvent()
        End If

    End Sub

    Private Async Sub Button1_Click(sender As Object, e As EventArgs) Handles BtnRefresh.Click
        ' The grid is rebuilt only when the catalog reload reports True.
        If Await LoadCatPlusGallaDex() Then
            LoadPlusPdv()
        End If
    End Sub
End Class
