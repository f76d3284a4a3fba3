' Builds point-of-sale report payloads from in-memory DataTables shared by the partial class,
' mainly dtPdvCdx. Report04 groups sales lines by hour and Report05 groups them by classification.
' Report05 first calls ReadBDPdvConf, which rebuilds the shared mDictClasificacion that its loop
' reads. Each report returns a ReportsResponse whose DataSet holds a one-row "variables" table and
' a "data" table, and can add a base64 PDF through GetPdvBase64String. StatsData puts copies of
' the tables built by StatsVtaDia and of the raw Pdv tables into one DataSet. Every method writes
' its outcome ("200" or "400") to the shared mDllStatus and mDllMsg as well as to the response.
Option Compare Text

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Newtonsoft.Json
Imports log4net
Imports Newtonsoft.Json.Linq

Imports System.ServiceModel
Imports System.ComponentModel.DataAnnotations

Partial Public Class Pdv_Reports
    ''' <summary>
    ''' Computes day totals first, then one row per hour from 00 to 23; each row's percentage is
    ''' relative to the day total Tot.
    ''' </summary>
    Public Function Report04(ByVal pdf As String) As ReportsResponse
        Dim response As DataSet
        Dim responseJson As ReportsResponse
        responseJson = New ReportsResponse
        Dim criterio As String
        Dim criteriodesc As String
        Dim fil() As DataRow
        ' VB array bounds are inclusive, so these hold 25 slots, but only 0 to 23 are filled; each
        ' slot starts at zero and is added to once, so += acts as plain assignment.
        Dim vCtaXHor(24) As Decimal
        Dim vCpaXHor(24) As Decimal
        Dim Tot As Decimal
        Dim Can As Decimal
        Try
            ' Compute returns DBNull when no row matches the filter, hence every IsDBNull check;
            ' Tot ends up as Sub plus Iva over lines with Fwd '0', Vod '.' and a PLU not starting
            ' with 88.
            Dim mTotalDiaObj As Object = dtPdvCdx.Compute("Sum(PdvCdx_Sub)", "(PdvCdx_Fwd = '0' AND PdvCdx_Vod = '.' AND PdvCdx_Plu NOT LIKE '88%' )")
            If IsDBNull(mTotalDiaObj) Then
                Tot = CDec(0)
            Else
                Tot = CType(mTotalDiaObj, Decimal)
            End If
            mTotalDiaObj = dtPdvCdx.Compute("Sum(PdvCdx_Iva)", "(PdvCdx_Fwd = '0' AND PdvCdx_Vod = '.' AND PdvCdx_Plu NOT LIKE '88%' )")
            If IsDBNull(mTotalDiaObj) Then
                Tot += CDec(0)
            Else
                Tot += mTotalDiaObj
            End If
            ' Can sums the quantity column under the same filter and is reported as NumeroDePlus.
            mTotalDiaObj = dtPdvCdx.Compute("Sum(PdvCdx_Can)", "(PdvCdx_Fwd = '0' AND PdvCdx_Vod = '.' AND PdvCdx_Plu NOT LIKE '88%' )")
            If IsDBNull(mTotalDiaObj) Then
                Can = CDec(0)
            Else
                Can = CType(mTotalDiaObj, Decimal)
            End If
            Dim subTot As Decimal
            '-- Tabla resultado
            Dim tbData As New DataTable
            tbData.Columns.Add("id", GetType(Integer))
            tbData.Columns.Add("Horario", GetType(String))
            tbData.Columns.Add("Cantidad", GetType(Decimal))
            tbData.Columns.Add("Importe", GetType(Decimal))
            tbData.Columns.Add("Porcentaje", GetType(Decimal))
            '--
            Dim rwData As DataRow = tbData.NewRow
            For i As Integer = 0 To 23
                '--
                criteriodesc = i.ToString.PadLeft(2, "0") + " - " + (i + 1).ToString.PadLeft(2, "0")
                criterio = "PdvCdx_Hor >= '" + i.ToString.PadLeft(2, "0") & ":00" & "' and PdvCdx_Hor < '" + (i + 1).ToString.PadLeft(2, "0") & ":00'"
                fil = dtPdvCdx.Select(criterio)
                ' Clone gives an empty table with the same schema, so an hour with no lines still
                ' has a table to Compute on and yields 0; the Count guard is needed because
                ' CopyToDataTable throws on an empty row set.
                Dim tmpTbCdx As DataTable = dtPdvCdx.Clone
                If fil.Count > 0 Then tmpTbCdx = fil.CopyToDataTable.Copy()
                ' Applies the same filter as the day totals within the hour, so the hourly Importe
                ' values add up to Tot only when every qualifying line has an hour inside the
                ' 00:00 to 24:00 text range.
                mTotalDiaObj = tmpTbCdx.Compute("Sum(PdvCdx_Sub)", "PdvCdx_Vod = '.' AND PdvCdx_Fwd = '0' AND PdvCdx_Plu NOT LIKE '88%' ")
                If IsDBNull(mTotalDiaObj) Then
                    subTot = CDec(0)
                Else
                    subTot = CType(mTotalDiaObj, Decimal)
                End If
                mTotalDiaObj = tmpTbCdx.Compute("Sum(PdvCdx_Iva)", "PdvCdx_Vod = '.' AND PdvCdx_Fwd = '0' AND PdvCdx_Plu NOT LIKE '88%' ")
                If IsDBNull(mTotalDiaObj) Then
                    subTot += CDec(0)
                Else
                    subTot += mTotalDiaObj
                End If
                vCtaXHor(i) += subTot
                mTotalDiaObj = tmpTbCdx.Compute("Sum(PdvCdx_Can)", "PdvCdx_Vod = '.' AND PdvCdx_Fwd = '0' AND PdvCdx_Plu NOT LIKE '88%' ")
                If IsDBNull(mTotalDiaObj) Then
                    subTot = CDec(0)
                Else
                    subTot = CType(mTotalDiaObj, Decimal)
                End If
                vCpaXHor(i) += subTot
                '--
                rwData = tbData.NewRow
                rwData("Horario") = criteriodesc
                rwData("Cantidad") = vCpaXHor(i)
                rwData("Importe") = vCtaXHor(i)
                ' Example: an hour with 250 against Tot 1000 gives 25; the zero check avoids a
                ' Decimal division-by-zero exception on a day with no sales.
                If Tot = 0 Then
                    rwData("Porcentaje") = 0
                Else
                    rwData("Porcentaje") = (vCtaXHor(i) / Tot) * 100
                End If
                tbData.Rows.Add(rwData)
            Next
            ' Ids are numbered 1 to 24 in insertion order, after all rows exist.
            For i As Integer = 0 To tbData.Rows.Count - 1 Step 1
                tbData.Rows(i).Item("id") = i + 1
            Next

            tbData = Trim_Datatable(tbData)

            '-- Tabla de variables
            Dim tblVars As New DataTable
            tblVars.Columns.Add("Sucursal", GetType(String))
            tblVars.Columns.Add("SucursalNombre", GetType(String))
            tblVars.Columns.Add("Titulo", GetType(String))
            tblVars.Columns.Add("Reporte", GetType(String))
            tblVars.Columns.Add("NumeroDePlus", GetType(Decimal))
            tblVars.Columns.Add("TotalVenta", GetType(Decimal))
            ' The array values must follow the column order added above: Can goes to NumeroDePlus
            ' and Tot goes to TotalVenta.
            tblVars.Rows.Add({strSucNumber, strSucName, "VENTAS POR HORA", "04", Can, Tot})
            '--
            tbData.TableName = "data"
            tblVars.TableName = "variables"
            response = New DataSet
            response.Tables.Add(tblVars)
            response.Tables.Add(tbData)

            ' data is set before the PDF step, so if the PDF step throws, the failed response
            ' still carries the DataSet.
            responseJson.data = response

            '-- Generar PDF
            If pdf = "1" Then
                StrPdfFileName = "Rep04.pdf"
                responseJson.fileName = StrPdfFileName
                responseJson.pdfFile64 = GetPdvBase64String(responseJson, StrPdfFileName, Nothing, False, "", "", "", "", "", "")
            End If
            ' These shared fields keep the outcome of the most recent call, whichever report it
            ' was.
            mDllStatus = "200"
            mDllMsg = "Reporte 04 Generado."
            responseJson.status = mDllStatus
            responseJson.msg = mDllMsg
            responseJson.sucess = True
        Catch ex As Exception
            mDllMsg = "Report04 - " & ex.Message
            mDllStatus = "400"
            WriteErrorLog(mDllMsg, False, Nothing)
            responseJson.status = mDllStatus
            responseJson.msg = mDllMsg
            responseJson.sucess = False
        End Try
        Return responseJson
    End Function
    ''' <summary>
    ''' Produces one row per entry of mDictClasificacion; an entry's value is a comma list of PLU
    ''' prefixes, and the row sums lines whose PLU starts with any of them.
    ''' </summary>
    Public Function Report05(ByVal pdf As String) As ReportsResponse
        Dim response As DataSet
        Dim responseJson As ReportsResponse
        responseJson = New ReportsResponse
        Dim Tot As Decimal
        Dim Can As Decimal
        Dim StrFiltro As String = String.Empty
        Dim subTot As Decimal = 0
        Dim subCan As Decimal = 0
        Try
            '-- Tabla resultado
            Dim tbData As New DataTable
            tbData.Columns.Add("id", GetType(Integer))
            tbData.Columns.Add("Nombre", GetType(String))
            tbData.Columns.Add("Cantidad", GetType(Decimal))
            tbData.Columns.Add("Importe", GetType(Decimal))
            tbData.Columns.Add("Porcentaje", GetType(Decimal))
            '--
            ReadBDPdvConf()
            '--

            Dim rwData As DataRow = tbData.NewRow

            ' Unlike the per-classification filter below, these totals do not exclude PLUs
            ' starting with 88, so when such lines exist the percentages add up to less than 100.
            Dim mTotalDiaObj As Object = dtPdvCdx.Compute("Sum(PdvCdx_Sub)", "(PdvCdx_Fwd = '0' AND PdvCdx_Vod = '.')")
            If IsDBNull(mTotalDiaObj) Then
                Tot = CDec(0)
            Else
                Tot = CType(mTotalDiaObj, Decimal)
            End If
            mTotalDiaObj = dtPdvCdx.Compute("Sum(PdvCdx_Iva)", "(PdvCdx_Fwd = '0' AND PdvCdx_Vod = '.')")
            If IsDBNull(mTotalDiaObj) Then
                Tot += CDec(0)
            Else
                Tot += mTotalDiaObj
            End If
            mTotalDiaObj = dtPdvCdx.Compute("Sum(PdvCdx_Can)", "(PdvCdx_Fwd = '0' AND PdvCdx_Vod = '.')")
            If IsDBNull(mTotalDiaObj) Then
                Can = CDec(0)
            Else
                Can = CType(mTotalDiaObj, Decimal)
            End If
            ' Rows come out in the dictionary's enumeration order, and that order decides the ids.
            For Each idClase As KeyValuePair(Of String, String) In mDictClasificacion
                StrFiltro = String.Empty
                Dim StrClasificacion As String = idClase.Value
                If StrClasificacion.Length > 0 Then
                    'Platillos que pertenecen a las clasificaciones
                    Dim VecSup() As String = StrClasificacion.Split(",")
                    ' Example: the value "4,5,6" builds " PdvCdx_Plu Like '4%' OR  PdvCdx_Plu Like
                    ' '5%' OR  PdvCdx_Plu Like '6%' OR "; Remove then drops the trailing "OR " and
                    ' the whole is wrapped as " AND ( ... )".
                    For Each cve As String In VecSup
                        StrFiltro = StrFiltro & " PdvCdx_Plu Like '" & cve & "%' OR "
                    Next
                    If StrFiltro.Length > 0 Then
                        StrFiltro = StrFiltro.Remove(StrFiltro.Length - 3, 3)
                        StrFiltro = " AND ( " & StrFiltro & " )"
                    End If
                    ' Like '0' has no wildcard, so in a DataTable expression it acts as an exact
                    ' match on Fwd.
                    StrFiltro = "PdvCdx_Plu Not Like '88%' AND PdvCdx_Fwd Like '0' AND PdvCdx_Vod = '.'" & StrFiltro
                    mTotalDiaObj = dtPdvCdx.Compute("sum(PdvCdx_Sub)", StrFiltro)
                    If IsDBNull(mTotalDiaObj) Then
                        subTot = CDec(0)
                    Else
                        subTot = CDec(mTotalDiaObj)
                    End If

                    mTotalDiaObj = dtPdvCdx.Compute("sum(PdvCdx_Iva)", StrFiltro)
                    If IsDBNull(mTotalDiaObj) Then
                        subTot = subTot + CDec(0)
                    Else
                        subTot = subTot + mTotalDiaObj
                    End If
                    ' subTot is overwritten rather than added to for each classification, so
                    ' values never carry over between rows.
                    mTotalDiaObj = dtPdvCdx.Compute("sum(PdvCdx_Can)", StrFiltro)
                    If IsDBNull(mTotalDiaObj) Then
                        subCan = CDec(0)
                    Else
                        subCan = CDec(mTotalDiaObj)
                    End If
                Else
                    ' A classification with an empty prefix list still gets a row, with zeros.
                    subCan = CDec(0)
                    subTot = CDec(0)
                End If
                '--
                rwData = tbData.NewRow
                rwData("Nombre") = idClase.Key
                rwData("Cantidad") = subCan
                rwData("Importe") = subTot
                If Tot = 0 Then
                    rwData("Porcentaje") = 0
                Else
                    rwData("Porcentaje") = (subTot / Tot) * 100
                End If
                tbData.Rows.Add(rwData)
            Next
            For i As Integer = 0 To tbData.Rows.Count - 1 Step 1
                tbData.Rows(i).Item("id") = i + 1
            Next

            '-- Tabla de variables
            Dim tblVars As New DataTable
            tblVars.Columns.Add("Sucursal", GetType(String))
            tblVars.Columns.Add("SucursalNombre", GetType(String))
            tblVars.Columns.Add("Titulo", GetType(String))
            tblVars.Columns.Add("Reporte", GetType(String))
            tblVars.Columns.Add("NumeroDePlus", GetType(Decimal))
            tblVars.Columns.Add("TotalVenta", GetType(Decimal))
            tblVars.Columns.Add("NumeroCuentasWeb", GetType(Integer))
            tblVars.Columns.Add("TotalVentaWeb", GetType(Decimal))
            ' The web columns are always written as 0 here.
            tblVars.Rows.Add({strSucNumber, strSucName, "VENTAS POR CLASIFICACION", "05", Can, Tot, 0, 0})
            '--
            tbData.TableName = "data"
            tblVars.TableName = "variables"
            response = New DataSet
            response.Tables.Add(tblVars)
            response.Tables.Add(tbData)

            responseJson.data = response
            '-- Generar PDF
            If pdf = "1" Then
                StrPdfFileName = "Rep05.pdf"
                responseJson.fileName = StrPdfFileName
                responseJson.pdfFile64 = GetPdvBase64String(responseJson, StrPdfFileName, Nothing, False, "", "", "", "", "", "")
            End If
            mDllStatus = "200"
            mDllMsg = "Reporte 05 Generado."
            responseJson.status = mDllStatus
            responseJson.msg = mDllMsg
            responseJson.sucess = True
        Catch ex As Exception
            mDllMsg = "Report05 - " & ex.Message
            mDllStatus = "400"
            WriteErrorLog(mDllMsg, False, Nothing)
            responseJson.status = mDllStatus
            responseJson.msg = mDllMsg
            responseJson.sucess = False
        End Try
        Return responseJson
    End Function
    ''' <summary>
    ''' Fills mDictClasificacion with type name mapped to a comma list of positions 1 to 8. It reads
    ''' the 8-character mStrVecSup from parameter row "0001", or uses a built-in default. For each
    ''' position i from 0 to 7, the digit d found there assigns position i + 1 to the type whose key
    ''' is d + 1. Example: with "10000000", type 2 gets "1" and type 1 gets "2,3,4,5,6,7,8". Returns
    ''' True on success.
    ''' </summary>
    Public Function ReadBDPdvConf() As Boolean
        Dim res As Boolean
        Dim StrTipCve As String
        Try
            mDictClasificacion = New Dictionary(Of String, String)
            Dim rowIndex As Integer

            If idxRepPrm.TryGetValue("0001", rwPlu) Then
                rowIndex = dtPdvPrm.Columns("PdvPrm_VecSup").Ordinal
                ' rwPlu is a shared field reused as the out target of TryGetValue, so it holds the
                ' last row looked up.
                mStrVecSup = rwPlu(rowIndex).ToString
            Else
                mStrVecSup = "11100044"
            End If

            ' The array is sized Rows.Count + 1 and indexed directly by PdvTip_Cve, so keys must
            ' be integers from 0 to Rows.Count; any other key throws and sends control to the
            ' Catch branch.
            Dim VecSup As String() = New String(dtPdvTip.Rows.Count) {}
            For Each idx As DataRow In dtPdvTip.Rows
                For i As Integer = 0 To 7 Step 1
                    ' Substring throws if mStrVecSup has fewer than 8 characters, and CDbl throws
                    ' on a non-numeric character. Appending "" to a slot that still holds Nothing
                    ' yields an empty string, so the Length test below is safe.
                    VecSup(idx("PdvTip_Cve")) += If(CStr(CDbl(mStrVecSup.Substring(i, 1)) + 1) = idx("PdvTip_Cve"), (i + 1) & ",", "")
                Next
                ' The display name is the trimmed second column of the idxPdvTip row; without a
                ' match, the key text itself becomes the name.
                If idxPdvTip.TryGetValue(CStr(idx("PdvTip_Cve")), rwPlu) Then
                    StrTipCve = rwPlu(1).ToString.Trim
                Else
                    StrTipCve = idx("PdvTip_Cve")
                End If
                If VecSup(idx("PdvTip_Cve")).Length > 0 Then
                    ' Two types that share a name overwrite each other, so only the last one in
                    ' row order survives.
                    mDictClasificacion(StrTipCve) = VecSup(idx("PdvTip_Cve")).TrimEnd(",")
                Else
                    mDictClasificacion(StrTipCve) = ""
                End If
            Next
            res = True
        Catch ex As Exception
            ' The dictionary may already hold some entries; the fixed fallback keys are added or
            ' overwritten on top of them, and the method returns False.
            res = False
            mDictClasificacion("Alimentos") = "4,5,6"
            mDictClasificacion("Bebidas") = "1,2,3"
            mDictClasificacion("Cover") = ""
            mDictClasificacion("Tienda") = ""
            mDictClasificacion("Otros") = "7,8"
        End Try
        Return res
    End Function
    'V5
    Public Function StatsData(ByVal grupo As String, ByVal suc As String, Optional smallJson As Boolean = False) As StatsResponse
        Dim response As StatsResponse
        response = New StatsResponse
        Try
            Dim complete_DS As New DataSet
            complete_DS = New DataSet
            '
            Dim tbPdvCta As New DataTable
            Dim tbPdvCdx As New DataTable
            Dim tbPdvPag As New DataTable
            Dim tbPdvPlu As New DataTable
            Dim tbPdvEmp As New DataTable
            Dim tbPdvPos As New DataTable
            Dim tbPdvMca As New DataTable
            Dim tbPdvTip As New DataTable
            Dim tbPdvSuc As New DataTable
            Dim tbPdvPrm As New DataTable
            Dim tbPdvIva As New DataTable
            Dim tbPdvLoc As New DataTable
            Dim tbPdvDat As New DataTable
            Dim tbPdvSku As New DataTable

            Dim tbPdvTbc As New DataTable
            Dim tbPdvTbt As New DataTable
            '
            Dim tbPdvTransaction As New DataTable
            'Nuevas tablas para los stats
            Dim tbStatsVentasTotales As New DataTable
            Dim tbStatsVentasPorTipo As New DataTable
            Dim tbStatsVentasPorEmp As New DataTable
            Dim tbStatsVentasVoids As New DataTable
            Dim tbStatsVentasAjuste As New DataTable
            Dim tbStatsVentasPorHora As New DataTable
            Dim tbStatsVentasAuditoria As New DataTable
            Dim tbStatsVentasAuditoriaPorHora As New DataTable
            Dim tbstatsventaporplu As New DataTable

            '
            Dim tbStatsVentasPorSuperCategoria As New DataTable
            Dim tbStatsVentasPorCategoria As New DataTable
            Dim tbStatsVentasPorSubCategoria As New DataTable
            Dim tbStatsVentasPorPos As New DataTable

            Dim statsresponse As New DataSet
            ' Indexing Tables by a name that is not present returns Nothing, so .Copy then throws
            ' and the whole call ends in the "400" branch.
            statsresponse = StatsVtaDia()

            'TOTALS
            tbStatsVentasTotales = statsresponse.Tables("salestotals").Copy
            complete_DS.Tables.Add(tbStatsVentasTotales)
            'BYTYPES
            tbStatsVentasPorTipo = statsresponse.Tables("salesbytype").Copy
            complete_DS.Tables.Add(tbStatsVentasPorTipo)
            'BYEMPS
            tbStatsVentasPorEmp = statsresponse.Tables("salespayments").Copy
            complete_DS.Tables.Add(tbStatsVentasPorEmp)
            'VOIDS
            tbStatsVentasVoids = statsresponse.Tables("salesvoids").Copy
            complete_DS.Tables.Add(tbStatsVentasVoids)
            'ADJUSTMENTS
            tbStatsVentasAjuste = statsresponse.Tables("salesadjustments").Copy
            complete_DS.Tables.Add(tbStatsVentasAjuste)
            'BYHOUR
            tbStatsVentasPorHora = statsresponse.Tables("salesbyhour").Copy
            complete_DS.Tables.Add(tbStatsVentasPorHora)
            'AUDIT
            tbStatsVentasAuditoria = statsresponse.Tables("salesaccountsaudit").Copy
            complete_DS.Tables.Add(tbStatsVentasAuditoria)
            'AUDITBYHOUR
            tbStatsVentasAuditoriaPorHora = statsresponse.Tables("salesaccountsauditbyhour").Copy
            complete_DS.Tables.Add(tbStatsVentasAuditoriaPorHora)
            'SALESBYPLU
            tbstatsventaporplu = statsresponse.Tables("salesbyplu").Copy
            complete_DS.Tables.Add(tbstatsventaporplu)

            'PDV_CTA
            tbPdvCta = dtPdvCta.Copy
            tbPdvCta.TableName = "pdv_cta"
            ' Each raw table goes through Trim_Datatable_RenameColumn with its own column prefix,
            ' and the returned table replaces the local one.
            tbPdvCta = Trim_Datatable_RenameColumn(tbPdvCta, "PdvCta_")
            complete_DS.Tables.Add(tbPdvCta)
            'PDV_CDX
            tbPdvCdx = dtPdvCdx.Copy
            tbPdvCdx.TableName = "pdv_cdx"
            tbPdvCdx = Trim_Datatable_RenameColumn(tbPdvCdx, "PdvCdx_")
            complete_DS.Tables.Add(tbPdvCdx)
            'PDV_PAG
            tbPdvPag = dtPdvPag.Copy
            tbPdvPag.TableName = "pdv_pag"
            tbPdvPag = Trim_Datatable_RenameColumn(tbPdvPag, "PdvPag_")
            complete_DS.Tables.Add(tbPdvPag)
            'SMALL JSON
            If smallJson = False Then
                'PDV_PLU
                tbPdvPlu = dtPdvPlu.Copy
                tbPdvPlu.TableName = "pdv_plu"
                tbPdvPlu = Trim_Datatable_RenameColumn(tbPdvPlu, "PdvPlu_")
                complete_DS.Tables.Add(tbPdvPlu)
                'PDV_EMP
                tbPdvEmp = dtPdvEmp.Copy
                tbPdvEmp.TableName = "pdv_emp"
                tbPdvEmp = Trim_Datatable_RenameColumn(tbPdvEmp, "PdvEmp_")
                complete_DS.Tables.Add(tbPdvEmp)
                'PDV_POS
                tbPdvPos = dtPdvPos.Copy
                tbPdvPos.TableName = "pdv_pos"
                tbPdvPos = Trim_Datatable_RenameColumn(tbPdvPos, "PdvPos_")
                complete_DS.Tables.Add(tbPdvPos)
                'PDV_MCA
                tbPdvMca = dtPdvMca.Copy
                tbPdvMca.TableName = "pdv_mca"
                tbPdvMca = Trim_Datatable_RenameColumn(tbPdvMca, "PdvMca_")
                complete_DS.Tables.Add(tbPdvMca)
                'PDV_TIP
                tbPdvTip = dtPdvTip.Copy
                tbPdvTip.TableName = "pdv_tip"
                tbPdvTip = Trim_Datatable_RenameColumn(tbPdvTip, "PdvTip_")
                complete_DS.Tables.Add(tbPdvTip)
                'PDV_PRM
                tbPdvPrm = dtPdvPrm.Copy
                tbPdvPrm.TableName = "pdv_prm"
                tbPdvPrm = Trim_Datatable_RenameColumn(tbPdvPrm, "PdvPrm_")
                complete_DS.Tables.Add(tbPdvPrm)
                'PDV_SUC
                tbPdvSuc = dtPdvSuc.Copy
                tbPdvSuc.TableName = "pdv_suc"
                tbPdvSuc = Trim_Datatable_RenameColumn(tbPdvSuc, "PdvSuc_")
                complete_DS.Tables.Add(tbPdvSuc)
                'PDV_IVA
                tbPdvIva = dtPdvIva.Copy
                tbPdvIva.TableName = "pdv_iva"
                tbPdvIva = Trim_Datatable_RenameColumn(tbPdvIva, "PdvIva_")
                complete_DS.Tables.Add(tbPdvIva)
                'PDV_LOC
                tbPdvLoc = dtPdvLoc.Copy
                tbPdvLoc.TableName = "pdv_loc"
                tbPdvLoc = Trim_Datatable_RenameColumn(tbPdvLoc, "PdvLoc_")
                complete_DS.Tables.Add(tbPdvLoc)
                'PDV_DAT
                tbPdvDat = dtPdvDat.Copy
                tbPdvDat.TableName = "pdv_dat"
                tbPdvDat = Trim_Datatable_RenameColumn(tbPdvDat, "PdvDat_")
                complete_DS.Tables.Add(tbPdvDat)
                'PDV_SKU
                tbPdvSku = dtPdvSku.Copy
                tbPdvSku.TableName = "pdv_sku"
                tbPdvSku = Trim_Datatable_RenameColumn(tbPdvSku, "PdvSku_")
                complete_DS.Tables.Add(tbPdvSku)
                'PDV_TBC
                tbPdvTbc = dtPdvTbc.Copy
                ' Here the rename runs before TableName is set; table names must be unique within
                ' the DataSet, since a duplicate name would throw on Add.
                tbPdvTbc = Trim_Datatable_RenameColumn(tbPdvTbc, "PdvTbc_")
                tbPdvTbc.TableName = "pdv_tbc"
                complete_DS.Tables.Add(tbPdvTbc)
                'PDV_TBT
                tbPdvTbt = dtPdvTbt.Copy
                tbPdvTbt.TableName = "pdv_tbt"
                tbPdvTbt = Trim_Datatable_RenameColumn(tbPdvTbt, "PdvTbt_")
                complete_DS.Tables.Add(tbPdvTbt)
            End If
            'AGREGAR LA NUEVA TABLA CON LOS DATOS DE LAS SUPER CATEGORIAS.
            '--
            'VENTAS POR SUPERCATEGORIA
            tbStatsVentasPorSuperCategoria = statsresponse.Tables("salesbysupercategory").Copy
            complete_DS.Tables.Add(tbStatsVentasPorSuperCategoria)
            'VENTAS POR CATEGORIA
            tbStatsVentasPorCategoria = statsresponse.Tables("salesbycategory").Copy
            complete_DS.Tables.Add(tbStatsVentasPorCategoria)
            'VENTAS POR SUBCATEGORIA
            tbStatsVentasPorSubCategoria = statsresponse.Tables("salesbysubcategory").Copy
            complete_DS.Tables.Add(tbStatsVentasPorSubCategoria)
            'Tabla con el reporte de las ventas por POS.
            tbStatsVentasPorPos = statsresponse.Tables("salesbypos").Copy
            complete_DS.Tables.Add(tbStatsVentasPorPos)

            '--
            response.data = complete_DS

            mDllStatus = "200"
            mDllMsg = "Stats Generados."
            response.status = mDllStatus
            response.msg = mDllMsg
            ' sucess is set numerically here (1 or 0), unlike the Boolean used by the report
            ' methods.
            response.sucess = 1

            response.salesdate = mStrSaleDate
            response.client = grupo
            response.site = suc
            response.sitename = String.Empty
            ' The creation stamp is converted to UTC from the local clock.
            response.creationdatetimeUTC = Date.Now.ToUniversalTime
        Catch ex As Exception
            mDllMsg = "Stats - " & ex.Message
            mDllStatus = "400"
            WriteErrorLog(mDllMsg, False, Nothing)
            response.status = mDllStatus
            response.msg = mDllMsg
            response.sucess = 0
            ' On failure data stays unset and client and site stay empty, but salesdate is still
            ' filled in.
            response.salesdate = mStrSaleDate
        End Try
        Return response
    End Function
End Class
