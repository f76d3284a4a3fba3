Imports System.Data
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.ServiceModel
Imports System.Web
Imports Newtonsoft.Json
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports CalraRen.BackendPdv.ReturnImpuesto
Imports System.Runtime.Caching
Imports System.Data.SQLite
Imports CalraRen.BackendPdv

Partial Public Class BackendPdv

    '  ********   Seccion Posts   ********
    '
    '***********************************************************************************************************************************************************************************************
    '***********************************************************      EMPLEADOS      ***************************************************************************************************
    '***********************************************************************************************************************************************************************************************
    ''' <param name="value">numempleado,pos,ipTablet</param>
    ''' <param name="tipo">0 registrar, 1 cerrar</param>
    ''' <param name="method">POST</param>
    ''' <returns>EmpleadoVista</returns>
    Public Async Function PostEmpleadosLog(ByVal value As String, ByVal tipo As Integer, ByVal stip As String, ByVal stguid As String, uri As String, method As String) As Task(Of String)
        'Log exec
        Vars.mIp = stip
        ' The request GUID, client IP, URI and method go into Vars so that every WriteBackendLog
        ' call below can build the same "guid -- ip -- method -- uri" prefix. Vars.mIp is also
        ' trimmed into the details field of each error response.
        Vars.mStrGUID = stguid
        Vars.mStrUri = uri
        Vars.mMethod = method
        ' dtEmpleados is reset before the lookup so that rows from an earlier call on this
        ' instance are not read if this call returns early.
        Me.dtEmpleados = New DataTable

        ' The code starts with an empty EmpleadoVista and replaces it only when the lookup returns
        ' rows.
        Dim rtn As New EmpleadoVista
        Dim empNumero As String = String.Empty
        Dim pos As String = String.Empty
        Dim ipTablet As String = String.Empty

        ' This is the default response. It is returned when the config read fails, when an
        ' exception is caught before values is reassigned, and when a status write reports
        ' failure.
        Dim values As String = JsonConvert.SerializeObject(New With {.timestamp = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"), .message = "Could not open JPA EntityManager", .details = "uri=" + Vars.mStrUri + ";client=" + Vars.mIp.Trim(), .[error] = "Not Found"})

        Try
            ' Malformed JSON in value throws here and ends in the Catch block, so the caller gets
            ' the default error above.
            Dim oEmpleado As EmpleadoLog = JsonConvert.DeserializeObject(Of EmpleadoLog)(value)
            empNumero = oEmpleado.num_empleado
            pos = oEmpleado.pos
            ipTablet = oEmpleado.ipTablet

            ' The backend configuration is loaded before the employee query runs. If loading
            ' fails, the code logs with level 3 and sends the default error.
            If Not ReadBackEndCFGJSONFILE(False) Then
                WriteBackendLog(Vars.mStrGUID + " -- " + Vars.mIp + " -- " + Vars.mMethod + " -- " + Vars.mStrUri + " -- " + "Error ReadBackEndCFGJSONFILE.", 3)

                Return values
            End If

            ' An empty employee number is logged with level 2 and answered as not found. The
            ' message text then holds an empty number.
            If String.IsNullOrEmpty(empNumero) Then
                WriteBackendLog(Vars.mStrGUID + " -- " + Vars.mIp + " -- " + Vars.mMethod + " -- " + Vars.mStrUri + " -- " + "num_empleado null or empty.", 2)

                Dim ret = JsonConvert.SerializeObject(New With {.timestamp = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"), .message = "El empleado con número: " + empNumero + " no fue encontrado", .details = "uri=" + Vars.mStrUri + ";client=" + Vars.mIp.Trim(), .[error] = "Not Found"})

                Return ret
            End If

            ' The employee query runs on the thread pool through Task.Run and is awaited, so the
            ' caller's thread is not blocked.
            Me.dtEmpleados = Await Task.Run(Function() New az With {.mstrPdvEmp_Cve_ = empNumero}.GetEmployee())

            If Me.dtEmpleados.Rows.Count > 0 Then
                ' Columns are read by position 0 to 10, so the query's column order and types must
                ' match. Field(Of Integer) throws on a DBNull or a type mismatch, which sends
                ' control to the Catch block. If several rows come back, rtn keeps the last one.
                For Each dr As DataRow In Me.dtEmpleados.Rows
                    Dim objEmp As New EmpleadoVista

                    objEmp.id = dr.Field(Of String)(0)
                    objEmp.nombre_largo = dr.Field(Of String)(1)
                    objEmp.nombre_corto = dr.Field(Of String)(2)
                    objEmp.autorizacion = dr.Field(Of String)(3)
                    objEmp.contrasena = dr.Field(Of String)(4)
                    objEmp.correo = dr.Field(Of String)(5)
                    objEmp.status = dr.Field(Of Integer)(6)
                    objEmp.turno = dr.Field(Of Integer)(7)
                    objEmp.vec = dr.Field(Of String)(8)
                    objEmp.vec_emp_pos = dr.Field(Of String)(9)
                    objEmp.max_ctas = dr.Field(Of Integer)(10)
                    rtn = objEmp
                Next

                'validate
                If tipo = 0 Then
                    ' Only registration (tipo 0) checks pos. Closing ignores the terminal
                    ' completely.
                    If String.IsNullOrEmpty(pos) Then
                        WriteBackendLog(Vars.mStrGUID + " -- " + Vars.mIp + " -- " + Vars.mMethod + " -- " + Vars.mStrUri + " -- " + "pos null or empty.", 2)

                        Dim ret = JsonConvert.SerializeObject(New With {.timestamp = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"), .message = "Terminal " + pos + " no fue encontrada", .details = "uri=" + Vars.mStrUri + ";client=" + Vars.mIp.Trim(), .[error] = "Not Found"})

                        Return ret
                    End If
                    ' IsNumeric is loose: values such as "1.5" or " 3" pass this check.
                    If Not IsNumeric(pos) Then
                        WriteBackendLog(Vars.mStrGUID + " -- " + Vars.mIp + " -- " + Vars.mMethod + " -- " + Vars.mStrUri + " -- " + "pos not numeric.", 2)

                        Dim ret = JsonConvert.SerializeObject(New With {.timestamp = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"), .message = "Terminal " + pos + " no fue encontrada", .details = "uri=" + Vars.mStrUri + ";client=" + Vars.mIp.Trim(), .[error] = "Not Found"})

                        Return ret
                    End If

                    ' Registration is allowed only when status is 0 or 1. Any other value, for
                    ' example 2, produces the "ya está ordenando" response. An employee already at
                    ' 1 can therefore register again and get the same success.
                    If rtn.status = 0 Or rtn.status = 1 Then
                        ' The employee must have turno exactly 1. Any other value means they are
                        ' not on shift.
                        If rtn.turno = 1 Then
                            ' PosAuth decides from the employee's vec_emp_pos value whether the
                            ' requested pos is allowed for them.
                            If PosAuth(rtn.vec_emp_pos, pos) Then
                                ' The status is set in memory before the write, so a successful
                                ' response already shows status 1. If the write fails, the
                                ' in-memory change is simply not returned.
                                rtn.status = 1

                                ' The result of InsEmpleado is used as a success flag. Only a true
                                ' result lets the employee data be returned to the caller.
                                Dim setStatus = Await Task.Run(Function() New ba With {.mstrPdvEmp_Cve_ = rtn.id, .mintPdvEmp_Sta_ = 1}.InsEmpleado())
                                If setStatus Then
                                    values = JsonConvert.SerializeObject(rtn).ToString
                                Else
                                    values = JsonConvert.SerializeObject(New With {.timestamp = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"), .message = "Could not open JPA EntityManager", .details = "uri=" + Vars.mStrUri + ";client=" + Vars.mIp.Trim(), .[error] = "Not Found"})
                                End If
                            Else
                                ' Unlike the not-found replies, this one repeats the full message
                                ' in the error field.
                                Dim retTermNotAuth = JsonConvert.SerializeObject(New With {.timestamp = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"), .message = "Terminal NO Autorizada para el empleado: " + empNumero, .details = "uri=" + Vars.mStrUri + ";client=" + Vars.mIp.Trim(), .[error] = "Terminal NO Autorizada para el empleado: " + empNumero})
                                values = retTermNotAuth
                            End If
                        Else
                            Dim retEmpNoTurno = JsonConvert.SerializeObject(New With {.timestamp = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"), .message = "El empleado con número: " + empNumero + " no está en turno", .details = "uri=" + Vars.mStrUri + ";client=" + Vars.mIp.Trim(), .[error] = "Not Found"})
                            values = retEmpNoTurno
                        End If
                    Else
                        Dim retEmpOrdenando = JsonConvert.SerializeObject(New With {.timestamp = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"), .message = "El empleado con número: " + empNumero + " ya está ordenando", .details = "uri=" + Vars.mStrUri + ";client=" + Vars.mIp.Trim(), .[error] = "El empleado con número: " + empNumero + " ya está ordenando"})
                        values = retEmpOrdenando
                    End If
                Else
                    ' Any non-zero tipo takes the close path. It sets status 0 without checking
                    ' pos, turno or the current status, and persists the change the same way as
                    ' registration.
                    rtn.status = 0
                    Dim setStatus = Await Task.Run(Function() New ba With {.mstrPdvEmp_Cve_ = rtn.id, .mintPdvEmp_Sta_ = 0}.InsEmpleado())
                    If setStatus Then
                        values = JsonConvert.SerializeObject(rtn).ToString
                    Else
                        Dim retNoOpen2 = JsonConvert.SerializeObject(New With {.timestamp = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"), .message = "Could not open JPA EntityManager", .details = "uri=" + Vars.mStrUri + ";client=" + Vars.mIp.Trim(), .[error] = "Not Found"})
                        values = retNoOpen2
                    End If
                End If

                ' The log leaves out the employee's password.
                WriteBackendLog(Vars.mStrGUID + " -- " + Vars.mIp + " -- " + Vars.mMethod + " -- " + Vars.mStrUri + " -- " + "Response: " + values.Replace("""contrasena"":" + JsonConvert.SerializeObject(rtn.contrasena), """contrasena"":null"), 0)
            Else
                ' No employee row was found. Registration gets a not-found JSON reply that is
                ' logged with level 2.
                If tipo = 0 Then
                    values = JsonConvert.SerializeObject(New With {.timestamp = DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss"), .message = "El empleado con número: " + empNumero + " no fue encontrado", .details = "uri=" + Vars.mStrUri + ";client=" + Vars.mIp.Trim(), .[error] = "Not Found"})
                    WriteBackendLog(Vars.mStrGUID + " -- " + Vars.mIp + " -- " + Vars.mMethod + " -- " + Vars.mStrUri + " -- " + "Response: " + values, 2)

                    Return values
                End If
                ' A close request for an unknown employee returns an empty string, not JSON, and
                ' writes no log entry.
                Return String.Empty
            End If
        Catch ex As Exception
            ' The exception is logged with level 3 and is not rethrown. The method then returns
            ' whatever values holds at that moment: the default error, or a response already built
            ' if the failure came later.
            WriteBackendLog(Vars.mStrGUID + " -- " + Vars.mIp + " -- " + Vars.mMethod + " -- " + Vars.mStrUri + " -- " + "ERROR: ", 3, ex)
        End Try

        ' Success and failure responses from the status write both reach the caller here. So does
        ' anything left in values after a caught exception.
        Return values
    End Function

End Class
