' Builds the branch list returned by the web service as a DataSet on a ListsResponse. By default
' the list comes from the in-memory dtSucursales table: rows without a url are dropped, blank
' descriptions are filled in, two columns are removed and the rest is sorted. When
' mIntReportsSucBdPdv is "1", that list is replaced by the PdvSuc table read from SQL Server and
' reshaped into sequential id, sucursal, descripcion and sistema columns. Status and message are
' written to the shared mDllStatus and mDllMsg fields as well as to the response on each exit
' path.
Option Compare Text

Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Data.SQLite
Imports System.Net.Mail
Imports System.Threading.Tasks
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Newtonsoft.Json

Partial Public Class Pdv_Reports

#Region "Web Service"

    Public Async Function GenerateSucList(userid As String) As Task(Of ListsResponse)
        Dim t = New ListsResponse
        Try
            ' Configuration must load before any branch data is read. On failure the method
            ' returns status 5000 with the current mDllMsg and no data.
            Dim resultCfg = Await ReadCFGJSONFile(False, "", False)
            If resultCfg = False Then
                mDllStatus = "5000"
                WriteErrorLog(mDllStatus & " - " & mDllMsg, False, Nothing)
                t.status = mDllStatus
                t.msg = mDllMsg
                t.sucess = False
                Return t
            End If
            strSucName = mStrNombreFiscal
            Dim dtSucCorp As New DataTable With {.TableName = "data"}
            ' Works on a copy so the shared dtSucursales table keeps its rows and columns.
            dtSucCorp = dtSucursales.Copy
            Dim rw As DataRow()
            ' LIKE with no wildcard works as an equality test, so rows whose url is an empty
            ' string are excluded.
            rw = dtSucCorp.Select("url not LIKE ''")
            Dim tablefilters = dtSucCorp.Clone
            For Each row In rw
                If row("descripcion") = "" Then
                    ' A blank description becomes the padded id, for example id 7 gives "Sucursal
                    ' 007". This changes the copied row, not the shared table.
                    row("descripcion") = "Sucursal " & row("id").ToString.PadLeft(3, "0"c)
                End If
                tablefilters.ImportRow(row)
            Next
            dtSucCorp = tablefilters.Copy
            dtSucCorp.TableName = "data"
            dtSucCorp.Columns.Remove("url")
            dtSucCorp.Columns.Remove("date")
            dtSucCorp.DefaultView.Sort = "Sucursal ASC"
            dtSucCorp = dtSucCorp.DefaultView.ToTable

            ' When this flag is set, the database tables replace the filtered list built above.
            If mIntReportsSucBdPdv = "1" Then
                strSQLQuery = "SELECT * FROM PdvPrm"
                'Se trae la información de la BD
                Using cnxBDPdv As New SqlConnection(mStrBDPdvConn)
                    Using cmdPdv As New SqlCommand(strSQLQuery, cnxBDPdv)
                        cmdPdv.CommandType = CommandType.Text
                        Using daPdv As New SqlDataAdapter(cmdPdv)
                            Await Task.Run(Function() daPdv.Fill(dtPdvPrm))
                        End Using
                    End Using
                End Using
                dtPdvPrm = Trim_Datatable(dtPdvPrm)
                ' The index is keyed on column 0 and is used just below to find the "0001"
                ' parameter row.
                idxRepPrm = BuildIndex(dtPdvPrm, 0)

                strSQLQuery = "SELECT * FROM PdvSuc"
                'Se trae la información de la BD
                Using cnxBDPdv As New SqlConnection(mStrBDPdvConn)
                    Using cmdPdv As New SqlCommand(strSQLQuery, cnxBDPdv)
                        cmdPdv.CommandType = CommandType.Text
                        Using daPdv As New SqlDataAdapter(cmdPdv)
                            Await Task.Run(Function() daPdv.Fill(dtPdvSuc))
                        End Using
                    End Using
                End Using
                dtPdvSuc = Trim_Datatable(dtPdvSuc)
                idxRepSuc = BuildIndex(dtPdvSuc, 0)

                If idxRepPrm.TryGetValue("0001", rwPlu) Then
                    ' The branch number comes from the "0001" parameter row. It falls back to
                    ' "000" when that row is missing.
                    strSucNumber = rwPlu("PdvPrm_Suc").ToString.Trim
                Else
                    strSucNumber = "000"
                End If

                If mIntReportsSucName = 0 Then
                    strSucName = GetSucName()
                Else
                    strSucName = mStrNombreFiscal
                End If

                ' This replaces the dtSucursales-based list with all PdvSuc rows. No url filter is
                ' applied here.
                dtSucCorp = dtPdvSuc.Copy
                dtSucCorp.TableName = "data"

                ' Drops the url, password and license columns so they are not part of the returned
                ' data.
                dtSucCorp.Columns.Remove("PdvSuc_Url")
                dtSucCorp.Columns.Remove("PdvSuc_Psw")
                dtSucCorp.Columns.Remove("PdvSuc_Lic")
                dtSucCorp.Columns.Add("sistema", GetType(String))
                dtSucCorp.Columns.Item("sistema").DefaultValue = "1"
                Dim column As New DataColumn() With {
                    .DataType = System.Type.GetType("System.Int32"), .ColumnName = "id", .AutoIncrement = True, .AutoIncrementSeed = 0, .AutoIncrementStep = 1
                }
                'Adding the Column to the Table
                dtSucCorp.Columns.Add(column)
                dtSucCorp.Columns.Item("PdvSuc_Cve").ColumnName = "sucursal"
                dtSucCorp.Columns.Item("PdvSuc_Des").ColumnName = "descripcion"
                ' The loop below writes by position, so it depends on id being at ordinal 0 and
                ' sistema at ordinal 3.
                dtSucCorp.Columns.Item("id").SetOrdinal(0)
                dtSucCorp.Columns.Item("sistema").SetOrdinal(3)
                dtSucCorp.DefaultView.Sort = "sucursal ASC"
                ' ToTable produces a new table in sorted order, and the auto-increment ids are
                ' then rewritten.
                dtSucCorp = dtSucCorp.DefaultView.ToTable
                Dim item As DataRow
                Dim contador = 0
                For Each item In dtSucCorp.Rows
                    ' Ids are renumbered from 0 in sucursal order, so three branches sorted as A,
                    ' B, C get ids 0, 1 and 2. Sistema is forced to "1" on every row.
                    item.Item(0) = contador
                    item.Item(3) = "1"
                    contador += 1
                Next
            End If
            Dim dtVariables As New DataTable With {.TableName = "variables"}
            dtVariables.Columns.Add("Usuario", GetType(String))
            dtVariables.Columns.Add("Sucursal", GetType(String))
            dtVariables.Columns.Add("Titulo", GetType(String))
            dtVariables.Columns.Add("Reporte", GetType(String))
            dtVariables.Columns.Add("NumeroDeReportes", GetType(Integer))
            ' NumeroDeReportes is the row count of whichever list ended up in dtSucCorp.
            dtVariables.Rows.Add(userid, strSucName, "Listado de sucursales.", "Listado", dtSucCorp.Rows.Count)

            Dim dsReport As New DataSet
            dsReport.Tables.Add(dtVariables)
            dsReport.Tables.Add(dtSucCorp)

            t.data = dsReport
            mDllStatus = "200"
            mDllMsg = "Listado de Sucursales."
            t.status = mDllStatus
            t.msg = mDllMsg
            t.sucess = True
        Catch ex As Exception
            ' Any exception produces status 400, with the exception message logged and returned in
            ' msg.
            mDllMsg = "ReportList - " & ex.Message
            mDllStatus = "400"
            WriteErrorLog(mDllMsg, False, Nothing)
            t.status = mDllStatus
            t.msg = mDllMsg
            t.sucess = False
        End Try
        Return t
    End Function
#End Region

End Class
