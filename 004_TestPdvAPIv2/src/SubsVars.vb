Imports Newtonsoft.Json

''' <summary>
''' The v2 tester's own settings and shared texts. Server, user, token and terminal live in
''' CalraRen.Vars, beside the token code the tester calls.
''' </summary>
Module SubsVars
    Public mStrAPIPass As String
    Public mStrJsonRequest As String
    Public mStrJsonResponse As String
    Public mStrAbr As String
    Public mStrCaj As String
    Public mStrTpoVtaJSON As String
    Public mStrTabIvaJSON As String
    Public mStrCatPluJSON As String
    Public mStrCatEmpJSON As String
    Public mStrPluAdd As String
    Public dtCatalogoPlus As New DataTable

    ''' <summary>
    ''' The settings file sits beside the executable, is named after the product, and holds one
    ''' value per line.
    ''' </summary>
    ReadOnly mStrDatFile As String = Application.StartupPath & "\" & Application.ProductName & ".dat"

    Public JSONDecimalSettingsIndented = New JsonSerializerSettings() With {.FloatParseHandling = FloatParseHandling.Decimal, .Formatting = Formatting.Indented}

    ''' <summary>
    ''' The line order is fixed: server, user, password, token, expiry, refresh token, Abr, Caj,
    ''' terminal, token JSON (last, as it may take several lines). With no file, the values set
    ''' before the call are written first.
    ''' </summary>
    Function ReadSettingsDat() As Boolean
        Try
            If Not System.IO.File.Exists(mStrDatFile) Then SaveSettingsDat()
            Dim astrServerData() As String = System.IO.File.ReadAllLines(mStrDatFile)
            mStrWebApiSvr = astrServerData(0)
            mStrApiUser = astrServerData(1)
            mStrAPIPass = astrServerData(2)
            mStrToken = astrServerData(3)
            mStrTokenExpire = astrServerData(4)
            mStrRefresh_Token = astrServerData(5)
            mStrAbr = astrServerData(6)
            mStrCaj = astrServerData(7)
            mStrTerminal = astrServerData(8)
            mStrTokenJSONResponse = String.Join(vbCrLf, astrServerData.Skip(9))
            Return True
        Catch ex As Exception
            MsgBox(ex.Message)
            Return False
        End Try
    End Function

    Public Sub SaveSettingsDat()
        Try
            System.IO.File.WriteAllLines(mStrDatFile, New String() {mStrWebApiSvr, mStrApiUser, mStrAPIPass, mStrToken, mStrTokenExpire, mStrRefresh_Token, mStrAbr, mStrCaj, mStrTerminal, mStrTokenJSONResponse})
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub
End Module
