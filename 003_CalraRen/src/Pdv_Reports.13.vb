' Builds report PDFs with Crystal Reports and returns them as Base64 text, and also resolves the
' branch name and answers report-list requests as JSON. GetPdvBase64String reads the "variables"
' and "data" tables of a ReportsResponse. It renames the data columns to the field names the .rpt
' template expects, then binds the data, subreports and parameters. It exports either through a
' temporary folder on disk or to a memory stream. The methods share class-level state such as
' strSucName, strSucNumber, mStrGUID, mIp, rwPlu and the idxRepPrm/idxRepSuc indexes, so values
' set by GetReportsList or GetSucName are seen by later calls. With Option Compare Text, the
' string "=" tests in this file ignore letter case, so a report code or row label matches
' regardless of case.
Option Compare Text

Imports System.ServiceModel
Imports System.Xml
Imports Newtonsoft.Json
Imports System.IO
Imports System.Data.SqlClient
Imports log4net
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Net.Mail
Imports System.Web
Imports System.Data.SQLite


Partial Public Class Pdv_Reports

    ''' <summary>
    ''' Returns an empty string when the data table has no rows or any step throws. Each failure is
    ''' logged with the current value of i, and the serialized request is written to
    ''' Logs\CreatePdf_Error\&lt;guid&gt;.json. A non-empty SucName or SucNumber overwrites the
    ''' class fields before the report is built.
    ''' </summary>
    Public Function GetPdvBase64String(rep As ReportsResponse, pdfFileName As String, Optional CloudPath As String = Nothing, Optional CloudPdf As Boolean = False, Optional SucName As String = "", Optional SucNumber As String = "", Optional GUID As String = "", Optional ImpReps As String = "", Optional fechaC As String = "", Optional horaC As String = "") As String
        ''20240124 - Se agrega el conteo de milisegundos para establecer el desempeno de la funcion
        Dim swTime As New Stopwatch
        swTime.Start()
        Dim strData As String
        Dim b64 As String = String.Empty
        ' Starts as "xx" so that an error logged before the template code is read still shows a
        ' placeholder instead of an empty code.
        Dim rpt As String = "xx"
        Dim tituloRep As String, tarjeta As String, rptFile As String, sucursal As String, terminal As String
        Dim pdfPath As String = String.Empty
        Dim i As Integer = 0
        Dim PdfDirectoryName As String = String.Empty
        Dim dtData2 As New DataTable
        Dim guidRep As String
        Dim OldSucNumber = String.Empty
        Dim HoraGeneracionReporte As String = String.Empty
        Dim FechaGeneracionReporte As String = String.Empty
        Dim crReportDoc = New ReportDocument

        ' The indented JSON of the whole response is used only in error files. If serialization
        ' fails it becomes an empty string, so later error logging still works.
        Try
            strData = JsonConvert.SerializeObject(rep, Newtonsoft.Json.Formatting.Indented).ToString
        Catch ex As Exception
            strData = ""
        End Try
        ' Unlike strSucNumber, strSucName is not restored at the end, so a name passed here stays
        ' in the class field for later calls.
        If String.IsNullOrEmpty(SucName) = False Then
            strSucName = SucName
        End If
        If String.IsNullOrEmpty(SucNumber) = False Then
            strSucNumber = SucNumber
        End If
        ' Without an explicit GUID, the error-file name and log entries use mStrGUID, which
        ' GetReportsList sets for the current request.
        If String.IsNullOrEmpty(GUID) = False Then
            guidRep = GUID
        Else
            guidRep = mStrGUID
        End If
        ' Snapshot used to restore strSucNumber on every exit: the early return, the normal end
        ' and the catch path. Report "98" overwrites it with "000".
        OldSucNumber = strSucNumber

        Try
            ' i is a progress marker that only goes into error logs. Several steps share one value
            ' (1110, 1111), so a log entry points to a section rather than a single statement.
            i = 1110
            With rep.data
                i = 1110
                ' Copy gives an independent table, so the column renames below do not alter the
                ' tables inside rep.data.
                Dim dataTable = .Tables("variables").Copy
                i = 1110
                Dim dataSource = .Tables("data").Copy
                i = 1110
                ' Column 3 of the first variables row is the report code. It selects the template
                ' file and the rename case below; for example "27" loads Reps\Rpt\27.rpt.
                rpt = dataTable.Rows(0).Item(3).ToString
                i = 1110
                ' For code "98" the title is only column 2. For any other code it is prefixed with
                ' the code, so code "05" with column 2 "X" gives "05 X". Code "98" also sends the
                ' PDF to the Reps\Pdf\000 folder.
                If rpt = "98" Then
                    i = 1111
                    tituloRep = dataTable.Rows(0).Item(2).ToString
                    '20220920 Valida Sucursal Vacia
                    strSucNumber = "000"
                Else
                    i = 1111
                    tituloRep = rpt & " " & dataTable.Rows(0).Item(2).ToString
                End If
                i = 1110
                If dataTable.Rows.Count > 0 Then
                    sucursal = dataTable.Rows(0).Item(1).ToString
                Else
                    sucursal = SucName
                End If
                i = 1111
                ' Fixed values passed below as the Tarjeta and Terminal parameters of every
                ' template.
                tarjeta = "9999 REPORTES MOVIL"
                terminal = "t99 L0"
                FechaGeneracionReporte = Date.Now.ToString("dd/MM/yyyy")
                HoraGeneracionReporte = Date.Now.ToString("HH:mm")
                i = 11191
                rptFile = mPathDocsPdv & "Reps\Rpt\" & rpt & ".rpt"
                i = 11192
                ' Only a non-empty data table goes on to renaming and export. An empty one is
                ' logged with its template path, the document is disposed, strSucNumber is
                ' restored and an empty string is returned.
                If dataSource.Rows.Count > 0 Then
                    ' Each case renames source columns to the field names its template binds. A
                    ' source column that is missing makes the rename throw, which ends in the
                    ' outer catch with an empty result. Codes not listed bind their columns
                    ' unchanged.
                    Select Case rpt
                        Case "01"
                            dataSource.Columns("Nombre").ColumnName = "aDes"
                            dataSource.Columns("Cantidad").ColumnName = "aCan"
                            dataSource.Columns("Importe").ColumnName = "aSub"
                            dataSource.Columns("Porcentaje").ColumnName = "aPor"
                        Case "10"
                            dataSource.Columns("Nombre").ColumnName = "aDes"
                            dataSource.Columns("Cantidad").ColumnName = "aCan"
                            dataSource.Columns("Total").ColumnName = "aSub"
                            dataSource.Columns("Porcentaje").ColumnName = "aPor"
                        Case "14"
                            dataSource.Columns("Folio").ColumnName = "aFolTxt"
                            dataSource.Columns("Cuenta").ColumnName = "aCta"
                            dataSource.Columns("Hora").ColumnName = "aHor"
                            dataSource.Columns("Dia").ColumnName = "aDia"
                            dataSource.Columns("Localizacion").ColumnName = "aLoc"
                            dataSource.Columns("Mesero").ColumnName = "aNomC"
                            dataSource.Columns("Venta").ColumnName = "aVtaTot"
                        Case "16"
                            dataSource.Columns("Cuenta").ColumnName = "aCta"
                            dataSource.Columns("Hora").ColumnName = "aHor"
                            dataSource.Columns("Plu").ColumnName = "aPlu"
                            dataSource.Columns("Nombre").ColumnName = "aNomL"
                            dataSource.Columns("Importe").ColumnName = "aImp"
                            dataSource.Columns("Cajero").ColumnName = "aOrd"
                        Case "17"
                            ' Adds an empty "Mesero" column when the data lacks it, so the rename
                            ' to aAbr on the next line has a column to rename. A failure here is
                            ' only written to the debug log.
                            Try
                                If Not dataSource.Columns.Contains("Mesero") Then
                                    dataSource.Columns.Add("Mesero", GetType(String)).DefaultValue = String.Empty
                                End If
                            Catch ex As Exception
                                SubsFunc_Generic.WriteDebugLog("IP ADDR: " & mIp & " -- Mesero Column Error: " + ex.Message)
                            End Try
                            dataSource.Columns("Mesero").ColumnName = "aAbr"
                            dataSource.Columns("Cuenta").ColumnName = "aCta"
                            dataSource.Columns("Nombre").ColumnName = "aNomPluL"
                            dataSource.Columns("Cantidad").ColumnName = "aCan"
                            dataSource.Columns("Venta").ColumnName = "aSub"
                            dataSource.Columns("GerenteCancela").ColumnName = "aGteCanc"
                            dataSource.Columns("MotivoCancelacion").ColumnName = "aMca"
                        Case "26"
                            dataSource.Columns("Clave").ColumnName = "aCve"
                            dataSource.Columns("Tipo").ColumnName = "aDes"
                            dataSource.Columns("Cantidad").ColumnName = "aCan"
                            dataSource.Columns("Total").ColumnName = "aSub"
                            dataSource.Columns("Porcentaje").ColumnName = "aPor"
                        Case "27"
                            i = 1112
                            ' The "id" column is dropped before binding; the rename steps that
                            ' follow assume it is present.
                            dataSource.Columns.Remove("id")
                            dataSource.Columns("Nombre").ColumnName = "aDes"
                            dataSource.Columns("Cantidad").ColumnName = "aCan"
                            dataSource.Columns("Importe").ColumnName = "aSub"
                            dataSource.Columns("Porcentaje").ColumnName = "aPor"
                            i = 1113
                            ' The "data2" table is copied for the "Pagos" subreport. A new, empty
                            ' decimal column is added and renamed to aDls; it is filled only for
                            ' the matching rows in the loop.
                            dtData2 = rep.data.Tables("data2").Copy

                            dtData2.Columns.Add("Dolares", GetType(System.Decimal))
                            dtData2.Columns("Plu").ColumnName = "aPlu"
                            dtData2.Columns("Nombre").ColumnName = "aNomL"
                            dtData2.Columns("Cantidad").ColumnName = "aCan"
                            dtData2.Columns("Dolares").ColumnName = "aDls"
                            dtData2.Columns("Importe").ColumnName = "aNet"

                            i = 1114
                            ' Walks backwards so that deleting a row never shifts the index of a
                            ' row not yet visited.
                            For i3 = dtData2.Rows.Count - 1 To 0 Step -1
                                ' For rows whose aPlu is "91102", aDls becomes aNet divided by
                                ' decTipoCambio. The divisor comes from column 33 of the variables
                                ' row when CloudPdf is set, otherwise from column 1 of the
                                ' idxRepPrm entry "0001". For example, aNet 1850 with a divisor of
                                ' 18.5 gives aDls 100.
                                If dtData2.Rows(i3)("aPlu") = "91102" Then
                                    ' decTipoCambio is a class field, so it is reset for each
                                    ' matching row. This stops a value from an earlier row or call
                                    ' being reused when the lookup below finds nothing.
                                    decTipoCambio = 0.0
                                    If CloudPdf Then
                                        Try
                                            i = 1125
                                            decTipoCambio = dataTable.Rows(0).Item(33)
                                            Exit Try
                                        Catch exDivisaDb As Exception
                                            i = 1125
                                            decTipoCambio = 1
                                            SubsFunc_Generic.WriteErrorLog("report export tipocambio -- flg:" & i.ToString & " rpt: " & rpt & " G: " & GUID & " -- " & exDivisaDb.Message, False, Nothing)
                                            SubsFunc_Generic.WriteErrorDataFile(mPathDocsPdv & "Logs\CreatePdf_Error\" & guidRep & ".json", strData)
                                        End Try
                                    Else
                                        Try
                                            i = 1115
                                            If idxRepPrm.TryGetValue("0001", rwPlu) Then
                                                decTipoCambio = rwPlu(1)
                                            End If
                                        Catch exDivisaDb As Exception
                                            i = 1116
                                            decTipoCambio = 1
                                            SubsFunc_Generic.WriteErrorLog("report export tipocambio2 -- flg: " & i.ToString & " rpt: " & rpt & " G: " & GUID & " -- " & exDivisaDb.Message, False, Nothing)
                                            SubsFunc_Generic.WriteErrorDataFile(mPathDocsPdv & "Logs\CreatePdf_Error\" & guidRep & ".json", strData)
                                        End Try
                                    End If
                                    ' A missing, zero or negative divisor becomes 1, so the
                                    ' division cannot fail. With a divisor of 0, aNet 1850 yields
                                    ' aDls 1850.
                                    If decTipoCambio <= 0 Then
                                        decTipoCambio = 1
                                    End If
                                    i = 11261
                                    dtData2.Rows(i3)("aDls") = dtData2.Rows(i3)("aNet") / decTipoCambio
                                End If
                                ' Rows labelled "TOTAL COBRADO" (in any letter case) are removed
                                ' from the subreport data. This test runs after the conversion
                                ' step, so a row could be converted and then deleted.
                                If dtData2.Rows(i3)("aNomL") = "TOTAL COBRADO" Then
                                    dtData2.Rows(i3).Delete()
                                End If
                            Next
                            i = 1117
                        Case "98"
                            If dataSource.Rows.Count = 0 Then
                                dataSource.Rows.Add(0, "", "", 0, 0, 0)
                            End If
                            ' Adds a "Sucursal" column defaulting to "0" when absent, so the
                            ' rename to aPlu below has a column to rename.
                            If dataSource.Columns.Contains("Sucursal") = False Then
                                dataSource.Columns.Add("Sucursal", GetType(String))
                                dataSource.Columns("Sucursal").DefaultValue = "0"
                            End If
                            dataSource.Columns("Sucursal").ColumnName = "aPlu"
                            dataSource.Columns("Descripcion").ColumnName = "aDes"
                            dataSource.Columns("Plus").ColumnName = "aCan"
                            dataSource.Columns("Venta").ColumnName = "aSub"
                            dataSource.Columns("Porcentaje").ColumnName = "aPor"
                        Case "04"
                            dataSource.Columns("Horario").ColumnName = "aDes"
                            dataSource.Columns("Cantidad").ColumnName = "aCan"
                            dataSource.Columns("Importe").ColumnName = "aSub"
                            dataSource.Columns("Porcentaje").ColumnName = "aPor"
                        Case "05"
                            dataSource.Columns("Nombre").ColumnName = "aDes"
                            dataSource.Columns("Cantidad").ColumnName = "aCan"
                            dataSource.Columns("Importe").ColumnName = "aSub"
                            dataSource.Columns("Porcentaje").ColumnName = "aPor"
                    End Select
                    i = 1118
                Else
                    i = 1119
                    SubsFunc_Generic.WriteErrorLog("no report data -- flg:" & i.ToString & " rpt: " & rpt & " G: " & guidRep & " F:" & rptFile, False, Nothing)
                    SubsFunc_Generic.WriteErrorDataFile(mPathDocsPdv & "Logs\CreatePdf_Error\" & guidRep & ".json", "No report data, strData: " & strData)
                    crReportDoc.Dispose()
                    strSucNumber = OldSucNumber
                    Return String.Empty
                End If
                i = 1121
                i = 11214
                ' The first document is disposed and a fresh one created right before loading.
                ' OpenReportByTempCopy makes the engine open a temporary copy of the template file
                ' instead of the file itself.
                crReportDoc.Dispose()
                crReportDoc = New ReportDocument
                Try
                    crReportDoc.Load(rptFile, CrystalDecisions.Shared.OpenReportMethod.OpenReportByTempCopy)
                Catch ex As Exception
                    SubsFunc_Generic.WriteErrorLog("load report -- flg:" & i.ToString & " rpt: " & rpt & " G: " & guidRep & " F:" & rptFile & " -- " & ex.Message, False, Nothing)
                    SubsFunc_Generic.WriteErrorDataFile(mPathDocsPdv & "Logs\CreatePdf_Error\" & guidRep & ".json", strData)
                End Try

                i = 1
                ' The main data is bound before any parameters. The report-specific values that
                ' follow are read from fixed column positions of the first variables row.
                crReportDoc.SetDataSource(dataSource)
                i = 2
                If rpt = "14" Then
                    ' Report "14" gets six parameters from variables columns 8, 9, 6, 10 and 12,
                    ' while FolCanc is always blank.
                    crReportDoc.SetParameterValue("Cobrado", dataTable.Rows(0).Item(8).ToString)
                    crReportDoc.SetParameterValue("Abierto", dataTable.Rows(0).Item(9).ToString)
                    crReportDoc.SetParameterValue("c97", dataTable.Rows(0).Item(6).ToString)
                    crReportDoc.SetParameterValue("FolCanc", "")
                    crReportDoc.SetParameterValue("DiasAnt", dataTable.Rows(0).Item(10).ToString)
                    crReportDoc.SetParameterValue("CobradoDiasAnt", dataTable.Rows(0).Item(12).ToString)
                End If
                If rpt = "17" Then
                    Dim dataMca As New DataTable
                    ' This table is not copied, so renaming Cve and Des to aCve and aDes changes
                    ' the table inside rep.data itself. An empty table is replaced by
                    ' SubsFunc_Generic.MakeMca, and that substitution is written to the debug log
                    ' with the branch.
                    dataMca = rep.data.Tables("MotivosCancelacion")
                    If dataMca.Rows.Count = 0 Then
                        dataMca = SubsFunc_Generic.MakeMca()
                        SubsFunc_Generic.WriteDebugLog("IP ADDR: " & mIp & " -- MakeMca G: " & guidRep & " s: " & strSucNumber & " " & strSucName)
                    Else
                        dataMca.Columns("Cve").ColumnName = "aCve"
                        dataMca.Columns("Des").ColumnName = "aDes"
                    End If
                    ' The template must contain a subreport named "MotCan"; otherwise this call
                    ' throws into the outer catch.
                    crReportDoc.Subreports("MotCan").SetDataSource(dataMca)
                End If
                If rpt = "26" Then
                    crReportDoc.SetParameterValue("NumCtaW", dataTable.Rows(0).Item(6).ToString)
                    crReportDoc.SetParameterValue("ImpVtaW", dataTable.Rows(0).Item(7).ToString)
                End If
                ' Report "27" binds the prepared dtData2 to the "Pagos" subreport and sets many
                ' parameters from fixed columns. Each step has its own marker (220 to 239), so a
                ' log entry shows which parameter failed. c94 and c94n both take column 17;
                ' CorteEmp and Empleado are always blank.
                If rpt = "27" Then
                    i = 220
                    crReportDoc.Subreports("Pagos").SetDataSource(dtData2)
                    i = 221
                    crReportDoc.SetParameterValue("c92", dataTable.Rows(0).Item(14).ToString)
                    i = 222
                    crReportDoc.SetParameterValue("c93", dataTable.Rows(0).Item(16).ToString)
                    i = 223
                    crReportDoc.SetParameterValue("c94", dataTable.Rows(0).Item(17).ToString)
                    i = 224
                    crReportDoc.SetParameterValue("c95", dataTable.Rows(0).Item(18).ToString)
                    i = 225
                    crReportDoc.SetParameterValue("c96", dataTable.Rows(0).Item(19).ToString)
                    i = 226
                    crReportDoc.SetParameterValue("c97", dataTable.Rows(0).Item(24).ToString)
                    i = 227
                    crReportDoc.SetParameterValue("c98", dataTable.Rows(0).Item(20).ToString)
                    i = 228
                    crReportDoc.SetParameterValue("c99", dataTable.Rows(0).Item(21).ToString)
                    i = 229
                    crReportDoc.SetParameterValue("cProp", dataTable.Rows(0).Item(8).ToString)
                    i = 230
                    crReportDoc.SetParameterValue("Cambio", dataTable.Rows(0).Item(9).ToString)
                    i = 231
                    crReportDoc.SetParameterValue("Efectivo", dataTable.Rows(0).Item(11).ToString)
                    i = 232
                    crReportDoc.SetParameterValue("c94n", dataTable.Rows(0).Item(17).ToString)
                    i = 233
                    crReportDoc.SetParameterValue("Iva", dataTable.Rows(0).Item(6).ToString)
                    i = 234
                    crReportDoc.SetParameterValue("CorteEmp", "")
                    i = 235
                    crReportDoc.SetParameterValue("Empleado", "")
                    i = 236
                    crReportDoc.SetParameterValue("cuentas", dataTable.Rows(0).Item(30).ToString)
                    i = 237
                    crReportDoc.SetParameterValue("personas", dataTable.Rows(0).Item(29).ToString)
                    i = 238
                    crReportDoc.SetParameterValue("promcuenta", dataTable.Rows(0).Item(32).ToString)
                    i = 239
                    crReportDoc.SetParameterValue("prompersona", dataTable.Rows(0).Item(31).ToString)

                End If
                i = 3
                ' A non-empty horaC or fechaC is passed through unchanged. Otherwise the current
                ' time is formatted as HH:mm and the current date as dd/MM/yyyy, replacing the
                ' values assigned earlier.
                If String.IsNullOrEmpty(horaC) Then
                    HoraGeneracionReporte = Date.Now.ToString("HH:mm")
                Else
                    HoraGeneracionReporte = horaC
                End If
                If String.IsNullOrEmpty(fechaC) Then
                    FechaGeneracionReporte = Date.Now.ToString("dd/MM/yyyy")
                Else
                    FechaGeneracionReporte = fechaC
                End If

                ' These parameters are set for every template, so each .rpt must declare them.
                ' Sucursal is skipped only for "27", whose template is not given that parameter.
                crReportDoc.SetParameterValue("Titulo", tituloRep)
                crReportDoc.SetParameterValue("NombreEmpresa", strSucName)
                crReportDoc.SetParameterValue("Tarjeta", tarjeta)
                crReportDoc.SetParameterValue("Terminal", terminal)
                crReportDoc.SetParameterValue("HoraCreacion", HoraGeneracionReporte)
                crReportDoc.SetParameterValue("FechaCreacion", FechaGeneracionReporte)
                If rpt <> "27" Then
                    crReportDoc.SetParameterValue("Sucursal", sucursal)
                End If
                i = 7
                ' Only the printer name stored in the document is set here; nothing is printed by
                ' this method.
                If String.IsNullOrEmpty(ImpReps) Then
                    crReportDoc.PrintOptions.PrinterName = mStrImpresorReportes
                Else
                    crReportDoc.PrintOptions.PrinterName = ImpReps
                End If

                i = 8
                ' Disk path for the export. The PDF is written into a new folder named by a GUID
                ' without dashes under Reps\Pdf\<strSucNumber>, so concurrent calls with the same
                ' pdfFileName do not collide. For example, branch "000" and file "r.pdf" give
                ' Reps\Pdf\000\<32 hex>\r.pdf.
                If CloudPdf = False Then
                    Try
                        ' Deleting any earlier file with the same name lets the File.Move below
                        ' succeed, because File.Move fails when the destination already exists.
                        If File.Exists(mPathDocsPdv & "Reps\Pdf\" & strSucNumber & "\" & pdfFileName) Then
                            File.Delete(mPathDocsPdv & "Reps\Pdf\" & strSucNumber & "\" & pdfFileName)
                        End If
                    Catch ex As Exception
                        SubsFunc_Generic.WriteErrorLog("Delete Old Pdf: " & mPathDocsPdv & "Reps\Pdf\" & strSucNumber & "\" & pdfFileName & " - " & ex.Message, False, Nothing)
                    End Try
                    i = 8
                    PdfDirectoryName = mPathDocsPdv & "Reps\Pdf\" & strSucNumber & "\" & System.Guid.NewGuid.ToString.Replace("-", "") & "\"
                    Directory.CreateDirectory(PdfDirectoryName)
                    i = 8
                    crReportDoc.ExportToDisk(ExportFormatType.PortableDocFormat, PdfDirectoryName & pdfFileName)
                    i = 9
                    crReportDoc.Close()
                    i = 10
                    crReportDoc.Dispose()
                    i = 11
                    b64 = String.Empty
                    Try
                        ' If the exported file is missing or unreadable, b64 stays empty and the
                        ' method returns that empty string without raising an error.
                        If File.Exists(PdfDirectoryName & pdfFileName) Then
                            b64 = Convert.ToBase64String(File.ReadAllBytes(PdfDirectoryName & pdfFileName))
                        Else
                            SubsFunc_Generic.WriteErrorLog("Archivo " & PdfDirectoryName & pdfFileName & " G: " & guidRep & " no se encontro!", False, Nothing)
                        End If
                    Catch ex As Exception
                        SubsFunc_Generic.WriteErrorLog("error pdf-bytes 1 ya fact  G: " & guidRep & " -- " & ex.Message, False, Nothing)
                    End Try
                    If File.Exists(PdfDirectoryName & pdfFileName) Then
                        ' A non-empty CloudPath is created if needed and receives an overwriting
                        ' copy. Because the file name is appended directly, CloudPath must end
                        ' with a path separator. Without CloudPath the file is moved into the
                        ' branch folder instead.
                        If String.IsNullOrEmpty(CloudPath) = False Then
                            Directory.CreateDirectory(CloudPath)
                            Try
                                File.Copy(PdfDirectoryName & pdfFileName, CloudPath & pdfFileName, True)
                            Catch ex As Exception
                                SubsFunc_Generic.WriteErrorLog("error copying " & PdfDirectoryName & pdfFileName & " to " & CloudPath & pdfFileName & " G: " & GUID & " -- " & ex.Message, False, Nothing)
                            End Try
                        Else
                            Try
                                File.Move(PdfDirectoryName & pdfFileName, mPathDocsPdv & "Reps\Pdf\" & strSucNumber & "\" & pdfFileName)
                            Catch ex As Exception
                                SubsFunc_Generic.WriteErrorLog("error moving " & PdfDirectoryName & pdfFileName & " G: " & guidRep & " -- " & ex.Message, False, Nothing)
                            End Try
                        End If
                    End If
                    Try
                        ' Recursive delete of the temporary folder, which also removes the
                        ' exported file when it was copied rather than moved.
                        Directory.Delete(PdfDirectoryName, True)
                    Catch ex As Exception
                        SubsFunc_Generic.WriteErrorLog("error deleting " & PdfDirectoryName & " G: " & guidRep & " -- " & ex.Message, False, Nothing)
                    End Try
                    Try
                        If File.Exists(pdfPath) Then
                            File.Delete(pdfPath)
                        End If
                    Catch ex As Exception
                        SubsFunc_Generic.WriteErrorLog("error deleting " & pdfPath & " G: " & guidRep & " -- " & ex.Message, False, Nothing)
                    End Try
                Else
                    ' Cloud path: the PDF is exported to a stream and encoded from memory, so no
                    ' file is written to disk.
                    Using stream = crReportDoc.ExportToStream(ExportFormatType.PortableDocFormat)
                        Dim byteInfoP As Byte() = New Byte(CInt(stream.Length) - 1) {}
                        stream.Read(byteInfoP, 0, CInt(stream.Length))
                        b64 = Convert.ToBase64String(byteInfoP)
                    End Using
                    crReportDoc.Dispose()
                End If
            End With
        Catch ex As Exception
            ' Any exception in the export ends here. It is logged with the last progress marker
            ' and the request JSON, the result is reset to empty, and the document is closed and
            ' disposed, ignoring any errors from that cleanup.
            SubsFunc_Generic.WriteErrorLog("report export -- flg:" & i.ToString & " rpt: " & rpt & " G: " & guidRep & " -- " & ex.Message, False, Nothing)
            SubsFunc_Generic.WriteErrorDataFile(mPathDocsPdv & "Logs\CreatePdf_Error\" & guidRep & ".json", strData)
            b64 = String.Empty
            Try
                crReportDoc.Close()
                crReportDoc.Dispose()
            Catch
            End Try
        End Try
        strSucNumber = OldSucNumber
        swTime.Stop()
        ' Elapsed time is zero-padded to eight digits, so 532 ms is logged as "00000532".
        SubsFunc_Generic.WriteDebugLog("IP ADDR: " & mIp & " -- Created PDF report " & rpt & ", time: " & swTime.ElapsedMilliseconds.ToString.PadLeft(8, "0"c) & " ms")
        Return b64
    End Function

    ''' <summary>
    ''' Loads template 01.rpt by temporary copy and closes it right away. Nothing is returned or
    ''' kept; a load failure is only written to the error log.
    ''' </summary>
    Public Sub LoadCrystal()

        Dim crReportDoc As New ReportDocument

        Try
            crReportDoc.Dispose()
            crReportDoc = New ReportDocument
            crReportDoc.Load(mPathDocsPdv & "Reps\Rpt\01.rpt", CrystalDecisions.Shared.OpenReportMethod.OpenReportByTempCopy)
            crReportDoc.Close()
        Catch ex As Exception
            SubsFunc_Generic.WriteErrorLog("LoadCrystal Error: " & ex.Message, False, Nothing)
        End Try
        crReportDoc.Dispose()
    End Sub
    ''' <summary>
    ''' When mIntReportsSucBdPdv is "0", the branch number comes from column 34 of the idxRepPrm
    ''' entry "001", defaulting to "000". Otherwise the current strSucNumber is used. The name is
    ''' column 1 of the matching idxRepSuc row, or mStrNombreFiscal when there is none. The result
    ''' is stored in strSucName as well as returned; an exception returns an empty string.
    ''' </summary>
    Public Function GetSucName() As String
        Try
            If mIntReportsSucBdPdv = "0" Then
                Dim strNumSucWk As String = "000"
                ' rwPlu is a shared field used as the output of each TryGetValue, so after this
                ' method it holds the last row found.
                If idxRepPrm.TryGetValue("001", rwPlu) Then
                    strNumSucWk = rwPlu(34).ToString.Trim
                End If
                If idxRepSuc.TryGetValue(strNumSucWk, rwPlu) Then
                    strSucName = rwPlu(1).ToString.Trim
                Else
                    strSucName = mStrNombreFiscal
                End If

            Else
                If idxRepSuc.TryGetValue(strSucNumber, rwPlu) Then
                    strSucName = rwPlu(1).ToString.Trim
                Else
                    strSucName = mStrNombreFiscal
                End If

            End If

            Return strSucName
        Catch ex As Exception
            SubsFunc_Generic.WriteErrorLog("Error en nombre sucursal - " & ex.Message, False, Nothing)
            Return String.Empty
        End Try
    End Function
    ''' <summary>
    ''' Sets the shared request fields mIp, mGC and mStrGUID before any work, so later calls in the
    ''' request, such as the GUID fallback in GetPdvBase64String, see them. An empty cliente builds
    ''' the list locally. Otherwise the cloud list is built and the app user's last access is saved.
    ''' </summary>
    Public Async Function GetReportsList(GUID As String, ip As String, uri As String, userid As String, username As String, method As String, Optional cliente As String = "", Optional appuserid As String = "", Optional appdeviceid As String = "") As Threading.Tasks.Task(Of String)
        Dim strData As String
        mIp = ip
        mGC = "Reports List"
        mStrGUID = GUID
        Dim listResponse = New ListsResponse
        If cliente = "" Then 'SERVICIO FULLSEND
            listResponse = Await GenerateReportsList()
        Else 'SERVICIO CLOUD SAAS
            listResponse = Await GenerateReportsListCloud(cliente)
            SaveUserLastAccess(appuserid)
        End If
        ' Every request is recorded with its status fields and caller details. CInt(userid) throws
        ' for non-numeric text, and with no catch here the returned task then faults after the
        ' list has been built.
        SubsFunc.AddToCardex(uri, method, mDllStatus, mDllMsg, CInt(userid), username, "Report List, userid: " & appuserid & " deviceid: " & appdeviceid)
        ' The response is returned as indented JSON text rather than as an object.
        strData = JsonConvert.SerializeObject(listResponse, Newtonsoft.Json.Formatting.Indented).ToString
        Return strData
    End Function
End Class
