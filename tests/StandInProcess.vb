Imports System.Diagnostics
Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

''' <summary>
''' How the test projects start the stand-ins of stubs/ (linked into each project that starts one):
''' a free port on 127.0.0.1, the stand-in's built dll started with its arguments, and the wait
''' until it listens.
''' </summary>
Friend Module StandInProcess
    ''' <summary>The project root, five folders above the test dll.</summary>
    Friend ReadOnly Root As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", ".."))

    Friend Function FreePort() As Integer
        Dim l As New TcpListener(IPAddress.Loopback, 0)
        l.Start()
        FreePort = CType(l.LocalEndpoint, IPEndPoint).Port
        l.Stop()
    End Function

    ''' <summary>
    ''' Starts stubs/name's dll (built first when missing) with args, its output read and dropped;
    ''' with a port, returns once it listens there.
    ''' </summary>
    Friend Function StartStandIn(name As String, args As String, Optional port As Integer = 0) As Process
        Dim dir = Path.Combine(Root, "stubs", name)
        Dim dll = Path.Combine(dir, "bin", "Debug", "net10.0", name & ".dll")
        If Not File.Exists(dll) Then
            Using b = Process.Start(New ProcessStartInfo("dotnet", $"build ""{dir}"" -nologo -v q") With {.UseShellExecute = False})
                b.WaitForExit()
            End Using
        End If
        Dim p = Process.Start(New ProcessStartInfo("dotnet", $"""{dll}"" {args}") With {
            .UseShellExecute = False, .RedirectStandardOutput = True, .RedirectStandardError = True})
        p.BeginOutputReadLine() : p.BeginErrorReadLine()
        If port > 0 Then WaitPort(port, p)
        Return p
    End Function

    ''' <summary>Waits until something listens on the port; fails when proc ends first or after 180 s.</summary>
    Friend Sub WaitPort(port As Integer, Optional proc As Process = Nothing)
        Dim until = Date.Now.AddSeconds(180)
        Do
            If proc IsNot Nothing AndAlso proc.HasExited Then Throw New InvalidOperationException($"The stand-in stopped, exit code {proc.ExitCode}: {proc.StartInfo.Arguments}")
            Try
                Using c As New TcpClient("127.0.0.1", port)
                    Return
                End Using
            Catch ex As SocketException
                If Date.Now > until Then Throw
                Thread.Sleep(250)
            End Try
        Loop
    End Sub
End Module
