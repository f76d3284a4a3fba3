' Serves two point-of-sale account queries as JSON strings: the item lines (cardex) of one
' account, each with its product (PLU) record attached, and account lookups by type. Both methods
' first copy the caller's IP, GUID, URI and method name into shared Vars fields, which every
' WriteBackendLog line then reads. Each method builds a "Not Found" JSON body before doing any
' work. That body is returned when the backend config cannot be read or when an exception is
' thrown before the real result is serialized. The data is read on a worker thread through the bb
' and bc classes. Results are serialized with Vars.JSONDecimalSettings.
Imports System.ComponentModel.DataAnnotations
Imports System.Data.SQLite
Imports System.Security.Cryptography
Imports System.ServiceModel
Imports CrystalDecisions.CrystalReports.Engine
Imports System.Drawing.Imaging
Imports Newtonsoft.Json
Imports gs1
Imports Newtonsoft.Json.Linq
Imports system.Web
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Runtime.InteropServices
Imports System.Windows
Imports OtpNet

Partial Public Class BackendPdv

    ''' <summary>
    ''' Loads every PLU into an index keyed by its first column, then reads the cardex rows for the
    ''' given account. Each row becomes a CardexVista whose plu property holds the matching PLU
    ''' data.
    ''' </summary>
    Public Async Function GetCardexCuentaId(cuentaId As String, stip As String, stguid As String, uri As String, method As String) As Task(Of String)
        ' These Vars fields are shared, not per call; the log messages below read them rather than
        ' the parameters.
        Vars.mIp = stip
        Vars.mStrGUID = stguid
        Vars.mStrUri = uri
        Vars.mMethod = method

        ' dtCardex, dtPlu, idxPlu and drDataRow are class-level, so each call replaces what an
        ' earlier call left in them.
        dtCardex = New DataTable
        dtPlu = New DataTable

        Dim obPLUVista As New PLUVista
        Dim vstException As String = ""

        Dim utc As DateTime = Date.Now
        ' The timestamp is local time despite the variable name. This body stays the result unless
        ' serialization at the end of the Try succeeds.
        Dim response As String = JsonConvert.SerializeObject(New With {.timestamp = utc.ToString("yyyy-MM-dd HH:mm:ss"), .message = "Could not open JPA EntityManager", .details = "uri=" + Vars.mStrUri + ";client=" + Vars.mIp.Trim, .[error] = "Not Found"})

        Dim ListOfCardexVista As New List(Of CardexVista)

        Try
            ' False is passed straight through; a failed read is logged at level 3 and ends the
            ' call with the fallback body.
            If Not ReadBackEndCFGJSONFILE(False) Then
                WriteBackendLog(Vars.mStrGUID + " -- " + Vars.mIp + " -- " + Vars.mMethod + " -- " + Vars.mStrUri + " -- Error ReadBackEndCFGJSONFILE.", 3, Nothing)
                Return response
            End If

            ' The continuation only hands back the original task, and .Result blocks until it has
            ' run. Await then unwraps the PLU DataTable, so an error in GetPluAsync surfaces here
            ' and lands in the Catch.
            dtPlu = Await GetPluAsync(0, "", "", True).ContinueWith(Function(task) task).Result
            ' Keys come from column 0 of the PLU table, so each cardex plu_id must have the same
            ' value and type as that column for TryGetValue to find it.
            idxPlu = BuildIndex(dtPlu, 0)

            ' CInt throws on a non-numeric cuentaId, for example "abc", which sends the call to
            ' the Catch and returns the fallback body.
            dtCardex = Await Task.Run(Function() New bb With {.mintPdvEmp_Sta_ = CInt(cuentaId)}.GetCuentasByEmpleado())

            Dim obDR As DataRow

            For Each obDR In dtCardex.Rows

                ' A new empty PLUVista is made for every row. When plu_id is DBNull or has no
                ' match in the index, this empty object is what gets serialized as plu.
                obPLUVista = New PLUVista

                If Not IsDBNull(obDR("plu_id")) Then
                    ' On a match, the row is written into the class-level drDataRow. The nineteen
                    ' copies below assume the PLU table's column order: id, the two names, nine
                    ' prices, then tabla_iva to category.
                    If idxPlu.TryGetValue(obDR("plu_id"), drDataRow) Then
                        If IsDBNull(drDataRow(0)) Then
                            obPLUVista.id = Nothing
                        Else
                            obPLUVista.id = drDataRow(0)
                        End If

                        If IsDBNull(drDataRow(1)) Then
                            obPLUVista.nombre_largo = Nothing
                        Else
                            obPLUVista.nombre_largo = drDataRow(1)
                        End If

                        If IsDBNull(drDataRow(2)) Then
                            obPLUVista.nombre_corto = Nothing
                        Else
                            obPLUVista.nombre_corto = drDataRow(2)
                        End If

                        ' DBNull prices become 0 while text columns become Nothing. For example, a
                        ' PLU whose fourth price cell is DBNull serializes precio3 as 0, and a
                        ' missing short name serializes as null.
                        If IsDBNull(drDataRow(3)) Then
                            obPLUVista.precio1 = 0
                        Else
                            obPLUVista.precio1 = drDataRow(3)
                        End If

                        If IsDBNull(drDataRow(4)) Then
                            obPLUVista.precio2 = 0
                        Else
                            obPLUVista.precio2 = drDataRow(4)
                        End If

                        If IsDBNull(drDataRow(5)) Then
                            obPLUVista.precio3 = 0
                        Else
                            obPLUVista.precio3 = drDataRow(5)
                        End If

                        If IsDBNull(drDataRow(6)) Then
                            obPLUVista.precio4 = 0
                        Else
                            obPLUVista.precio4 = drDataRow(6)
                        End If

                        If IsDBNull(drDataRow(7)) Then
                            obPLUVista.precio5 = 0
                        Else
                            obPLUVista.precio5 = drDataRow(7)
                        End If

                        If IsDBNull(drDataRow(8)) Then
                            obPLUVista.precio6 = 0
                        Else
                            obPLUVista.precio6 = drDataRow(8)
                        End If

                        If IsDBNull(drDataRow(9)) Then
                            obPLUVista.precio7 = 0
                        Else
                            obPLUVista.precio7 = drDataRow(9)
                        End If

                        If IsDBNull(drDataRow(10)) Then
                            obPLUVista.precio8 = 0
                        Else
                            obPLUVista.precio8 = drDataRow(10)
                        End If

                        If IsDBNull(drDataRow(11)) Then
                            obPLUVista.precio9 = 0
                        Else
                            obPLUVista.precio9 = drDataRow(11)
                        End If

                        ' Columns 12 to 18 are copied as they come, with no conversion beyond
                        ' DBNull to Nothing.
                        If IsDBNull(drDataRow(12)) Then
                            obPLUVista.tabla_iva = Nothing
                        Else
                            obPLUVista.tabla_iva = drDataRow(12)
                        End If

                        If IsDBNull(drDataRow(13)) Then
                            obPLUVista.tabla_sig = Nothing
                        Else
                            obPLUVista.tabla_sig = drDataRow(13)
                        End If

                        If IsDBNull(drDataRow(14)) Then
                            obPLUVista.vec = Nothing
                        Else
                            obPLUVista.vec = drDataRow(14)
                        End If

                        If IsDBNull(drDataRow(15)) Then
                            obPLUVista.mod = Nothing
                        Else
                            obPLUVista.mod = drDataRow(15)
                        End If

                        If IsDBNull(drDataRow(16)) Then
                            obPLUVista.can = Nothing
                        Else
                            obPLUVista.can = drDataRow(16)
                        End If

                        If IsDBNull(drDataRow(17)) Then
                            obPLUVista.txt = Nothing
                        Else
                            obPLUVista.txt = drDataRow(17)
                        End If

                        If IsDBNull(drDataRow(18)) Then
                            obPLUVista.category = Nothing
                        Else
                            obPLUVista.category = drDataRow(18)
                        End If
                    End If
                End If

                ' Field(Of Integer/Decimal/Date) throws on DBNull, so one null in those columns
                ' aborts the whole request and the fallback body is returned. Field(Of String)
                ' yields Nothing instead. Indexes 0 to 33 must match the column order of
                ' GetCuentasByEmpleado.
                Dim dvPLUVista As New CardexVista With {
                        .id = obDR.Field(Of Integer)(0),
                        .cuenta_perteneciente = obDR.Field(Of Integer)(1),
                        .hora = obDR.Field(Of String)(2),
                        .fecha = obDR.Field(Of Date)(3).ToString("yyyy-MM-dd HH:mm:ss.f"),
                        .pos = obDR.Field(Of String)(4),
                        .cuenta_id = obDR.Field(Of String)(5),
                        .[not] = obDR.Field(Of Integer)(6),
                        .sta_env = obDR.Field(Of String)(7),
                        .can = obDR.Field(Of Decimal)(8),
                        .uni = obDR.Field(Of Decimal)(9),
                        .[sub] = obDR.Field(Of Decimal)(10),
                        .vod = obDR.Field(Of String)(11),
                        .cancelado_gerente = obDR.Field(Of String)(12),
                        .hora_cancelado = obDR.Field(Of String)(13),
                        .plu_id = obDR.Field(Of String)(14),
                        .plu = obPLUVista,
                        .iva = obDR.Field(Of Decimal)(15),
                        .abr = obDR.Field(Of String)(16),
                        .ord = obDR.Field(Of String)(17),
                        .loc = obDR.Field(Of String)(18),
                        .mca = obDR.Field(Of String)(19),
                        .reo = obDR.Field(Of String)(20),
                        .nombre_largo = obDR.Field(Of String)(21),
                        .nombre_corto = obDR.Field(Of String)(22),
                        .vod_imp = obDR.Field(Of String)(23),
                        .status_abierto = obDR.Field(Of String)(24),
                        .fwd = obDR.Field(Of String)(25),
                        .sku = obDR.Field(Of String)(26),
                        .num_vendedor = obDR.Field(Of String)(27),
                        .bono = obDR.Field(Of String)(28),
                        .sta_cort = obDR.Field(Of String)(29),
                        .tab_iva = obDR.Field(Of String)(30),
                        .sub_calc = obDR.Field(Of Decimal)(31),
                        .iva_calc = obDR.Field(Of Decimal)(32),
                        .dsc_calc = obDR.Field(Of Decimal)(33)
                    }

                ' Rows are added in the order GetCuentasByEmpleado returned them; no sorting or
                ' filtering happens here.
                ListOfCardexVista.Add(dvPLUVista)
            Next

            ' An account with no cardex rows serializes to "[]" rather than the fallback body. A
            ' response logged as "[]" therefore means no rows, not an error.
            response = JsonConvert.SerializeObject(ListOfCardexVista, Vars.JSONDecimalSettings)

            WriteBackendLog(Vars.mStrGUID + " -- " + Vars.mIp + " -- " + Vars.mMethod + " -- " + Vars.mStrUri + " -- Response: " + response, 0, Nothing)

        Catch ex As Exception
            ' Only the exception object is passed to the log; the fallback body is returned unless
            ' response was already assigned before the failure.
            WriteBackendLog(Vars.mStrGUID + " -- " + Vars.mIp + " -- " + Vars.mMethod + " -- " + Vars.mStrUri + " -- ERROR: ", 3, ex)
        End Try

        Return response
    End Function

    ''' <summary>
    ''' The result's shape depends on type. Type 3 returns one CuentaVista object or an error body.
    ''' Every other type returns the whole query result as a JSON array.
    ''' </summary>
    Public Async Function GetCuenta(employeId As String, type As Integer, stip As String, stguid As String, uri As String, method As String) As Task(Of String)
        Vars.mIp = stip
        Vars.mStrGUID = stguid
        Vars.mStrUri = uri
        Vars.mMethod = method

        dtCuenta = New DataTable

        Dim obPLUVista As New PLUVista
        Dim vstException As String = ""

        Dim utc As DateTime = Date.Now
        Dim response As String = JsonConvert.SerializeObject(New With {.timestamp = utc.ToString("yyyy-MM-dd HH:mm:ss"), .message = "Could not open JPA EntityManager", .details = "uri=" + Vars.mStrUri + ";client=" + Vars.mIp.Trim, .[error] = "Not Found"})

        Dim ListOfCardexVista As New List(Of CardexVista)

        Try
            If Not ReadBackEndCFGJSONFILE(False) Then
                WriteBackendLog(Vars.mStrGUID + " -- " + Vars.mIp + " -- " + Vars.mMethod + " -- " + Vars.mStrUri + " -- Error ReadBackEndCFGJSONFILE.", 3, Nothing)
                Return response
            End If


            ' employeId fills mstrPdvCta_Abr_, and both status filters are fixed at "0", so
            ' callers cannot choose the status values.
            dtCuenta = Await Task.Run(Function() New bc With {.mintPdvCta_Sta_ = type, .mstrPdvCta_Abr_ = employeId, .mstrPdvCta_StaAbi_ = "0", .mstrPdvCta_Sta_ = "0"}.GetCuentaByType())

            ' Type 3 is the only case that can answer with a specific "account does not exist"
            ' message.
            If (type = 3) Then

                utc = Date.Now
                ' This message replaces the generic fallback first, so it is what the caller gets
                ' when the query returns no rows or RowToObject returns Nothing.
                response = JsonConvert.SerializeObject(New With {.timestamp = utc.ToString("yyyy-MM-dd HH:mm:ss"), .message = "La cuenta en la que intenta operar no existe.",
                                                                  .details = "uri=" + Vars.mStrUri + ";client=" + Vars.mIp.Trim, .[error] = "Not Found"})


                If dtCuenta.Rows.Count > 0 Then
                    ' Only the first row is converted, even if the query returned several; the 1
                    ' and Nothing arguments select how RowToObject builds the object.
                    Dim objcuenta As CuentaVista = RowToObject(dtCuenta.Rows(0), 1, Nothing)

                    If Not IsNothing(objcuenta) Then
                        response = JsonConvert.SerializeObject(objcuenta, Vars.JSONDecimalSettings)
                    End If
                End If
            Else
                ' Json.NET writes a DataTable as an array of objects named by column, so an empty
                ' result here becomes "[]" rather than an error body.
                response = JsonConvert.SerializeObject(dtCuenta, Vars.JSONDecimalSettings)
            End If

            WriteBackendLog(Vars.mStrGUID + " -- " + Vars.mIp + " -- " + Vars.mMethod + " -- " + Vars.mStrUri + " -- Response: " + response, 0, Nothing)

        Catch ex As Exception
            WriteBackendLog(Vars.mStrGUID + " -- " + Vars.mIp + " -- " + Vars.mMethod + " -- " + Vars.mStrUri + " -- ERROR: ", 3, ex)
        End Try

        ' Exceptions are logged at level 3 in the Catch and never rethrown, so the caller always
        ' receives a string.
        Return response
    End Function

End Class
