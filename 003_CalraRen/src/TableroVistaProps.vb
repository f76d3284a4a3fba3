''' <summary>
''' Char codes for grid cells. "1"c is both CUADRO_DOBLE_HORIZONTAL and CUADRO_OCUPADO, and "0"c is
''' both CUADRO_SENCILLO and CUADRO_DESOCUPADO, so only context tells them apart.
''' </summary>
Public Class TableroVistaProps
    Public Const CUADRO_SENCILLO As Char = "0"c
    Public Const CUADRO_DOBLE_HORIZONTAL As Char = "1"c
    Public Const CUADRO_DOBLE_VERTICAL As Char = "2"c
    Public Const CUADRO_DOBLE As Char = "3"c

    Public Const CUADRO_OCUPADO As Char = "1"c
    Public Const CUADRO_DESOCUPADO As Char = "0"c

    Public Const CUADRO_EXTENSION As Char = "e"c
End Class
