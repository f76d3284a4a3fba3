' Copies six connection and licence settings between one per-user registry key and shared
' variables. read_regs is the entry point: if the key is missing it calls create_regs to write
' defaults, then reads every value. save_regs writes the current variables back and expects the
' key to exist. Errors are caught and shown in a message box rather than thrown.
Imports Microsoft.Win32
Imports System.Net
''' <summary>
''' Loads, creates and saves the six settings under HKCU\Software\MelmeTix\CodigoVerificador, using
''' the shared strings declared in Vars.
''' </summary>
Public Class Reg_Class
    Dim regDat As RegistryKey
    Dim keyvalue As String
    Dim regval As RegistryKey
    Public Sub New()

    End Sub

    Public Sub read_regs()
        Try
            regDat = Registry.CurrentUser.OpenSubKey("Software\MelmeTix\CodigoVerificador", False)
            If CObj(regDat) Is Nothing Then create_regs()
            ' Opened again because create_regs reassigns regDat and leaves it closed; when the key
            ' already existed, this just repeats the first open.
            regDat = Registry.CurrentUser.OpenSubKey("Software\MelmeTix\CodigoVerificador", False)
            'Read registry
            mStrSqlBDWeb = regDat.GetValue("SQLServer", 0)
            ' If an existing key lacks a value, GetValue returns the default 0 instead of raising
            ' an error.
            mStrSucursal = regDat.GetValue("sucursal", 0)
            mStrSqlBDPdv = regDat.GetValue("PDVServer", 0)
            mStrSqlBDRfc = regDat.GetValue("RfcServer", 0)
            mStrRfcAño = regDat.GetValue("RfcAño", 0)
            mStrRfcLic = regDat.GetValue("RfcLic", 0)
            regDat.Close()
        Catch ex As Exception
            MsgBox("Error Reading Registry", MsgBoxStyle.Exclamation)
        End Try
    End Sub

    Public Sub create_regs()
        Try

            regDat = Registry.CurrentUser.OpenSubKey("Software", True) 'I assume you want write permissions
            ' CreateSubKey creates both missing levels at once, and its handle is closed straight
            ' away because only the path is needed.
            regDat.CreateSubKey("MelmeTix\CodigoVerificador").Close()
            regDat.Close()
            regDat = Registry.CurrentUser.OpenSubKey("Software\MelmeTix\CodigoVerificador", True) 'you need true here if you want to edit values
            ' Server defaults name the local SQL Express instance on port 1433; for example, host
            ' PC01 gives PC01\SQLExpress,1433.
            regDat.SetValue("SQLServer", Dns.GetHostName.ToString & "\SQLExpress,1433")
            regDat.SetValue("sucursal", "000")
            regDat.SetValue("PDVServer", Dns.GetHostName.ToString & "\SQLExpress,1433")
            regDat.SetValue("RfcServer", Dns.GetHostName.ToString & "\SQLExpress,1433")
            regDat.SetValue("RfcLic", "000999")
            regDat.SetValue("RfcAño", Date.Today.Year.ToString)
            regDat.Close()

        Catch ex As Exception
            MsgBox("Error Creating Registry", MsgBoxStyle.Exclamation)
        End Try
    End Sub

    Public Sub save_regs()
        Try
            ' If the key was never created, this returns Nothing, SetValue throws, and the catch
            ' shows the message.
            regval = Registry.CurrentUser.OpenSubKey("Software\MelmeTix\CodigoVerificador", True)
            regval.SetValue("SQLServer", mStrSqlBDWeb)
            regval.SetValue("sucursal", mStrSucursal)
            regval.SetValue("PDVServer", mStrSqlBDPdv)
            regval.SetValue("RfcServer", mStrSqlBDRfc)
            regval.SetValue("RfcLic", mStrRfcLic)
            regval.SetValue("RfcAño", mStrRfcAño)
            regval.Close()
        Catch ex As Exception
            If regval IsNot Nothing Then regval.Close()
            MsgBox("Error Saving Registry", MsgBoxStyle.Exclamation)
        End Try
    End Sub

End Class
