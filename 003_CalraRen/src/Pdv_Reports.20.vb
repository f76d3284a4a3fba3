' Builds report responses from shared datasets and records their outcome in the shared
' Vars.mDllStatus and Vars.mDllMsg fields, which are then copied into each ReportsResponse.
' Report99 fills dsStats through PdvDataTablesAsync, drops two tables and returns the rest.
' Report98 either gathers live sales through GetSalesSuc, optionally attaches a base64 PDF and
' caches the serialized response as Rep98.json, or serves that cached file. When the cache is
' missing, Report98 calls itself in live mode with a PDF, which also rewrites the cache.
Option Compare Text

Imports System
Imports System.Net.Http
Imports System.Net.Http.Headers
Imports System.Web.HttpUtility
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports Newtonsoft.Json.Linq
Imports System.Drawing.Imaging
Imports System.IO
Imports System.Net.Mail
Imports System.Data.OleDb
Imports System.Data.SqlClient
Imports System.Xml
Imports System.Runtime.CompilerServices
Imports System.Data.SQLite
Imports Newtonsoft.Json

Partial Public Class Pdv_Reports
#Region "Reports"

    Public Async Function Report99(Optional pdf As String = "0", Optional argus As Boolean = False) As Task(Of ReportsResponse)
        Dim oResponse As New ReportsResponse
        ' PdvDataTablesAsync is expected to fill dsStats; only a True result lets the dataset be
        ' trimmed and returned as data.
        If Await PdvDataTablesAsync("99", argus, "%", "%", "now", False, "") = True Then
            Try
                Vars.mDllStatus = "200"
                Vars.mDllMsg = "Reporte 99 Generado."

                ' DataTableCollection.Remove throws if either table is absent, so a missing table
                ' ends up in the catch below with status 400.
                dsStats.Tables.Remove("PdvPrm")
                dsStats.Tables.Remove("PdvSuc")

                oResponse.status = Vars.mDllStatus
                oResponse.msg = Vars.mDllMsg
                oResponse.sucess = True
                oResponse.data = dsStats
            Catch ex As Exception
                Vars.mDllMsg = "Report99 - " & ex.Message
                Vars.mDllStatus = "400"
                WriteErrorLog(Vars.mDllMsg, False, Nothing)
                oResponse.status = Vars.mDllStatus
                oResponse.msg = Vars.mDllMsg
                oResponse.sucess = False
            End Try
        Else
            ' Only the status is set here; the message is whatever PdvDataTablesAsync left in
            ' mDllMsg.
            Vars.mDllStatus = "500"
            WriteErrorLog(mDllStatus & " - " & mDllMsg, False, Nothing)
            oResponse.status = Vars.mDllStatus
            oResponse.msg = Vars.mDllMsg
            oResponse.sucess = False
        End If
        Return oResponse
    End Function

    Public Async Function Report98(ByVal pdf As String, ByVal realtime As String) As Task(Of ReportsResponse)
        Dim oResponse As New ReportsResponse
        Try
            Dim FJsonRsp As String
            Dim oJson As Object

            ' CreateDirectory does nothing when the folder exists; it runs first so the cache
            ' write and read below have a folder to use.
            System.IO.Directory.CreateDirectory(Vars.mPathDocsPdv & "Reps\Pdf\000\")

            ' Only "1" takes the live path; any other value serves the cached JSON.
            If realtime = "1" Then
                If Await GetSalesSuc(pdf) = True Then

                    Vars.mDllStatus = "200"
                    Vars.mDllMsg = "Reporte 98 Generado."

                    oResponse.status = Vars.mDllStatus
                    oResponse.msg = Vars.mDllMsg
                    oResponse.sucess = True
                    oResponse.data = dsSuc

                    ' The PDF is built from the already filled response, so status and data must
                    ' be set before this call.
                    If pdf = "1" Then
                        StrPdfFileName = "Rep98.pdf"
                        oResponse.fileName = StrPdfFileName
                        oResponse.pdfFile64 = GetPdvBase64String(oResponse, StrPdfFileName, Nothing, False, "", "", "", "", "", "")
                    End If

                    ' Failures while writing the cache are swallowed, so the live response is
                    ' still returned.
                    Try
                        FJsonRsp = JsonConvert.SerializeObject(oResponse, Newtonsoft.Json.Formatting.Indented).ToString
                        ' False overwrites any earlier cache, keeping only the latest live result.
                        Dim objWriter As New System.IO.StreamWriter(Vars.mPathDocsPdv & "Reps\Pdf\000\Rep98.json", False)
                        objWriter.WriteLine(FJsonRsp)
                        objWriter.Close()
                    Catch e As Exception
                    End Try
                Else
                    Vars.mDllStatus = "500"
                    WriteErrorLog(mDllStatus & " - " & mDllMsg, False, Nothing)
                    oResponse.status = Vars.mDllStatus
                    oResponse.msg = Vars.mDllMsg
                    oResponse.sucess = False
                    Return oResponse
                End If
            Else
                Try
                    If System.IO.File.Exists(Vars.mPathDocsPdv & "Reps\Pdf\000\Rep98.json") Then
                        FJsonRsp = System.IO.File.ReadAllText(Vars.mPathDocsPdv & "Reps\Pdf\000\Rep98.json", System.Text.Encoding.UTF8)

                        ' JSONDecimalSettings governs how numbers in the cached file are read
                        ' back.
                        oJson = JsonConvert.DeserializeObject(Of ReportsResponse)(FJsonRsp, Vars.JSONDecimalSettings)

                        oResponse = oJson
                    Else

                        ' On a first call with no cache, a live run with PDF both answers and
                        ' writes Rep98.json, so later non-realtime calls read the file.
                        oResponse = Await Report98("1", "1")

                    End If
                Catch ex As Exception
                    ' Read or parse errors on the cache report status 500; other failures reach
                    ' the outer catch with 400.
                    Vars.mDllMsg = ex.Message
                    Vars.mDllStatus = "500"
                    WriteErrorLog(mDllStatus & " - " & mDllMsg, False, Nothing)
                    oResponse.status = Vars.mDllStatus
                    oResponse.msg = Vars.mDllMsg
                    oResponse.sucess = False
                    Return oResponse
                End Try
            End If

        Catch ex As Exception
            Vars.mDllMsg = "Report98 - " & ex.Message
            Vars.mDllStatus = "400"
            WriteErrorLog(Vars.mDllMsg, False, Nothing)
            oResponse.status = Vars.mDllStatus
            oResponse.msg = Vars.mDllMsg
            oResponse.sucess = False
        End Try
        Return oResponse
    End Function


#End Region
End Class
