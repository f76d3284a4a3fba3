' Loads a stored point-of-sale report for one client and branch and returns it as indented JSON.
' GetData sets the shared request fields in Vars, times PdvData and serializes its result. PdvData
' first reads the configuration and checks the date, then picks the live table for today or the
' history table for other days. It then decrypts, base64-decodes and decompresses the stored
' column into JSON. Every path returns an AllDataResponse whose status is 404, 400, 500 or 200, so
' callers always get a body.
Option Compare Text
Imports System.Data.SqlClient
Imports System.Globalization
Imports Newtonsoft.Json

Public Class PdvDataRep
    Public Async Function GetData(client As String, suc As String, fecha As String, GUID As String, ip As String, uri As String, userid As String, username As String, method As String) As Task(Of String)
        Vars.mIp = ip
        ' Builds the client_branch key with the branch padded to three digits, so client "12" and
        ' branch "5" give "12_005".
        Vars.mGC = client & "_" & suc.ToString.PadLeft(3, "0")
        Vars.mStrGUID = GUID
        ' Only the PdvData call is timed, and the time is stored on the response before it is
        ' serialized.
        Dim _timer As New Stopwatch
        _timer.Start()
        Dim als As AllDataResponse = Await PdvData(client, suc, fecha, GUID, ip)
        _timer.Stop()
        als.elapsedMilliseconds = _timer.ElapsedMilliseconds
        Dim jsonString As String = JsonConvert.SerializeObject(als, Formatting.Indented, Vars.JSONDecimalRenameSettings).ToString

        Return jsonString
    End Function
    Public Async Function PdvData(cliente As Integer, sucursal As Integer, dataDate As String, GUID As String, ip As String) As Task(Of AllDataResponse)
        Dim dtPos As New DataTable
        ' Starts as a 404 "No Encontrado" response, so an empty result or a null column returns it
        ' unchanged.
        Dim alsReturn As New AllDataResponse With {.status = 404, .cliente = cliente.ToString.PadLeft(6, "0"), .sucursal = sucursal.ToString.PadLeft(3, "0"), .descripcion = "No Encontrado", .horaCreacion = Date.Now, .horaCreacionUTC = Date.UtcNow}

        ' If the configuration cannot be read, no query runs and the description is taken from
        ' Vars.mDllMsg.
        If Await SubsFunc_Generic.ReadCFGJSONFile = False Then
            Vars.mDllStatus = "5000"
            SubsFunc_Generic.WriteErrorLog(Vars.mDllStatus & " - " & Vars.mDllMsg)
            alsReturn.status = 500
            alsReturn.descripcion = Vars.mDllMsg
            Return alsReturn
        End If
        Dim dtTest As DateTime
        Try
            ' Requires exactly eight digits as yyyyMMdd, and dtTest becomes the value bound to
            ' @fecha.
            If DateTime.TryParseExact(dataDate, "yyyyMMdd", CultureInfo.InvariantCulture, DateTimeStyles.None, dtTest) = False Then
                alsReturn.status = 400
                alsReturn.descripcion = "Error en formato de fecha, verifique que sea aaaaMMdd."
                Return alsReturn
            End If
        Catch ex As Exception
            Vars.mDllMsg = "Error en formato de fecha."
            Vars.mDllStatus = "5001"
            SubsFunc_Generic.WriteErrorLog(Vars.mDllStatus & " - " & Vars.mDllMsg)
            alsReturn.status = 400
            alsReturn.descripcion = Vars.mDllMsg
            Return alsReturn
        End Try
        Dim sqlClientes As String
        Dim mConString As String
        ' A date equal to today's local date reads the live reportsData row through the data
        ' connection. Any other date reads reportsStats, filtered by fecha, through the stats
        ' connection.
        If dataDate = Date.Now.ToString("yyyyMMdd") Then
            sqlClientes = "SELECT cliente, sucursal, descripcion, horaCreacion, ultimaActualizacion, reportesDatos, reportesDatosTemp, reportesDatos98 FROM reportsData where cliente = @cliente and sucursal = @sucursal"
            mConString = Vars.mStrBDDatConn
        Else
            sqlClientes = "SELECT cliente, sucursal, descripcion, fecha, dato2 as reportesDatos FROM reportsStats where cliente = @cliente and sucursal = @sucursal and fecha = @fecha"
            mConString = Vars.mStrBDStatCon
        End If

        Try
            Using sqlConnection1 As New SqlClient.SqlConnection(mConString)
                Using objAdapter As New SqlDataAdapter(sqlClientes, sqlConnection1)
                    With objAdapter.SelectCommand
                        .CommandText = sqlClientes
                        .Parameters.AddWithValue("@cliente", cliente)
                        .Parameters.AddWithValue("@sucursal", sucursal)
                        ' @fecha is added in both cases, but only the history query uses it.
                        .Parameters.AddWithValue("@fecha", dtTest)
                    End With
                    Await Task.Run(Function() objAdapter.Fill(dtPos))

                End Using
            End Using
            If dtPos.Rows.Count > 0 Then

                If IsDBNull(dtPos(0)("reportesDatos")) Then
                    Return alsReturn
                Else
                    Dim reportesDatos As String = dtPos(0)("reportesDatos").ToString
                    ' Reverses the stored encoding: AES-CBC decryption, then base64 decoding, then
                    ' decompression into JSON text.
                    Dim jsonString As String = SubsFunc_Generic.DecompressString(Convert.FromBase64String(Vars.AesEncryption.Decrypt_CBC(reportesDatos)))

                    ' Replaces the default response with the stored one, then sets status and the
                    ' padded identifiers again.
                    alsReturn = JsonConvert.DeserializeObject(Of AllDataResponse)(jsonString, Vars.JSONDecimalSettings)
                    alsReturn.status = 200
                    alsReturn.cliente = cliente.ToString.PadLeft(6, "0")
                    alsReturn.sucursal = sucursal.ToString.PadLeft(3, "0")
                End If

            End If
        Catch ex As Exception
            alsReturn.descripcion = "Error Interno"
            alsReturn.status = 500
            SubsFunc_Generic.WriteErrorLog("PdvData - " & ex.Message)
        End Try

        Return alsReturn
    End Function


End Class
