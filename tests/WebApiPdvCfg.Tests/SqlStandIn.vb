Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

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
        Dim dir = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "..", "stubs", "sqlserver"))
        Directory.CreateDirectory(dataDir)
        Using b = Process.Start(New ProcessStartInfo("dotnet", $"build {dir} -nologo -v q") With {.UseShellExecute = False})
            b.WaitForExit()
        End Using
        proc = Process.Start(New ProcessStartInfo("dotnet", $"{Path.Combine(dir, "bin", "Debug", "net10.0", "sqlserver.dll")} --port {Port} --data {dataDir}") With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
        proc.BeginOutputReadLine() : proc.BeginErrorReadLine()
        Dim until = Date.Now.AddSeconds(180)
        Do
            Try
                Using c As New TcpClient("127.0.0.1", Port)
                    Exit Do
                End Using
            Catch ex As SocketException
                If Date.Now > until Then Throw
                Thread.Sleep(250)
            End Try
        Loop
    End Sub

    Public Shared Function FreePort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        FreePort = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
    End Function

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
