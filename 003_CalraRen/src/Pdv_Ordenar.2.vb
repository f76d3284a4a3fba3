Imports System.Data.SqlClient
Imports System.Data.SQLite

Partial Public Class Pdv_Ordenar

    ''' <summary>
    ''' Adds the order's customers to PdvCli of BDPdv, or updates the ones whose clave already
    ''' stands there. A customer without clave is skipped. Returns False with mDllMsg set on the
    ''' first failure.
    ''' </summary>
    Private Function InsertUpdateClientes(ByVal dtClientes As DataTable) As Boolean
        ' An empty or missing table counts as success, so no connection is opened for it.
        If dtClientes Is Nothing OrElse dtClientes.Rows.Count = 0 Then Return True
        Try
            ' One connection serves every row, and each row runs its own command. No transaction
            ' wraps them, so rows written before a failure stay written.
            Using cnn As New SqlConnection(mStrBDPdvConn)
                cnn.Open()
                For Each rw As DataRow In dtClientes.Rows
                    ' Only the clave is trimmed, so a clave of blanks becomes "" and the row is
                    ' skipped, while the other fields are sent as read.
                    Dim clave As String = If(IsDBNull(rw("clave")), "", CStr(rw("clave")).Trim)
                    If clave = "" Then Continue For
                    Using cmd As New SqlCommand("
IF EXISTS (SELECT 1 FROM PdvCli WHERE PdvCli_Cve = @cve)
    UPDATE PdvCli SET PdvCli_Nom = @nom, PdvCli_Dom = @dom, PdvCli_Col = @col, PdvCli_Ciu = @ciu, PdvCli_Cp = @cp, PdvCli_Email = @email, PdvCli_Tel = @tel, PdvCli_Cel = @cel, PdvCli_Lin1 = @lin1, PdvCli_Lin2 = @lin2, PdvCli_Lin3 = @lin3, PdvCli_Lin4 = @lin4 WHERE PdvCli_Cve = @cve
ELSE
    INSERT INTO PdvCli (PdvCli_Cve, PdvCli_Nom, PdvCli_Dom, PdvCli_Col, PdvCli_Ciu, PdvCli_Cp, PdvCli_Email, PdvCli_Tel, PdvCli_Cel, PdvCli_Lin1, PdvCli_Lin2, PdvCli_Lin3, PdvCli_Lin4, PdvCli_FecAlt) VALUES (@cve, @nom, @dom, @col, @ciu, @cp, @email, @tel, @cel, @lin1, @lin2, @lin3, @lin4, @fecAlt)", cnn)
                        cmd.Parameters.AddWithValue("@cve", clave)
                        ' Each pair maps a SQL parameter to the DataTable column that fills it. A
                        ' null cell is sent as "", and a column missing from the table throws and
                        ' ends the whole call in the catch.
                        For Each p As String() In {({"@nom", "nombre"}), ({"@dom", "domicilio"}), ({"@col", "colonia"}), ({"@ciu", "ciudad"}), ({"@cp", "cp"}), ({"@email", "correo"}), ({"@tel", "tel"}), ({"@cel", "cel"}), ({"@lin1", "memo1"}), ({"@lin2", "memo2"}), ({"@lin3", "memo3"}), ({"@lin4", "memo4"})}
                            cmd.Parameters.AddWithValue(p(0), If(IsDBNull(rw(p(1))), "", CStr(rw(p(1)))))
                        Next
                        ' The date is sent for every row, but only the INSERT branch uses it, so
                        ' an update keeps the customer's first registration date.
                        cmd.Parameters.AddWithValue("@fecAlt", DateTime.Now)
                        cmd.ExecuteNonQuery()
                    End Using
                Next
            End Using
            Return True
        Catch ex As Exception
            ' After a False return the caller reads mDllMsg for the reason.
            mDllMsg = "Error al actualizar clientes //> " & ex.Message
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Records the web order in ordersRequest of the SQLite store (web note and time, the till
    ''' account it became, the result, the caller) and its request body in ordersRequest_cardex.
    ''' Times are stored as Unix seconds. A failure is only logged.
    ''' </summary>
    Private Sub AddOrderToCardex(ByVal webDate As DateTime, ByVal webOrder As String, ByVal pdvCta As String, ByVal strJSON As String, ByVal folioPaypal As String, ByVal userid As String, ByVal username As String)
        Try
            Using cnn As New SQLiteConnection(mStrSQLiteDataDBConnString)
                cnn.Open()
                ' Both statements run in one batch on the same connection, so ExecuteScalar
                ' returns the rowid of the row just inserted, which links the cardex row below.
                Using cmd As New SQLiteCommand("INSERT INTO ordersRequest (webOrder, webDate, pdvCta, pdvFec, status, msg, ipaddr, folioPaypal, userid, username) VALUES (@webOrder, @webDate, @pdvCta, @pdvFec, @status, @msg, @ipaddr, @folioPaypal, @userid, @username); SELECT last_insert_rowid();", cnn)
                    cmd.Parameters.AddWithValue("@webOrder", If(webOrder, ""))
                    cmd.Parameters.AddWithValue("@webDate", CLng(TimeToUnix(webDate)))
                    cmd.Parameters.AddWithValue("@pdvCta", If(pdvCta, ""))
                    cmd.Parameters.AddWithValue("@pdvFec", CLng(TimeToUnix(mDatFecOrdenarNota)))
                    ' Status and message are whatever the order run left in the shared mDllStatus
                    ' and mDllMsg, so this must be called after they are set.
                    cmd.Parameters.AddWithValue("@status", If(mDllStatus, ""))
                    cmd.Parameters.AddWithValue("@msg", If(mDllMsg, ""))
                    cmd.Parameters.AddWithValue("@ipaddr", If(mIp, ""))
                    cmd.Parameters.AddWithValue("@folioPaypal", If(folioPaypal, ""))
                    ' Val reads the leading number, so "12" and "12x" give 12, and an empty or
                    ' non-numeric id gives 0.
                    cmd.Parameters.AddWithValue("@userid", CInt(Val(userid)))
                    cmd.Parameters.AddWithValue("@username", If(username, ""))
                    Dim requestId As Long = CLng(cmd.ExecuteScalar())
                    cmd.CommandText = "INSERT INTO ordersRequest_cardex (request_id, request_text) VALUES (@request_id, @request_text)"
                    ' The command and connection are reused, and the parameters are cleared
                    ' because the second statement takes only its own two.
                    cmd.Parameters.Clear()
                    cmd.Parameters.AddWithValue("@request_id", requestId)
                    cmd.Parameters.AddWithValue("@request_text", If(strJSON, ""))
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        Catch ex As Exception
            WriteErrorLog("AddOrderToCardex - " & ex.Message, False, ex)
        End Try
    End Sub

End Class
