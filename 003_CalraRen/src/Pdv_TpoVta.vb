' Reads the sales types from the PdvTpo table and returns them as indented JSON in a
' TiposVentaResponse. GetTpoVta first copies the caller's context into shared Vars fields, then
' reads the backend config file. If that read fails, it returns a 500 response at once, without
' the audit call. Otherwise it fills a DataTable, strips the "PdvTpo_" column prefix and trims the
' values. It then maps each row to a TiposDeVenta and records the outcome through
' SubsFunc.AddToCardex before serializing.
Imports System.Data
Imports System.Data.SqlClient
Imports System.Diagnostics.Eventing
Imports Newtonsoft.Json
Imports System.Web.Script.Serialization
Imports System.Data.SQLite

Public Class Pdv_TpoVta


    Public Async Function GetTpoVta(strip As String, strguid As String, uri As String, userid As String, _
                        username As String, method As String, Optional terminal As String = "", _
                        Optional nomL As String = "", Optional nomC As String = "") As Task(Of String)

        ' These shared fields are set before any other step, so they reflect this call's arguments
        ' from here on.
        Vars.mIp = strip
        Vars.mStrGUID = strguid
        Vars.mStrUri = uri
        Vars.mStrUserid = userid
        Vars.mStrUsername = username
        Vars.mStrNomL = nomL
        Vars.mStrNomC = nomC
        Vars.mStrTerminal = terminal

        Dim dtPdvTpo As New DataTable

        Dim objSalidaData As New List(Of TiposDeVenta)
        ' The table is still empty here, so count starts at 0 and is reset from the filled table
        ' near the end.
        Dim objSalida As New TiposVentaResponse With {.count = dtPdvTpo.Rows.Count, _
                                                       .msg = "plus found", .status = "200", _
                                                       .tiposVenta = objSalidaData
        }

        Try

            If SubsFunc_Generic.ReadBackEndCFGJSONFILE(True) = False Then
                objSalida.msg = Vars.mDllMsg
                objSalida.status = "500"
                Return JsonConvert.SerializeObject(objSalida, Formatting.Indented).ToString
            End If

            Dim strSQL As String = ""
            ' ISNULL turns a null PdvTpo_Tab into 0, so the Field(Of Integer) read of Tab below
            ' never meets DBNull.
            strSQL = "SELECT PdvTpo_Cve, PdvTpo_Des, ISNULL(PdvTpo_Tab, 0) AS PdvTpo_Tab FROM PdvTpo"
            Using mConnection As New SqlConnection(Vars.mStrBDPdvConn)
                Using mCmd As New SqlCommand(strSQL, mConnection)
                    mCmd.CommandType = CommandType.Text

                    Using mDa As New SqlDataAdapter(mCmd)
                        ' Fill runs on a thread-pool thread, and the await sits inside the Using
                        ' blocks, so the adapter, command and connection outlive the fill.
                        Await Task.Run(Function() mDa.Fill(dtPdvTpo))
                    End Using

                End Using

            End Using

            Try
                ' Renaming, for example, PdvTpo_Cve to Cve lets the row mapping use the short
                ' names; errors while renaming are swallowed.
                For Each dcRow As DataColumn In dtPdvTpo.Columns
                    dcRow.ColumnName = dcRow.ColumnName.Replace("PdvTpo_", "")
                Next
            Catch ex As Exception

            End Try

            dtPdvTpo = SubsFunc_Generic.Trim_Datatable(dtPdvTpo)

            'do your stuff for each row
            For Each row As DataRow In dtPdvTpo.Rows

                ' A column whose type does not match Field(Of T) throws here, sending control to
                ' the outer Catch with the rows mapped so far kept.
                Dim objSalidaRowData As New TiposDeVenta With {
                    .Cve = row.Field(Of Integer)("Cve"),
                    .Tab = row.Field(Of Integer)("Tab"),
                    .Des = row.Field(Of String)("Des")
                }

                objSalidaData.Add(objSalidaRowData)
            Next

            objSalida.status = "200"
            objSalida.msg = dtPdvTpo.Rows.Count & " types found"

        Catch ex As Exception
            SubsFunc_Generic.WriteErrorLog("GetTpoVta //>> " & ex.Message)
            ' Any failure, including a bad connection, is reported as 404 with the exception text
            ' as msg.
            objSalida.status = "404"
            objSalida.msg = ex.Message
        End Try

        objSalida.count = dtPdvTpo.Rows.Count
        objSalida.tiposVenta = objSalidaData

        ' This sits outside the Try; a non-numeric user id is audited as 0.
        Dim intUserId As Integer = 0
        Integer.TryParse(userid, intUserId)
        Call SubsFunc.AddToCardex(uri, method, objSalida.status, _
                                   objSalida.msg, intUserId, username)
        Return JsonConvert.SerializeObject(objSalida, Formatting.Indented).ToString
    End Function


End Class
