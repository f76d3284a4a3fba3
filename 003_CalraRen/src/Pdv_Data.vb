' Builds a point-of-sale data set for a requested report number and returns it as a JSON reply.
' GetData awaits GetPdvData, which loads the configuration, has GetDSPdv fill the shared dsPdvDta,
' serializes that data set to JSON, then compresses and Base64-encodes it into a dataGetResponse
' with a status code. CleanDT resets the class-level tables and rebuilds dsPdvDta, naming and
' adding a different set of tables for report "99" than for other reports. Because the tables are
' instance fields, the fill code and the serialization work on the same objects.
Option Compare Text
Imports System.Data.SqlClient
Imports System.ServiceModel.Channels
Imports System.Web.UI.WebControls.WebControl
Imports System.Web.UI.WebControls
Imports System.Data.SQLite
Imports Newtonsoft.Json
Imports System.Xml.Serialization
Imports System.Windows.Forms
Imports System.IO.Compression
Imports System.Data.Odbc
Imports System.Drawing.Printing
Imports System.Web
Imports Newtonsoft.Json.Linq


Partial Public Class Pdv_Data
    ''' <summary>
    ''' The data set that GetPdvData serializes; CleanDT replaces it on each reset and decides which
    ''' of the table fields it holds.
    ''' </summary>
    Dim dsPdvDta As New DataSet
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
    Dim dtPdvTip As New DataTable
    Dim dtPdvIva As New DataTable
    Dim dtPdvSku As New DataTable
    Dim dtPdvDat As New DataTable
    Dim dtPdvLoc As New DataTable
    Dim dtPdvTbc As New DataTable
    Dim dtPdvTbt As New DataTable

    Private davVta As New DataView
    Private dasVta As New DataSet
    Private datVta As New DataTable
    ''' <summary>
    ''' dt1 to dt7 are added to the data set only for report "99", as its period tables.
    ''' </summary>
    Private dt1 As New DataTable
    Private dt2 As New DataTable
    Private dt3 As New DataTable
    Private dt4 As New DataTable
    Private dt5 As New DataTable
    Private dt6 As New DataTable
    Private dt7 As New DataTable

    Private dtPluMonExt As New DataTable
    Private dtSuperCat As New DataTable
    Private dtCat As New DataTable
    Private dtSubCat As New DataTable
    Private dtVtaPos As New DataTable


    Sub CleanDT(ByVal repNum As String)
        dsPdvDta = New DataSet
        Dim dtPdvPrmtemp As New DataTable
        Dim dtPdvPrmtemp1 As New DataTable
        ' Copies are taken before the fields are replaced, so report "99" keeps the current
        ' parameter and branch rows even though dtPdvSuc itself is reset below.
        dtPdvPrmtemp = dtPdvPrm.Copy
        dtPdvPrmtemp1 = dtPdvSuc.Copy
        davVta = New DataView
        dasVta = New DataSet
        datVta = New DataTable
        dt1 = New DataTable
        dt2 = New DataTable
        dt3 = New DataTable
        dt4 = New DataTable
        dt5 = New DataTable
        dt6 = New DataTable
        dt7 = New DataTable
        dtPdvCta = New DataTable
        dtPdvCdx = New DataTable
        dtPdvPag = New DataTable
        dtPdvPlu = New DataTable
        dtPdvEmp = New DataTable
        dtPdvPos = New DataTable
        dtPdvMca = New DataTable
        dtRep026 = New DataTable
        dtRep027 = New DataTable
        dtRep010 = New DataTable
        ' dtPdvPrm is not recreated here, unlike most tables, so its rows survive every reset.
        dtPdvSuc = New DataTable
        dtPdvIva = New DataTable
        dtPdvLoc = New DataTable
        dtPdvDat = New DataTable
        dtPdvSku = New DataTable
        dtSubCat = New DataTable
        dtCat = New DataTable
        dtSuperCat = New DataTable

        ' Report "99" gets seven period tables plus the copied parameter and branch tables; every
        ' other report number gets the full set of named tables below.
        If repNum = "99" Then
            dt1.TableName = "diario"
            dt2.TableName = "semanal"
            dt3.TableName = "ultimas4semanas"
            dt4.TableName = "mensual"
            dt5.TableName = "comensales"
            dt6.TableName = "resumen"
            dt7.TableName = "anual"

            dsPdvDta.Tables.Add(dt1)
            dsPdvDta.Tables.Add(dt2)
            dsPdvDta.Tables.Add(dt3)
            dsPdvDta.Tables.Add(dt4)
            dsPdvDta.Tables.Add(dt5)
            dsPdvDta.Tables.Add(dt6)
            dsPdvDta.Tables.Add(dt7)

            ' The copies are new objects that belong to no data set, so they can be added without
            ' detaching anything.
            dtPdvPrmtemp.TableName = "PdvPrm"
            dsPdvDta.Tables.Add(dtPdvPrmtemp)
            dtPdvPrmtemp1.TableName = "PdvSuc"
            dsPdvDta.Tables.Add(dtPdvPrmtemp1)


        Else
            dtPdvCdx.TableName = "PdvCdx"
            dtPdvCta.TableName = "PdvCta"
            dtPdvPag.TableName = "PdvPag"
            dtPdvPlu.TableName = "PdvPlu"
            dtPdvPos.TableName = "PdvPos"
            dtPdvEmp.TableName = "PdvEmp"
            dtPdvPrm.TableName = "PdvPrm"
            dtPdvSuc.TableName = "PdvSuc"
            dtPdvMca.TableName = "PdvMca"
            dtRep026.TableName = "Rep026"
            dtRep027.TableName = "Rep027"
            dtRep010.TableName = "Rep010"
            dtPdvIva.TableName = "PdvIva"
            dtPdvLoc.TableName = "PdvLoc"
            dtPdvDat.TableName = "PdvDat"
            dtPdvSku.TableName = "PdvSku"
            dtSubCat.TableName = "salesbysubcategory"
            dtCat.TableName = "salesbycategory"
            dtSuperCat.TableName = "salesbysupercategory"


            dsPdvDta.Tables.Add(dtPdvCdx)
            dsPdvDta.Tables.Add(dtPdvCta)
            dsPdvDta.Tables.Add(dtPdvPag)
            dsPdvDta.Tables.Add(dtPdvPlu)
            dsPdvDta.Tables.Add(dtPdvPos)
            dsPdvDta.Tables.Add(dtPdvEmp)
            dsPdvDta.Tables.Add(dtPdvSuc)
            ' A DataTable can belong to only one DataSet, and dtPdvPrm may still sit in the
            ' previous dsPdvDta because it is never recreated; detaching it first keeps Add from
            ' throwing.
            If dtPdvPrm.DataSet IsNot Nothing Then dtPdvPrm.DataSet.Tables.Remove(dtPdvPrm)
            dsPdvDta.Tables.Add(dtPdvPrm)
            dsPdvDta.Tables.Add(dtPdvMca)
            dsPdvDta.Tables.Add(dtRep026)
            dsPdvDta.Tables.Add(dtRep027)
            dsPdvDta.Tables.Add(dtRep010)
            dsPdvDta.Tables.Add(dtPdvIva)
            dsPdvDta.Tables.Add(dtPdvLoc)
            dsPdvDta.Tables.Add(dtPdvDat)
            dsPdvDta.Tables.Add(dtPdvSku)
            dsPdvDta.Tables.Add(dtSuperCat)
            dsPdvDta.Tables.Add(dtCat)
            dsPdvDta.Tables.Add(dtSubCat)
        End If
    End Sub

    ''' <summary>
    ''' Returns indented JSON of the response object, carrying the status and, on success, the
    ''' compressed data set.
    ''' </summary>
    Public Async Function GetData(ByVal repNum As String) As Task(Of String)
        Dim jsonReply As String
        Dim resp1 As dataGetResponse
        resp1 = Await GetPdvData(repNum)
        jsonReply = JsonConvert.SerializeObject(resp1, Formatting.Indented).ToString
        Return jsonReply
    End Function

    Private Async Function GetPdvData(ByVal repNum As String) As Task(Of dataGetResponse)
        Dim resp1 As dataGetResponse
        Dim ms1 As String
        Dim ms2 As String
        Dim sw1 As Stopwatch
        sw1 = New Stopwatch
        sw1.Start()

        resp1 = New dataGetResponse
        ' Configuration must load before any data is read; on failure the status "500" is logged
        ' and returned with no payload.
        If Await SubsFunc_Generic.ReadCFGJSONFile(True, "", False) = False Then
            Vars.mDllStatus = "500"
            'LogError
            SubsFunc_Generic.WriteErrorLog(Vars.mDllStatus & " - " & Vars.mDllMsg, False, Nothing)
            'Return result
            resp1.status = Vars.mDllStatus
            Return resp1
        End If

        ' GetDSPdv fills dsPdvDta; when it reports failure, the status "500" is returned without
        ' the data set.
        If (Await GetDSPdv(repNum, False, "%", "now", "", False)) Then
            ms2 = JsonConvert.SerializeObject(dsPdvDta, Formatting.Indented)
        Else
            Vars.mDllStatus = "500"
            'Return result
            resp1.status = Vars.mDllStatus
            Return resp1
        End If

        ' The whole data set's JSON is compressed and then Base64-encoded so the binary result
        ' fits in a JSON string; a reader must decode Base64 and then decompress.
        ms1 = Convert.ToBase64String(SubsFunc_Generic.CompressString(ms2).ToArray())
        resp1.datasetPdv = ms1
        resp1.status = "200"
        sw1.[Stop]()
        ' The elapsed time is left-padded with zeros to eight characters, so 153 ms is logged as
        ' "00000153".
        SubsFunc_Generic.WriteDebugLog("IP ADDR: " + Vars.mIp + " -- Function GET PdvData: " + repNum + " Time Elapsed: " + sw1.ElapsedMilliseconds.ToString.PadLeft(8, "0"c) + " ms")
        Return resp1

    End Function

End Class
