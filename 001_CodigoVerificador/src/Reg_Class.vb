' Loads and stores six connection and licence settings between a per-user registry key and the
' public string fields of the Vars module. read_regs opens the key read-only, calls create_regs to
' seed defaults when the key is absent, then reopens it and copies each value into those fields.
' save_regs writes the fields back. Errors in each method are caught and shown in a message box
' rather than thrown to the caller.
Imports Microsoft.Win32
Imports System.Net

Public Class Reg_Class
    Dim regDat As RegistryKey
    Dim keyvalue As String
    Dim regval As RegistryKey
    Public Sub read_regs()
        Try
            regDat = Registry.CurrentUser.OpenSubKey("Software\MelmeTix\CodigoVerificador", False)
            If regDat Is Nothing Then
                Me.create_regs()
            End If
            ' The key is reopened because the first open returned Nothing. If creation failed,
            ' regDat stays Nothing, so GetValue throws and control lands in the Catch.
            regDat = Registry.CurrentUser.OpenSubKey("Software\MelmeTix\CodigoVerificador", False)
            ' A missing value yields the default 0, which is stored as the string "0".
            mStrSqlBDWeb = regDat.GetValue("SQLServer", 0)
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
            regDat = Registry.CurrentUser.OpenSubKey("Software", True)
            ' CreateSubKey creates both nested levels at once. The returned key is closed straight
            ' away because the values are written through a separate write-enabled open.
            regDat.CreateSubKey("MelmeTix\CodigoVerificador").Close()
            regDat.Close()
            regDat = Registry.CurrentUser.OpenSubKey("Software\MelmeTix\CodigoVerificador", True)
            ' The default server string joins the local host name with an SQL Express instance and
            ' port 1433. For example, a host named PC1 gives "PC1\SQLExpress,1433".
            regDat.SetValue("SQLServer", Dns.GetHostName.ToString + "\SQLExpress,1433")
            regDat.SetValue("sucursal", "000")
            regDat.SetValue("PDVServer", Dns.GetHostName.ToString + "\SQLExpress,1433")
            regDat.SetValue("RfcServer", Dns.GetHostName.ToString + "\SQLExpress,1433")
            regDat.SetValue("RfcLic", "000999")
            regDat.SetValue("RfcAño", DateTime.Today.Year.ToString)

            regDat.Close()
        Catch ex As Exception
            MsgBox("Error Creating Registry", MsgBoxStyle.Exclamation)
        End Try
    End Sub

    Public Sub save_regs()
        Try
            regval = Registry.CurrentUser.OpenSubKey("Software\MelmeTix\CodigoVerificador", True)
            regval.SetValue("SQLServer", mStrSqlBDWeb)
            regval.SetValue("sucursal", mStrSucursal)
            regval.SetValue("PDVServer", mStrSqlBDPdv)
            regval.SetValue("RfcServer", mStrSqlBDRfc)
            regval.SetValue("RfcLic", mStrRfcLic)
            regval.SetValue("RfcAño", mStrRfcAño)
            regval.Close()
        Catch ex As Exception
            ' Closes the key if the open succeeded before the failure.
            If regval IsNot Nothing Then regval.Close()
            MsgBox("Error Saving Registry", MsgBoxStyle.Exclamation)
        End Try
    End Sub
End Class
