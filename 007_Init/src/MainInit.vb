' Starts the program by setting both Owin flags, storing the executable's folder in CurrentDir and
' CurrentDirApi, and then running the setup routines in a fixed order. Afterwards it makes sure a
' SierraWebApi folder exists at the system drive root, and adds a WebApi_Pdv_Cfg shortcut there
' only if one is missing.
Imports System.IO

Module MainInit
    <STAThread>
    Public Sub Main()
        mBolOwin = True
        mBolOwinWebApi = True

        CurrentDir = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly().Location)
        CurrentDir = New System.Uri(CurrentDir).LocalPath

        CurrentDirApi = CurrentDir

        ReadJWTParameters()
        Create_db(False)
        ReadCFGJSONFile(False, "")
        CheckRPTFiles()
        CheckRFCBaseFiles(False)

        ' GetPathRoot of the system directory gives the drive root, for example C:\, and
        ' CreateDirectory does nothing if the folder already exists.
        Directory.CreateDirectory(Path.GetPathRoot(Environment.SystemDirectory & "/") & "SierraWebApi\")
        If Not File.Exists(Path.GetPathRoot(Environment.SystemDirectory & "/") & "SierraWebApi\WebApi_Pdv_Cfg.lnk") Then
            CreateShortCut("C:\inetpub\wwwroot\api\bin\WebApi_Pdv_Cfg.exe", Path.GetPathRoot(Environment.SystemDirectory & "/") & "SierraWebApi\", "WebApi_Pdv_Cfg")
        End If
    End Sub

    Public Function CreateShortCut(ByVal TargetName As String, ByVal ShortCutPath As String, ByVal ShortCutName As String) As Boolean
        Try
            With CreateObject("WScript.Shell").CreateShortcut(ShortCutPath &
         ShortCutName & ".lnk")
                .WorkingDirectory = Path.GetDirectoryName(TargetName)
                .TargetPath = TargetName
                ' Index 0 takes the first icon in the target file.
                .IconLocation = TargetName & ", 0"
                .WindowStyle = 1
                .Save()
            End With
        Catch ex As Exception
            ' Any COM or save failure returns False.
            Return False
        End Try
        Return True

    End Function
End Module
