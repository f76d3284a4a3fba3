' Builds the "VENTAS POR TIPO" report (number 26) from in-memory tables. For each type row in a
' copy of dtRep026, it finds the matching accounts in dtPdvCta and adds up quantity, subtotal and
' IVA from their detail lines in dtPdvCdx. A second pass turns each type's total into a share of
' the grand total. Optional web-account figures come from dtPdvCta. The results are packed into a
' dataset with a one-row "variables" header table and a "data" detail table, and a base64 PDF is
' added when requested. Status and message are written to the shared mDllStatus and mDllMsg fields
' before being copied into the response.
Option Compare Text
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Data.SqlClient
Imports ZXing
Imports ZXing.Common
Imports System.Drawing.Imaging
Imports CalraRen.SubsFunc_Generic
Partial Public Class Pdv_Reports

    Public Function Report26(pdf As String) As ReportsResponse
        Dim objReportsResponse As New ReportsResponse
        Dim VarSub, VarTotSub, VarTotFSub, VarTotVta, VarTotWebSub As Decimal
        Dim ncWeb As Integer
        Dim drarr() As DataRow
        Dim dtPtr As DataTable
        Dim PdvCdx_Ptr As String
        Dim VarNeg As Object

        Try

            Dim dtData As New DataTable
            ' Working on a copy keeps the added Cantidad, Total and Porcentaje columns out of
            ' dtRep026; each row's first column is the type code matched against PdvCta_Tip.
            dtData = dtRep026.Copy
            dtData.Columns.Add("Cantidad", GetType(Decimal))
            dtData.Columns.Add("Total", GetType(Decimal))
            dtData.Columns.Add("Porcentaje", GetType(Decimal))

            For Each row As DataRow In dtData.Rows
                VarSub = 0
                VarTotSub = 0
                VarTotWebSub = 0
                ncWeb = 0
                ' PdvCta_Con of each matching account is the key compared with PdvCdx_Ptr below.
                drarr = dtPdvCta.Select("PdvCta_Tip = '" & row(0) & "'", "PdvCta_Con")
                dtPtr = New DataTable
                ' With no matching accounts dtPtr stays an empty table, so qw is -1, the loop is
                ' skipped and the type reports zero quantity and total.
                If drarr.Count > 0 Then
                    dtPtr = drarr.CopyToDataTable
                End If
                Dim qw = dtPtr.Rows.Count - 1
                For i = 0 To qw
                    PdvCdx_Ptr = dtPtr.Rows(i)("PdvCta_Con").ToString
                    'get Cdx row
                    VarNeg = dtPdvCdx.Compute("Sum(PdvCdx_Can)", "(PdvCdx_Vod LIKE '.' AND PdvCdx_Fwd = '0' AND PdvCdx_Ptr = '" & PdvCdx_Ptr & "' And PdvCdx_Plu NOT LIKE '88%' )")
                    If IsDBNull(VarNeg) Then
                        VarSub += 0
                    Else
                        VarSub = VarSub + VarNeg
                    End If

                    VarNeg = dtPdvCdx.Compute("Sum(PdvCdx_Sub)", "(PdvCdx_Vod LIKE '.' AND PdvCdx_Fwd = '0' AND PdvCdx_Ptr = '" & PdvCdx_Ptr & "' AND PdvCdx_Plu NOT LIKE '88%' )")
                    If IsDBNull(VarNeg) Then
                        VarTotSub += 0
                    Else
                        VarTotSub = VarTotSub + VarNeg
                    End If

                    ' IVA goes into the same VarTotSub, so Total is subtotal plus tax.
                    VarNeg = dtPdvCdx.Compute("Sum(PdvCdx_Iva)", "(PdvCdx_Vod LIKE '.' AND PdvCdx_Fwd = '0' AND PdvCdx_Ptr = '" & PdvCdx_Ptr & "' AND PdvCdx_Plu NOT LIKE '88%' )")
                    If IsDBNull(VarNeg) Then
                        VarTotSub += 0
                    Else
                        VarTotSub = VarTotSub + VarNeg
                    End If
                Next


                row("Cantidad") = VarSub
                row("Total") = VarTotSub
                ' Grand totals accumulate across every type row; as locals they start at 0.
                VarTotFSub += VarSub
                VarTotVta += VarTotSub

            Next

            ' Web figures cover only open, web-flagged accounts with Fwd '0', regardless of type,
            ' and stay 0 when the column is absent.
            If dtPdvCta.Columns.Contains("PdvCta_StaWeb") Then
                'numero de "Cuentas Web"
                VarNeg = dtPdvCta.Compute("Sum(PdvCta_Sub)", "(PdvCta_StaWeb = '1' AND PdvCta_Fwd = '0' AND PdvCta_StaAbi = '1')")
                If IsDBNull(VarNeg) Then
                    VarTotWebSub += 0
                Else
                    VarTotWebSub = VarTotWebSub + VarNeg
                End If

                VarNeg = dtPdvCta.Compute("Sum(PdvCta_Iva)", "(PdvCta_StaWeb = '1' AND PdvCta_Fwd = '0' AND PdvCta_StaAbi = '1')")
                If IsDBNull(VarNeg) Then
                    VarTotWebSub += 0
                Else
                    VarTotWebSub = VarTotWebSub + VarNeg
                End If

                VarNeg = dtPdvCta.Compute("Count(PdvCta_Sub)", "(PdvCta_StaWeb = '1' AND PdvCta_Fwd = '0'  AND PdvCta_StaAbi = '1')")
                If IsDBNull(VarNeg) Then
                    ncWeb += 0
                Else
                    ncWeb = ncWeb + VarNeg
                End If

            End If

            ' Percentages need the finished grand total, so they run in a second pass; totals of
            ' 300 and 100 give 75 and 25, and a zero grand total sets every row to 0.
            For Each row As DataRow In dtData.Rows
                If VarTotVta = 0 Then
                    row("Porcentaje") = 0
                Else
                    row("Porcentaje") = (row("Total") / VarTotVta) * 100
                End If
            Next

            dtData = Trim_Datatable(dtData)

            Dim dtVariables As New DataTable
            dtVariables.Columns.Add("Sucursal", GetType(String))
            dtVariables.Columns.Add("SucursalNombre", GetType(String))
            dtVariables.Columns.Add("Titulo", GetType(String))
            dtVariables.Columns.Add("Reporte", GetType(String))
            dtVariables.Columns.Add("NumeroDePlus", GetType(Decimal))
            dtVariables.Columns.Add("TotalVenta", GetType(Decimal))
            dtVariables.Columns.Add("NumeroCuentasWeb", GetType(Integer))
            dtVariables.Columns.Add("TotalVentaWeb", GetType(Decimal))

            dtVariables.Rows.Add(strSucNumber, strSucName, "VENTAS POR TIPO", "26", VarTotFSub, VarTotVta, ncWeb, VarTotWebSub)

            dtData.TableName = "data"

            dtVariables.TableName = "variables"

            'crear dataset
            Dim ds As New DataSet
            ds.Tables.Add(dtVariables)
            ds.Tables.Add(dtData)

            objReportsResponse.data = ds
            ' The PDF is produced only when pdf is "1", and the name is also stored in the shared
            ' StrPdfFileName before rendering.
            If pdf = "1" Then
                StrPdfFileName = "Rep26.pdf"
                objReportsResponse.fileName = StrPdfFileName
                objReportsResponse.pdfFile64 = GetPdvBase64String(objReportsResponse, StrPdfFileName, Nothing, False, "", "", "", "", "", "")
            End If

            mDllStatus = "200"
            mDllMsg = "Reporte 26 Generado."

            objReportsResponse.status = mDllStatus
            objReportsResponse.msg = mDllMsg
            objReportsResponse.sucess = True

        Catch ex As Exception
            ' Any failure is logged and returned as status 400, with the report name prefixed to
            ' the message.
            mDllMsg = "Report26 - " & ex.Message
            mDllStatus = "400"
            WriteErrorLog(mDllMsg, False, Nothing)
            objReportsResponse.status = mDllStatus
            objReportsResponse.msg = mDllMsg
            objReportsResponse.sucess = False
        End Try

        Return objReportsResponse

    End Function


End Class
