' Prepares a billing session by loading configuration, building year-based document folders,
' connecting to the database and reading parameters and a version vector. The number of "1" flags
' in that vector decides whether the run may continue and whether IEPS handling is enabled. Each
' failure is logged with the session ID and IP, and the function returns False. String comparisons
' in this file ignore case under Option Compare Text.
Option Compare Text

Imports CalraRen.SubsFunc_Generic
Imports CalraRen.Cfdi
Imports System.Xml.Serialization
Imports System.ServiceModel
Imports System.ServiceModel.Channels
Imports System.Web
Imports System.Security.Cryptography.X509Certificates
Imports System.Net.Security
Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.Shared
Imports System.Drawing.Printing
Imports System.Data.SQLite
Imports Newtonsoft.Json
Imports System.Net.Http
Imports Newtonsoft.Json.JsonConvert
Imports Log = log4net.LogManager
Imports OtpNet

Partial Public Class Rfc_Facturar


    Public Async Function PrepInitialData() As Threading.Tasks.Task(Of Boolean)

        ' If the configuration cannot be read, the function stops here, before any paths or
        ' connections are set.
        If Not Await ReadCFGJSONFile(False, "", False) Then
            WriteErrorLog("SessionID: " & Me.StrGUID & " -- " & Me.Ip & " -- " + Me.mDllMsg, False, Nothing)
            Return False
        End If

        modClaveLicencia = mStrRfcLic
        mstrSvrSql = mStrRfcSvrSQL
        mstrPswSql = "<SQL_PASSWORD>"

        modAno = DateAndTime.Today.Year()
        mPathPdf = mPathDocs & "FE\Ventas\Pdf\" & modAno & "\"
        mPathCfd = mPathDocs & "FE\Ventas\Cfd\" & modAno & "\"

        Me.Asignar_ConexionBD()

        Me.Verificar_carpeta()
        Me.Leer_Parametros()
        Me.Leer_VectorVersion()
        Me.intVer = 0
        ' Counts "1" flags in positions 1 to 100. Mid returns an empty string past the end, so a
        ' shorter vector just counts fewer flags.
        For Me.intI = 1 To 100
            If Mid(Me.mVersionBD, Me.intI, 1) = "1" Then
                Me.intVer += 1
            End If
        Next
        ' For example, a vector with 44 flags fails here and sets a processing error. A vector
        ' with 57 or more also enables IEPS below.
        If Me.intVer < 45 Then
            Me.mDllMsg = "Versión no actualizada 45..."

            WriteErrorLog("SessionID: " & Me.StrGUID & " -- " & Me.Ip & " -- " + Me.mDllMsg, False, Nothing)

            Me.mBolProcessError = True
            Return False
        End If

        bolIepsVersion = False
        If intVer >= 57 Then
            bolIepsVersion = True
        End If

        Autorizar_Sistema()
        Me.Leer_Concepto0000()

        ' The Mid statement overwrites only the 35th character of mVecRfc in place.
        Mid(Me.mVecRfc, 35, 1) = "0"

        Return True

    End Function

End Class
