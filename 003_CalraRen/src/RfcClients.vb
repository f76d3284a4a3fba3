Option Compare Text

''' <summary>
''' Looks up and saves client records in the RfcClientes table, keyed by RFC. The public entry
''' points copy request details into shared fields (mIp, mStrGUID, mStrUri, mStrUserid,
''' mStrUsername, mGC). The worker methods leave their outcome in mDllStatus and mDllMsg, which the
''' entry points then pass to AddToCardex.
''' </summary>
Public Class RfcClients
    ''' <summary>
    ''' Catalog helper: GetUsoCFDI and GetRegimenFiscal are called before use, and idxRegimenFiscal
    ''' is the lookup RFCSearch reads descriptions from.
    ''' </summary>
    Private ReadOnly mFacturar As New Rfc_Facturar

    ''' <summary>
    ''' Returns the client number to use for an RFC. If a row with that RFC exists, it returns
    ''' column 0 of the matching row (the last one read if several match). Otherwise it returns the
    ''' first unused five-digit, zero-padded number. On any database error it returns the empty
    ''' string and sets mDllMsg and mDllStatus to 401c, 401a or 401b, depending on the step that
    ''' failed. RFCInsertorUpdate treats an empty result as failure.
    ''' </summary>
    Function GetRFCClientes_Cli_Num(stRfc As String) As String

        Dim i_Cli As Integer = 0
        Dim NumCliRfc As Integer = 0
        Dim strNumCli As String = ""
        Dim bolLetra As Boolean = False
        Dim bolRFC As Boolean = False
        Dim strNumCliRfc As String = String.Empty
        Dim strScript As String
        Dim sqlDa As New SqlClient.SqlDataAdapter
        Dim sqlCmd As New SqlClient.SqlCommand()
        Dim rdCliente As SqlClient.SqlDataReader = Nothing
        Dim dtsAux As New DataSet
        Dim sqlConnection As New SqlClient.SqlConnection

        Try
            sqlConnection.ConnectionString = mStrBDRfcConn

            sqlConnection.Open()
            Try

                bolLetra = False

                'Revisamos si existe el RFC, si existe utilizamos ese cliente
                strScript = "SELECT * FROM RfcClientes WHERE RfcClientes_ClaveRfc = @RfcClientes_ClaveRfc"
                sqlCmd = New SqlClient.SqlCommand(strScript, sqlConnection)
                ' The RFC is upper-cased before matching, so the lookup does not depend on the
                ' caller's casing.
                sqlCmd.Parameters.Add("@RfcClientes_ClaveRfc", System.Data.SqlDbType.Char).Value = stRfc.ToUpper
                sqlDa.SelectCommand = New SqlClient.SqlCommand(strScript, sqlConnection)
                rdCliente = sqlCmd.ExecuteReader()
                ' strScript is reused to hold the found value, so after the loop it carries column
                ' 0 of the last row read rather than the SQL text.
                If rdCliente.HasRows Then
                    While rdCliente.Read()
                        strScript = ReadStringOrEmpty(rdCliente, 0)
                    End While
                    bolRFC = True
                End If
                rdCliente.Close()

            Catch exc As Exception
                WriteErrorLog("RFCPut //>> " & exc.Message)
                mDllMsg = "Error en Busqueda ClaveRfc: " & exc.Message
                mDllStatus = "401c"
                GetRFCClientes_Cli_Num = strNumCliRfc
                Exit Function
            Finally
                sqlCmd.Dispose()
                sqlDa.Dispose()
            End Try

            ' bolRFC is only set when the RFC lookup returned rows, so an existing client keeps
            ' its number instead of getting a new one.
            If bolRFC Then
                'Regresamos el numCliente
                strNumCliRfc = strScript
            Else

                i_Cli = 1
                ' Mid is 1-based, so this reads the single character at position 29 of mVecRfc.
                ' When it is "1", the search starts just past mUltCli; otherwise it starts at 1.
                If Mid(mVecRfc, 30 - 1, 1) = "1" Then
                    i_Cli = mUltCli + 1
                End If

                NumCliRfc = i_Cli


                ' Tries candidates in ascending order and stops at the first number with no row.
                ' If every number up to 99999 is taken, the loop ends and the empty string is
                ' returned with no status change.
                For i_Cli = NumCliRfc To 99999

                    ' Left-pads to five digits, e.g. 42 becomes "00042". For 99999 StrDup gets a
                    ' count of 0 and adds nothing.
                    strNumCli = StrDup((5 - Len(i_Cli.ToString.Trim)), "0") & i_Cli.ToString.Trim

                    Try
                        bolLetra = False

                        strScript = "SELECT * FROM RfcClientes WHERE RfcClientes_Cli = @RfcClientes_Cli"
                        sqlCmd = New SqlClient.SqlCommand(strScript, sqlConnection)
                        sqlCmd.Parameters.Add("@RfcClientes_Cli", System.Data.SqlDbType.Char).Value = strNumCli
                        sqlDa.SelectCommand = New SqlClient.SqlCommand(strScript, sqlConnection)
                        rdCliente = sqlCmd.ExecuteReader()

                        ' Any row with this number means it is taken, so the loop moves on to the
                        ' next candidate.
                        If rdCliente.HasRows Then
                            bolLetra = True
                        End If

                    Catch exc As Exception
                        WriteErrorLog("RFCPut //>> " & exc.Message)
                        mDllMsg = "Error en Busqueda NumCli: " & exc.Message
                        mDllStatus = "401a"
                        GetRFCClientes_Cli_Num = strNumCliRfc
                        Exit Function
                    Finally
                        sqlCmd.Dispose()
                        sqlDa.Dispose()
                        ' The reader is closed every iteration, because a SqlConnection allows
                        ' only one open reader at a time and the next iteration opens another on
                        ' the same connection.
                        rdCliente.Close()
                    End Try

                    ' The first free number wins. The connection is closed here before leaving the
                    ' loop, and the outer Finally closes and disposes it again.
                    If bolLetra = False Then
                        strNumCliRfc = strNumCli

                        sqlConnection.Close()
                        sqlConnection.Dispose()

                        Exit For

                    End If

                Next
            End If

        Catch exc As Exception
            ' Reached when opening the connection fails, or when an error escapes the inner
            ' blocks; the caller then sees an empty result with status 401b.
            WriteErrorLog("RFCPut //>> " & exc.Message)
            mDllMsg = "Error en Busqueda NumCli: " & exc.Message
            mDllStatus = "401b"
            GetRFCClientes_Cli_Num = strNumCliRfc
            Exit Function
        Finally
            sqlConnection.Close()
            sqlConnection.Dispose()
        End Try

        GetRFCClientes_Cli_Num = strNumCliRfc
    End Function

    ''' <summary>
    ''' Entry point for a lookup. The shared request fields are set first because RFCSearch, the
    ''' logs and AddToCardex read them. AddToCardex must run after RFCSearch so it records the
    ''' status and message that the search left in mDllStatus and mDllMsg. The response object is
    ''' returned as indented JSON.
    ''' </summary>
    Public Async Function GetRfcClients(rfc As String, GUID As String, ip As String, uri As String, userid As String, username As String, method As String) As Task(Of String)
        Dim _responseObject As RfcClientResponse
        Dim _response As String
        Dim sw As Stopwatch
        sw = New Stopwatch()
        sw.Start()

        mIp = ip
        mStrGUID = GUID
        mStrUri = uri
        mStrUserid = userid
        mStrUsername = username
        mGC = rfc.ToUpper

        _responseObject = Await Me.RFCSearch(rfc, ip, GUID)

        sw.Stop()
        _responseObject.request = method

        ' The audit entry uses the original rfc argument, not the upper-cased copy held in mGC.
        AddToCardex(uri, method, mDllStatus, mDllMsg, userid, username, rfc)

        _response = Newtonsoft.Json.JsonConvert.SerializeObject(_responseObject, Newtonsoft.Json.Formatting.Indented).ToString()

        ' The elapsed time is zero-padded to ten digits, e.g. 123 ms is logged as "0000000123".
        WriteDebugLog("IP ADDR: " & mIp & " -- Function GetRfcClients: " & rfc & " status: " & _responseObject.status.ToString & " Msg: " & _responseObject.msg & " Time elapsed: " & sw.ElapsedMilliseconds.ToString.PadLeft(10, "0") & " ms")

        Return _response
    End Function
    ''' <summary>
    ''' Same flow as GetRfcClients, but it creates or updates the record through RFCInsertorUpdate
    ''' using the JSON body in jsonData.
    ''' </summary>
    Public Async Function PutRfcClients(rfc As String, jsonData As String, GUID As String, ip As String, uri As String, userid As String, username As String, method As String) As Task(Of String)
        Dim _responseObject As RfcClientResponse
        Dim _response As String
        Dim sw As Stopwatch
        sw = New Stopwatch()
        sw.Start()

        mIp = ip
        mStrGUID = GUID
        mStrUri = uri
        mStrUserid = userid
        mStrUsername = username
        mGC = rfc.ToUpper

        _responseObject = Await Me.RFCInsertorUpdate(rfc, jsonData, ip, GUID)

        sw.Stop()
        _responseObject.request = method

        AddToCardex(uri, method, mDllStatus, mDllMsg, userid, username, rfc)

        _response = Newtonsoft.Json.JsonConvert.SerializeObject(_responseObject, Newtonsoft.Json.Formatting.Indented).ToString()

        WriteDebugLog("IP ADDR: " & mIp & " -- Function PutRfcClients: " & rfc & " status: " & _responseObject.status.ToString & " Msg: " & _responseObject.msg & " Time elapsed: " & sw.ElapsedMilliseconds.ToString.PadLeft(10, "0") & " ms")

        Return _response
    End Function

    ''' <summary>
    ''' Finds RfcClientes rows whose RFC matches stRFC through SQL LIKE, so any % or _ in the input
    ''' act as wildcards. It builds one RfcClientData per row, with the tax-regime description
    ''' filled from the catalog. The response has status True whenever the query ran, and code 200
    ''' or 404 depending on whether rows were found. Errors give status False and code 500.
    ''' </summary>
    Public Async Function RFCSearch(stRFC As String, ip As String, GUID As String) As Task(Of RfcClientResponse)
        stRFC = stRFC.ToUpper()

        Dim _RFCResponse As New RfcClientResponse
        Dim numberOfClients As Integer = 0

        ' These defaults are what the caller receives if the configuration read fails below.
        _RFCResponse.count = numberOfClients
        _RFCResponse.query = stRFC
        _RFCResponse.status = False

        If Not Await ReadCFGJSONFile() Then
            WriteErrorLog(mDllMsg)
            _RFCResponse.code = mDllStatus
            Return _RFCResponse
        End If

        ' Both catalogs are loaded before the rows are mapped, because the mapping looks up
        ' idxRegimenFiscal.
        Call mFacturar.GetUsoCFDI()
        Call mFacturar.GetRegimenFiscal()

        Try
            ' dtRFCClients and lstRFCClients are shared fields, not locals. Both are replaced or
            ' cleared on every call, so the response's client list reflects only the latest
            ' search.
            dtRFCClients = New DataTable
            Using rfcCnx As New SqlClient.SqlConnection(mStrBDRfcConn)
                Using rfcCmd As New SqlClient.SqlCommand("SELECT * FROM RfcClientes WHERE RfcClientes_ClaveRfc LIKE @RfcClientes_ClaveRfc", rfcCnx)
                    rfcCmd.CommandType = CommandType.Text
                    rfcCmd.Parameters.AddWithValue("@RfcClientes_ClaveRfc", stRFC.ToUpper)
                    Using da As New SqlClient.SqlDataAdapter(rfcCmd)
                        ' Fill opens and closes the connection itself, and it runs on a
                        ' thread-pool thread so the caller can await it.
                        Await Task.Run(Function() da.Fill(dtRFCClients))
                    End Using
                End Using
            End Using

            lstRFCClients.Clear()

            dtRFCClients = Trim_Datatable(dtRFCClients)

            For Each rw As DataRow In dtRFCClients.Rows
                Dim _RegimenFiscal As String
                Dim rfcData = New RfcClientData With {
                    .calle = rw.Field(Of String)("RfcClientes_Domicilio"),
                    .ciudad = rw.Field(Of String)("RfcClientes_Ciudad"),
                    .numCliente = rw.Field(Of String)("RfcClientes_Cli"),
                    .codigopostal = rw.Field(Of String)("RfcClientes_Cp"),
                    .colonia = rw.Field(Of String)("RfcClientes_Colonia"),
                    .CC = rw.Field(Of String)("RfcClientes_CC"),
                    .email = rw.Field(Of String)("RfcClientes_Email"),
                    .estado = rw.Field(Of String)("RfcClientes_Estado"),
                    .municipio = rw.Field(Of String)("RfcClientes_Mun"),
                    .nombre = rw.Field(Of String)("RfcClientes_Nombre"),
                    .numero = rw.Field(Of String)("RfcClientes_Num"),
                    .pais = rw.Field(Of String)("RfcClientes_Pais"),
                    .rfc = rw.Field(Of String)("RfcClientes_ClaveRfc")
                    }

                _RegimenFiscal = rw.Field(Of String)("RfcClientes_RegFis")

                Dim regimenFiscal = New RegimenFiscal With {
                    .c_RegimenFiscal = _RegimenFiscal,
                    .Descripcion = String.Empty
                }

                Try

                    ' rwPlu is a shared variable filled by TryGetValue, and element 2 supplies the
                    ' description. A missing code or any exception leaves Descripcion empty, and
                    ' the row is still returned.
                    If mFacturar.idxRegimenFiscal.TryGetValue(_RegimenFiscal, rwPlu) Then
                        regimenFiscal.Descripcion = rwPlu(2)
                    End If
                Catch ex As Exception

                End Try

                rfcData.regimenFiscal = regimenFiscal

                lstRFCClients.Add(rfcData)
                numberOfClients += 1
            Next

            _RFCResponse.clients = lstRFCClients
            _RFCResponse.count = numberOfClients

            ' Zero matches is not an error: status stays True and the 404 is carried only in code
            ' and mDllStatus.
            If numberOfClients = 0 Then
                mDllStatus = "404"
                mDllMsg = "RFC No encontrado!"
            Else
                mDllStatus = "200"
                mDllMsg = "Se encontraron " & numberOfClients & " clientes."
            End If

            _RFCResponse.msg = mDllMsg
            _RFCResponse.status = True
            _RFCResponse.code = mDllStatus

        Catch exc As Exception
            ' Any failure resets count to 0 and reports code 500, discarding partly built results.
            WriteErrorLog("RFCSearch //>> " & exc.Message)
            mDllMsg = "Error en busqueda: " & exc.Message
            mDllStatus = "500"
            _RFCResponse.status = False
            _RFCResponse.msg = mDllMsg
            _RFCResponse.count = 0
            _RFCResponse.code = mDllStatus
        End Try

        Return _RFCResponse

    End Function

    ''' <summary>
    ''' Creates a client from a JSON body, or updates the existing one. The record's RFC comes from
    ''' the body's rfc field, while stRfc only fills query in the response. The RFC length sets the
    ''' type, GetRFCClientes_Cli_Num supplies the client number, and one SQL batch inserts or
    ''' updates. The response echoes the submitted data as a single client.
    ''' </summary>
    Public Async Function RFCInsertorUpdate(stRfc As String, stRFCdata As String, ip As String, GUID As String) As Task(Of RfcClientResponse)
        stRfc = stRfc.ToUpper

        Dim _RFCResponse As New RfcClientResponse
        Dim tipo As String
        Dim numberOfClients As Integer = 0
        Dim numCliRfc As String = String.Empty

        _RFCResponse.count = numberOfClients
        _RFCResponse.query = stRfc
        _RFCResponse.status = False

        Dim robj As RfcNewClientData = Nothing
        Try
            ' A malformed body is only logged. robj stays Nothing and is rejected by the check
            ' that follows.
            robj = Newtonsoft.Json.JsonConvert.DeserializeObject(Of RfcNewClientData)(stRFCdata)
        Catch exc As Exception
            WriteErrorLog("RFCPut //>> " & exc.Message)
        End Try

        ' These early returns leave status False and do not set code, so the caller sees only msg.
        If robj Is Nothing OrElse robj.rfc Is Nothing Then
            mDllMsg = "4404 - Error, RFC no valido."
            WriteErrorLog(mDllMsg)
            _RFCResponse.msg = mDllMsg
            Return _RFCResponse
        End If

        If Not Await ReadCFGJSONFile() Then
            WriteErrorLog(mDllMsg)
            Return _RFCResponse
        End If

        Call mFacturar.GetRegimenFiscal()

        'Validamos la longitud del RFC para el tipo
        If robj.rfc.Length = 12 Then
            ' Length decides RfcClientes_Tipo: 12 characters gives "0", 13 gives "1", and any
            ' other length, e.g. 11, is rejected with the 4404 message.
            tipo = "0"
        ElseIf robj.rfc.Length = 13 Then
            tipo = "1"
        Else
            mDllMsg = "4404 - Error, RFC no valido."
            WriteErrorLog(mDllMsg)
            _RFCResponse.msg = mDllMsg
            Return _RFCResponse
        End If

        ' Returns the number already stored for this RFC, or the first free one. An empty string
        ' means the lookup failed and mDllStatus/mDllMsg describe why.
        numCliRfc = GetRFCClientes_Cli_Num(robj.rfc)

        If numCliRfc = String.Empty Then
            _RFCResponse.msg = mDllMsg
            _RFCResponse.code = mDllStatus
            Return _RFCResponse
        End If

        Try

            ' The batch branches on whether the RFC exists. The insert path returns 1 and the
            ' update path returns 0, which ExecuteScalar reads to tell creation from update. The
            ' update leaves RfcClientes_Cli, RfcClientes_Tipo and RfcClientes_ClaveIva unchanged,
            ' so an existing client keeps its number and type.
            Dim strQuery As String = "
IF NOT EXISTS (SELECT * FROM RfcClientes WHERE RfcClientes_ClaveRfc = @RfcClientes_ClaveRfc)
BEGIN
INSERT INTO RfcClientes (RfcClientes_Cli, RfcClientes_ClaveRfc, RfcClientes_Nombre, RfcClientes_Domicilio, RfcClientes_Colonia,
RfcClientes_Cp, RfcClientes_ClaveCiudad, RfcClientes_Tipo, RfcClientes_ClaveIva, RfcClientes_Email, RfcClientes_Num,
RfcClientes_Mun, RfcClientes_CC, RfcClientes_Ciudad, RfcClientes_Estado, RfcClientes_Pais, RfcClientes_RegFis)
VALUES (@RfcClientes_Cli, @RfcClientes_ClaveRfc, @RfcClientes_Nombre, @RfcClientes_Domicilio, @RfcClientes_Colonia, @RfcClientes_Cp,
@RfcClientes_ClaveCiudad, @RfcClientes_Tipo, @RfcClientes_ClaveIva, @RfcClientes_Email, @RfcClientes_Num, @RfcClientes_Mun, @RfcClientes_CC,
@RfcClientes_Ciudad, @RfcClientes_Estado, @RfcClientes_Pais, @RfcClientes_RegFis);
SELECT 1;
END
ELSE
BEGIN
UPDATE RfcClientes Set RfcClientes_ClaveRfc = @RfcClientes_ClaveRfc, RfcClientes_Nombre = @RfcClientes_Nombre,
RfcClientes_Domicilio = @RfcClientes_Domicilio, RfcClientes_Colonia = @RfcClientes_Colonia,
RfcClientes_Cp = @RfcClientes_Cp, RfcClientes_ClaveCiudad = @RfcClientes_ClaveCiudad,
RfcClientes_Email = @RfcClientes_Email, RfcClientes_Num = @RfcClientes_Num, RfcClientes_Mun = @RfcClientes_Mun,
RfcClientes_CC = @RfcClientes_CC, RfcClientes_Ciudad = @RfcClientes_Ciudad, RfcClientes_Estado = @RfcClientes_Estado,
RfcClientes_Pais = @RfcClientes_Pais, RfcClientes_RegFis = @RfcClientes_RegFis
WHERE RfcClientes_ClaveRfc = @RfcClientes_ClaveRfc;
SELECT 0;
END
"

            Using rfcCnx As New SqlClient.SqlConnection(mStrBDRfcConn)
                Using sqlCmd As New SqlClient.SqlCommand()
                    With sqlCmd
                        .Connection = rfcCnx
                        .CommandType = CommandType.Text
                        .CommandText = strQuery

                        With .Parameters
                            ' Every parameter is typed Char. RfcClientes_ClaveCiudad and
                            ' RfcClientes_ClaveIva are fixed at "APP" and "1" rather than taken
                            ' from the body, and they are written only on insert.
                            .Add("@RfcClientes_Cli", System.Data.SqlDbType.Char).Value = numCliRfc
                            .Add("@RfcClientes_ClaveRfc", System.Data.SqlDbType.Char).Value = robj.rfc
                            .Add("@RfcClientes_Nombre", System.Data.SqlDbType.Char).Value = robj.nombre
                            .Add("@RfcClientes_Domicilio", System.Data.SqlDbType.Char).Value = robj.calle
                            .Add("@RfcClientes_Colonia", System.Data.SqlDbType.Char).Value = robj.colonia
                            .Add("@RfcClientes_Cp", System.Data.SqlDbType.Char).Value = robj.codigoPostal
                            .Add("@RfcClientes_ClaveCiudad", System.Data.SqlDbType.Char).Value = "APP"
                            .Add("@RfcClientes_Tipo", System.Data.SqlDbType.Char).Value = tipo
                            .Add("@RfcClientes_ClaveIva", System.Data.SqlDbType.Char).Value = "1"
                            .Add("@RfcClientes_Email", System.Data.SqlDbType.Char).Value = robj.email
                            .Add("@RfcClientes_Num", System.Data.SqlDbType.Char).Value = robj.numero
                            .Add("@RfcClientes_Mun", System.Data.SqlDbType.Char).Value = robj.municipio
                            .Add("@RfcClientes_Ciudad", System.Data.SqlDbType.Char).Value = robj.ciudad
                            .Add("@RfcClientes_Estado", System.Data.SqlDbType.Char).Value = robj.estado
                            .Add("@RfcClientes_Pais", System.Data.SqlDbType.Char).Value = robj.pais
                            ' A body without regimenFiscal raises here and ends in the catch below
                            ' with code 401.
                            .Add("@RfcClientes_RegFis", System.Data.SqlDbType.Char).Value = robj.regimenFiscal.c_RegimenFiscal
                            .Add("@RfcClientes_CC", System.Data.SqlDbType.Char).Value = robj.cc
                        End With

                        rfcCnx.Open()

                        ' CInt turns the batch's SELECT 1 or SELECT 0 into the flag checked next.
                        Dim rfcId = CInt(.ExecuteScalar())

                        .Parameters.Clear()
                        rfcCnx.Close()

                        ' Nonzero means the insert branch ran, reported as 201. Zero means update,
                        ' reported as 200.
                        If rfcId <> 0 Then
                            WriteDebugLog("IP ADDR: " & mIp & " -- Inserted New RFCClientes_Cli: " & numCliRfc & ", cliente: " & robj.rfc)
                            mDllMsg = "RFC creado correctamente!"
                            mDllStatus = "201"
                        Else
                            WriteDebugLog("IP ADDR: " & mIp & " -- Updated RFCClientes_Cli " & numCliRfc & ", cliente: " & robj.rfc)
                            mDllMsg = "RFC actualizado correctamente!"
                            mDllStatus = "200"
                        End If
                    End With
                End Using
            End Using

            ' The returned client is built from the request body and the chosen number, not
            ' re-read from the table. The regime description is the one submitted, not a catalog
            ' lookup.
            Dim clients As New List(Of RfcClientData)

            Dim rfcData = New RfcClientData With {
                .rfc = robj.rfc,
                .colonia = robj.colonia,
                .ciudad = robj.ciudad,
                .codigopostal = robj.codigoPostal,
                .estado = robj.estado,
                .nombre = robj.nombre,
                .calle = robj.calle,
                .numero = robj.numero,
                .municipio = robj.municipio,
                .CC = robj.cc,
                .numCliente = numCliRfc,
                .email = robj.email,
                .pais = robj.pais
                }

            Dim regimenFiscal = New RegimenFiscal With {
                .Descripcion = robj.regimenFiscal.Descripcion,
                .c_RegimenFiscal = robj.regimenFiscal.c_RegimenFiscal
            }

            rfcData.regimenFiscal = regimenFiscal
            clients.Add(rfcData)

            _RFCResponse.status = mDllStatus
            _RFCResponse.msg = mDllMsg
            _RFCResponse.count = "1"
            _RFCResponse.clients = clients

        Catch exc As Exception
            ' Any database or mapping error is reported as 401 with the exception text in msg.
            ' code is not set on this path.
            WriteErrorLog("RFCPut //>> " & exc.Message)
            mDllMsg = "Error en Alta: " & exc.Message
            mDllStatus = "401"
            _RFCResponse.status = False
            _RFCResponse.msg = mDllMsg
            _RFCResponse.count = 0
            Return _RFCResponse
        End Try

        Return _RFCResponse

    End Function


End Class
