Imports System.Diagnostics
Imports System.IO

''' <summary>
''' Starts the SQL Server stand-in (stubs/sqlserver) on a free port with an empty data folder, so
''' BDApp is absent until the form creates it.
''' </summary>
Public Class SqlStandIn
    Implements IDisposable

    Public ReadOnly Port As Integer = FreePort()
    Private ReadOnly proc As Process
    Private ReadOnly dataDir As String = Path.Combine(Path.GetTempPath(), "webapipdvcfg-tests-" & Guid.NewGuid().ToString("N"))

    Public ReadOnly Property Server As String
        Get
            Return "127.0.0.1," & Port
        End Get
    End Property

    Public Sub New()
        Directory.CreateDirectory(dataDir)
        proc = StartStandIn("sqlserver", $"--port {Port} --data {dataDir}", Port)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Try
            proc.Kill()
        Catch ex As Exception
        End Try
        Try
            Directory.Delete(dataDir, True)
        Catch ex As Exception
        End Try
    End Sub
End Class
