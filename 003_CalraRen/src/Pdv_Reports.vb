' Builds two point-of-sale sales reports from DataTables and lookup dictionaries held in class
' fields, and returns each as a ReportsResponse. Report01 groups line items by the first digit of
' their PLU into at most eight supercategory rows, and Report10 annotates a copy of a prepared
' per-PLU table. Each method puts a one-row "variables" header table and a "data" table into a
' DataSet. It renders that DataSet to a base64 PDF through GetPdvBase64String only when pdf is
' "1", and copies status and message from the shared Vars fields into the response. The tables,
' idxRepPlu and the branch name and number must be filled before either report is called, because
' neither method loads them.
Option Compare Text

Imports System.Drawing.Printing
Imports System.Data
Imports System.Security.Cryptography
Imports System.Math
Imports System.Windows.Forms
Imports System.Web
Imports Newtonsoft.Json
Imports System.Net.Http
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Collections.Generic

Partial Public Class Pdv_Reports

    Dim dsDataT As New DataSet

    Dim dtPdvCta As New DataTable
    Dim dtPdvCdx As New DataTable
    Dim dtPdvPag As New DataTable
    Dim dtPdvPlu As New DataTable
    Dim dtPdvEmp As New DataTable
    Dim dtPdvPrm As New DataTable
    Dim dtPdvSuc As New DataTable
    Dim dtPdvPos As New DataTable
    Dim dtPdvMca As New DataTable
    Dim dtRep026 As New DataTable
    Dim dtRep027 As New DataTable
    Dim dtRep010 As New DataTable

    Dim dtSucVta As New DataTable
    Dim dtPdvTip As New DataTable
    Dim dtPdvIva As New DataTable
    Dim dtPdvSku As New DataTable
    Dim dtPdvDat As New DataTable
    Dim dtPdvLoc As New DataTable
    Dim dtPdvTbc As New DataTable
    Dim dtPdvTbt As New DataTable
    Dim dtPluMonExt As New DataTable
    Dim dtSuperCat As New DataTable
    Dim dtCat As New DataTable
    Dim dtSubCat As New DataTable
    Dim dtVtaPos As New DataTable

    ''' <summary>
    ''' Report01 looks PLUs up here with keys right-padded to five characters, while Report10 uses
    ''' the PLU cell exactly as stored; column 2 of the found row supplies the display name.
    ''' </summary>
    Dim idxRepPlu As Dictionary(Of String, DataRow)
    Dim idxRepEmp As Dictionary(Of String, DataRow)
    Dim idxRepPos As Dictionary(Of String, DataRow)
    Dim idxRepCta As Dictionary(Of String, DataRow)
    Dim idxRepCdx As Dictionary(Of String, DataRow)
    Dim idxRepPag As Dictionary(Of String, DataRow)
    Dim idxRepPrm As Dictionary(Of String, DataRow)
    Dim idxRepSuc As Dictionary(Of String, DataRow)
    Dim idxPdvTip As Dictionary(Of String, DataRow)

    Dim dsStats As New DataSet
    Dim dsSuc As New DataSet

    ''' <summary>
    ''' Shared by both reports as the out target of TryGetValue, so after a call it holds whichever
    ''' row the last successful lookup returned.
    ''' </summary>
    Dim rwPlu As DataRow = Nothing

    ''' <summary>
    ''' Copied into the Sucursal and SucursalNombre columns of every report header.
    ''' </summary>
    Dim strSucName As String
    Dim strSucNumber As String


    ''' <summary>
    ''' Overwritten by each report just before it renders, so it always names the most recently
    ''' rendered PDF.
    ''' </summary>
    Dim StrPdfFileName As String

    Dim decTipoCambio As Decimal
    Dim AllRepsLst As New List(Of AllReportsData)

    ''' <summary>
    ''' Totals the line items in dtPdvCdx, the payments in dtPdvPag and the accounts in dtPdvCta
    ''' into supercategory rows plus a header of counts and amounts.
    ''' </summary>
    Public Function Report01(pdf As String) As ReportsResponse
        Dim decTotPlu As Decimal
        Dim res As New ReportsResponse
        Dim decVtaCer, decAteBar, decVtaEmp, decVtaPrd, decVtaTot As Decimal
        ' Each array is sized 0 to 8; only indexes 1 to 8 are used, one per leading PLU digit.
        Dim decVtaCerPos(8), decVtaEmpPos(8), decVtaPrdPos(8) As Decimal
        Dim decCta, decPlu As Decimal
        Dim intCtaAbi, intCtaCer, intVod, intNumVod As Integer
        Try

            Dim x As Object
            Dim decVod, decPro As Decimal
            Dim dtRep As New DataTable With {.TableName = "data"}
            dtRep.Columns.Add("id", GetType(Int32))
            dtRep.Columns.Add("Nombre", GetType(String))
            dtRep.Columns.Add("Cantidad", GetType(Decimal))
            dtRep.Columns.Add("Importe", GetType(Decimal))
            dtRep.Columns.Add("Porcentaje", GetType(Decimal))

            ' The percentage denominator is subtotal plus IVA of every line that is not voided,
            ' not forwarded and whose PLU does not start with 88. Lines whose PLU starts with 0 or
            ' 9 count here but fall into no row, so the row percentages can total less than 100.
            x = dtPdvCdx.Compute("Sum(PdvCdx_Sub)", "(PdvCdx_Vod <> 'V' AND PdvCdx_Fwd <> 'f' AND PdvCdx_Plu NOT LIKE '88%')")
            If IsDBNull(x) Then decVod = 0 Else decVod = CDec(x)
            x = dtPdvCdx.Compute("Sum(PdvCdx_Iva)", "(PdvCdx_Vod <> 'V' AND PdvCdx_Fwd <> 'f' AND PdvCdx_Plu NOT LIKE '88%')")
            If IsDBNull(x) Then decPro = 0 Else decPro = CDec(x)
            decVod += decPro
            For intX = 1 To 8
                ' LIKE 'n%' selects PLUs whose first character is the loop digit, so PLU 31005
                ' feeds supercategory 3.
                x = dtPdvCdx.Compute("Sum(PdvCdx_Sub)", "(PdvCdx_Plu LIKE '" & CStr(intX) & "%' AND PdvCdx_Vod <> 'V' AND PdvCdx_Fwd <> 'f' AND PdvCdx_Plu NOT LIKE '88%' )")
                If IsDBNull(x) Then decVtaCerPos(intX) = 0 Else decVtaCerPos(intX) = CDec(x)
                x = dtPdvCdx.Compute("Sum(PdvCdx_Iva)", "(PdvCdx_Plu LIKE '" & CStr(intX) & "%' AND PdvCdx_Vod <> 'V' AND PdvCdx_Fwd <> 'f' AND PdvCdx_Plu NOT LIKE '88%' )")
                If IsDBNull(x) Then decVtaEmpPos(intX) = 0 Else decVtaEmpPos(intX) = CDec(x)
                x = dtPdvCdx.Compute("Sum(PdvCdx_Can)", "(PdvCdx_Plu LIKE '" & CStr(intX) & "%' AND PdvCdx_Vod <> 'V' AND PdvCdx_Fwd <> 'f' AND PdvCdx_Plu NOT LIKE '88%' )")
                If IsDBNull(x) Then decVtaPrdPos(intX) = 0 Else decVtaPrdPos(intX) = CDec(x)

                Dim rw As DataRow = dtRep.NewRow
                ' The key is the digit padded to five characters, for example "3    ", so only
                ' catalogue entries stored in that padded form supply a name.
                If idxRepPlu.TryGetValue(intX.ToString.PadRight(5, " "), rwPlu) Then
                    rw("Nombre") = rwPlu(2).ToString.Trim
                Else
                    rw("Nombre") = "SUPERCAT " & intX
                    ' Unnamed supercategories with zero quantity are dropped, but a named one is
                    ' still added with zero values.
                    If decVtaPrdPos(intX) = 0 Then GoTo fin
                End If
                rw("id") = intX
                rw("Cantidad") = decVtaPrdPos(intX)
                rw("Importe") = decVtaCerPos(intX) + decVtaEmpPos(intX)
                If decVod = 0 Then
                    rw("Porcentaje") = 0
                Else
                    ' Example: a subtotal of 800 plus IVA of 128 gives 928; against a denominator
                    ' of 4640 this gives 20 percent.
                    rw("Porcentaje") = ((decVtaCerPos(intX) + decVtaEmpPos(intX)) / decVod) * 100
                End If
                decTotPlu += rw("Cantidad")
                dtRep.Rows.Add(rw)
fin:
            Next
            dtRep = SubsFunc_Generic.Trim_Datatable(dtRep)


            ' StaAbi '1' totals later fill TotalCerrado and StaAbi '0' totals fill TotalAbierto.
            ' Both require Fwd '0' and Vod '.', so voided and forwarded lines are left out.
            x = dtPdvCdx.Compute("Sum(PdvCdx_Sub)", "(PdvCdx_StaAbi = '1' AND PdvCdx_Fwd = '0' AND PdvCdx_Vod = '.' AND PdvCdx_Plu NOT LIKE '88%' )")
            If IsDBNull(x) Then decVtaCer = 0.0 Else decVtaCer = CDec(x)

            x = dtPdvCdx.Compute("Sum(PdvCdx_Iva)", "(PdvCdx_StaAbi = '1' AND PdvCdx_Fwd = '0' AND PdvCdx_Vod = '.' AND PdvCdx_Plu NOT LIKE '88%' )")
            If IsDBNull(x) Then decAteBar = 0.0 Else decAteBar = CDec(x)

            x = dtPdvCdx.Compute("Sum(PdvCdx_Sub)", "(PdvCdx_StaAbi = '0' AND PdvCdx_Fwd = '0' AND PdvCdx_Vod = '.' AND PdvCdx_Plu NOT LIKE '88%' )")
            If IsDBNull(x) Then decVtaEmp = 0.0 Else decVtaEmp = CDec(x)

            x = dtPdvCdx.Compute("Sum(PdvCdx_Iva)", "(PdvCdx_StaAbi = '0' AND PdvCdx_Fwd = '0' AND PdvCdx_Vod = '.' AND PdvCdx_Plu NOT LIKE '88%' )")
            If IsDBNull(x) Then decVtaPrd = 0.0 Else decVtaPrd = CDec(x)


            ' Payment rows with PLUs starting with 94 supply both the amount and the row count
            ' that are reported as courtesies and discounts.
            x = dtPdvPag.Compute("Sum(PdvPag_Imp)", "PdvPag_Plu LIKE '94%'")
            If IsDBNull(x) Then decPlu = 0.0 Else decPlu = CDec(x)

            x = dtPdvPag.Compute("Count(PdvPag_Plu)", "PdvPag_Plu LIKE '94%'")
            If IsDBNull(x) Then intNumVod = 0 Else intNumVod = CInt(x)

            ' Voided lines are summed as subtotal plus IVA for TotalCancelaciones.
            x = dtPdvCdx.Compute("Sum(PdvCdx_Sub)", "(PdvCdx_Vod = 'V' AND PdvCdx_Fwd = '0' AND PdvCdx_Plu NOT LIKE '88%' )")
            If IsDBNull(x) Then decCta = 0.0 Else decCta = CDec(x)
            x = dtPdvCdx.Compute("Sum(PdvCdx_Iva)", "(PdvCdx_Vod = 'V' AND PdvCdx_Fwd = '0' AND PdvCdx_Plu NOT LIKE '88%' )")
            If IsDBNull(x) Then decCta += 0 Else decCta += x

            x = dtPdvCdx.Compute("Sum(PdvCdx_Can)", "(PdvCdx_Vod = 'V' AND PdvCdx_Fwd = '0' AND PdvCdx_Plu NOT LIKE '88%' )")
            ' CInt rounds a fractional quantity sum to the nearest integer, with ties going to
            ' even, so 2.5 becomes 2.
            If IsDBNull(x) Then intVod = 0 Else intVod = CInt(x)

            x = dtPdvCta.Compute("Count(PdvCta_Sub)", "PdvCta_StaAbi = '1' AND PdvCta_Fwd = '0'")
            If IsDBNull(x) Then intCtaAbi = 0 Else intCtaAbi = CInt(x)

            x = dtPdvCta.Compute("Count(PdvCta_Sub)", "PdvCta_StaAbi = '0' AND PdvCta_Fwd = '0'")
            If IsDBNull(x) Then intCtaCer = 0 Else intCtaCer = CInt(x)

            ' Each status total becomes subtotal plus IVA, and the grand total is their sum.
            decVtaCer += decAteBar
            decVtaEmp += decVtaPrd
            decVtaTot = decVtaCer + decVtaEmp

            Dim dtVar As New DataTable
            dtVar.Columns.Add("Sucursal", GetType(String))
            dtVar.Columns.Add("SucursalNombre", GetType(String))
            dtVar.Columns.Add("Titulo", GetType(String))
            dtVar.Columns.Add("Reporte", GetType(String))
            dtVar.Columns.Add("NumeroDeCuentas", GetType(Int32))
            dtVar.Columns.Add("NumeroDeCuentasAbiertas", GetType(Int32))
            dtVar.Columns.Add("NumeroDeCancelaciones", GetType(Int32))
            dtVar.Columns.Add("NumeroDeCortesiasYDescuentos", GetType(Int32))
            dtVar.Columns.Add("TotalCerrado", GetType(Decimal))
            dtVar.Columns.Add("TotalAbierto", GetType(Decimal))
            dtVar.Columns.Add("TotalVenta", GetType(Decimal))
            dtVar.Columns.Add("TotalCortesiasYDescuentos", GetType(Decimal))
            dtVar.Columns.Add("TotalCancelaciones", GetType(Decimal))
            dtVar.Columns.Add("NumeroDePlus", GetType(Decimal))
            dtVar.TableName = "variables"
            ' Values are placed by position, so this order must match the column order above.
            ' intCtaAbi, counted with StaAbi '1', fills NumeroDeCuentas, and intCtaCer fills
            ' NumeroDeCuentasAbiertas.
            dtVar.Rows.Add(strSucNumber, strSucName, "VENTAS POR SUPERCATEGORIA", "01", intCtaAbi, intCtaCer, intVod, intNumVod, decVtaCer, decVtaEmp, decVtaTot, decPlu, decCta, decTotPlu)

            Dim dsRep As New DataSet
            dsRep.Tables.Add(dtVar)
            dsRep.Tables.Add(dtRep)
            res.data = dsRep
            ' res.data is assigned first because the renderer receives res.
            If pdf = "1" Then
                StrPdfFileName = "Rep01.pdf"
                res.fileName = StrPdfFileName
                res.pdfFile64 = GetPdvBase64String(res, StrPdfFileName, Nothing, False, "", "", "", "", "", "")
            End If

            ' Vars.mDllStatus and Vars.mDllMsg are global, so a later report call replaces these
            ' values.
            Vars.mDllStatus = "200"
            Vars.mDllMsg = "Reporte 01 Generado."
            res.status = Vars.mDllStatus
            res.msg = Vars.mDllMsg
            res.sucess = True


        Catch ex As Exception
            ' Any failure is logged and returned with status 400. res.data may already hold a
            ' partly built DataSet.
            Vars.mDllMsg = "Report01 - " & ex.Message
            Vars.mDllStatus = "400"
            SubsFunc_Generic.WriteErrorLog(Vars.mDllMsg, False, Nothing)
            res.status = Vars.mDllStatus
            res.msg = Vars.mDllMsg
            res.sucess = False
        End Try
        Return res
    End Function

    ''' <summary>
    ''' Adds an id sequence and sales percentages to a copy of dtRep010 and optionally replaces
    ''' names for flagged PLUs.
    ''' </summary>
    Public Function Report10(pdf As String, Optional strMeseroNum As String = "%") As ReportsResponse
        Dim res As New ReportsResponse, decVtaExt, decPlu As Decimal
        Try

            Dim x As Object
            ' Working on a copy keeps the in-loop edits, including Total += Iva, out of dtRep010,
            ' so repeated calls do not add IVA twice.
            Dim dtReporte As DataTable = dtRep010.Copy

            ' SetOrdinal(0) makes id the first column of the output.
            dtReporte.Columns.Add("id", GetType(Int32)).SetOrdinal(0)
            dtReporte.Columns.Add("Porcentaje", GetType(Decimal))

            dtReporte = SubsFunc_Generic.Trim_Datatable(dtReporte)

            ' The grand total and total quantity are taken before the loop, so they include the
            ' rows it skips and exclude the IVA folding done per row.
            x = dtReporte.Compute("Sum(Total)", "")
            If IsDBNull(x) Then decVtaExt = 0 Else decVtaExt = CDec(x)
            x = dtReporte.Compute("Sum(IVA)", "")
            If IsDBNull(x) Then decVtaExt += 0 Else decVtaExt += x
            x = dtReporte.Compute("Sum(Cantidad)", "")
            If IsDBNull(x) Then decPlu = 0 Else decPlu = CDec(x)

            Dim consec As Integer = 1

            For Each Rw As DataRow In dtReporte.Rows

                ' Skipped rows keep a null id and Porcentaje. Kept rows are numbered 1, 2, 3 and
                ' so on with no gaps.
                If Rw("PLU") = "0" Or String.IsNullOrEmpty(Rw("PLU")) Then Continue For
                Rw("id") = consec
                consec += 1
                ' After this line the row's Total includes IVA, which matches the IVA-inclusive
                ' denominator.
                Rw("Total") += Rw("Iva")

                If decVtaExt = 0 Then
                    Rw("Porcentaje") = 0

                Else
                    ' Example: Total 90 plus Iva 10 gives 100; against a grand total of 2000 this
                    ' gives 5 percent.
                    Rw("Porcentaje") = ((Rw("Total") / decVtaExt) * 100)
                End If

                If Vars.mIntSucSis = 1 Then
                    Try
                        Dim strvector As String = Rw("Vector")
                        ' Characters at zero-based positions 21, 29, 39 and 40 of Vector act as
                        ' flags. Because Or evaluates every Substring, any Vector shorter than 41
                        ' characters throws even when an earlier flag is "1".
                        If strvector.Substring(21, 1) = "1" Or strvector.Substring(39, 1) = "1" Or strvector.Substring(29, 1) = "1" Or strvector.Substring(40, 1) = "1" Or Rw("PLU").ToString.StartsWith("888") Then
                            If idxRepPlu.TryGetValue(Rw("PLU"), rwPlu) Then
                                Rw("Nombre") = rwPlu(2).ToString.Trim
                            End If
                        End If
                    Catch ex As Exception
                        ' The failure is caught per row and logged with its PLU, so one bad Vector
                        ' does not stop the report.
                        SubsFunc_Generic.WriteErrorLog("Vector Error, PLU: " & Rw("PLU") & " - " & ex.Message, False, Nothing)
                    End Try
                End If


            Next
            ' Vector is removed only after the loop has used it, so it never appears in the
            ' returned data.
            If dtReporte.Columns.Contains("Vector") Then dtReporte.Columns.Remove("Vector")

            Dim dtVar As New DataTable
            dtVar.Columns.Add("Sucursal", GetType(String))
            dtVar.Columns.Add("SucursalNombre", GetType(String))
            dtVar.Columns.Add("Titulo", GetType(String))
            dtVar.Columns.Add("Reporte", GetType(String))
            dtVar.Columns.Add("TotalPlus", GetType(Decimal))
            dtVar.Columns.Add("TotalVenta", GetType(Decimal))
            ' TotalPlus is the quantity sum and TotalVenta is the IVA-inclusive sum, both over all
            ' rows including skipped ones.
            dtVar.Rows.Add(strSucNumber, strSucName, "ALTO MOV PLU/IMPORTE", "10", decPlu, decVtaExt)

            Dim dsRep As New DataSet

            dtVar.TableName = "variables"
            dtReporte.TableName = "data"
            dsRep.Tables.Add(dtVar)
            dsRep.Tables.Add(dtReporte)
            res.data = dsRep
            If pdf = "1" Then
                StrPdfFileName = "Rep10.pdf"
                res.fileName = StrPdfFileName
                res.pdfFile64 = GetPdvBase64String(res, StrPdfFileName, Nothing, False, "", "", "", "", "", "")
            End If


            Vars.mDllStatus = "200"
            Vars.mDllMsg = "Reporte 10 Generado."
            res.status = Vars.mDllStatus
            res.msg = Vars.mDllMsg
            res.sucess = True


        Catch ex As Exception
            Vars.mDllMsg = "Report10 - " & ex.Message
            Vars.mDllStatus = "400"
            SubsFunc_Generic.WriteErrorLog(Vars.mDllMsg, False, Nothing)
            res.status = Vars.mDllStatus
            res.msg = Vars.mDllMsg
            res.sucess = False
        End Try
        Return res
    End Function


End Class
