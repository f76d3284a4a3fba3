' Looks up the version details for one system in a comma-separated versions file and returns them
' as indented JSON. VersionData puts the caller's ip, sys and GUID into shared Vars, then awaits
' GetVersion. GetVersion first awaits foo, then builds the file path from either the library
' folder or the web application's physical path, depending on Vars.mBolOwin. It falls back to a
' ".bk" copy of the file when the main one is missing. The response starts as a failure and
' becomes a success only after a line is read and split into all four fields.
Imports System.IO
Imports System.ComponentModel.DataAnnotations

Public Class Sft_Version
    ''' <summary>
    ''' Only sys, GUID and ip are used here; uri, userid, username and method are not read. Failures
    ''' are also serialized, so callers always get JSON.
    ''' </summary>
    Public Async Function VersionData(sys As String, GUID As String, ip As String, uri As String, userid As String, username As String, method As String) As Task(Of String)
        Dim WatchStopper As Stopwatch

        Vars.mIp = ip
        Vars.mGC = sys
        Vars.mStrGUID = GUID

        WatchStopper = New Stopwatch
        WatchStopper.Start()

        Dim vresp As VersionResponse = Await GetVersion(sys, GUID)
        WatchStopper.Stop()

        Return Newtonsoft.Json.JsonConvert.SerializeObject(vresp, Newtonsoft.Json.Formatting.Indented).ToString()

    End Function

    Public Async Function GetVersion(sys As String, guid As String) As Task(Of VersionResponse)
        Await foo()

        ' These are the failure defaults: any early return or caught exception gives status "500"
        ' with sucess False, unless a message is set below.
        Dim vresp As VersionResponse = New VersionResponse() With {.name = "", .status = "500", .sucess = False, .system = sys, .version = "", .updateFile = "", .date = "", .msg = ""}

        Dim CurrentVer As String = String.Empty
        Dim UpdateFile As String = String.Empty
        Dim filename As String = String.Empty
        Dim strResp As String = String.Empty
        Dim NameUpdate As String = String.Empty
        Dim strinfo As String = String.Empty

        Dim exist As Boolean = False
        Dim ExistedFromBK As Boolean = False

        Try

            If Vars.mBolOwin Then
                ' The web service sets no CurrentDir of its own: the folder of this library.
                If String.IsNullOrEmpty(Vars.CurrentDir) Then Vars.CurrentDir = Path.GetDirectoryName(New Uri(System.Reflection.Assembly.GetExecutingAssembly().CodeBase).LocalPath)
                filename = Vars.CurrentDir & "\Install\versft.dat"
            Else
                ' This branch needs a current HttpContext. Without one, the outer Catch logs the
                ' exception and the "500" answer is returned.
                filename = System.Web.HttpContext.Current.Request.PhysicalApplicationPath.ToString() & "Install\versft.dat"
            End If

            If File.Exists(filename) Then
                exist = True
            Else
                ' If versft.dat is missing but versft.dat.bk exists, the backup is read, and the
                ' answer is marked with status "202" instead of "200".
                If File.Exists(filename & ".bk") Then
                    filename += ".bk"
                    exist = True
                    ExistedFromBK = True
                Else
                    exist = False
                End If
            End If

            If exist = True Then

                Try

                    ' sys picks a zero-based line, so "0" is the first line; a non-numeric or
                    ' out-of-range value throws into the inner Catch, which returns the failure
                    ' answer.
                    strinfo = File.ReadAllLines(filename)(CInt(sys))

                    ' Each line is "version,date,name,file"; a line with fewer fields throws too.
                    CurrentVer = strinfo.Split(","c)(0)
                    ' Fields after the fourth are ignored. For example, the line
                    ' "2.1,x,Pack,upd.zip" gives version "2.1", date "x", name "Pack" and
                    ' updateFile "upd.zip".
                    strResp = strinfo.Split(","c)(1)
                    NameUpdate = strinfo.Split(","c)(2)
                    UpdateFile = strinfo.Split(","c)(3)

                Catch ex As Exception
                    SubsFunc_Generic.WriteErrorLog("GetVersion - " & ex.Message, False, Nothing)
                    Return vresp
                End Try

                If ExistedFromBK Then
                    vresp.status = "202"
                    vresp.msg = "Ok, bk file used."
                Else
                    vresp.status = "200"
                    vresp.msg = "Ok."
                End If

                vresp.sucess = True
                vresp.system = sys
                vresp.version = CurrentVer
                vresp.date = strResp
                vresp.updateFile = UpdateFile
                vresp.name = NameUpdate

            Else
                SubsFunc_Generic.WriteErrorLog("GetVersion - File " & filename & " not found!!", False, Nothing)
                ' When neither file exists, status stays "500" and sucess stays False; only the
                ' message changes.
                vresp.msg = "Versions file not found"
            End If

        Catch ex As Exception
            SubsFunc_Generic.WriteErrorLog("GetVersion - " & ex.Message, False, Nothing)
        End Try

        Return vresp

    End Function


    ''' <summary>
    ''' Reads the whole config file at Vars.mPathCfgFile when it exists. GetVersion awaits this
    ''' before anything else.
    ''' </summary>
    Public Shared Async Function foo() As Task
        If (File.Exists(Vars.mPathCfgFile)) Then
            Using vStreamReader As StreamReader = New StreamReader(Vars.mPathCfgFile)
                Dim vText As String = Await vStreamReader.ReadToEndAsync()
            End Using
        End If
    End Function


End Class
