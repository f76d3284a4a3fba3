Option Compare Text
Imports System.Data.SqlClient
Imports Newtonsoft.Json

''' <summary>
''' Stores what a branch uploads in BDDat's reportsData, one row per client and branch, where the
''' data route (PdvDataRep) and the cloud reports (GenerateReportsCloud) read it. With the daily
''' stats setting the upload is also kept in BDStat's reportsStats under its sale date, which the
''' data route reads for past dates.
''' </summary>
Public Class Pdv_UploadRep
    ''' <summary>
    ''' The shared Vars are set first so that the error log and the closing cardex entry carry this
    ''' request's IP, client_branch tag and GUID.
    ''' </summary>
    Public Async Function UploadData(jsonData As String, client As String, suc As String, GUID As String, ip As String, uri As String, userid As String, username As String, method As String) As Task(Of String)
        Vars.mIp = ip
        Vars.mGC = client & "_" & suc
        Vars.mStrGUID = GUID
        ' The response starts as a 500, so any path that does not reach the success step answers
        ' with an error.
        Dim resp As New UploadDataResponse With {.status = "500", .client = client, .site = suc}
        Try
            ' Settings are read before the databases are checked, since the connection strings and
            ' the daily stats flag used below come from them.
            If Await SubsFunc_Generic.ReadCFGJSONFile = False Then
                resp.msg = Vars.mDllMsg
            ElseIf SubsFunc_Generic.Create_MSSQL_Db() = False Then
                resp.msg = "Error en BDDat/BDStat."
            Else
                Dim sent As ReportsSendData = JsonConvert.DeserializeObject(Of ReportsSendData)(jsonData)
                ' The data is decoded as the readers decode it, so what cannot be read is refused.
                Dim reps As AllReportsResponse = JsonConvert.DeserializeObject(Of AllReportsResponse)(SubsFunc_Generic.DecompressString(Convert.FromBase64String(Vars.AesEncryption.Decrypt_CBC(sent.data))), Vars.JSONDecimalSettings)
                ' Val compares numerically, so "042" matches "42", while text that does not start
                ' with a digit reads as 0.
                If Val(reps.cliente) <> Val(client) Or Val(reps.sucursal) <> Val(suc) Then
                    resp.status = "403"
                    resp.msg = "Los datos son de otro cliente o sucursal."
                Else
                    ' The Temp column (what pdf=0 reads) holds the same reports without their PDFs.
                    For Each rep As AllReportsData In reps.allReportsData
                        ' Only the parsed copy changes here; sent.data still holds the PDFs and is
                        ' what reportesDatos stores.
                        rep.reportdata.pdfFile64 = Nothing
                    Next
                    ' This reverses the decoding above (serialize, compress, base64, encrypt), so
                    ' readers of the Temp column decode it the same way.
                    Dim dataTemp As String = Vars.AesEncryption.Encrypt_CBC(Convert.ToBase64String(SubsFunc_Generic.CompressString(JsonConvert.SerializeObject(reps))))
                    ' Stored as plain numbers: the group queries name clients as cliente = '42'.
                    Dim cliente As String = CInt(client).ToString, sucursal As String = CInt(suc).ToString
                    ' An empty or missing siteName falls back to the description carried inside
                    ' the upload.
                    Dim descripcion As String = If(String.IsNullOrEmpty(sent.siteName), reps.descripcion, sent.siteName)
                    Dim strSql As String = "UPDATE reportsData SET nombreComercial = @nombreComercial, descripcion = @descripcion, ipAddress = @ipAddress, generateReportsVersion = @version, ultimaActualizacion = @ultima, horaCreacion = @horaCreacion, sistema = @sistema, GUID = @GUID, reportesVector = @vector, reportesDatos = @datos, reportesDatosTemp = @datosTemp, reportesDatos98 = @datos98, reportesDatos98Temp = @datos98 WHERE cliente = @cliente AND sucursal = @sucursal"
                    ' A branch's first upload makes its row.
                    Dim strInsert As String = "INSERT INTO reportsData (cliente, sucursal, nombreComercial, descripcion, ipAddress, generateReportsVersion, ultimaActualizacion, horaCreacion, sistema, GUID, reportesVector, reportesDatos, reportesDatosTemp, reportesDatos98, reportesDatos98Temp) VALUES (@cliente, @sucursal, @nombreComercial, @descripcion, @ipAddress, @version, @ultima, @horaCreacion, @sistema, @GUID, @vector, @datos, @datosTemp, @datos98, @datos98);"
                    Using sqlCnn As New SqlConnection(Vars.mStrBDDatConn)
                        Using sqlCmd As New SqlCommand(strSql, sqlCnn)
                            With sqlCmd.Parameters
                                .AddWithValue("@cliente", cliente)
                                .AddWithValue("@sucursal", sucursal)
                                ' If replaces only Nothing, so an empty commercialName is stored
                                ' empty rather than replaced by the description.
                                .AddWithValue("@nombreComercial", If(sent.commercialName, descripcion))
                                .AddWithValue("@descripcion", descripcion)
                                .AddWithValue("@ipAddress", ip)
                                .AddWithValue("@version", If(reps.generateReportsVersion, ""))
                                ' The cloud filters compare this with GETUTCDATE().
                                .AddWithValue("@ultima", Date.UtcNow)
                                .AddWithValue("@horaCreacion", reps.horaCreacion)
                                .AddWithValue("@sistema", If(reps.system, ""))
                                .AddWithValue("@GUID", GUID)
                                .AddWithValue("@vector", If(reps.reportsVector, ""))
                                .AddWithValue("@datos", sent.data)
                                .AddWithValue("@datosTemp", dataTemp)
                                .AddWithValue("@datos98", If(sent.data98, ""))
                            End With
                            Await sqlCnn.OpenAsync()
                            ' The UPDATE runs first. Zero rows affected means the branch has no
                            ' row yet, so the same command reruns as the insert with the same
                            ' parameters.
                            If Await sqlCmd.ExecuteNonQueryAsync() = 0 Then
                                sqlCmd.CommandText = strInsert
                                Await sqlCmd.ExecuteNonQueryAsync()
                            End If
                        End Using
                    End Using
                    If Vars.mBolSaveDailyStats = 1 Then
                        ' One row per client, branch and sale date: the day's last upload.
                        Dim fecha As Date = If(reps.allReportsData.Count > 0, reps.allReportsData(0).reportdate, reps.horaCreacion).Date
                        ' The delete and insert run as one batch, so a second upload for the same
                        ' sale date replaces the first.
                        strSql = "DELETE FROM reportsStats WHERE cliente = @cliente AND sucursal = @sucursal AND fecha = @fecha;
