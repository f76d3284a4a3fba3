Imports System.Threading
Imports System.Diagnostics

''' <summary>
''' Runs iisreset.exe on load and streams its output and errors into the text box. It then counts
''' down five seconds and closes itself. With no control box, the form cannot be closed from the
''' title bar.
''' </summary>
Public Class FrmIIS
    Private m_Process As Process                     ' The process
    Private m_OutputThread As System.Threading.Thread   ' The output thread
    Private m_ErrorThread As System.Threading.Thread    ' The error thread
    Private m_TextToAdd As String                    ' The text to add to the textbox
    Private ReadOnly m_TextLock As New Object        ' Guards m_TextToAdd across the reader threads

    Private Sub FrmIIS_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        CheckForIllegalCrossThreadCalls = False ' Allow calls from external threads

        m_Process = New Process    ' Start up our new process
        With m_Process.StartInfo
            .FileName = "iisreset.exe"
            ' Redirecting the streams requires UseShellExecute to be False.
            .UseShellExecute = False
            .CreateNoWindow = True
            .RedirectStandardOutput = True
            .RedirectStandardError = True
            .RedirectStandardInput = True
            .WorkingDirectory = CurrentDir
        End With
        m_Process.Start()
        '-------------------------------------------------------------------------
        m_OutputThread = New Thread(New ThreadStart(AddressOf StreamOutput))
        ' Background threads do not keep the application alive if the form goes away while
        ' iisreset is still writing.
        m_OutputThread.IsBackground = True
        m_OutputThread.Start()
        '-------------------------------------------------------------------------
        m_ErrorThread = New Thread(New ThreadStart(AddressOf StreamError))
        m_ErrorThread.IsBackground = True
        m_ErrorThread.Start()
    End Sub

    Private Sub StreamOutput()
        Dim txt As String = m_Process.StandardOutput.ReadLine() ' The input text
        '-------------------------------------------------------------------------
        Try
            ' The condition is always true. The loop ends at end of stream, when ReadLine returns
            ' Nothing and txt.Length throws; the empty Catch absorbs that, and the countdown then
            ' starts.
            While txt.Length >= 0
                If txt.Length > 0 Then AddText(ConvertFromOem(txt))
                txt = m_Process.StandardOutput.ReadLine()  ' Read the next line of input
            End While
        Catch ex As Exception
        End Try
        '-------------------------------------------------------------------------
        AddText(ConvertFromOem("Waiting 5 secs"))
        AddTextNoEnter(ConvertFromOem(".....5"))
        ' Sleeping here blocks only the reader thread, not the UI.
        Thread.Sleep(1000)
        AddTextNoEnter(ConvertFromOem("....4"))
        Thread.Sleep(1000)
        AddTextNoEnter(ConvertFromOem("...3"))
        Thread.Sleep(1000)
        AddTextNoEnter(ConvertFromOem("..2"))
        Thread.Sleep(1000)
        AddTextNoEnter(ConvertFromOem(".1"))
        Thread.Sleep(1000)
        AddTextNoEnter(ConvertFromOem("0"))

        ' Closing raises FormClosing, which stops iisreset if it is still running. Only this
        ' thread closes the form; the error thread just ends.
        Me.Close()

    End Sub

    Private Sub StreamError()
        Dim txt As String = m_Process.StandardError.ReadLine()  ' The input text

        Try
            While txt.Length >= 0
                If txt.Length > 0 Then AddText("Error: " + txt)
                txt = m_Process.StandardError.ReadLine()  ' Read the next line of input
            End While
        Catch ex As Exception

        End Try
    End Sub

    Private Function ConvertFromOem(ByVal Text As String) As String
        ' Helper function to convert a string from the machine's 
        ' ANSI charset to the installed OEM's charset (allows 
        ' special characters to be displayed correctly).
        Return System.Text.Encoding.GetEncoding(Globalization.CultureInfo.InstalledUICulture.TextInfo.OEMCodePage).GetString(System.Text.Encoding.Default.GetBytes(Text))
    End Function

    Private Sub AddText(ByVal Text As String)
        ' Helper function to add text to the text box
        ' from another thread.
        SyncLock m_TextLock
            m_TextToAdd = Text
            ' Invoke waits until the UI thread has appended the text, so the field is read before this
            ' thread sets it again.
            Me.Invoke(New MethodInvoker(AddressOf AddTextToTextBox))
        End SyncLock
    End Sub

    Private Sub AddTextToTextBox()
        ' Delegate
        txtConsole.AppendText(m_TextToAdd + vbCrLf)
        txtConsole.SelectionStart = (txtConsole.Text.Length)
    End Sub

    Private Sub AddTextNoEnter(ByVal Text As String)
        ' Helper function to add text to the text box
        ' from another thread. No enter at the end
        SyncLock m_TextLock
            m_TextToAdd = Text
            Me.Invoke(New MethodInvoker(AddressOf AddTextToTextBoxNoEnter))
        End SyncLock
    End Sub

    Private Sub AddTextToTextBoxNoEnter()
        ' Delegate
        txtConsole.AppendText(m_TextToAdd)
        txtConsole.SelectionStart = (txtConsole.Text.Length)
    End Sub

    Private Sub FrmIIS_FormClosing(sender As Object, e As FormClosingEventArgs) Handles MyBase.FormClosing
        ' Kill stops iisreset if the form closes before it exits. Close releases the process
        ' handle.
        If Not m_Process.HasExited Then m_Process.Kill()
        m_Process.Close()
    End Sub
End Class
