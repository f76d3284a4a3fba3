' Exposes POS backend lookups (a PLU by position, general parameters, terminals, sale types and
' boards) as strings for the caller. Each public method first copies the caller's IP, GUID, URI
' and method name into the shared Vars fields, which both the OK and ERROR log lines read. It then
' loads the backend JSON configuration and calls the matching Async helper. Table results are
' serialized to indented JSON. Failures are logged rather than rethrown, so callers only ever get
' a default string back.
Imports CalraRen.TalbeLixBackEndClient
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json
Imports System.Data
Imports CalraRen.DataModels.Dto
Imports CalraRen.DataModels
Imports CalraRen.BackendClientModels
Imports CalraRen.wsCfds
Imports CalraRen.Common.DataModels

Partial Public Class BackendPdv

    ''' <summary>
    ''' Get plu by description.
    ''' </summary>
    Public Async Function GetPlu_Pos(pos As String, stip As String, stguid As String, uri As String, method As String) As Task(Of String)
        Dim response As String

        ' These shared values are read by the log lines below, so they must be set before any call
        ' that might log.
        Vars.mIp = stip
        Vars.mStrGUID = stguid
        Vars.mStrUri = uri
        Vars.mMethod = method

        ' CStr(-1) gives "-1", which the caller receives if the config read fails or the lookup
        ' throws.
        response = CStr(-1)

        Try
            ' If the backend configuration cannot be loaded, no request is made and the "-1"
            ' default is returned without a log entry.
            If Not SubsFunc_Generic.ReadBackEndCFGJSONFILE(False) Then Return response

            ' `.Result` applies to the ContinueWith task: it blocks until the continuation hands
            ' back the original task, and Await then unwraps that task, so any fault from
            ' GetPlu_PosAsync is raised here and caught below.
            response = Await GetPlu_PosAsync(pos).ContinueWith(Function(task) task).Result

            '// log
            SubsFunc_Generic.WriteBackendLog(Vars.mStrGUID & " -- " & Vars.mIp & " -- " & Vars.mMethod & " -- " & Vars.mStrUri & " -- " & "OK.", EnumIErrores.MsgInfo, Nothing)
        Catch ex As Exception
            '// log
            SubsFunc_Generic.WriteBackendLog(Vars.mStrGUID & " -- " & Vars.mIp & " -- " & Vars.mMethod & " -- " & Vars.mStrUri & " -- " & "ERROR: ", EnumIErrores.MsgError, ex)
        End Try

        ' Returns the backend string on success, otherwise "-1".
        Return response

    End Function


    ''' <summary>
    ''' Get Cve y Desc de Parametros.
    ''' </summary>

    Public Async Function GetParametrosGenerales(stip As String, stguid As String, uri As String, method As String) As Task(Of String)
        Dim response As String

        Vars.mIp = stip
        Vars.mStrGUID = stguid
        Vars.mStrUri = uri
        Vars.mMethod = method

        ' The shared table is reset first, so a failed lookup leaves an empty table instead of the
        ' previous call's rows.
        dtPrm = New DataTable()
        response = String.Empty

        Try
            ' Unlike GetPlu_Pos, a configuration failure here yields an empty string.
            If Not SubsFunc_Generic.ReadBackEndCFGJSONFILE(False) Then Return response

            ' Same block-then-await pattern as in GetPlu_Pos; a fault surfaces on this line and
            ' skips both serialization and the OK log.
            dtPrm = Await GetParametrosGeneralesAsync().ContinueWith(Function(task) task).Result

            ' Json.NET writes a DataTable as an array with one object per row, keyed by column
            ' name.
            response = JsonConvert.SerializeObject(dtPrm, Formatting.Indented).ToString

            '// log
            SubsFunc_Generic.WriteBackendLog(Vars.mStrGUID & " -- " & Vars.mIp & " -- " & Vars.mMethod & " -- " & Vars.mStrUri & " -- " & "OK.", EnumIErrores.MsgInfo, Nothing)
        Catch ex As Exception
            '// log
            SubsFunc_Generic.WriteBackendLog(Vars.mStrGUID & " -- " & Vars.mIp & " -- " & Vars.mMethod & " -- " & Vars.mStrUri & " -- " & "ERROR: ", EnumIErrores.MsgError, ex)
        End Try

        ' An empty string tells the caller that the config read or the lookup failed; the details
        ' are only in the log.
        Return response

    End Function

    Public Async Function GetTerminal(stip As String, stguid As String, uri As String, method As String) As Task(Of String)
        Dim response As String

        Vars.mIp = stip
        Vars.mStrGUID = stguid
        Vars.mStrUri = uri
        Vars.mMethod = method

        ' Replaced before the call, so no stale terminal rows outlive a failed request.
        dtTerminal = New DataTable()
        response = String.Empty
        Try
            If Not SubsFunc_Generic.ReadBackEndCFGJSONFILE(False) Then Return response

            dtTerminal = Await GetTerminalAsync().ContinueWith(Function(task) task).Result

            response = JsonConvert.SerializeObject(dtTerminal, Formatting.Indented).ToString

            '// log
            SubsFunc_Generic.WriteBackendLog(Vars.mStrGUID & " -- " & Vars.mIp & " -- " & Vars.mMethod & " -- " & Vars.mStrUri & " -- " & "OK.", EnumIErrores.MsgInfo, Nothing)
        Catch ex As Exception
            '// log
            SubsFunc_Generic.WriteBackendLog(Vars.mStrGUID & " -- " & Vars.mIp & " -- " & Vars.mMethod & " -- " & Vars.mStrUri & " -- " & "ERROR: ", EnumIErrores.MsgError, ex)
        End Try

        Return response

    End Function

    Public Async Function GetTipoVenta_GetAll(stip As String, stguid As String, uri As String, method As String) As Task(Of String)
        Dim response As String

        Vars.mIp = stip
        Vars.mStrGUID = stguid
        Vars.mStrUri = uri
        Vars.mMethod = method

        dtTipoVenta = New DataTable()
        response = String.Empty

        Try
            If Not SubsFunc_Generic.ReadBackEndCFGJSONFILE(False) Then Return response

            ' The helper's table is stored in the shared dtTipoVenta field, then serialized from
            ' that field.
            dtTipoVenta = Await GetTipoVenta_GetAllAsync().ContinueWith(Function(task) task).Result

            response = JsonConvert.SerializeObject(dtTipoVenta, Formatting.Indented).ToString

            '// log
            SubsFunc_Generic.WriteBackendLog(Vars.mStrGUID & " -- " & Vars.mIp & " -- " & Vars.mMethod & " -- " & Vars.mStrUri & " -- " & "OK.", EnumIErrores.MsgInfo, Nothing)
        Catch ex As Exception
            '// log
            SubsFunc_Generic.WriteBackendLog(Vars.mStrGUID & " -- " & Vars.mIp & " -- " & Vars.mMethod & " -- " & Vars.mStrUri & " -- " & "ERROR: ", EnumIErrores.MsgError, ex)
        End Try

        Return response

    End Function

    ''' <summary>
    ''' Get Info de Tableros.
    ''' </summary>
    Public Async Function GetTableros(stip As String, stguid As String, uri As String, method As String) As Task(Of String)
        Dim response As String

        Vars.mIp = stip
        Vars.mStrGUID = stguid
        Vars.mStrUri = uri
        Vars.mMethod = method

        dtTableros = New DataTable()
        response = String.Empty
        Try
            If Not SubsFunc_Generic.ReadBackEndCFGJSONFILE(False) Then Return response

            ' Passes an empty string to GetTablerosAsync, so this call does not narrow the lookup
            ' by any caller-supplied value.
            dtTableros = Await GetTablerosAsync("").ContinueWith(Function(task) task).Result

            response = JsonConvert.SerializeObject(dtTableros, Formatting.Indented).ToString

            '// log
            SubsFunc_Generic.WriteBackendLog(Vars.mStrGUID & " -- " & Vars.mIp & " -- " & Vars.mMethod & " -- " & Vars.mStrUri & " -- " & "OK.", EnumIErrores.MsgInfo, Nothing)
        Catch ex As Exception
            '// log
            SubsFunc_Generic.WriteBackendLog(Vars.mStrGUID & " -- " & Vars.mIp & " -- " & Vars.mMethod & " -- " & Vars.mStrUri & " -- " & "ERROR: ", EnumIErrores.MsgError, ex)
        End Try

        ' Returns the JSON array of board rows, or an empty string if the config read or the
        ' request failed.
        Return response

    End Function

End Class
