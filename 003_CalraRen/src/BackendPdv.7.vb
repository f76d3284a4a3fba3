' Handles the account ("cuenta") requests of the point-of-sale backend: counting an employee's
' accounts, fetching an automatic account number, posting an order to an account, queuing an
' account for printing, and renaming an account. Each method first copies the caller's IP, GUID,
' URI and method into the shared Vars fields, because every WriteBackendLog line is prefixed from
' them. Each then builds a default JSON error payload, and all but the print method reload the
' backend configuration through ReadBackEndCFGJSONFILE(False) before any data access. The work is
' delegated to data objects (bd, bf, Pdv_Ordenar) or helper methods, and their result is
' serialized back as a JSON string. Every method returns a string and handles its errors by
' logging them and returning a payload.
Imports System.Web.Script.Serialization
Imports System.Web
Imports System.Net.Http
Imports System.Xml.Serialization
Imports System.Security.Cryptography
Imports System.Data.SqlClient

Partial Public Class BackendPdv

    ''' <summary>
    ''' Returns the employee's account count as text, produced by
    ''' bd.GetCuentCountAllCuentasEmpleado; a config failure or any exception leaves the default Not
    ''' Found payload as the answer.
    ''' </summary>
    Public Async Function GetCuentaCountAllCuentasEmpleado(employeId As String, stip As String, stguid As String, uri As String, method As String) As Task(Of String)
        Dim response As String
        ' These assignments must come before any logging or payload building, since both read the
        ' Vars fields rather than the parameters.
        Vars.mIp = stip
        Vars.mStrGUID = stguid
        Vars.mStrUri = uri
        Vars.mMethod = method
        ' Resets the instance table that PutCuentaCuentaId also fills; this method does not read
        ' it afterwards.
        dtCuenta = New DataTable

        Dim PLUVista = New PLUVista
        Dim oResult As DateTime = DateTime.Now
        ' Default answer for every early return and for the Catch below. Example: uri "/cuenta/x"
        ' with stip " host1 " gives details "uri=/cuenta/x;client=host1". This line sits outside
        ' the Try, so stip must not be Nothing or Trim throws to the caller.
        response = Newtonsoft.Json.JsonConvert.SerializeObject(New With {.timestamp = oResult.ToString("yyyy-MM-dd HH:mm:ss"), .message = "Could not open JPA EntityManager", .details = "uri=" & Vars.mStrUri & ";client=" & Vars.mIp.Trim(), .error = "Not Found"})

        Dim cuentasList = New List(Of CardexVista)
        Try
            ' A False result means the backend configuration could not be loaded; the method logs
            ' at level 3, the level every error path here uses, and skips the database call.
            If ReadBackEndCFGJSONFILE(False) = False Then
                WriteBackendLog(Vars.mStrGUID & " -- " & Vars.mIp & " -- " & Vars.mMethod & " -- " & Vars.mStrUri & " -- " & "Error ReadBackEndCFGJSONFILE.", 3, Nothing)
                Return response
            End If
            ' The bd call is synchronous, so Task.Run keeps it off the awaiting thread; the object
            ' initializer sets the employee filter and a fixed "0" for PdvCta_StaAbi before the
            ' query runs.
            Dim res = Await Task.Run(Function() New bd With {.mstrPdvCta_Abr_ = employeId, .mstrPdvCta_StaAbi = "0"}.GetCuentCountAllCuentasEmpleado())
            response = CStr(res)
            WriteBackendLog(Vars.mStrGUID & " -- " & Vars.mIp & " -- " & Vars.mMethod & " -- " & Vars.mStrUri & " -- " & "Response: " & response, 0, Nothing)
        Catch ex As Exception
            ' The exception is only logged; response still holds the Not Found payload built
            ' before the Try.
            WriteBackendLog(Vars.mStrGUID & " -- " & Vars.mIp & " -- " & Vars.mMethod & " -- " & Vars.mStrUri & " -- " & "ERROR: ", 3, ex)
        End Try

        Return response
    End Function

    ''' <summary>
    ''' Serializes whatever AutomaticAccountResponse GetCuentaAutomaticaNumberAsync produces; on a
    ''' config failure or an exception the Not Found payload is returned instead.
    ''' </summary>
    Public Async Function GetCuentaCuentaAutomatica(stip As String, stguid As String, uri As String, method As String) As Task(Of String)
        Dim response As String
        Vars.mIp = stip
        Vars.mStrGUID = stguid
        Vars.mStrUri = uri
        Vars.mMethod = method

        Dim oResult As DateTime = DateTime.Now
        response = Newtonsoft.Json.JsonConvert.SerializeObject(New With {.timestamp = oResult.ToString("yyyy-MM-dd HH:mm:ss"), .message = "Could not open JPA EntityManager", .details = "uri=" & Vars.mStrUri & ";client=" & Vars.mIp.Trim(), .error = "Not Found"})
        Dim response_ = New AutomaticAccountResponse

        Try
            If ReadBackEndCFGJSONFILE(False) = False Then
                WriteBackendLog(Vars.mStrGUID & " -- " & Vars.mIp & " -- " & Vars.mMethod & " -- " & Vars.mStrUri & " -- " & "Error ReadBackEndCFGJSONFILE.", 3, Nothing)
                Return response
            End If
            response_ = Await GetCuentaAutomaticaNumberAsync()
            response = Newtonsoft.Json.JsonConvert.SerializeObject(response_).ToString
            WriteBackendLog(Vars.mStrGUID & " -- " & Vars.mIp & " -- " & Vars.mMethod & " -- " & Vars.mStrUri & " -- " & "Response: " & response, 0, Nothing)
        Catch ex As Exception
            WriteBackendLog(Vars.mStrGUID & " -- " & Vars.mIp & " -- " & Vars.mMethod & " -- " & Vars.mStrUri & " -- " & "ERROR: ", 3, ex)
        End Try

        Return response
    End Function

    ''' <summary>
    ''' Sends the posted order JSON in value to Pdv_Ordenar.PostOrder for the account accountId and
    ''' turns its OrdenarResponse into either a passthrough or an error payload carrying its msg.
    ''' </summary>
    Public Async Function PostCuentaAccountIdOrdenar(accountId As String, value As String, stip As String, stguid As String, uri As String, method As String) As Task(Of String)
        Dim response As String
        Vars.mIp = stip
        Vars.mStrGUID = stguid
        Vars.mStrUri = uri
        Vars.mMethod = method

        Dim oResult As DateTime = DateTime.Now
        ' message and error are Nothing here; the controller answers this payload with 500.
        response = Newtonsoft.Json.JsonConvert.SerializeObject(New With {.timestamp = oResult.ToString("yyyy-MM-dd HH:mm:ss"), .message = Nothing, .details = "uri=" & Vars.mStrUri & ";client=" & Vars.mIp.Trim(), .error = Nothing})

        Try
            If ReadBackEndCFGJSONFILE(False) = False Then
                WriteBackendLog(Vars.mStrGUID & " -- " & Vars.mIp & " -- " & Vars.mMethod & " -- " & Vars.mStrUri & " -- " & "Error ReadBackEndCFGJSONFILE.", 3, Nothing)
                Return response
            End If
            ' The posted order's products go to the open account whose PdvCta_Con is accountId.
            ' A failure keeps the payload above with its error set: "no fue encontrado" for an
            ' account that is not open.
            Dim objRes = Newtonsoft.Json.JsonConvert.DeserializeObject(Of OrdenarResponse)(Await New Pdv_Ordenar().PostOrder(value, stguid, stip, uri, "", "", method, False, CInt(accountId)))
            ' The status is compared as the string "200"; only then is the whole OrdenarResponse
            ' returned as it came.
            If objRes.status = "200" Then
                response = Newtonsoft.Json.JsonConvert.SerializeObject(objRes)
            Else
                response = Newtonsoft.Json.JsonConvert.SerializeObject(New With {.timestamp = oResult.ToString("yyyy-MM-dd HH:mm:ss"), .message = Nothing, .details = "uri=" & Vars.mStrUri & ";client=" & Vars.mIp.Trim(), .error = objRes.msg})
            End If
            ' The full request body is written to the log along with the response.
            WriteBackendLog(Vars.mStrGUID & " -- " & Vars.mIp & " -- " & Vars.mMethod & " -- " & Vars.mStrUri & " -- " & "Request: & " & value & " Response: " & response, 0, Nothing)
        Catch ex As Exception
            WriteBackendLog(Vars.mStrGUID & " -- " & Vars.mIp & " -- " & Vars.mMethod & " -- " & Vars.mStrUri & " -- " & "ERROR Request: " & value, 3, ex)
            ' The timestamp is refreshed so the error payload shows when the failure happened, not
            ' when the request arrived.
            oResult = DateTime.Now
            response = Newtonsoft.Json.JsonConvert.SerializeObject(New With {.timestamp = oResult.ToString("yyyy-MM-dd HH:mm:ss"), .message = "Ha ocurrido un error al abrir esta cuenta. Contacte con soporte técnico.", .details = "uri=" & Vars.mStrUri & ";client=" & Vars.mIp.Trim(), .error = "Ha ocurrido un error al abrir esta cuenta. Contacte con soporte técnico."})
        End Try

        Return response
    End Function

    ''' <summary>
    ''' Records a print request for account num_cuenta through UPSERTCuentaImpTabAsync and, when a
    ''' row is affected, echoes a PdvImpTab with status and nota both "0"; every other path returns
    ''' a support-message payload.
    ''' </summary>
    Public Async Function PostCuentaImprimirCuentaNumCuenta(num_cuenta As String, pos As String, emp_imp As String, stip As String, stguid As String, uri As String, method As String) As Task(Of String)
        Dim response As String
        Vars.mIp = stip
        Vars.mStrGUID = stguid
        Vars.mStrUri = uri
        Vars.mMethod = method

        Dim oResult As DateTime = DateTime.Now
        response = Newtonsoft.Json.JsonConvert.SerializeObject(New With {.timestamp = oResult.ToString("yyyy-MM-dd HH:mm:ss"), .message = "Ha ocurrido un error al imprimir esta cuenta. Contacte con soporte técnico.", .details = "uri=" & Vars.mStrUri & ";client=" & Vars.mIp.Trim(), .error = "Ha ocurrido un error al imprimir esta cuenta. Contacte con soporte técnico."})

        Try
            Dim resulPDV = New PdvImpTab
            ' pos and emp_imp are checked before the configuration is read, so a value like "A"
            ' returns the default print-error payload without loading config. IsNumeric also
            ' accepts values such as "1.5", which pass through unchanged as strings.
            If IsNumeric(pos) = False Then
                WriteBackendLog(Vars.mStrGUID & " -- " & Vars.mIp & " -- " & Vars.mMethod & " -- " & Vars.mStrUri & " -- " & "Error PostCuentaImprimirCuentaNumCuenta, value: pos=" & pos & ", emp_imp=" & emp_imp, 3, Nothing)
                Return response
            End If
            If IsNumeric(emp_imp) = False Then
                WriteBackendLog(Vars.mStrGUID & " -- " & Vars.mIp & " -- " & Vars.mMethod & " -- " & Vars.mStrUri & " -- " & "Error PostCuentaImprimirCuentaNumCuenta, value: pos=" & pos & ", emp_imp=" & emp_imp, 3, Nothing)
                Return response
            End If
            If ReadBackEndCFGJSONFILE(False) = False Then
                WriteBackendLog(Vars.mStrGUID & " -- " & Vars.mIp & " -- " & Vars.mMethod & " -- " & Vars.mStrUri & " -- " & "Error ReadBackEndCFGJSONFILE.", 3, Nothing)
                Return response
            End If
            ' emp_imp is passed before pos, and the last argument is a fixed 0; a result of 0 or
            ' less takes the Else branch and keeps the default payload, logged at level 2.
            Dim resul = Await UPSERTCuentaImpTabAsync(num_cuenta, emp_imp, pos, 0)
            If resul > 0 Then
                ' num_cuenta is not checked up front; CInt here throws for a non-numeric value
                ' only after the upsert has already run, and the Catch then replaces the answer.
                resulPDV = New PdvImpTab() With {
                    .ptr = CInt(num_cuenta),
                    .pos = pos,
                    .empleado_impr = emp_imp,
                    .status = "0",
                    .nota = "0"
                }
                response = Newtonsoft.Json.JsonConvert.SerializeObject(resulPDV).ToString
                WriteBackendLog(Vars.mStrGUID & " -- " & Vars.mIp & " -- " & Vars.mMethod & " -- " & Vars.mStrUri & " -- " & "Request: pos=" & pos & ", emp_imp=" & emp_imp & " Response: " & response, 0, Nothing)
            Else
                WriteBackendLog(Vars.mStrGUID & " -- " & Vars.mIp & " -- " & Vars.mMethod & " -- " & Vars.mStrUri & " -- " & "Request: pos=" & pos & ", emp_imp=" & emp_imp & " Response: " & response, 2, Nothing)
            End If
        Catch ex As Exception
            WriteBackendLog(Vars.mStrGUID & " -- " & Vars.mIp & " -- " & Vars.mMethod & " -- " & Vars.mStrUri & " -- " & "ERROR Request: pos=" & pos & ", emp_imp=" & emp_imp, 3, ex)
            oResult = DateTime.Now
            ' Any exception, including a failed CInt on num_cuenta, swaps the print message for
            ' the generic open-account support message.
            response = Newtonsoft.Json.JsonConvert.SerializeObject(New With {.timestamp = oResult.ToString("yyyy-MM-dd HH:mm:ss"), .message = "Ha ocurrido un error al abrir esta cuenta. Contacte con soporte técnico.", .details = "uri=" & Vars.mStrUri & ";client=" & Vars.mIp.Trim(), .error = "Ha ocurrido un error al abrir esta cuenta. Contacte con soporte técnico."})
        End Try

        Return response
    End Function

    ''' <summary>
    ''' Renames account num_cuenta with the name from the PutCuenta JSON in value and returns the
    ''' updated CuentaVista. A missing account yields the "no existe" payload, and a null body
    ''' yields an empty string.
    ''' </summary>
    Public Async Function PutCuentaCuentaId(num_cuenta As String, value As String, stip As String, stguid As String, uri As String, method As String) As Task(Of String)
        Dim response As String
        Vars.mIp = stip
        Vars.mStrGUID = stguid
        Vars.mStrUri = uri
        Vars.mMethod = method

        Dim oResult As DateTime = DateTime.Now
        response = Newtonsoft.Json.JsonConvert.SerializeObject(New With {.timestamp = oResult.ToString("yyyy-MM-dd HH:mm:ss"), .message = "Could not open JPA EntityManager", .details = "uri=" & Vars.mStrUri & ";client=" & Vars.mIp.Trim(), .error = "Could not open JPA EntityManager"})

        Try
            If ReadBackEndCFGJSONFILE(False) = False Then
                WriteBackendLog(Vars.mStrGUID & " -- " & Vars.mIp & " -- " & Vars.mMethod & " -- " & Vars.mStrUri & " -- " & "Error ReadBackEndCFGJSONFILE.", 3, Nothing)
                Return response
            End If
            ' A malformed body throws here and is handled by the outer Catch; a body that
            ' deserializes to Nothing, such as "null", returns "" rather than a JSON payload.
            Dim ModCuenta = Newtonsoft.Json.JsonConvert.DeserializeObject(Of PutCuenta)(value)
            If IsNothing(ModCuenta) = True Then
                Return ""
            End If
            Try
                oResult = DateTime.Now
                ' The default is switched to the "does not exist" payload now, so an update that
                ' returns no rows answers Not Found.
                response = Newtonsoft.Json.JsonConvert.SerializeObject(New With {.timestamp = oResult.ToString("yyyy-MM-dd HH:mm:ss"), .message = "La cuenta en la que intenta operar no existe.", .details = "uri=" & Vars.mStrUri & ";client=" & Vars.mIp.Trim(), .error = "Not Found"})
                If IsNothing(ModCuenta.name) = True Then
                    ' A missing name is replaced by an empty string, so the update always receives
                    ' a non-Nothing value.
                    ModCuenta.name = ""
                End If
                ' The instance field dtCuenta is replaced by the table that UpdCuentaName returns;
                ' the rows checked below come from that table.
                dtCuenta = Await Task.Run(Function() New bf With {.mintPdvCta_Con_ = num_cuenta, .mstrPdvCta_NomCta_ = ModCuenta.name}.UpdCuentaName())
                If Me.dtCuenta.Rows.Count > 0 Then
                    ' Only the first returned row is mapped; if the mapping yields Nothing, the
                    ' Not Found payload stays.
                    Dim result = CType(RowToObject(Me.dtCuenta.Rows(0), 1, Nothing), CuentaVista)
                    If IsNothing(result) = False Then
                        ' Vars.JSONDecimalSettings is passed here, unlike the other serializations
                        ' in these methods, so the account's fields go through those settings.
                        response = Newtonsoft.Json.JsonConvert.SerializeObject(result, Vars.JSONDecimalSettings).ToString
                    End If
                End If
            Catch ex As Exception
                ' Failures in the update or the mapping are caught here, so the method still
                ' reaches the normal request/response log below.
                oResult = DateTime.Now
                response = Newtonsoft.Json.JsonConvert.SerializeObject(New With {.timestamp = oResult.ToString("yyyy-MM-dd HH:mm:ss"), .message = "Ha ocurrido un error al abrir esta cuenta. Contacte con soporte técnico.", .details = "uri=" & Vars.mStrUri & ";client=" & Vars.mIp.Trim(), .error = "Ha ocurrido un error al abrir esta cuenta. Contacte con soporte técnico."})
                WriteBackendLog(Vars.mStrGUID & " -- " & Vars.mIp & " -- " & Vars.mMethod & " -- " & Vars.mStrUri & " -- " & "ERROR Request: " & value, 3, ex)
            End Try
            ' Runs after success and after an inner failure alike, so an inner error is logged
            ' twice: once at level 3 and again here at level 0 with the error payload.
            WriteBackendLog(Vars.mStrGUID & " -- " & Vars.mIp & " -- " & Vars.mMethod & " -- " & Vars.mStrUri & " -- " & "Request: & " & value & " Response: " & response, 0, Nothing)
        Catch ex As Exception
            WriteBackendLog(Vars.mStrGUID & " -- " & Vars.mIp & " -- " & Vars.mMethod & " -- " & Vars.mStrUri & " -- " & "ERROR Request: " & value, 3, ex)
            oResult = DateTime.Now
            response = Newtonsoft.Json.JsonConvert.SerializeObject(New With {.timestamp = oResult.ToString("yyyy-MM-dd HH:mm:ss"), .message = "Ha ocurrido un error al abrir esta cuenta. Contacte con soporte técnico.", .details = "uri=" & Vars.mStrUri & ";client=" & Vars.mIp.Trim(), .error = "Ha ocurrido un error al abrir esta cuenta. Contacte con soporte técnico."})
        End Try

        Return response
    End Function

End Class
