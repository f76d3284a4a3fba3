' Shared helpers: an EAN-13 check digit, a pass that cleans string cells in a DataTable, two SQL
' Server routines that drop or attach a database on the server named by mStrSqlBDPdv, and a
' wrapper that runs a bundled 7-Zip console program to unpack archives. Each SQL routine builds
' one batch, escapes the name for use both as a literal and as a bracketed identifier, and opens
' its own connection. The SQL and archive routines report failures in a message box and return
' False rather than throwing.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports System.IO
Imports System.IO.Compression
Imports ZXing
Module Vars
    Public RegOp As Reg_Class = New Reg_Class()
    Public lstBd As List(Of String) = New List(Of String)

#Disable Warning BC42105 ' Function doesn't return a value on all code paths
    ''' <summary>
    ''' Walks the digits from the right with weights 3,1,3,…, so the rightmost digit gets 3; other
    ''' characters are skipped and do not advance the weight. Example: "12" gives 2*3 + 1*1 = 7,
    ''' then (10-7) Mod 10 = 3.
    ''' </summary>
    Public Function ChecksumEAN13(ByVal barcode As String) As Integer
        Dim sum As Integer = 0
        Dim four As Integer = 3
        For Each ch As Char In barcode.Reverse
            If ch >= "0" And ch <= "9" Then
                sum += Val(ch) * four
                If four = 3 Then four = 1 Else four = 3
            End If
        Next
        ' The outer Mod makes a sum that is a multiple of 10 give 0 instead of 10.
        Return (10 - (sum Mod 10)) Mod 10
    End Function


    ''' <summary>
    ''' Changes the table in place and returns the same instance: in columns whose type is exactly
    ''' String, DBNull becomes "" and other values are trimmed; columns of other types are left
    ''' alone.
    ''' </summary>
    Friend Function Trim_Datatable(dt As DataTable) As DataTable
        For Each row As DataRow In dt.Rows
            For Each col As DataColumn In dt.Columns
                If col.DataType Is Type.GetType("System.String") Then

                    If IsDBNull(row(col.ColumnName)) Then

                        row(col.ColumnName) = ""

                    Else

                        row(col.ColumnName) = row(col.ColumnName).trim

                    End If

                End If

            Next

        Next

        Return dt

    End Function


    Public Function SQLCmdDrop(dbName As String) As Boolean
        Dim strStatement As String
        Dim intVal As Integer
        ' The same server and credentials are used by SqlCmdAttach; the 10-second timeout applies
        ' only to opening the connection.
        Dim strCon As String = "Server=" & mStrSqlBDPdv & ";uid=" & uid & ";pwd=" & pwd & ";Connection Timeout=10"
        ' Escaped twice because the name appears both inside a quoted string literal and inside [
        ' ] brackets.
        Dim strDbLiteral As String = Replace(dbName, "'", "''")
        Dim strDbIdentifier As String = Replace(dbName, "]", "]]")
        strStatement = "
    USE master

    IF EXISTS(SELECT * FROM SYS.DATABASES WHERE NAME = '" & strDbLiteral & "')
    BEGIN
       ALTER DATABASE [" & strDbIdentifier & "]
       SET SINGLE_USER WITH ROLLBACK IMMEDIATE
       DROP DATABASE [" & strDbIdentifier & "]
       SELECT 1
    END
    ELSE
    SELECT 0"

        Try
            Using cn As SqlConnection = New SqlConnection(strCon)
                cn.Open()
                Using SQLCmd As SqlCommand = New SqlCommand(strStatement, cn)
                    intVal = SQLCmd.ExecuteScalar
                End Using
                cn.Close()
            End Using

            ' The batch returns 1 only when the database existed and was dropped, so False means
            ' either it was absent or something failed.
            If intVal = 1 Then
                SQLCmdDrop = True
            Else
                SQLCmdDrop = False
            End If
        Catch ex As Exception
            MsgBox("SQLCmdDrop - " & ex.Message)
            SQLCmdDrop = False
        End Try

    End Function


    Public Function SqlCmdAttach(dbName As String, strPath As String) As Boolean
        Try
            Dim strStatement As String
            ' Uses the name up to the first underscore. Example: dbName "pdv_01" with strPath
            ' "C:\app\" gives C:\app\bdpdv\pdv_Data.MDF and pdv_Log.LDF. strPath must end with a
            ' backslash.
            Dim strFileData As String = strPath & "bdpdv\" & dbName.Split("_")(0) & "_" & "Data" & ".MDF"
            Dim strFileLog As String = strPath & "bdpdv\" & dbName.Split("_")(0) & "_" & "Log" & ".LDF"
            Dim strCon As String
            ' Both files are checked before connecting so that a missing file gets its own message
            ' instead of a SQL error.
            If Not System.IO.File.Exists(strFileData) Then
                MsgBox("Archivo " & strFileData & " No Encontrado!!")
                Return False
            End If
            If Not System.IO.File.Exists(strFileLog) Then
                MsgBox("Archivo " & strFileLog & " No Encontrado!!")
                Return False
            End If

            Dim strDbIdentifier As String = Replace(dbName, "]", "]]")
            strCon = "Server=" & mStrSqlBDPdv & ";uid=" & uid & ";pwd=" & pwd & ";Connection Timeout=10"
            strStatement = "
                        USE master

                        CREATE DATABASE [" & strDbIdentifier & "] ON
                        (FILENAME = '" & Replace(strFileData, "'", "''") & "'),
                        (FILENAME = '" & Replace(strFileLog, "'", "''") & "')
                        FOR ATTACH

                        -- 5 - Switch owner to system admin
                        ALTER AUTHORIZATION ON DATABASE::[" & strDbIdentifier & "] TO SA"
            ' The inner handler reports connection and SQL failures; the outer one catches errors
            ' from building the paths, for example a Nothing dbName.
            Try
                Using cn As SqlConnection = New SqlConnection(strCon)
                    cn.Open()
                    Using Cmd As SqlCommand = New SqlCommand(strStatement, cn)
                        Cmd.ExecuteNonQuery()
                    End Using
                    cn.Close()
                End Using
                Return True
            Catch ex As Exception
                MsgBox("SQLCmdAttach 1 - " & ex.Message)
                Return False
            End Try
        Catch ex As Exception
            MsgBox("SQLCmdAttach 2 - " & ex.Message)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' CodeBase is a file: URI, so Uri.LocalPath turns it back into a normal path before the folder is taken.
    ''' </summary>
    Public CurrentDir As String = IO.Path.GetDirectoryName(New Uri(System.Reflection.Assembly.GetExecutingAssembly().CodeBase).LocalPath)


    Public Function Extract7zLocal(strZipname As String, strTargetDir As String, Optional strFiles As String = "") As Boolean
        'C:\Program Files (x86)\7-Zip>7z x somefile.7z -oc:\outputfolder
        Try
            ' This wrapper only adds a message box for exceptions; _7zUn7zLocal already catches
            ' its own errors and returns False.
            Extract7zLocal = _7zUn7zLocal(strZipname, strTargetDir, strFiles)
        Catch ex As Exception
            MsgBox("Extract7z - " & ex.Message)
            Extract7zLocal = False
        End Try
    End Function

    Public Function _7zUn7zLocal(strFile As String, strDest As String, Optional strFiles As String = "") As Boolean
        Try
            Dim strAppDir As String = CurrentDir
            If String.IsNullOrEmpty(strAppDir) Then
                ' Fallback if CurrentDir is empty: this takes the folder of the file: URI and
                ' converts it to a local path.
                strAppDir = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().CodeBase)
                strAppDir = New Uri(strAppDir).LocalPath
            End If
            If Not strAppDir.EndsWith("\") Then strAppDir += "\"
            ' z7za.exe must sit beside the application.
            If Not System.IO.File.Exists(strAppDir & "z7za.exe") Then
                MsgBox("File not found " & strAppDir & "z7za.exe")
                Return False
            End If
            Dim PzP As New Process()
            Dim strOutput As String = String.Empty
            Dim strError As String = String.Empty
            System.IO.Directory.CreateDirectory(strAppDir & "tmpBD")
            ' Quotes are removed from both paths because each is wrapped in quotes here. strFiles
            ' is appended with no separator, so a caller must begin it with a space. -y answers
            ' yes to prompts, -bb3 sets the most detailed log output, and x extracts with full
            ' paths.
            Dim argFiles As String = "-y -bb3 x -r """ & Replace(strFile, """", "") & """ -o""" & Replace(strDest, """", "") & """" & strFiles
            PzP.StartInfo.Arguments = argFiles
            PzP.StartInfo.WindowStyle = ProcessWindowStyle.Hidden
            PzP.StartInfo.RedirectStandardOutput = True
            PzP.StartInfo.RedirectStandardError = True
            PzP.StartInfo.RedirectStandardInput = True
            PzP.StartInfo.UseShellExecute = False
            PzP.StartInfo.FileName = strAppDir & "z7za.exe"
            PzP.StartInfo.WorkingDirectory = strAppDir & "tmpBD"
            PzP.StartInfo.Verb = "runas"
            PzP.StartInfo.CreateNoWindow = True
            PzP.Start()
            Dim InputStream As StreamWriter = PzP.StandardInput
            Dim OutputStream As StreamReader = PzP.StandardOutput
            Dim ErrorStream As StreamReader = PzP.StandardError
            ' stderr is drained asynchronously while stdout is read line by line, so neither pipe
            ' can fill and block the child process.
            Dim ErrorTask As System.Threading.Tasks.Task(Of String) = ErrorStream.ReadToEndAsync()
            Do Until OutputStream.EndOfStream = True
                Dim tstrOut As String = OutputStream.ReadLine()
                strOutput += tstrOut & vbCrLf
            Loop
            strError = ErrorTask.Result
            InputStream.Close()
            PzP.WaitForExit()
            Dim intExitCode As Integer = PzP.ExitCode
            PzP.Close()
            Dim strDestFolder As String = (New DirectoryInfo(strDest)).Name
            ' In 7-Zip, 0 means success and 1 means warnings only; only codes above 1 count as
            ' failure.
            If intExitCode > 1 Then
                MsgBox("_7zUn7zLocal - " & intExitCode & " " & strError)
                Return False
            End If

            _7zUn7zLocal = True
        Catch ex As Exception
            MsgBox("_7zUn7zLocal - " & ex.Message)
            _7zUn7zLocal = False
        End Try
    End Function
End Module