INSERT INTO reportsStats (cliente, sucursal, nombreComercial, descripcion, fecha, sistema, ultimaActualizacion, dato2) VALUES (@cliente, @sucursal, @nombreComercial, @descripcion, @fecha, @sistema, @ultima, @datos);"
                        Using sqlCnn As New SqlConnection(Vars.mStrBDStatCon)
                            Using sqlCmd As New SqlCommand(strSql, sqlCnn)
                                With sqlCmd.Parameters
                                    .AddWithValue("@cliente", cliente)
                                    .AddWithValue("@sucursal", sucursal)
                                    .AddWithValue("@nombreComercial", If(sent.commercialName, descripcion))
                                    .AddWithValue("@descripcion", descripcion)
                                    .AddWithValue("@fecha", fecha)
                                    .AddWithValue("@sistema", If(reps.system, ""))
                                    .AddWithValue("@ultima", Date.UtcNow)
                                    ' The stats row keeps the full encrypted upload, PDFs
                                    ' included.
                                    .AddWithValue("@datos", sent.data)
                                End With
                                Await sqlCnn.OpenAsync()
                                Await sqlCmd.ExecuteNonQueryAsync()
                            End Using
                        End Using
                    End If
                    resp.status = "200"
                    resp.msg = "Datos almacenados."
                End If
            End If
        Catch ex As Exception
            ' The exception text goes only to the log; the caller sees the generic message.
            resp.status = "500"
            resp.msg = "Error Interno"
            SubsFunc_Generic.WriteErrorLog("UploadData - " & ex.Message, False, Nothing)
        End Try
        ' Status and message are copied to the shared Vars before the cardex entry, which is
        ' written for success and failure alike.
        Vars.mDllStatus = resp.status
        Vars.mDllMsg = resp.msg
        SubsFunc.AddToCardex(uri, method, Vars.mDllStatus, Vars.mDllMsg, userid, username, "Upload, cliente: " & client & " sucursal: " & suc)
        Return JsonConvert.SerializeObject(resp, Formatting.Indented)
    End Function
End Class
