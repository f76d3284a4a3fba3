' Builds a "sales by type" report from the order records and transactions held in Vars_Argus,
' returned as a DataSet with optional PDF output. A "|"-separated setting supplies
' label/PLU-pattern pairs. Each order with a transaction pointer is placed in the first of the
' first four patterns that any of its transactions matches, or else in slot 4. Its sales and
' quantity totals are added to that slot. Slot 4 can be folded into slot 0, and the slots become
' rows with percentages of total sales. Outcome status and message are written to Vars.mDllStatus
' and Vars.mDllMsg and copied into the response.
Option Compare Text

Imports System.Data.SqlClient

Imports CalraRen.Shared

Partial Public Class Pdv_Reports

#Region "Reports Argus Nuevos"


    Public Function Report26Argus(pdf As String) As ReportsResponse
        Dim response As New ReportsResponse()
        Dim StrMsg As String = String.Empty
        Dim dcVentaTotal As Decimal
        Dim dcPlusTotal As Decimal
        Dim strExp() As String
        Dim strPlus() As String
        Dim strQ As String

        Dim bOtros As Boolean

        Dim dcTipTotal(4) As Decimal
        Dim dcTipPlus(4) As Decimal
        Dim bEncontrado As Boolean = False

        Dim dr As DataRow

        If Vars.mBolArgusRep05Otros = "1" Then
            bOtros = True
        Else
            bOtros = False
        End If

        ' Each entry must have the form "label,pattern" or Split(",")(1) throws; later loops read
        ' indexes 0 to 4, so at least five entries are needed. This parsing runs before the Try,
        ' so a malformed setting throws to the caller instead of producing a "400" response.
        Dim strVtaTip() As String = Vars.mStrArgusVtaTip.Split("|")
        ReDim strExp(strVtaTip.Count - 1)
        ReDim strPlus(strVtaTip.Count - 1)
        For i As Integer = 0 To strVtaTip.Count - 1
            strExp(i) = strVtaTip(i).Split(",")(0)
            strPlus(i) = strVtaTip(i).Split(",")(1)
        Next

        Try

            Dim ob As Object

            ' Sales count Amount plus Tax only for rows that are not voided, have St = '1' and
            ' whose PLU does not start with 9; an empty match yields DBNull, which becomes 0.
            ob = Vars_Argus.dtOrderTransactions.Compute("Sum(Amount)+Sum(Tax)", "(PLU NOT LIKE '9%' AND Void <> 'V' AND St = '1')")
            If IsDBNull(ob) Then
                dcVentaTotal = 0
            Else
                dcVentaTotal = ob
            End If

            ob = Vars_Argus.dtOrderTransactions.Compute("Sum(Quantity)", "Void Not Like 'V' AND PLU Not Like '9%' AND St = '1'")
            If IsDBNull(ob) Then
                dcPlusTotal = 0
            Else
                dcPlusTotal = ob
            End If

            Dim dtRep26 As New DataTable
            dtRep26.Columns.Add("Clave", GetType(Int32))
            dtRep26.Columns.Add("Tipo", GetType(String))
            dtRep26.Columns.Add("Cantidad", GetType(Decimal))
            dtRep26.Columns.Add("Total", GetType(Decimal))
            dtRep26.Columns.Add("Porcentaje", GetType(Decimal))
            For Each row As DataRow In Vars_Argus.dtOrderRecs.Rows
                bEncontrado = False

                ' Orders with an empty LastTransPointer are skipped entirely and contribute to no
                ' slot.
                If row("LastTransPointer") <> "" Then

                    ' An order's transactions are those whose LastTransPointer equals
                    ' RecPointerExt followed by RecPointer.
                    strQ = "LastTransPointer = '" & row("RecPointerExt") & row("RecPointer") & "'"

                    Dim rows As DataRow() = Vars_Argus.dtOrderTransactions.Select(strQ)
                    ' Clone copies only the schema, and the imported rows give a table scoped to
                    ' this one order, so the Compute calls below total just this order.
                    Dim dTable As DataTable = Vars_Argus.dtOrderTransactions.Clone()

                    For Each rRow In rows
                        dTable.ImportRow(rRow)
                    Next
                    For s As Integer = 0 To 3
                        If strPlus(s) <> "" Then
                            strQ = "PLU like '" & strPlus(s) & "' "
                            ' A non-zero match count is treated as True. The whole order's
                            ' filtered totals go to the slot, not only the matching lines. Exit
                            ' For means the first matching pattern wins: an order matching both
                            ' slot 0 and slot 2 counts only in slot 0.
                            If dTable.Select(strQ).Length Then
                                Dim obj As Object = dTable.Compute("Sum(Amount)+Sum(Tax)", "Void Not Like 'V' AND PLU Not Like '9%' AND St = '1'")
                                Dim dcTemp As Decimal
                                If IsDBNull(obj) Then
                                    dcTemp = 0
                                Else
                                    dcTemp = obj
                                End If
                                dcTipTotal(s) += dcTemp

                                obj = dTable.Compute("Sum(Quantity)", "Void Not Like 'V' AND PLU Not Like '9%' AND St = '1'")
                                If IsDBNull(obj) Then
                                    dcTemp = 0
                                Else
                                    dcTemp = obj
                                End If
                                dcTipPlus(s) += dcTemp

                                bEncontrado = True
                                Exit For
                            End If
                        End If
                    Next

                    ' Orders matching none of the four patterns accumulate in slot 4, whose label
                    ' is the fifth entry.
                    If Not bEncontrado Then
                        Dim obj As Object = dTable.Compute("Sum(Amount)+Sum(Tax)", "Void Not Like 'V' AND PLU Not Like '9%' AND St = '1'")
                        Dim dcTemp As Decimal
                        If IsDBNull(obj) Then
                            dcTemp = 0
                        Else
                            dcTemp = obj
                        End If
                        dcTipTotal(4) += dcTemp


                        obj = dTable.Compute("Sum(Quantity)", "Void Not like 'V' AND PLU Not Like '9%' AND St = '1'")
                        If IsDBNull(obj) Then
                            dcTemp = 0
                        Else
                            dcTemp = obj
                        End If
                        dcTipPlus(4) += dcTemp

                    End If
                End If

            Next

            ' When folding is on, slot 4's totals move into slot 0 and slot 4 is zeroed. The row
            ' loop below then drops it along with any other zero-total slot.
            If bOtros Then
                dcTipTotal(0) += dcTipTotal(4)
                dcTipPlus(0) += dcTipPlus(4)
                dcTipPlus(4) = 0
                dcTipTotal(4) = 0
            End If

            ob = Vars_Argus.dtOrderTransactions.Compute("Sum(Amount)+Sum(Tax)", "(PLU NOT LIKE '9%' AND Void <> 'V' AND St = '1')")

            Dim dcTotVta As Decimal
            If IsDBNull(ob) Then
                dcTotVta = 0
            Else
                dcTotVta = ob
            End If

            dr = dtRep26.NewRow()
            For i As Integer = 0 To 4
                ' Without folding, all five slots always produce a row, even when zero.
                If bOtros And dcTipTotal(i) = 0 Then Continue For
                dr = dtRep26.NewRow
                dr("Tipo") = strExp(i)
                dr("Cantidad") = dcTipPlus(i)
                dr("Total") = dcTipTotal(i)
                ' Percentage is the slot's share of all sales; for example, a slot total of 50
                ' against sales of 200 gives 25. A zero sales total gives 0 to avoid dividing by
                ' zero.
                If dcTotVta = 0 Then dr("Porcentaje") = 0 Else dr("Porcentaje") = (dcTipTotal(i) / dcTotVta) * 100
                dtRep26.Rows.Add(dr)
            Next

            ' Clave numbers the rows 1, 2, … in output order, so skipped slots leave no gaps.
            For i As Integer = 0 To dtRep26.Rows.Count - 1
                dtRep26.Rows(i)("Clave") = i + 1
            Next
            ' This can happen only when folding removed every slot. A single placeholder row with
            ' empty strings and zero numbers is then added, so the "data" table is never empty.
            If dtRep26.Rows.Count = 0 Then
                dr = dtRep26.NewRow()
                For j As Integer = 0 To dtRep26.Columns.Count - 1
                    If dtRep26.Columns(j).DataType.ToString().Equals("System.String") Then
                        dr(j) = String.Empty
                    ElseIf dtRep26.Columns(j).DataType.ToString().Equals("System.DateTime") Then
                        dr(j) = DateTime.Now
                    ElseIf dtRep26.Columns(j).DataType.ToString().Equals("System.Decimal") Then
                        dr(j) = 0
                    ElseIf dtRep26.Columns(j).DataType.ToString().Equals("System.Int32") Then
                        dr(j) = 0
                    End If
                Next
                dtRep26.Rows.InsertAt(dr, dtRep26.Rows.Count)
            End If

            Dim dt As New DataTable
            dt.Columns.Add("Sucursal", GetType(String))
            dt.Columns.Add("SucursalNombre", GetType(String))
            dt.Columns.Add("Titulo", GetType(String))
            dt.Columns.Add("Reporte", GetType(String))
            dt.Columns.Add("NumeroDePlus", GetType(Decimal))
            dt.Columns.Add("TotalVenta", GetType(Decimal))
            dt.Columns.Add("NumeroCuentasWeb", GetType(Int32))
            dt.Columns.Add("TotalVentaWeb", GetType(Decimal))

            ' The header row carries branch data from the class fields, the overall PLU quantity
            ' and sales, and fixed zeros for the web columns.
            dt.Rows.Add(strSucNumber, strSucName, "VENTAS POR TIPO", "26", dcPlusTotal, dcVentaTotal, 0, 0)
            ' The table names "variables" and "data" identify the two tables within the returned
            ' DataSet.
            dtRep26.TableName = "data"
            dt.TableName = "variables"
            Dim ds As New DataSet
            ds.Tables.Add(dt)
            ds.Tables.Add(dtRep26)

            response.data = ds

            If pdf = "1" Then
                StrPdfFileName = "Rep26.pdf"
                response.fileName = StrPdfFileName
                ' The PDF is rendered from the response whose data was just assigned, so
                ' response.data must be set before this call.
                response.pdfFile64 = GetPdvBase64String(response, StrPdfFileName, Nothing, False, "", "", "", "", "", "")
            End If

            Vars.mDllStatus = "200"
            Vars.mDllMsg = "Reporte 26 Generado."

            response.status = Vars.mDllStatus
            response.msg = Vars.mDllMsg
            response.sucess = True

        Catch ex As Exception
            ' Any failure inside the Try is logged and returned as status "400" with the exception
            ' message prefixed.
            Vars.mDllMsg = "Report26 - " & ex.Message
            Vars.mDllStatus = "400"
            SubsFunc_Generic.WriteErrorLog(Vars.mDllMsg, False, Nothing)

            response.status = Vars.mDllStatus
            response.msg = Vars.mDllMsg
            response.sucess = False

        End Try

        Return response
    End Function

#End Region

End Class
