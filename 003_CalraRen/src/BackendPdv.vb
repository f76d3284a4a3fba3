' Reads and updates the point-of-sale database (products, boards and their buttons, terminals,
' sale types, employees, cardex entries and accounts) and turns board button data into grid cells
' for an Android view. Each database method builds SQL text and runs it on a new SqlConnection
' inside Task.Factory.StartNew. On any exception it writes a level-3 log line built from the
' shared Vars request fields and still returns its default result: an empty or partial DataTable,
' an empty string, False or 0. GetPlu is the request entry point: it stores the caller's IP, GUID,
' URI and method in Vars before anything logs, checks the backend configuration, awaits
' GetPluAsync and serialises the table to JSON. CreateCuadro combines GetColorByNombre,
' CalculateRow, CalculateColumn and GetViewType to place and style one button, and RowToObject
' maps account rows by column position. Option Compare Text makes every String = and Select Case
' in the class ignore case.
Option Compare Text
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Partial Public Class BackendPdv
    ''' <summary>
    ''' GetPlu replaces this table at the start of every call and then stores the fetched product
    ''' rows in it.
    ''' </summary>
    Private dtPlu As DataTable = New DataTable
    Private dtTableros As DataTable = New DataTable
    Private dtItemTableros As DataTable = New DataTable
    Private dtCategorias As DataTable = New DataTable

    Private dtPrm As DataTable = New DataTable
    Private dtTerminal As DataTable = New DataTable
    Private dtTipoVenta As DataTable = New DataTable
    Private dtEmpleados As DataTable = New DataTable
    Private dtCardex As DataTable = New DataTable
    Private dtCuenta As DataTable = New DataTable

    ''' <summary>
    ''' These lookups are declared without New, so each is Nothing until some code assigns it.
    ''' </summary>
    Private idxPlu As Dictionary(Of String, DataRow)
    Private idxCategorias As Dictionary(Of String, DataRow)
    Private idxItemTableros As Dictionary(Of String, DataRow)
    Private idxCuenta As Dictionary(Of String, DataRow)
    Dim drDataRow As DataRow = Nothing

    ''' <summary>
    ''' Returns products from V_Plus. A queryType of 2 keeps one category, 3 keeps a price band
    ''' around importe, and any other value returns every row. The task always yields a DataTable;
    ''' after a logged failure it may be empty or hold only what was filled before the error.
    ''' </summary>
    Public Function GetPluAsync(queryType As Integer,
                                categoria As String,
                                importe As String,
                                Optional sort As Boolean = False) As Task(Of DataTable)
        ' The query runs inside a task from Task.Factory.StartNew, so callers must await it or
        ' read Result. The lambda opens and disposes its own connection, so no connection outlives
        ' the task.
        Return Task.Factory.StartNew(Function()
                                         Dim dt As DataTable = New DataTable
                                         ' SELECT * is followed by trimmed copies under the same
                                         ' aliases. If V_Plus already has columns with these
                                         ' names, DataAdapter.Fill keeps the first one under the
                                         ' plain name and gives the trimmed copy a numbered name,
                                         ' whose values are copied to the plain name after the fill.
                                         Dim strSql As String = "
SELECT *
      ,RTRIM([SaleDAL_DESCRIPTION]) AS SaleDAL_DESCRIPTION
      ,RTRIM([SaleDAL_PROMOTION_CODE]) AS SaleDAL_PROMOTION_CODE
  FROM [BDPdv].[dbo].[V_Plus] "

                                         ' For queryType 2 the category is matched through the
                                         ' @categoria parameter bound below; queryType 3 writes
                                         ' its numeric bounds straight into the text instead.
                                         If queryType = 2 Then
                                             strSql += " WHERE [ID_plu_cat] = @categoria"
                                         ElseIf queryType = 3 Then
                                             ' If importe is Nothing, empty or not a number in the
                                             ' current culture, Double.Parse throws, the exception
                                             ' is swallowed and the band is built around 0.
                                             Dim dbImporte As Double = 0
                                             Try
                                                 dbImporte = Double.Parse(importe)
                                             Catch ex As Exception
                                             End Try
                                             ' The band is 25% either side and strict at both
                                             ' ends. For importe "100" the filter reads [pvp] >
                                             ' 75.000 AND [pvp] < 125.000, so a price of exactly
                                             ' 75 or 125 is left out. With 0 both bounds format as
                                             ' ".000", the band is empty and no rows come back.
                                             strSql += " WHERE [pvp] > " + (dbImporte * 0.75).ToString("###.000") + " AND [pvp] < " + (dbImporte * 1.25).ToString("###.000")
                                         End If

                                         ' GetPlu always passes False, so its results are ordered
                                         ' by [orden].
                                         If sort Then
                                             strSql += " ORDER BY [ID_plu_sort]"
                                         Else
                                             strSql += " ORDER BY [orden]"
                                         End If

                                         Try
                                             Using cn As New SqlConnection(Vars.mStrBDPdvConn)
                                                 Using cmd As SqlCommand = New SqlCommand(strSql, cn)
                                                     cmd.CommandType = CommandType.Text
                                                     ' The parameter is bound on every path; when
                                                     ' queryType is not 2 the text has no placeholder for
                                                     ' it and the query ignores it. Nothing is turned
                                                     ' into an empty string so the parameter always
                                                     ' carries a value.
                                                     cmd.Parameters.AddWithValue("@categoria", If(categoria, ""))
                                                     Using da As SqlDataAdapter = New SqlDataAdapter(cmd)
                                                         ' Fill opens and closes the connection itself, which
                                                         ' is why no Open call appears here.
                                                         da.Fill(dt)
                                                     End Using
                                                 End Using
                                             End Using
                                             ' If V_Plus has no columns with these plain names,
                                             ' the trimmed copies keep the plain names and no "1"
                                             ' columns exist. The first lookup then throws, the
                                             ' catch logs it, and the table is returned as filled.
                                             For Each row As DataRow In dt.Rows
                                                 row("SaleDAL_DESCRIPTION") = row("SaleDAL_DESCRIPTION1")
                                                 row("SaleDAL_PROMOTION_CODE") = row("SaleDAL_PROMOTION_CODE1")
                                             Next
                                         Catch ex As Exception
                                             ' The prefix comes from the shared Vars fields, so it
                                             ' shows whatever request data was stored last; GetPlu
                                             ' sets them before calling here. Level 3 marks an
                                             ' error, and the exception is not rethrown.
                                             SubsFunc_Generic.WriteBackendLog(Vars.mStrGUID + " -- " + Vars.mIp + " -- " + Vars.mMethod + " -- " + Vars.mStrUri + " -- ERROR: ", 3, ex)
                                         End Try
                                         Return dt
                                     End Function)
    End Function

    ''' <summary>
    ''' Checks whether pos appears in any of the twenty MultiID columns of any Plu row. The result
    ''' is "1" when a row matches (TOP 1 caps the count at one), "0" when none does, and "" when the
    ''' query failed and was logged.
    ''' </summary>
    Public Function GetPlu_PosAsync(pos As String) As Task(Of String)
        Return Task.Factory.StartNew(Function()
                                         Dim strResp As String = ""
                                         Dim dt As DataTable = New DataTable
                                         Dim strSql As String = "
SELECT TOP 1 1
  FROM [BDPdv].[dbo].[Plu]
  WHERE MultiID_1A = @pos OR
        MultiID_1B = @pos OR
        MultiID_2A = @pos OR
        MultiID_2B = @pos OR
        MultiID_3A = @pos OR
        MultiID_3B = @pos OR
        MultiID_4A = @pos OR
        MultiID_4B = @pos OR
        MultiID_5A = @pos OR
        MultiID_5B = @pos OR
        MultiID_6A = @pos OR
        MultiID_6B = @pos OR
        MultiID_7A = @pos OR
        MultiID_7B = @pos OR
        MultiID_8A = @pos OR
        MultiID_8B = @pos OR
        MultiID_9A = @pos OR
        MultiID_9B = @pos OR
        MultiID_10A = @pos OR
        MultiID_10B = @pos
"
                                         Try
                                             Using cn As New SqlConnection(Vars.mStrBDPdvConn)
                                                 Using cmd As SqlCommand = New SqlCommand(strSql, cn)
                                                     cmd.CommandType = CommandType.Text
                                                     ' A Nothing pos is bound as an empty string, so it
                                                     ' can only match MultiID values that are themselves
                                                     ' empty.
                                                     cmd.Parameters.AddWithValue("@pos", If(pos, ""))
                                                     Using da As SqlDataAdapter = New SqlDataAdapter(cmd)
                                                         da.Fill(dt)
                                                     End Using
                                                     strResp = CStr(dt.Rows.Count)
                                                 End Using
                                             End Using
                                         Catch ex As Exception
                                             SubsFunc_Generic.WriteBackendLog(Vars.mStrGUID + " -- " + Vars.mIp + " -- " + Vars.mMethod + " -- " + Vars.mStrUri + " -- ERROR: ", 3, ex)
                                         End Try


                                         Return strResp
                                     End Function)
    End Function

    ''' <summary>
    ''' Returns every row of PdvPrm with no filter. The key is cast to INT, so the id column arrives
    ''' as Int32 in the DataTable.
    ''' </summary>
    Public Function GetParametrosGeneralesAsync() As Task(Of DataTable)
        Return Task.Factory.StartNew(Function()
                                         Dim dt As DataTable = New DataTable
                                         Dim strSql As String = "
SELECT
    CAST([PdvPrm_Cve] AS INT) AS id,
    [PdvPrm_VecPdv] AS vec_pdv,
    [PdvPrm_Version] AS softversion
FROM
    [BDPdv].[dbo].[PdvPrm]"

                                         Try
                                             Using cn As New SqlConnection(Vars.mStrBDPdvConn)
                                                 Using cmd As SqlCommand = New SqlCommand(strSql, cn)
                                                     cmd.CommandType = CommandType.Text
                                                     Using da As SqlDataAdapter = New SqlDataAdapter(cmd)
                                                         da.Fill(dt)
                                                     End Using
                                                 End Using
                                             End Using
                                         Catch ex As Exception
                                             SubsFunc_Generic.WriteBackendLog(Vars.mStrGUID + " -- " + Vars.mIp + " -- " + Vars.mMethod + " -- " + Vars.mStrUri + " -- ERROR: ", 3, ex)
                                         End Try
                                         Return dt
                                     End Function)
    End Function

    Public Function GetTerminalAsync() As Task(Of DataTable)
        Return Task.Factory.StartNew(Function()
                                         Dim dt As DataTable = New DataTable
                                         ' Every terminal row from vwPos is returned. The CASTs
                                         ' make estado, loc and tipo Int32 columns, while the
                                         ' other columns keep the view's own types.
                                         Dim strSql As String = "
SELECT [aCve] AS id
      ,[aDes] AS descripcion
      ,CAST([aSta] AS INT) AS estado
      ,[aTabIni] AS tablero_inicial
      ,[aDesTab] AS descripcion_tablero_inicial
      ,[aVec] AS vec
      ,CAST([aLoc] AS INT) AS loc
      ,[aDesLoc] AS descripcion_loc
      ,[aNomCom] AS nombre_comercio
      ,[aTabPag] AS tab_pag
      ,[aUrl] AS url
      ,[aIp] AS ip
      ,CAST([aTpo] AS INT) AS tipo
  FROM [BDPdv].[dbo].[vwPos]"

                                         Try
                                             Using cn As New SqlConnection(Vars.mStrBDPdvConn)
                                                 Using cmd As SqlCommand = New SqlCommand(strSql, cn)
                                                     cmd.CommandType = CommandType.Text
                                                     Using da As SqlDataAdapter = New SqlDataAdapter(cmd)
                                                         da.Fill(dt)
                                                     End Using
                                                 End Using
                                             End Using
                                         Catch ex As Exception
                                             SubsFunc_Generic.WriteBackendLog(Vars.mStrGUID + " -- " + Vars.mIp + " -- " + Vars.mMethod + " -- " + Vars.mStrUri + " -- ERROR: ", 3, ex)
                                         End Try
                                         Return dt
                                     End Function)

    End Function

    Public Function GetTipoVenta_GetAllAsync() As Task(Of DataTable)
        Return Task.Factory.StartNew(Function()
                                         Dim dt As DataTable = New DataTable
                                         ' RTRIM removes trailing padding from the sale type key,
                                         ' and the CASTs make tab and let Int32 columns.
                                         Dim strSql As String = "
SELECT RTRIM([PdvTpo_Cve]) as id
      ,[PdvTpo_Des] as descripcion
      ,CAST([PdvTpo_Tab] as int) as tab
      ,[PdvTpo_Img] as img
      ,CAST([PdvTpo_Let] as INT) as let
      ,[PdvTpo_Imp] as imp
      ,[PdvTpo_Nva] as nva
  FROM [BDPdv].[dbo].[PdvTpo]"

                                         Try
                                             Using cn As New SqlConnection(Vars.mStrBDPdvConn)
                                                 Using cmd As SqlCommand = New SqlCommand(strSql, cn)
                                                     cmd.CommandType = CommandType.Text
                                                     Using da As SqlDataAdapter = New SqlDataAdapter(cmd)
                                                         da.Fill(dt)
                                                     End Using
                                                 End Using
                                             End Using
                                         Catch ex As Exception
                                             SubsFunc_Generic.WriteBackendLog(Vars.mStrGUID + " -- " + Vars.mIp + " -- " + Vars.mMethod + " -- " + Vars.mStrUri + " -- ERROR: ", 3, ex)
                                         End Try
                                         Return dt
                                     End Function)

    End Function

    ''' <summary>
    ''' With an empty or omitted tableroId every board is returned; otherwise only the board whose
    ''' key equals it.
    ''' </summary>
    Public Function GetTablerosAsync(Optional tableroId As String = "") As Task(Of DataTable)
        Return Task.Factory.StartNew(Function()
                                         Dim dt As DataTable = New DataTable
                                         Dim strSql As String = "
SELECT [PdvTablero_Cve] AS id
    ,[PdvTablero_Des] AS descripcion
    ,[PdvTablero_Pos] AS pos
    ,[PdvTablero_Aspecto] AS aspecto
    ,[PdvTablero_Img] AS img
    ,[PdvTablero_Nva] AS nueva
  FROM [BDPdv].[dbo].[PdvTableros]"

                                         If String.IsNullOrEmpty(tableroId) = False Then
                                             strSql += " WHERE [PdvTablero_Cve] = @tableroId"
                                         End If

                                         Try
                                             Using cn As New SqlConnection(Vars.mStrBDPdvConn)
                                                 Using cmd As SqlCommand = New SqlCommand(strSql, cn)
                                                     cmd.CommandType = CommandType.Text
                                                     ' The parameter is bound even when no WHERE was
                                                     ' appended, and in that case the query simply does
                                                     ' not use it.
                                                     cmd.Parameters.AddWithValue("@tableroId", If(tableroId, ""))
                                                     Using da As SqlDataAdapter = New SqlDataAdapter(cmd)
                                                         da.Fill(dt)
                                                     End Using
                                                 End Using
                                             End Using
                                         Catch ex As Exception
                                             SubsFunc_Generic.WriteBackendLog(Vars.mStrGUID + " -- " + Vars.mIp + " -- " + Vars.mMethod + " -- " + Vars.mStrUri + " -- ERROR: ", 3, ex)
                                         End Try
                                         Return dt
                                     End Function)


    End Function

    ''' <summary>
    ''' Returns the buttons of one board, ordered by ID_orden. A Nothing tableroId is bound as an
    ''' empty string, so it matches only rows whose board key is empty.
    ''' </summary>
    Public Function GetItemTablerosAsync_TableroId(tableroId As String,
                                                     Optional sort As Boolean = False) As Task(Of DataTable)
        Return Task.Factory.StartNew(Function()
                                         Dim dt As DataTable = New DataTable

                                         Dim strSql As String = "
SELECT [ID_tabitem] AS id
    ,[ID_tablero] AS tablero_id
    ,[ID_tab_table] AS boton
    ,[Nom_fac_des_plu] AS plu_id
    ,[ID_tab_des] AS nombre
    ,[ID_tab_image] AS img
    ,[Tex_tab_item] AS nombre_largo
    ,[ID_tab_nomC] AS nombre_corto
    ,[ID_tab_letBla] AS letra_blanca
    ,[ID_tab_letNeg] AS letra_negrita
    ,[ID_tab_tamLet] AS tamanio_letra
    ,[CLR_tab_item] AS clr
    ,[ID_orden] AS orden
    ,[ID_tab_imagen] AS imagen
FROM [BDPdv].[dbo].[Tableros] 
    WHERE [ID_tablero] = @tableroId ORDER BY [ID_orden]"

                                         Try
                                             Using cn As New SqlConnection(Vars.mStrBDPdvConn)
                                                 Using cmd As SqlCommand = New SqlCommand(strSql, cn)
                                                     cmd.CommandType = CommandType.Text
                                                     cmd.Parameters.AddWithValue("@tableroId", If(tableroId, ""))
                                                     Using da As SqlDataAdapter = New SqlDataAdapter(cmd)
                                                         da.Fill(dt)
                                                     End Using
                                                 End Using
                                             End Using
                                         Catch ex As Exception
                                             SubsFunc_Generic.WriteBackendLog(Vars.mStrGUID + " -- " + Vars.mIp + " -- " + Vars.mMethod + " -- " + Vars.mStrUri + " -- ERROR: ", 3, ex)
                                         End Try
                                         Return dt
                                     End Function)
    End Function

    ''' <summary>
    ''' Builds the layout cell for one button. The boton number sets the grid position through
    ''' CalculateRow and CalculateColumn, tipo sets the cell size, and itemAspecto decides the fill
    ''' (colour or image), the text style and the view type.
    ''' </summary>
    Public Function CreateCuadro(boton As Integer, itemAspecto As ItemTableroVista, Optional tipo As Integer = 0) As ItemTableroVistaAndroid
        Dim itemTablero As New ItemTableroVistaAndroid
        Dim rowSpan As Integer
        Dim columnSpan As Integer
        Dim rowWeight As Decimal
        Dim columnWeight As Decimal
        Dim viewType As Integer
        Dim letraBlanca As Boolean
        Dim letraNegrita As Boolean
        Dim tamanioLetra As Integer
        Dim color As String = Nothing

        ' Spans and weights are equal for each size. A tipo of 1 is one row by two columns (row
        ' weight 1, column weight 2), 2 is two rows by one column, and 3 is a 2 by 2 block.
        Select Case tipo
            Case 0
                rowSpan = 1
                columnSpan = 1
                rowWeight = 1
                columnWeight = 1
            Case 1
                rowSpan = 1
                columnSpan = 2
                rowWeight = 1
                columnWeight = 2
            Case 2
                rowSpan = 2
                columnSpan = 1
                rowWeight = 2
                columnWeight = 1
            Case 3
                rowSpan = 2
                columnSpan = 2
                rowWeight = 2
                columnWeight = 2
            ' An unknown tipo returns the default ItemTableroVistaAndroid created above, before
            ' itemAspecto is read or changed.
            Case Else
                Return itemTablero
        End Select

        ' With no img the colour stays Nothing and imagen keeps its value; GetViewType then
        ' returns 5.
        If Not String.IsNullOrEmpty(itemAspecto.img) Then
            ' The lookup is case-insensitive under Option Compare Text, so "azul claro" yields the
            ' same hex value as "Azul claro".
            Dim resColor As String = GetColorByNombre(itemAspecto.img)

            If resColor = Nothing Then
                color = itemAspecto.img
                ' When img is not a colour name, it is taken as a path. Everything up to and
                ' including "Pdv\" is dropped and backslashes become slashes. For example,
                ' "D:\Img\Pdv\Bebidas\cafe.png" becomes "Bebidas/cafe.png". If "Pdv\" is absent,
                ' the text is kept whole.
                If color.IndexOf("Pdv\", StringComparison.InvariantCultureIgnoreCase) >= 0 Then color = color.Substring(color.IndexOf("Pdv\", StringComparison.InvariantCultureIgnoreCase) + 4)
                color = color.Replace("\", "/")
            ElseIf resColor = "SinColor" Then
                ' "Sin color" clears the fill and marks the cell as not an image, so GetViewType
                ' below picks 2 or 4 rather than 1 or 3.
                color = ""
                itemAspecto.imagen = False
            Else
                ' A named colour sends its hex string (for example "Rojo" gives "#ff0000") and
                ' also marks the cell as not an image.
                color = resColor
                itemAspecto.imagen = False
            End If
        End If

        ' boton is an Integer but CalculateRow takes a String, so it is converted implicitly and
        ' parsed back inside. For boton 23 the cell is row 2, column 2.
        Dim row = CalculateRow(boton)
        Dim column = CalculateColumn(boton)
        Dim hasItem As Boolean
        ' has_item only records whether a product id is attached; an empty or Nothing plu_id makes
        ' the button a cell with no product.
        If String.IsNullOrEmpty(itemAspecto.plu_id) Then
            hasItem = False
        Else
            hasItem = True
        End If

        tamanioLetra = itemAspecto.tamanio_letra
        ' GetViewType must run after the colour branch above, because that branch may have set
        ' imagen to False.
        viewType = GetViewType(itemAspecto)

        ' Only a value equal to "1" turns the flag on; "0", Nothing or any other value leaves it
        ' off. The bold flag below follows the same rule.
        If itemAspecto.letra_blanca = "1" Then
            letraBlanca = True
        Else
            letraBlanca = False
        End If

        If itemAspecto.letra_negrita = "1" Then
            letraNegrita = True
        Else
            letraNegrita = False
        End If

        ' This replaces the default object created at the top, which is returned unchanged only
        ' for an unknown tipo.
        itemTablero = New ItemTableroVistaAndroid() With {
            .row_span = rowSpan,
            .column_span = columnSpan,
            .row = row,
            .column = column,
            .color_image = color,
            .has_item = hasItem,
            .column_weight = columnWeight,
            .row_weight = rowWeight,
            .item_aspecto = itemAspecto,
            .letra_blanca = letraBlanca,
            .letra_negrita = letraNegrita,
            .tamanio_letra = tamanioLetra,
            .view_type = viewType
        }

        Return itemTablero
    End Function

    ''' <summary>
    ''' Maps the colour names used as a button fill to hex strings. "Sin color" returns the marker
    ''' "SinColor". Any other text, including Nothing, returns Nothing, which CreateCuadro reads as
    ''' an image path.
    ''' </summary>
    Public Function GetColorByNombre(nombre As String) As String
        Const colorAmarillo As String = "#ffff00"
        Const colorAmarilloClaro As String = "#ffffe0"
        Const colorAzul As String = "#0000ff"
        Const colorAzulClaro As String = "#add8e6"
        Const colorBlanco As String = "#ffffff"
        Const colorCafe As String = "#a52a2a"
        Const colorCafeClaro As String = "#d2b48c"
        Const colorCyan As String = "#00ffff"
        Const colorGris As String = "#808080"
        Const colorGrisClaro As String = "#d3d3d3"
        Const colorMagenta As String = "#ff00ff"
        Const colorMorado As String = "#800080"
        Const colorMoradoClaro As String = "#9370db"
        Const colorNaranja As String = "#ffa600"
        Const colorNegro As String = "#000000"
        Const colorRojo As String = "#ff0000"
        Const colorRosa As String = "#ffc0cb"
        Const colorRosaClaro As String = "#ffb6c1"
        Const colorVerde As String = "#008000"
        Const colorVerdeClaro As String = "#90ee90"
        Const colorVioleta As String = "#ee82ee"

        ' Matching follows Option Compare Text, so case does not matter, but spacing and accents
        ' must match; "Cafe" without the accent returns Nothing.
        Select Case nombre
            Case "Amarillo"
                Return colorAmarillo
            Case "Amarillo claro"
                Return colorAmarilloClaro
            Case "Azul"
                Return colorAzul
            Case "Azul claro"
                Return colorAzulClaro
            Case "Blanco"
                Return colorBlanco
            Case "Café"
                Return colorCafe
            Case "Café claro"
                Return colorCafeClaro
            Case "Cyan"
                Return colorCyan
            Case "Gris"
                Return colorGris
            Case "Gris claro"
                Return colorGrisClaro
            Case "Magenta"
                Return colorMagenta
            Case "Morado"
                Return colorMorado
            Case "Morado claro"
                Return colorMoradoClaro
            Case "Naranja"
                Return colorNaranja
            Case "Negro"
                Return colorNegro
            Case "Rojo"
                Return colorRojo
            Case "Rosa"
                Return colorRosa
            Case "Rosa claro"
                Return colorRosaClaro
            Case "Verde"
                Return colorVerde
            Case "Verde claro"
                Return colorVerdeClaro
            Case "Violeta"
                Return colorVioleta
            Case "Sin color"
                Return "SinColor"
            Case Else
                Return Nothing
        End Select
    End Function

    ''' <summary>
    ''' Gives the zero-based row from the last digit of the button number. Digits 1 to 9 give rows 0
    ''' to 8, and 0 gives row 9. For boton 57 the digit is 7 and the row is 6; for boton 40 the row
    ''' is 9.
    ''' </summary>
    Public Function CalculateRow(boton As String) As Integer
        ' boton must be numeric text. CDbl throws on anything else, and nothing in this method
        ' catches it.
        Dim digitoUnidades = CInt(CDbl(boton) Mod 10)

        If digitoUnidades = 0 Then
            Return 9
        End If

        Return digitoUnidades - 1
    End Function

    ''' <summary>
    ''' Gives the zero-based column in blocks of ten: 1-10 is column 0, up to 41-50 as column 4.
    ''' Then 51-100 repeats columns 0 to 4, so buttons 7 and 57 both land on row 6, column 0.
    ''' Numbers outside 1-100 give -1.
    ''' </summary>
    Public Function CalculateColumn(boton As Integer) As Integer
        Select Case boton
            Case 1 To 10
                Return 0
            Case 11 To 20
                Return 1
            Case 21 To 30
                Return 2
            Case 31 To 40
                Return 3
            Case 41 To 50
                Return 4
            Case 51 To 60
                Return 0
            Case 61 To 70
                Return 1
            Case 71 To 80
                Return 2
            Case 81 To 90
                Return 3
            Case 91 To 100
                Return 4
            Case Else
                Return -1
        End Select
    End Function

    ''' <summary>
    ''' Chooses the view type from whether img is set, whether nombre is set, and the imagen flag.
    ''' With img and nombre, 1 means image and 2 means colour; with img but no nombre, 3 means image
    ''' and 4 means colour. No img gives 5, and a Nothing item gives 6.
    ''' </summary>
    Public Function GetViewType(itemTablero As ItemTableroVista) As Integer
        If IsNothing(itemTablero) Then
            Return 6
        End If


        If Not String.IsNullOrEmpty(itemTablero.img) Then
            If Not String.IsNullOrEmpty(itemTablero.nombre) Then
                ' CreateCuadro sets imagen to False for every colour name and for "Sin color", so
                ' those cells can only come out as 2 or 4.
                If itemTablero.imagen Then
                    Return 1
                Else
                    Return 2
                End If
            Else
                If itemTablero.imagen Then
                    Return 3
                Else
                    Return 4
                End If
            End If
        Else
            ' When img is empty, both nombre and imagen are ignored.
            Return 5
        End If
    End Function

    ''' <summary>
    ''' Returns all employees, or only the one whose cveMesero equals empleado when empleado is not
    ''' empty.
    ''' </summary>
    Public Function GetEmpleadosAsync(Optional empleado As String = "") As Task(Of DataTable)
        Return Task.Factory.StartNew(Function()
                                         Dim dt As DataTable = New DataTable
                                         Dim strSql As String = "
SELECT [cveMesero] AS id
  ,[cvePlantilla] AS num_empleado
  ,[nombre] AS nombre
  ,[rfc] AS rfc
  ,[calleNumero] AS calle_numero
  ,[colonia] AS colonia
  ,[codigoPostal] AS codigo_postal
  ,[municipioDlegacion] AS municipio_delegacion
  ,[curp] AS curp
  ,[fechaIngreso] AS fecha_ingreso
  ,[fechaBaja] AS fecha_baja
  ,[motivoBaja] AS motivo_baja
  ,[operandoLunes] AS operando_lunes
  ,[operandoMartes] AS operando_martes
  ,[operandoMiercoles] AS operando_miercoles
  ,[operandoJueves] AS operando_jueves
  ,[operandoViernes] AS operando_viernes
  ,[operandoSabado] AS operando_sabado
  ,[operandoDomingo] AS operando_domingo
  ,[puesto] AS puesto
  ,CAST([status] AS INT) AS status
  ,[password] AS password
  ,[proveedor] AS proveedor
  FROM [BDPdv].[dbo].[Empleados]"

                                         If String.IsNullOrEmpty(empleado) = False Then
                                             strSql += " WHERE [cveMesero] = @empleado"
                                         End If

                                         Try
                                             Using cn As New SqlConnection(Vars.mStrBDPdvConn)
                                                 Using cmd As SqlCommand = New SqlCommand(strSql, cn)
                                                     cmd.CommandType = CommandType.Text
                                                     cmd.Parameters.AddWithValue("@empleado", If(empleado, ""))
                                                     Using da As SqlDataAdapter = New SqlDataAdapter(cmd)
                                                         da.Fill(dt)
                                                     End Using
                                                 End Using
                                             End Using
                                         Catch ex As Exception
                                             SubsFunc_Generic.WriteBackendLog(Vars.mStrGUID + " -- " + Vars.mIp + " -- " + Vars.mMethod + " -- " + Vars.mStrUri + " -- ERROR: ", 3, ex)
                                         End Try
                                         Return dt
                                     End Function)
    End Function

    ''' <summary>
    ''' Sets one employee's status. It returns True once the UPDATE has run without an exception,
    ''' even if no row matched empleado; False means a failure was logged.
    ''' </summary>
    Public Function SetEmpleadoStatusAsync(empleado As String, status As Integer) As Task(Of Boolean)
        Return Task.Factory.StartNew(Function()
                                         Dim resp As Boolean = False
                                         ' status is an Integer and is written into the text as
                                         ' quoted digits; status 2 gives SET [status] = '2'.
                                         Dim strSql As String = "
UPDATE [BDPdv].[dbo].[Empleados] SET [status] = '" & status & "' WHERE [cveMesero] = @empleado"
                                         Try
                                             Using cn As New SqlConnection(Vars.mStrBDPdvConn)
                                                 Using cmd As SqlCommand = New SqlCommand(strSql, cn)
                                                     cmd.CommandType = CommandType.Text
                                                     cmd.Parameters.AddWithValue("@empleado", If(empleado, ""))
                                                     cn.Open()
                                                     cmd.ExecuteNonQuery()
                                                     resp = True
                                                     cn.Close()
                                                 End Using
                                             End Using
                                         Catch ex As Exception
                                             SubsFunc_Generic.WriteBackendLog(Vars.mStrGUID + " -- " + Vars.mIp + " -- " + Vars.mMethod + " -- " + Vars.mStrUri + " -- ERROR: ", 3, ex)
                                         End Try
                                         Return resp
                                     End Function)
    End Function

    'Una posición (mesero) puede estar bloqueada según el vector de posiciones:
    '1 = Bloqueada
    '0 = Habilitada
    Public Function PosAuth(posVec As String, pos As String) As Boolean
        ' The character at one-based position pos in posVec decides the result. With posVec
        ' "0100", pos "2" reads "1" and returns False, while pos "1" reads "0" and returns True.
        ' Any digit other than 1 allows access. A pos of 0, a pos past the end, or a non-digit
        ' character throws, and nothing here catches it.
        If CDbl(posVec.Substring(CInt(pos) - 1, 1)) = 1 Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Returns every cardex row of one account, found by joining PDvCardex to Cuentas on the
    ''' account key.
    ''' </summary>
    Public Function GetCardexCuentaIdAsync(cuentaId As Integer) As Task(Of DataTable)
        Return Task.Factory.StartNew(Function()
                                         Dim dt As DataTable = New DataTable
                                         ' These table names carry no database or schema prefix,
                                         ' so they resolve in the connection's default database
                                         ' and schema, unlike the other queries here. cuentaId is
                                         ' an Integer and is written into the text as digits.
                                         Dim strSql As String = "
SELECT CAST([PdvCardex_Cve] as int) as id
      ,[PdvCardex_Tme] as hora
      ,[PdvCardex_Fch] as fecha
      ,[PdvCardex_Vta] as pos
      ,[PdvCardex_Cta] as cuenta
      ,CAST([PdvCardex_Per] AS int) as num_personas
      ,CAST([PdvCardex_Not] AS INT) as num_notas
      ,[PdvCardex_Op] as num_empleado_abridor
      ,[PdvCardex_Des] as empleado_abridor
      ,[PdvCardex_TipoCta] as tipo_cuenta
      ,[PdvCardex_Cte] as cliente
      ,CAST([PdvCardex_Sub] as DECIMAL(16,2)) as sub
      ,CAST([PdvCardex_Iva] as DECIMAL(16,2)) as iva
      ,CAST([PdvCardex_Cre] as DECIMAL(16,2)) as cre
      ,CAST([PdvCardex_Cam] as decimal(16,2)) as cam
      ,[PDVCardex_Caja] as caja
      ,CAST([PdvCardex_Fol] as INT) as folio
      ,[PdvCardex_Loc] as locacion
      ,CAST([PdvCardex_Imp] as INT) as numero_impreso
      ,[PdvCardex_TipVxt] as tip_vxt
      ,CAST([PdvCardex_Sta] as INT) as estado
      ,[PdvCardex_Env] as env
      ,CAST([PdvCardex_Pago1] as decimal(16,2)) as pago1
      ,CAST([PdvCardex_Pago2] as decimal(16,2)) as pago2
      ,CAST([PdvCardex_Pago3] as decimal(16,2)) as pago3
      ,CAST([PdvCardex_Pago4] as decimal(16,2)) as pago4
      ,CAST([PdvCardex_Pago5] as decimal(16,2)) as pago5
      ,CAST([PdvCardex_Pago6] as decimal(16,2)) as pago6
      ,CAST([PdvCardex_Pago7] as decimal(16,2)) as pago7
      ,CAST([PdvCardex_Pago8] as decimal(16,2)) as pago8
      ,CAST([PdvCardex_Pago9] as decimal(16,2)) as pago9
  FROM [PDvCardex]
    JOIN [Cuentas] ON [PdvCardex_Id_cta] = [PdvCta_Cve]
    WHERE PdvCta_Cve = " + cuentaId.ToString()
                                         Try
                                             Using cn As New SqlConnection(Vars.mStrBDPdvConn)
                                                 Using cmd As SqlCommand = New SqlCommand(strSql, cn)
                                                     cmd.CommandType = CommandType.Text
                                                     Using da As SqlDataAdapter = New SqlDataAdapter(cmd)
                                                         da.Fill(dt)
                                                     End Using
                                                 End Using
                                             End Using
                                         Catch ex As Exception
                                             SubsFunc_Generic.WriteBackendLog(Vars.mStrGUID + " -- " + Vars.mIp + " -- " + Vars.mMethod + " -- " + Vars.mStrUri + " -- ERROR: ", 3, ex)
                                         End Try
                                         Return dt
                                     End Function)
    End Function

    ''' <summary>
    ''' Lists an employee's accounts of one type. A status of "0" (the default) applies no status
    ''' filter. Any other value filters on PdvCta_Status, and "1" also filters PdvCta_WaitUsed by
    ''' enUso. So status "1" adds both conditions, while status "2" adds only the first.
    ''' </summary>
    Public Function GetCuentaByTypeAsync(employeId As String,
                                           type As Integer,
                                           Optional status As String = "0",
                                           Optional enUso As String = "0") As Task(Of DataTable)
        Return Task.Factory.StartNew(Function()
                                         Dim dt As DataTable = New DataTable

                                         ' RowToObject reads this result by position, so
                                         ' inserting, removing or reordering a column here shifts
                                         ' every later field it maps. The Integer type is written
                                         ' into the text inside quotes, for example '3'.
                                         Dim strSql As String = "
Select [PdvCta_Cve] as id, 
       [PdvCta_Cto_Hora] as hora, 
       [PdvCta_Cto_Fecha] as fecha,
       [PdvCta_Pos] as pos, 
       [PdvCta_Cuenta] as cuenta, 
       cast([PdvCta_Num_Personas] as int) as num_personas,
       CAST([PdvCta_Num_Notas] AS INT) as num_notas, 
       [PdvCta_Empleado_Cve] as num_empleado_abridor, 
       [PdvCta_Des] as empleado_abridor,
       [PdvCta_Tipo_Cuenta] as tipo_cuenta, 
       [PdvCta_Cliente] as cliente, 
       cast([PdvCta_Sub] as DECIMAL(16,2)) as sub, 
       cast([PdvCta_Iva] as DECIMAL(16,2)) as iva, 
       CAST([PdvCta_Credito] as decimal(16,2)) as cre,
       CAST([PdvCta_Cambio] as decimal(16,2)) as cam,
       [PdvCta_Caja] as caja,
       CAST([PDVCta_Folio] as int) as folio,
       [PDVCta_Locacion] as locacion, 
       [PdvCta_FechaCta] as hrc, 
       cast([PdvCta_Status] as int) as sta, 
       cast([PdvCta_Enviado] as int) as env,
       [PdvCta_Nombre_Cuenta] as nombre_cuenta,
       CAST([PdvCta_Numero_Impreso] as INT) as numero_impreso, 
       [PdvCta_Tip_Vxt] as tipo_caja, 
       CAST([PdvCta_Status] as int) as estado_abierto, 
       [PdvCta_proveedor] as pro,
       CAST([PdvCta_Pago1] as decimal(16,2)) as pago1, 
       CAST([PdvCta_Pago2] as decimal(16,2)) as pago2, 
       CAST([PdvCta_Pago3] as decimal(16,2)) as pago3, 
       CAST([PdvCta_Pago4] as decimal(16,2)) as pago4,
       CAST([PdvCta_Pago5] as decimal(16,2)) as pago5, 
       CAST([PdvCta_Pago6] as decimal(16,2)) as pago6, 
       CAST([PdvCta_Pago7] as decimal(16,2)) as pago7, 
       CAST([PdvCta_Pago8] as decimal(16,2)) as pago8, 
       CAST([PdvCta_Pago9] as decimal(16,2)) as pago9,
       [PdvCta_Folio_TMP] as folio_txt,
       CAST([PdvCta_Dia] as int) as dia,
       CAST([PdvCta_Tipo] as int) as tipo,
       CAST([PdvCta_Hom] as int) as hom,
       [PdvCta_FWD] as fwd,
       [PdvCta_Nota] as nota,
       [PdvCta_Acumula_Efectivo] as [sta_es_efe],
       [PdvCta_NumeroProducto] as num_pro,
       CAST([PdvCta_SubTotalCal] as DECIMAL(16,2)) as sub_cal,
       CAST([PdvCta_IvaCal] as decimal(16,2)) as iva_cal,
       CAST([PdvCta_enWeb] as int) as sta_web
  From [BDPdv].[dbo].[Cuentas] 
        where
            [PdvCta_Empleado_Cve] = @employeId
        AND [PdvCta_Tipo_Cuenta] = '" + type.ToString() + "'"

                                         ' A Nothing status compares equal to an empty string
                                         ' under VB rules, not to "0". It therefore adds this
                                         ' filter, and the value bound below is "".
                                         If Not status = "0" Then
                                             strSql += " AND [PdvCta_Status] = @status"
                                         End If

                                         If status = "1" Then
                                             strSql += " AND [PdvCta_WaitUsed] = @enUso"
                                         End If

                                         Try
                                             Using cn As New SqlConnection(Vars.mStrBDPdvConn)
                                                 Using cmd As SqlCommand = New SqlCommand(strSql, cn)
                                                     cmd.CommandType = CommandType.Text
                                                     cmd.Parameters.AddWithValue("@employeId", If(employeId, ""))
                                                     ' All three parameters are bound on every call; any
                                                     ' whose condition was not appended is left unused by
                                                     ' the query.
                                                     cmd.Parameters.AddWithValue("@status", If(status, ""))
                                                     cmd.Parameters.AddWithValue("@enUso", If(enUso, ""))
                                                     Using da As SqlDataAdapter = New SqlDataAdapter(cmd)
                                                         da.Fill(dt)
                                                     End Using
                                                 End Using
                                             End Using
                                         Catch ex As Exception
                                             SubsFunc_Generic.WriteBackendLog(Vars.mStrGUID + " -- " + Vars.mIp + " -- " + Vars.mMethod + " -- " + Vars.mStrUri + " -- ERROR: ", 3, ex)
                                         End Try
                                         Return dt
                                     End Function)
    End Function

    ''' <summary>
    ''' Counts an employee's accounts: all of them when status is "0", otherwise only those with
    ''' that status. Only the row count is kept from the selected columns. The result is 0 both when
    ''' the employee has no accounts and when the query failed and was logged.
    ''' </summary>
    Public Function GetCuentaCountAllCuentasEmpleadoAsync(employeId As String,
                                                      Optional status As String = "0") As Task(Of Integer)
        Return Task.Factory.StartNew(Function()
                                         Dim dt As DataTable = New DataTable
                                         Dim resp As Integer = 0

                                         Dim strSql As String = "
SELECT [PdvCta_Cve] AS id
  ,CAST([PDVCta_Num_Cta] AS INT) AS epc
  ,CAST([PDVCta_Per] AS INT) AS personas
  ,[PDVCta_FechaCta] AS hrc
  ,[PDVCta_Nota] AS nota
  ,[PDVCta_Cliente] AS cliente
  ,CAST([PDVCta_Importe] AS DECIMAL(16,2)) AS total
  ,[PDVCta_Locacion] AS ubic
  ,[PdvCta_Caja] AS caja
  ,CAST([PdvCta_Status] AS INT) AS env 
  ,CAST([PdvCta_WaitUsed] AS INT) AS ocupada
  FROM [BDPdv].[dbo].[Cuentas]
    WHERE [PdvCta_Empleado_Cve] = @employeId"

                                         If Not status = "0" Then
                                             strSql += " AND [PdvCta_Status] = @status"
                                         End If

                                         Try
                                             Using cn As New SqlConnection(Vars.mStrBDPdvConn)
                                                 Using cmd As SqlCommand = New SqlCommand(strSql, cn)
                                                     cmd.CommandType = CommandType.Text
                                                     cmd.Parameters.AddWithValue("@employeId", If(employeId, ""))
                                                     cmd.Parameters.AddWithValue("@status", If(status, ""))
                                                     Using da As SqlDataAdapter = New SqlDataAdapter(cmd)
                                                         Dim dt1 As DataTable = New DataTable
                                                         da.Fill(dt1)
                                                         resp = dt1.Rows.Count()
                                                     End Using
                                                 End Using
                                             End Using
                                         Catch ex As Exception
                                             SubsFunc_Generic.WriteBackendLog(Vars.mStrGUID + " -- " + Vars.mIp + " -- " + Vars.mMethod + " -- " + Vars.mStrUri + " -- ERROR: ", 3, ex)
                                         End Try
                                         Return resp
                                     End Function)
    End Function

    ''' <summary>
    ''' The column positions read here must match the SELECT order in GetCuentaByType. Column 8
    ''' (empleado_abridor) is never read, because obj1 supplies the EmpleadoVista instead. Any read
    ''' that fails is logged, and the method returns Nothing. This covers a DBNull in an Integer or
    ''' Decimal column, a type mismatch, or an obj1 that is not an EmpleadoVista. Only type 1 builds
    ''' an object; every other type returns Nothing.
    ''' </summary>
    Public Function RowToObject(row As DataRow, type As Integer, Optional obj1 As Object = Nothing) As Object
        Try
            If type = 1 Then
                Return New CuentaVista With {
                .id = row.Field(Of Integer)(0),
                .hora = row.Field(Of String)(1),
                .fecha = row.Field(Of String)(2),
                .pos = row.Field(Of String)(3),
                .cuenta = row.Field(Of String)(4),
                .num_personas = row.Field(Of Integer)(5),
                .num_notas = row.Field(Of Integer)(6),
                .empleado_abridor_num = row.Field(Of String)(7),
                .empleado_abridor = CType(obj1, EmpleadoVista),
                .tipo_cuenta = row.Field(Of String)(9),
                .cliente = row.Field(Of String)(10),
                .sub = row.Field(Of Decimal)(11),
                .iva = row.Field(Of Decimal)(12),
                .cre = row.Field(Of Decimal)(13),
                .cam = row.Field(Of Decimal)(14),
                .caja = row.Field(Of String)(15),
                .folio = row.Field(Of Integer)(16),
                .locacion = row.Field(Of String)(17),
                .hrc = row.Field(Of String)(18),
                .sta = row.Field(Of String)(19),
                .env = row.Field(Of Integer)(20),
                .nombre_cuenta = row.Field(Of String)(21),
                .numero_impreso = row.Field(Of Integer)(22),
                .tip_vxt = row.Field(Of String)(23),
                .estado_abierto = row.Field(Of String)(24),
                .pro = row.Field(Of String)(25),
                .pago1 = row.Field(Of Decimal)(26),
                .pago2 = row.Field(Of Decimal)(27),
                .pago3 = row.Field(Of Decimal)(28),
                .pago4 = row.Field(Of Decimal)(29),
                .pago5 = row.Field(Of Decimal)(30),
                .pago6 = row.Field(Of Decimal)(31),
                .pago7 = row.Field(Of Decimal)(32),
                .pago8 = row.Field(Of Decimal)(33),
                .pago9 = row.Field(Of Decimal)(34),
                .folio_txt = row.Field(Of String)(35),
                .dia = row.Field(Of Integer)(36),
                .tipo = row.Field(Of Integer)(37),
                .hom = row.Field(Of Integer)(38),
                .fwd = row.Field(Of String)(39),
                .nota = row.Field(Of String)(40),
                .sta_es_efe = row.Field(Of String)(41),
                .num_pro = row.Field(Of String)(42),
                .sub_cal = row.Field(Of Decimal)(43),
                .iva_cal = row.Field(Of Decimal)(44),
                .sta_web = row.Field(Of Integer)(45)
            }
            End If

            Return Nothing
        Catch ex As Exception
            SubsFunc_Generic.WriteBackendLog(Vars.mStrGUID + " - - " + Vars.mIp + " -- " + Vars.mMethod + " -- " + Vars.mStrUri + " -- ERROR RowToObject ", 3, ex)
        End Try

        ' Reached only after the catch block has logged a failed read.
        Return Nothing
    End Function
    ''' <summary>
    ''' Sets PdvCta_Status on one account. The UPDATE runs through DataAdapter.Fill, which opens the
    ''' connection, executes the command and closes it again. An UPDATE returns no result set, so
    ''' the table handed back has no rows whether zero or several rows changed, and also after a
    ''' logged failure.
    ''' </summary>
    Public Function CambiarStatusAsync(cuentaId As String, status As String) As Task(Of DataTable)
        Return Task.Factory.StartNew(Function()
                                         Dim dt = New DataTable

                                         Dim strSql = "
 Update  [BDPdv].[dbo].[Cuentas] set [PdvCta_Status] = @status  
 where [PdvCta_Cve] = @cuentaId"

                                         Try
                                             Using cn As New SqlConnection(Vars.mStrBDPdvConn)
                                                 Using cmd As SqlCommand = New SqlCommand(strSql, cn)
                                                     cmd.CommandType = CommandType.Text
                                                     cmd.Parameters.AddWithValue("@status", If(status, ""))
                                                     cmd.Parameters.AddWithValue("@cuentaId", If(cuentaId, ""))
                                                     Using da As SqlDataAdapter = New SqlDataAdapter(cmd)
                                                         da.Fill(dt)
                                                     End Using
                                                 End Using
                                             End Using
                                         Catch ex As Exception
                                             SubsFunc_Generic.WriteBackendLog(Vars.mStrGUID + " -- " + Vars.mIp + " -- " + Vars.mMethod + " -- " + Vars.mStrUri + " -- ERROR: ", 3, ex)
                                         End Try
                                         Return dt
                                     End Function)


    End Function

    'Se usa para renombrar la cuenta (mesa con cliente asignado) y para lo que se muestra en su casilla en la pantalla de cuentas
    Public Function PutCuentaCuentaIdAsync(cuentaId As String, name As String) As Task(Of DataTable)
        ' Writes name into PDVCta_Cliente of one account, using the same Fill-based execution as
        ' CambiarStatusAsync. The returned table has no rows and does not show whether a row
        ' changed. A Nothing name is stored as an empty string.
        Return Task.Factory.StartNew(Function()
                                         Dim dt As DataTable = New DataTable
                                         Dim strSql As String = "
UPDATE [BDPdv].[dbo].[Cuentas] SET [PDVCta_Cliente] = @name WHERE [PdvCta_Cve] = @cuentaId"

                                         Try
                                             Using cn As New SqlConnection(Vars.mStrBDPdvConn)
                                                 Using cmd As SqlCommand = New SqlCommand(strSql, cn)
                                                     cmd.CommandType = CommandType.Text
                                                     cmd.Parameters.AddWithValue("@name", If(name, ""))
                                                     cmd.Parameters.AddWithValue("@cuentaId", If(cuentaId, ""))
                                                     Using da As SqlDataAdapter = New SqlDataAdapter(cmd)
                                                         da.Fill(dt)
                                                     End Using
                                                 End Using
                                             End Using
                                         Catch ex As Exception
                                             SubsFunc_Generic.WriteBackendLog(Vars.mStrGUID + " -- " + Vars.mIp + " -- " + Vars.mMethod + " -- " + Vars.mStrUri + " -- ERROR: ", 3, ex)
                                         End Try
                                         Return dt
                                     End Function)
    End Function

    ''' <summary>
    ''' Request entry point for the product list. It records the request context, checks the
    ''' configuration, fetches with GetPluAsync and returns the rows as indented JSON. An empty
    ''' string means the configuration check failed or an exception was logged; an empty product
    ''' list gives "[]".
    ''' </summary>
    Public Async Function GetPlu(queryType As Integer,
                                 stip As String,
                                 stguid As String,
                                 uri As String,
                                 method As String,
                                 Optional categoria As String = "",
                                 Optional importe As String = "") As Task(Of String)
        ' These shared Vars fields feed every log line written in this class, so they are set
        ' before any work that might log.
        Vars.mIp = stip
        Vars.mStrGUID = stguid
        Vars.mStrUri = uri
        Vars.mMethod = method
        ' Resetting the field first means a failed configuration check leaves it empty instead of
        ' holding the previous request's rows.
        dtPlu = New DataTable
        Dim strResp As String = String.Empty

        Try
            ' When the configuration read reports failure, nothing is queried and the empty string
            ' is returned, with no log line written here.
            If Not SubsFunc_Generic.ReadBackEndCFGJSONFILE(False) Then
                Return strResp
            End If

            ' ContinueWith(Function(task) task) wraps the query task in another task whose result
            ' is the query task itself. Await returns that inner task, already finished, so Result
            ' hands back the DataTable without blocking. The outcome is the same as awaiting
            ' GetPluAsync directly, which never throws because it catches internally.
            dtPlu = Await GetPluAsync(queryType, categoria, importe, False).ContinueWith(Function(task As Task(Of DataTable)) task).Result
            ' Newtonsoft serialises a DataTable as a JSON array with one object per row, keyed by
            ' column name; the trailing ToString returns the same string.
            strResp = JsonConvert.SerializeObject(dtPlu, Formatting.Indented).ToString()
            ' Level 0 records the success under the same request prefix as the error lines, so
            ' both can be matched by GUID.
            SubsFunc_Generic.WriteBackendLog(Vars.mStrGUID + " -- " + Vars.mIp + " -- " + Vars.mMethod + " -- " + Vars.mStrUri + " -- OK.", 0, Nothing)
        Catch ex As Exception
            SubsFunc_Generic.WriteBackendLog(Vars.mStrGUID + " -- " + Vars.mIp + " -- " + Vars.mMethod + " -- " + Vars.mStrUri + " -- ERROR: ", 3, ex)
        End Try

        Return strResp
    End Function

End Class
