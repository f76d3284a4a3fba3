Imports Newtonsoft.Json

Public Class FrmTxb
    ''' <summary>
    ''' Selects which shared JSON string the window shows: 0 request, 1 response, 2 to 4 catalogs, 5
    ''' token, 6 employees.
    ''' </summary>
    ReadOnly intOption As Integer

    Public Sub New(Optional ByVal type As Integer = 0)
        ' Esta llamada es exigida por el diseñador.
        InitializeComponent()

        ' Agregue cualquier inicialización después de la llamada a InitializeComponent().
        intOption = type
    End Sub

#Region "Code"

    Private Sub FrmTxb_Load(sender As Object, e As EventArgs) Handles Me.Load
        Select Case intOption
            Case 0
                TxbJSON.Text = mStrJsonRequest
                TxbJSON.DeselectAll()
            Case 1
                TxbJSON.Text = mStrJsonResponse
                TxbJSON.DeselectAll()
            Case 2
                TxbJSON.Text = mStrTpoVtaJSON
                TxbJSON.DeselectAll()
            Case 3
                TxbJSON.Text = mStrTabIvaJSON
                TxbJSON.DeselectAll()
            Case 4
                TxbJSON.Text = mStrCatPluJSON
                TxbJSON.DeselectAll()
            Case 5
                ' The stored token text is parsed into TokenData and written back indented. Any
                ' option outside 0 to 6 leaves the box empty.
                Dim objTK = JsonConvert.DeserializeObject(Of TokenData)(mStrTokenJSONResponse)
                Dim strTokenJSON As String = JsonConvert.SerializeObject(objTK, Formatting.Indented).ToString
                TxbJSON.Text = strTokenJSON
                TxbJSON.DeselectAll()
            Case 6
                TxbJSON.Text = mStrCatEmpJSON
                TxbJSON.DeselectAll()
        End Select
    End Sub

    ''' <summary>
    ''' Clears the selection after each text change so loaded text does not appear highlighted.
    ''' </summary>
    Private Sub TxbJSON_TextChanged(sender As Object, e As EventArgs) Handles TxbJSON.TextChanged
        TxbJSON.DeselectAll()
    End Sub
#End Region
End Class
