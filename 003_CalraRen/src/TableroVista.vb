''' <summary>
''' One board (PdvTableros row): its layout string and aspect string, one character per cell.
''' </summary>
Public Class TableroVista
    Public Property id As String
    Public Property descripcion As String
    Public Property cuadro_config As String
    Public Property cuadro_aspecto As String
End Class

''' <summary>
''' One board button with the PLU it sells. letra_blanca and letra_negrita are 0 or 1 as stored.
''' </summary>
Public Class ItemTableroVista
    Public Property id As String
    Public Property tablero_id As String
    Public Property boton As String
    Public Property plu_id As String
    Public Property nombre As String
    Public Property img As String
    Public Property nombre_largo As String
    Public Property nombre_corto As String
    Public Property letra_blanca As Integer
    Public Property letra_negrita As Integer
    Public Property tamanio_letra As Integer
    Public Property plu_vista As PLUVista
    Public Property categoria_plu As PLUVista
    Public Property imagen As Boolean
End Class

''' <summary>
''' A PLU as the boards and the cardex show it, in the column order of GetPluAsync (0 id to 18
''' category).
''' </summary>
Public Class PLUVista
    Public Property id As String
    Public Property nombre_largo As String
    Public Property nombre_corto As String
    Public Property precio1 As Decimal
    Public Property precio2 As Decimal
    Public Property precio3 As Decimal
    Public Property precio4 As Decimal
    Public Property precio5 As Decimal
    Public Property precio6 As Decimal
    Public Property precio7 As Decimal
    Public Property precio8 As Decimal
    Public Property precio9 As Decimal
    Public Property tabla_iva As String
    Public Property tabla_sig As String
    Public Property vec As String
    Public Property [mod] As String
    Public Property can As String
    Public Property txt As String
    Public Property category As Boolean
End Class

''' <summary>
''' One category of the board answer: the category PLU and the buttons under it.
''' </summary>
Public Class TableroWrapper
    Public Property categoria As PLUVista
    Public Property items_tablero As List(Of ItemTableroVista)
End Class
