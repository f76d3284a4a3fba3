' Runs a self-hosted OWIN web service from a Windows form. The scheme combo and the port box fill
' the shared Vars baseAddress and basePort. The Start button joins those two values into the
' listen URL and passes it to WebApp.Start with Startup. Handlers queue their messages in lstLog,
' and a 100 ms timer moves them into the list box and a log file. The certificate button binds a
' thumbprint to the current port through netsh.
Imports System.IO
Imports System.Text.RegularExpressions
Imports System.Environment
Imports System.Text
Imports System.Reflection
Imports Microsoft.Owin.Hosting


Public Class FrmMain

    Public Property Wapp As IDisposable


    Private Sub FrmMain_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        ' Setting index 0 raises CboHTTP_SelectedIndexChanged, so baseAddress is filled before any
        ' Start click.
        CboHTTP.SelectedIndex = 0

        '---Engancha timer de mensajes
        TmrLog.Interval = 100
        TmrLog.Start()

    End Sub

    Public Sub AddLstbx(ByVal strSt As String)

        ' Inserting at index 0 keeps the newest message at the top.
        LstResult.Items.Insert(0, strSt)

        '---Registra LOG
        Try
            ' The log is named after the executable, sits in the current directory and is opened
            ' for appending; a failed write is ignored, so the list box still shows the line.
            Dim sw As New System.IO.StreamWriter(CurDir() & "\" & System.IO.Path.GetFileNameWithoutExtension(Application.ExecutablePath) & ".log", True, System.Text.Encoding.Default)
            sw.WriteLine(strSt)
            sw.Close()
        Catch ex As Exception
        End Try

    End Sub

    Private Sub TxbPort_TextChanged(sender As Object, e As EventArgs) Handles TxbPort.TextChanged

        Dim reg As New Regex("[^\d]")
        ' Pasted text such as "80a8" becomes "808"; assigning Text raises this event again, and
        ' the second pass finds nothing to strip.
        TxbPort.Text = reg.Replace(TxbPort.Text, "")

        If Not (TxbPort.Text.Trim() = String.Empty) Then

            ' A digit string too large for Integer makes CInt throw.
            basePort = CInt(TxbPort.Text.Trim())

        End If

    End Sub

    Private Sub TxbPort_KeyPress(sender As Object, e As KeyPressEventArgs) Handles TxbPort.KeyPress

        ' Lets digits and control keys such as Backspace through; pasted text is handled by
        ' TextChanged.
        If Not Char.IsNumber(e.KeyChar) AndAlso Not Char.IsControl(e.KeyChar) Then
            e.Handled = True
        End If

    End Sub


    Private Sub BtnStartWebSvc_Click(sender As Object, e As EventArgs) Handles BtnStartWebSvc.Click
        Dim baseAddress As String = Vars.baseAddress & ":" & Vars.basePort

        Try
            ' Startup.Configuration builds the pipeline, and Wapp keeps the host so Stop can
            ' dispose it.
            Wapp = WebApp.Start(Of Startup)(baseAddress)
            lstLog.Add("Listening on : " + baseAddress)

        Catch ex As Exception

            lstLog.Add(ex.Message)
        End Try

    End Sub

    Private Sub BtnStopWebSvc_Click(sender As Object, e As EventArgs) Handles BtnStopWebSvc.Click

        lstLog.Add("Stopping: " + Vars.baseAddress & ":" & Vars.basePort)
        If Wapp IsNot Nothing Then
            Wapp.Dispose()
        End If

    End Sub


    ''' <summary>TIMER MANEJO DE MENSAJES</summary>
    Private Sub TmrLog_Tick(sender As Object, e As EventArgs) Handles TmrLog.Tick
        ' Pausing the timer while the queue drains keeps ticks from overlapping.
        TmrLog.Enabled = False

        For Each variable In lstLog
            AddLstbx(variable)
        Next

        lstLog.Clear()

        TmrLog.Enabled = True

    End Sub

    ''' <summary>
    ''' MANEJO PARA OBTENER NUMERO DE LINEA SELECCIONADA
    ''' </summary>
    Private Sub ListBox1_DoubleClick(sender As Object, e As EventArgs) Handles LstResult.DoubleClick

        If Not Me.LstResult.SelectedIndex = -1 Then

            MsgBox("Linea: " & CStr(Me.LstResult.SelectedIndex + 1) & vbCr & vbCr & Me.LstResult.SelectedItem.ToString())

        End If

    End Sub

    Private Sub CboHTTP_SelectedIndexChanged(sender As Object, e As EventArgs) Handles CboHTTP.SelectedIndexChanged

        baseAddress = CboHTTP.Text + "://+"


    End Sub

    Private Sub BtnRegCert_Click(sender As Object, e As EventArgs) Handles BtnRegCert.Click

        Try
            Dim myCertThumbprint As String = InputBox("Certificate Thumbprint")

            ' Only hex digits pass, so an empty reply from a cancelled InputBox is rejected as
            ' well.
            If Not Regex.IsMatch(myCertThumbprint, "^[0-9A-Fa-f]+$") Then
                MsgBox("Certificate Thumbprint")
                Return
            End If

            Dim myGUID As String = Assembly.GetEntryAssembly.GetCustomAttribute(Of System.Runtime.InteropServices.GuidAttribute).Value.ToLower()

            Dim myNetshCMD As String = "/c netsh http add sslcert ipport=0.0.0.0:" & basePort & " certhash=" & myCertThumbprint.ToUpper() & " appid={" & myGUID & "}"

            Using myCMDproc As Process = New Process()

            myCMDproc.StartInfo.FileName = "cmd.exe"
            myCMDproc.StartInfo.Arguments = myNetshCMD
            myCMDproc.StartInfo.UseShellExecute = False
            myCMDproc.StartInfo.RedirectStandardOutput = True
            myCMDproc.StartInfo.RedirectStandardError = True
            myCMDproc.StartInfo.Verb = "runas"
            myCMDproc.Start()

            ' Standard output is read to its end before standard error, and WaitForExit comes
            ' after both reads.
            Dim Output As String = myCMDproc.StandardOutput.ReadToEnd()
            lstLog.Add(Output)
            Console.WriteLine(Output)

            Dim Errors As String = myCMDproc.StandardError.ReadToEnd()
            lstLog.Add(Errors)
            Console.WriteLine(Errors)

            myCMDproc.WaitForExit()

            MsgBox("Output:" + vbCrLf + Output + vbCrLf + "Error:" + vbCrLf + Errors)
            End Using

        Catch ex As Exception
            MsgBox(ex.Message)

        End Try

    End Sub

End Class
