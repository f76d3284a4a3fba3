' Builds a per-category sales summary from the sale lines in dtPdvCdx for the stats output. It
' first sums net amount plus tax over all counted lines to get a grand total. It then repeats the
' same sums for PLUs starting with each digit 1 to 8, giving one row per digit with quantity,
' gross amount and percentage of the grand total. Category names come from idxRepPlu.
Imports System.Data.SQLite
Imports CrystalDecisions.CrystalReports.Engine
Partial Public Class Pdv_Reports

#Region "      WEB"

#Region "        _STATS "

    Public Function StatsVtaXCat() As DataTable
        ' Arrays run from index 0 to 8 and are indexed by the category digit, so index 0 stays
        ' unused.
        Dim qtyXRub(8) As Decimal
        Dim impSRub(8) As Decimal
        Dim ivaXrub(8) As Decimal
        Try

            Dim x As Integer
            Dim TotIva, tIva As Decimal
            Dim dt As New DataTable With {.TableName = "data"}
            Dim drNew As DataRow
            Dim oTotal As Object

            dt.Columns.Add("cat", GetType(Integer))
            dt.Columns.Add("name", GetType(String))
            dt.Columns.Add("qty", GetType(Decimal))
            dt.Columns.Add("amount", GetType(Decimal))
            dt.Columns.Add("pcent", GetType(Decimal))

            ' Counted lines exclude voided ('V') lines, lines flagged 'f' and PLUs starting with
            ' 88. Every later Compute reuses this filter, so each category is a slice of the same
            ' total.
            oTotal = dtPdvCdx.Compute("Sum(PdvCdx_Sub)", "(PdvCdx_Vod <> 'V' AND PdvCdx_Fwd <> 'f' AND PdvCdx_Plu NOT LIKE '88%')")
            ' Compute returns DBNull when no row matches, so an empty table gives zero here.
            If IsDBNull(oTotal) Then
                TotIva = 0
            Else
                TotIva = oTotal
            End If
            oTotal = dtPdvCdx.Compute("Sum(PdvCdx_Iva)", "(PdvCdx_Vod <> 'V' AND PdvCdx_Fwd <> 'f' AND PdvCdx_Plu NOT LIKE '88%')")
            If IsDBNull(oTotal) Then
                tIva = 0
            Else
                tIva = oTotal
            End If
            TotIva = TotIva + tIva


            For x = 1 To 8

                ' For example, x = 3 matches only PLUs that begin with '3'.
                oTotal = dtPdvCdx.Compute("Sum(PdvCdx_Sub)", "(PdvCdx_Plu LIKE '" & x & "%' AND PdvCdx_Vod <> 'V' AND PdvCdx_Fwd <> 'f' AND PdvCdx_Plu NOT LIKE '88%' )")
                If IsDBNull(oTotal) Then
                    impSRub(x) = 0
                Else
                    impSRub(x) = oTotal
                End If

                oTotal = dtPdvCdx.Compute("Sum(PdvCdx_Iva)", "(PdvCdx_Plu LIKE '" & x & "%' AND PdvCdx_Vod <> 'V' AND PdvCdx_Fwd <> 'f' AND PdvCdx_Plu NOT LIKE '88%' )")
                If IsDBNull(oTotal) Then
                    ivaXrub(x) = 0
                Else
                    ivaXrub(x) = oTotal
                End If

                oTotal = dtPdvCdx.Compute("Sum(PdvCdx_Can)", "(PdvCdx_Plu LIKE '" & x & "%' AND PdvCdx_Vod <> 'V' AND PdvCdx_Fwd <> 'f' AND PdvCdx_Plu NOT LIKE '88%' )")
                If IsDBNull(oTotal) Then
                    qtyXRub(x) = 0
                Else
                    qtyXRub(x) = oTotal
                End If

                drNew = dt.NewRow
                ' The lookup key is the digit padded to five characters, for example "3" followed
                ' by four spaces.
                If idxRepPlu.TryGetValue(x.ToString.PadRight(5), rwPlu) Then
                    drNew("name") = rwPlu(2).ToString.Trim
                Else
                    drNew("name") = "SUPERCAT " & x
                    ' Continue For skips adding the row, so an unnamed category with zero quantity
                    ' is dropped. Named categories are kept even when their quantity is zero.
                    If qtyXRub(x) = 0 Then Continue For
                End If
                drNew("cat") = x
                drNew("qty") = qtyXRub(x)
                drNew("amount") = impSRub(x) + ivaXrub(x)
                If TotIva = 0 Then
                    drNew("pcent") = 0
                Else
                    ' For example, a net amount of 80 plus tax of 20 against a total of 400 gives
                    ' 25.
                    drNew("pcent") = ((impSRub(x) + ivaXrub(x)) / TotIva) * 100
                End If

                dt.Rows.Add(drNew)

            Next

            dt = Trim_Datatable(dt)

            Return dt

        Catch ex As Exception
            ' On any failure, the error is logged and an empty table with no columns is returned.
            WriteErrorLog(mDllMsg, False, Nothing)
            Return New DataTable
        End Try
    End Function

#End Region


#End Region

End Class
