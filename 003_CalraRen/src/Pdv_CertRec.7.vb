' Reads every row of the PdvIva table and returns it as indented JSON; the two other classes are
' empty. GetIva copies the caller's context into the shared Vars fields, loads the backend
' configuration, fills a DataTable, renames its columns, maps each row to an Iva and wraps the
' list in a TablaIvaResponse.
Imports System.Data.SqlClient
Imports Newtonsoft.Json

Partial Public Class Pdv_CertRec

End Class

Public Class Pdv_Clientes
End Class

Public Class Pdv_Iva

    Public Async Function GetIva( stip As String, stGUID As String, uri As String, userid As String, username As String, method As String, Optional terminal As String = "",
                                  Optional nomL As String = "", Optional nomC As String = "") As Task(Of String)
        Vars.mIp = stip
        Vars.mStrGUID = stGUID
        Vars.mStrUri = uri
        Vars.mStrUserid = userid
        Vars.mStrUsername = username
        Vars.mStrNomL = nomL 'mstroEMPNom (1)
        Vars.mStrNomC = nomC 'mStroEmpNom (2)
        Vars.mStrTerminal = terminal

        Dim dtPdvIva As New DataTable
        Dim objIva As New List(Of Iva)
        ' The count starts at 0 because the table is still empty, and the preset "200" status is
        ' replaced on every path.
        Dim objIvaRes As New TablaIvaResponse With {.count = dtPdvIva.Rows.Count, .msg = " found", .status = "200", .iva = objIva}

        Try
            Dim mCon As String
            ' If the configuration fails to load, the method returns early with status 500 and the
            ' message from Vars.mDllMsg, so no cardex audit entry is written.
            If SubsFunc_Generic.ReadBackEndCFGJSONFILE( True ) = False Then
                objIvaRes.msg = Vars.mDllMsg
                objIvaRes.status = "500"

                Return Newtonsoft.Json.JsonConvert.SerializeObject(objIvaRes, Formatting.Indented).ToString

            End If
            mCon = "SELECT * FROM PdvIva"

            Using sqlCon As New SqlConnection( Vars.mStrBDPdvConn )
                Using sqlCom As New SqlCommand( mCon, sqlCon )
                    With sqlCom
                        .CommandType = CommandType.Text
                        Using sqlDa As New SqlDataAdapter( sqlCom )
                            ' Fill runs inside Task.Run, so the query does not block the awaiting
                            ' caller.
                            Await Task.Run( Function() sqlDa.Fill( dtPdvIva ) )
                        End Using
                    End With
                End Using
            End Using

            'Quitar el prefijo de la tabla en el nombre de las columnas para serializacion
            Try
                ' Renaming, for example, "PdvIva_Cve" to "Cve" is what lets the Field lookups
                ' below find their columns.
                For Each col As DataColumn In dtPdvIva.Columns
                    col.ColumnName = col.ColumnName.Replace("PdvIva_", "")
                Next
            Catch ex As Exception

            End Try

            For Each row As DataRow In dtPdvIva.Rows
                ' A null Porc makes Field(Of Decimal) throw, which sends control to the outer
                ' Catch with status 404.
                Dim newIva As New Iva With {
                    .Cve = row.Field(Of String)("Cve"),
                    .Porc = row.Field(Of Decimal)("Porc")
                }
                objIva.Add(newIva)
            Next
            objIvaRes.status = "200"
            objIvaRes.msg = (dtPdvIva.Rows.Count) & " found"

        Catch ex As Exception
            SubsFunc_Generic.WriteErrorLog( "GetTpoVta //>> " & ex.Message, False, Nothing )
            objIvaRes.status = "404"
            objIvaRes.msg = ex.Message
        End Try

        ' Sits outside the Try; a userid that is not an integer is audited as 0.
        SubsFunc.AddToCardex(uri, method, objIvaRes.status, objIvaRes.msg, CInt(Val(userid)), username, "")
        ' These are set after the Try, so on an error the response still carries the rows already
        ' read and the Iva objects already mapped.
        objIvaRes.count = dtPdvIva.Rows.Count
        objIvaRes.iva = objIva
        Return Newtonsoft.Json.JsonConvert.SerializeObject(objIvaRes, Formatting.Indented).ToString

    End Function

End Class
