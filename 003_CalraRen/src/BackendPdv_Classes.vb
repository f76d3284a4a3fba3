' Serves two backend requests and returns each result as a JSON string: a board (tablero) layout
' for an Android client, and the employee list. Both methods first store the caller's IP, request
' GUID, URI and method in the shared Vars fields, which later feed the log lines and the error
' details. Both then check the backend configuration with ReadBackEndCFGJSONFILE before loading
' any data. The board method loads the PLU, board-item and board tables into class-level
' DataTables, indexes them, merges each item with its PLU row, and filters the buttons by page and
' layout before serializing them. Failures are logged at level 3 and returned as an error JSON
' object or an empty string.
Imports Newtonsoft.Json

Partial Public Class BackendPdv


    ''' <summary>
    ''' Returns a JSON array with the board's buttons for one page. On configuration, lookup or
    ''' processing failure it returns a JSON object with timestamp, message, details and error
    ''' fields instead. The tab argument selects the page: 1 means buttons 1 to 50, and any other
    ''' value means buttons 51 to 100.
    ''' </summary>
    Async Function GetTableros_Android_TableroId(ByVal tableroId As String, ByVal tab As Integer, ByVal stip As String, ByVal stguid As String, ByVal uri As String, ByVal method As String) As Task(Of String)

        'CERO.- Inicializar variables
        Vars.mIp = stip
        Vars.mStrGUID = stguid
        Vars.mStrUri = uri
        Vars.mMethod = method

        ' The class-level tables are replaced on every call, so rows loaded by an earlier request
        ' are never reused.
        dtItemTableros = New DataTable
        dtPlu = New DataTable
        dtTableros = New DataTable

        Dim tableros_fire As New List(Of ItemTableroVistaAndroid)
        Dim Itemtableros As New List(Of ItemTableroVista)
        Dim tablits As New List(Of TableroVista)

        Dim fechaHora As DateTime = DateTime.Now
        ' This is the default response, returned unchanged when the requested id matches no board
        ' row.
        Dim ssJson As String = JsonConvert.SerializeObject(New With {.timestamp = fechaHora.ToString("yyyy-MM-dd HH:mm:ss"),
                      .message = "El tablero solicitado no fue encontrado",
                      .details = "uri=" & Vars.mStrUri & ";" & "client=" & Vars.mIp.Trim(), .[error] = "Not Found"}
                                                   )

        Try

            'UNO.- Verifica que los parametros del servidor esten accesibles
            If Not ReadBackEndCFGJSONFILE(False) Then
                fechaHora = DateTime.Now
                ssJson = JsonConvert.SerializeObject(New With {.timestamp = fechaHora.ToString("yyyy-MM-dd HH:mm:ss"),
                      .message = "Could not open JPA EntityManager",
                      .details = "uri=" & Vars.mStrUri & ";" & "client=" & Vars.mIp.Trim(), .[error] = "Not Found"}
                                                   )

                Return ssJson
            End If

            'DOS.-Busca el tablero solicitado aplicando el filtro establecido
            tableroId = CInt(tableroId).ToString.PadLeft(3, "0"c)
            'Pre carga la tabla de plus para agilizar la carga
            dtPlu = Await GetPluAsync(0, "", "", True).ContinueWith(Function(task) task).Result
            dtItemTableros = Await GetItemTablerosAsync_TableroId(tableroId, True).ContinueWith(Function(task) task).Result
            dtTableros = Await GetTablerosAsync(tableroId).ContinueWith(Function(task) task).Result

            ' BuildIndex keys on column 0. idxPlu is then searched with each item's plu_id, so
            ' column 0 of the PLU table must hold the same id text.
            idxPlu = BuildIndex(dtPlu, 0)
            idxItemTableros = BuildIndex(dtItemTableros, 0)

            'TRES-Copiar a estructura de DATOS
            Itemtableros.Clear()
            tablits.Clear()


            ' Only the first board row is used afterwards, for its config and aspect strings.
            For Each row As DataRow In dtTableros.Rows
                Dim reg As New TableroVista With {.id = row.Field(Of String)(0), .descripcion = row.Field(Of String)(1), .cuadro_config = row.Field(Of String)(2), .cuadro_aspecto = row.Field(Of String)(3)}
                tablits.Add(reg)
            Next

            For Each row As DataRow In dtItemTableros.Rows
                Dim reg As New ItemTableroVista
                With reg
                    Dim regPlu As New PLUVista

                    ' Columns 11 and 12 of the item row are not read. categoria_plu is always
                    ' Nothing, and plu_vista is set below depending on the PLU lookup.
                    reg = New ItemTableroVista With {.id = row.Field(Of String)(0), .tablero_id = row.Field(Of String)(1), .boton = row.Field(Of String)(2), .plu_id = row.Field(Of String)(3), .nombre = row.Field(Of String)(4), .img = row.Field(Of String)(5), .nombre_largo = row.Field(Of String)(6), .nombre_corto = row.Field(Of String)(7), .letra_blanca = row.Field(Of Integer)(8), .letra_negrita = row.Field(Of Integer)(9), .tamanio_letra = row.Field(Of Integer)(10), .plu_vista = regPlu, .categoria_plu = Nothing, .imagen = row.Field(Of Boolean)(13)}


                    ' An item with a null plu_id, or with an id missing from the PLU table, is
                    ' still kept, with plu_vista set to Nothing.
                    If Not IsDBNull(row.Item("plu_id")) Then

                        ' drDataRow is declared outside this method and receives the matched PLU
                        ' row.
                        If idxPlu.TryGetValue(CStr(row.Item("plu_id")), drDataRow) Then

                            '.id, .nombre_largo, .nombre_corto, .precio1, .precio2, .precio3, .precio4, .precio5, .precio6, .precio7, .precio8, .precio9, .tabla_iva, tabla_sig
                            '0    1             2              3        4        5        6        7        8        9       10      11       12          13     

                            If IsDBNull(drDataRow(0)) Then
                                regPlu.id = Nothing
                            Else
                                regPlu.id = CStr(drDataRow(0))
                            End If

                            If IsDBNull(drDataRow(1)) Then
                                regPlu.nombre_largo = Nothing
                            Else
                                regPlu.nombre_largo = CStr(drDataRow(1))
                            End If

                            If IsDBNull(drDataRow(2)) Then
                                regPlu.nombre_corto = Nothing
                            Else
                                regPlu.nombre_corto = CStr(drDataRow(2))
                            End If

                            If IsDBNull(drDataRow(3)) Then
                                regPlu.precio1 = 0
                            Else
                                regPlu.precio1 = CDec(drDataRow(3))
                            End If

                            If IsDBNull(drDataRow(4)) Then
                                regPlu.precio2 = 0
                            Else
                                regPlu.precio2 = CDec(drDataRow(4))
                            End If

                            If IsDBNull(drDataRow(5)) Then
                                regPlu.precio3 = 0
                            Else
                                regPlu.precio3 = CDec(drDataRow(5))
                            End If

                            If IsDBNull(drDataRow(6)) Then
                                regPlu.precio4 = 0
                            Else
                                regPlu.precio4 = CDec(drDataRow(6))
                            End If

                            If IsDBNull(drDataRow(7)) Then
                                regPlu.precio5 = 0
                            Else
                                regPlu.precio5 = CDec(drDataRow(7))
                            End If

                            If IsDBNull(drDataRow(8)) Then
                                regPlu.precio6 = 0
                            Else
                                regPlu.precio6 = CDec(drDataRow(8))
                            End If

                            If IsDBNull(drDataRow(9)) Then
                                regPlu.precio7 = 0
                            Else
                                regPlu.precio7 = CDec(drDataRow(9))
                            End If

                            If IsDBNull(drDataRow(10)) Then
                                regPlu.precio8 = 0
                            Else
                                regPlu.precio8 = CDec(drDataRow(10))
                            End If

                            If IsDBNull(drDataRow(11)) Then
                                regPlu.precio9 = 0
                            Else
                                regPlu.precio9 = CDec(drDataRow(11))
                            End If

                            If IsDBNull(drDataRow(12)) Then
                                regPlu.tabla_iva = Nothing
                            Else
                                regPlu.tabla_iva = CStr(drDataRow(12))
                            End If

                            If IsDBNull(drDataRow(13)) Then
                                regPlu.tabla_sig = Nothing
                            Else
                                regPlu.tabla_sig = CStr(drDataRow(13))
                            End If

                            If IsDBNull(drDataRow(14)) Then
                                regPlu.vec = Nothing
                            Else
                                regPlu.vec = CStr(drDataRow(14))
                            End If

                            If IsDBNull(drDataRow(15)) Then
                                regPlu.mod = Nothing
                            Else
                                regPlu.mod = CStr(drDataRow(15))
                            End If

                            If IsDBNull(drDataRow(16)) Then
                                regPlu.can = Nothing
                            Else
                                regPlu.can = CStr(drDataRow(16))
                            End If

                            If IsDBNull(drDataRow(17)) Then
                                regPlu.txt = Nothing
                            Else
                                regPlu.txt = CStr(drDataRow(17))
                            End If

                            If IsDBNull(drDataRow(18)) Then
                                regPlu.category = False
                            Else
                                regPlu.category = CBool(drDataRow(18))
                            End If

                            reg.plu_vista = regPlu

                        Else
                            reg.plu_vista = Nothing
                        End If
                    Else
                        reg.plu_vista = Nothing
                    End If

                    Itemtableros.Add(reg)

                End With
            Next


            Dim tableroX As String = Nothing
            Dim aspectoX As String = Nothing
            ' With no board row there is no config or aspect string to read, so the default
            ' not-found JSON is returned.
            If tablits.Count > 0 Then
                tableroX = tablits(0).cuadro_config
                aspectoX = tablits(0).cuadro_aspecto
            Else
                Return ssJson
            End If


            'QUATRO.-Reupera la estructura de datos y verifica que datos debe retornar
            'en base a la configuracion de este tablero
            'Indica cual rango de items desea acceder
            Dim start As Integer
            Dim endX As Integer
            ' start is exclusive and endX is inclusive, so tab 1 accepts buttons 1 to 50 and any
            ' other tab accepts 51 to 100.
            If tab = 1 Then
                start = 0
                endX = 50
            Else
                start = 50
                endX = 100
            End If

            tableros_fire.Clear()

            ' Walks the config string one character at a time and reads the aspect string and the
            ' item list at the same index. Both must therefore be at least as long as the config
            ' string, otherwise the index error ends in the catch block's error JSON.
            For iPos As Integer = 0 To tableroX.Length - 1
                Dim spos As Char = aspectoX(iPos)
                Dim stro As Char = tableroX(iPos)
                Dim sbotonX As Integer = CInt(Itemtableros(iPos).boton)
                'boton ha dibujar dentro del rango solicitado POR FORZA
                If sbotonX > start And sbotonX <= endX Then
                    ' The aspect character picks the size passed to CreateCuadro, and each size
                    ' has its own allowed buttons. A config character of "e" drops the position.
                    ' Size 3 excludes buttons 10, 20, 30 and anything from 40 up; size 2 excludes
                    ' 10, 20, 30, 40 and 50; size 1 allows up to 40; size 0 allows any button. For
                    ' example, on tab 1, button 15 with aspect "2" becomes a size-2 cuadro, while
                    ' button 20 with aspect "2" is dropped. On any tab other than 1, only aspects
                    ' "2" and "0" can match, since "3" and "1" need buttons of 40 or less.
                    If spos = "3"c And stro <> "e"c And sbotonX <> 10 And sbotonX <> 20 And sbotonX <> 30 And sbotonX < 40 Then
                        tableros_fire.Add(CreateCuadro(sbotonX, Itemtableros(iPos), 3))
                    ElseIf spos = "2"c And stro <> "e"c And sbotonX <> 10 And sbotonX <> 20 And sbotonX <> 30 And sbotonX <> 40 And sbotonX <> 50 Then
                        tableros_fire.Add(CreateCuadro(sbotonX, Itemtableros(iPos), 2))
                    ElseIf spos = "1"c And stro <> "e"c And sbotonX <= 40 Then
                        tableros_fire.Add(CreateCuadro(sbotonX, Itemtableros(iPos), 1))
                    ElseIf spos = "0"c Then
                        If stro <> "e"c Then
                            tableros_fire.Add(CreateCuadro(sbotonX, Itemtableros(iPos), 0))
                        End If
                    End If
                End If
            Next

            ' The array keeps the order of the config string, not the order of the button numbers.
            ssJson = JsonConvert.SerializeObject(tableros_fire, Formatting.Indented).ToString

            WriteBackendLog(Vars.mStrGUID & " -- " & Vars.mIp & " -- " & Vars.mMethod & " -- " & Vars.mStrUri & " -- OK.", 0, Nothing)

        Catch ex As Exception

            WriteBackendLog(Vars.mStrGUID & " -- " & Vars.mIp & " -- " & Vars.mMethod & " -- " & Vars.mStrUri & " -- ERROR: ", 3, ex)

            ' Every exception, including a bad id conversion or a failed table load, produces this
            ' configuration message rather than the not-found one.
            fechaHora = DateTime.Now
            ssJson = JsonConvert.SerializeObject(New With {.timestamp = fechaHora.ToString("yyyy-MM-dd HH:mm:ss"),
                                                                  .message = "Could not open JPA EntityManager",
                                                                  .details = "uri=" & Vars.mStrUri & ";" & "client=" & Vars.mIp.Trim(), .[error] = "Not Found"}
                                                   )

        End Try

        Return ssJson

    End Function


    ''' <summary>
    ''' Returns the employee table as JSON, or an empty string when the configuration cannot be read
    ''' or loading fails. The empty string is the only failure signal the caller receives.
    ''' </summary>
    Async Function GetEmpleados(ByVal stip As String, ByVal stguid As String, ByVal uri As String, ByVal method As String) As Task(Of String)

        'CERO.- Inicializar variables
        Vars.mIp = stip
        Vars.mStrGUID = stguid
        Vars.mStrUri = uri
        Vars.mMethod = method

        dtEmpleados = New DataTable

        Dim plu0 As String = String.Empty

        Try

            'UNO.- Verifica que los parametros del servidor esten accesibles
            If Not ReadBackEndCFGJSONFILE(False) Then
                Return plu0
            End If

            ' Task.Run moves GetEmployee onto a thread-pool thread, and the await resumes once the
            ' table is returned.
            dtEmpleados = Await Task.Run(Function() New az().GetEmployee())

            'dos.-procesamos
            plu0 = JsonConvert.SerializeObject(dtEmpleados, Formatting.Indented).ToString
            WriteBackendLog(Vars.mStrGUID & " -- " & Vars.mIp & " -- " & Vars.mMethod & " -- " & Vars.mStrUri & " -- OK.", 0, Nothing)

        Catch ex As Exception

            ' After the error is logged, plu0 is still empty, and that empty string is what the
            ' caller receives.
            WriteBackendLog(Vars.mStrGUID & " -- " & Vars.mIp & " -- " & Vars.mMethod & " -- " & Vars.mStrUri & " -- ERROR: ", 3, ex)

        End Try

        Return plu0

    End Function

End Class
