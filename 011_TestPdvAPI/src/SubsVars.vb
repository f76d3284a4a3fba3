' Holds the program's shared state as module fields: API server, credentials, token data, register
' values and JSON texts shown by other forms. ReadSettingsDat fills these from a nine-line file
' beside the executable, creating it with defaults on first run, and SaveSettingsDat writes them
' back in the same line order. Helpers convert dates to and from Unix seconds and turn a typed
' list into a DataTable.
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports Newtonsoft
Imports Newtonsoft.Json
Imports OtpNet

Module SubsVars
#Region "Variables"
    Public mStrToken As String
    Public mStrRefresh_Token As String
    Public mStrAPIUser As String
    Public mStrAPIPass As String
    Public mStrTokenExpire As String
    Public clTokenData As New TokenData
    ''' <summary>
    ''' Typed as Object but filled from a text line, and saved through WriteLine as its string form.
    ''' </summary>
    Public mStrTokenJSONResponse As Object
    Public mStrJsonRequest As String
    Public mStrJsonResponse As String
    'Datos abre caja
    Public mStrWebApiSvr As String
    Public mStrAbr As String
    Public mStrCaj As String
    Public mStrTpoVtaJSON As String
    Public mStrTabIvaJSON As String
    Public mStrCatPluJSON As String
    Public mStrPluAdd As String
    Public dtCatalogoPlus As New DataTable

#Region "OTP"
    'Clave OTP de prueba
    Public mStrOTPSecretKey As String = "PLACEHOLDERSECRETKEYAAAAAAAAAAAA"
    Public mOTPSecretKey As Byte() = Base32Encoding.ToBytes(mStrOTPSecretKey)
#End Region


#End Region

    ''' <summary>
    ''' Each line of this file maps to one field by position.
    ''' </summary>
    ReadOnly mStrDatFile As String = Application.StartupPath & "\" & Application.ProductName & ".dat"

    Public JSONDecimalSettings = New JsonSerializerSettings() With {.FloatParseHandling = FloatParseHandling.Decimal}

#Region "Functions"

    ''' <summary>
    ''' Returns True once all nine fields are loaded; a short file raises an index error that is
    ''' caught, shown and turned into False.
    ''' </summary>
    Function ReadSettingsDat() As Boolean
        If System.IO.File.Exists(mStrDatFile) Then
            Try
                Dim astrServerData() As String

                astrServerData = System.IO.File.ReadAllLines(mStrDatFile)
                mStrWebApiSvr = astrServerData(0)
                mStrAPIUser = astrServerData(1)
                mStrAPIPass = astrServerData(2)
                mStrToken = astrServerData(3)
                mStrTokenExpire = astrServerData(4)
                mStrRefresh_Token = astrServerData(5)
                mStrAbr = astrServerData(6)
                mStrCaj = astrServerData(7)
                mStrTokenJSONResponse = astrServerData(8)
                Return True

            Catch ex As Exception
                MsgBox(ex.Message)
                Return False
            End Try
        Else
            Try
                Dim objStreamWriter As System.IO.StreamWriter

                ' False overwrites any existing file; the lines follow the order read below, with
                ' the token fields left empty.
                objStreamWriter = New System.IO.StreamWriter(mStrDatFile, False)
                objStreamWriter.WriteLine("http://127.0.0.1:9000")
                objStreamWriter.WriteLine("usuario_demo")
                objStreamWriter.WriteLine("PASSWORD_PLACEHOLDER")
                objStreamWriter.WriteLine("")
                objStreamWriter.WriteLine("")
                objStreamWriter.WriteLine("")
                objStreamWriter.WriteLine("1072")
                objStreamWriter.WriteLine("1071")
                objStreamWriter.WriteLine("")

                objStreamWriter.Close()
            Catch ex As Exception
                MsgBox(ex.Message)
                Return False
            End Try


            Try
                Dim astrServerData() As String

                astrServerData = System.IO.File.ReadAllLines(mStrDatFile)

                ' An empty server line is replaced by this machine's host name.
                If astrServerData(0) = String.Empty Then
                    astrServerData(0) = Net.Dns.GetHostName().ToString()
                End If
                mStrWebApiSvr = astrServerData(0)
                mStrAPIUser = astrServerData(1)
                mStrAPIPass = astrServerData(2)
                mStrToken = astrServerData(3)
                mStrTokenExpire = astrServerData(4)
                mStrRefresh_Token = astrServerData(5)
                mStrAbr = astrServerData(6)
                mStrCaj = astrServerData(7)
                mStrTokenJSONResponse = astrServerData(8)

                Return True

            Catch ex As Exception
                MsgBox(ex.Message)
                Return False
            End Try
        End If
    End Function

    Public Sub SaveSettingsDat()
        Dim objStreamWriter As System.IO.StreamWriter
        Try
            ' Line order must match the indexes in ReadSettingsDat, or values load into the wrong
            ' fields on the next run.
            objStreamWriter = New System.IO.StreamWriter(mStrDatFile, False)

            objStreamWriter.WriteLine(mStrWebApiSvr)
            objStreamWriter.WriteLine(mStrAPIUser)
            objStreamWriter.WriteLine(mStrAPIPass)
            objStreamWriter.WriteLine(mStrToken)
            objStreamWriter.WriteLine(mStrTokenExpire)
            objStreamWriter.WriteLine(mStrRefresh_Token)
            objStreamWriter.WriteLine(mStrAbr)
            objStreamWriter.WriteLine(mStrCaj)
            objStreamWriter.WriteLine(mStrTokenJSONResponse)
            objStreamWriter.Close()
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Public Function TimeToUnix(ByVal dteDate As DateTime) As String
        Dim strDateTime As String

        ' A daylight-saving date is moved back one hour before counting, mirroring the hour
        ' UnixToTime adds.
        If dteDate.IsDaylightSavingTime = True Then
            dteDate = DateAdd(DateInterval.Hour, -1, dteDate)
        End If

        ' Whole seconds from the 1970 epoch to the date, implicitly turned into text; a date one
        ' minute past the epoch outside daylight saving yields "60".
        strDateTime = DateDiff(DateInterval.Second, #01/01/1970#, dteDate, FirstDayOfWeek.Sunday, FirstWeekOfYear.Jan1)

        Return strDateTime
    End Function

    Public Function UnixToTime(ByVal strUnixTime As String) As DateTime
        Dim dteDate As DateTime

        ' Val reads the leading number of the text, so non-numeric text gives the epoch itself.
        dteDate = DateAdd(DateInterval.Second, Val(strUnixTime), #1/1/1970#)

        If dteDate.IsDaylightSavingTime = True Then
            dteDate = DateAdd(DateInterval.Hour, 1, dteDate)
        End If

        Return dteDate
    End Function

    ''' <summary>
    ''' Builds one column per public property of T, then one row per item; an empty list gives the
    ''' columns with no rows.
    ''' </summary>
    Public Function ListOfToDatatable(Of T)(list As IList(Of T)) As DataTable
        Dim props As PropertyDescriptorCollection = TypeDescriptor.GetProperties(GetType(T))

        Dim table As New DataTable()
        For i As Integer = 0 To props.Count - 1
            Dim prop As PropertyDescriptor = props(i)
            ' Nullable property types are unwrapped, because DataTable columns cannot be typed
            ' Nullable(Of X).
            table.Columns.Add(prop.Name, If(Nullable.GetUnderlyingType(prop.PropertyType), prop.PropertyType))
        Next

        Dim values As Object() = New Object(props.Count - 1) {}
        For Each item As T In list
            For i As Integer = 0 To values.Length - 1
                ' Null property values become DBNull so the row accepts them.
                values(i) = If(props(i).GetValue(item), DBNull.Value)
            Next
            table.Rows.Add(values)
        Next

        Return table
    End Function

#End Region

End Module
