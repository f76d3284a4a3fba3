''' <summary>
''' Extension methods on IDataReader read one column, by name or by ordinal, and turn DBNull into a
''' fallback value. Any exception during lookup or conversion also yields that fallback, so callers
''' get no error from these reads. The name-based readers look the field up twice, once for the null
''' test and once for the value. Two string helpers prepare text for SQL: one passes it through, the
''' other wraps it in quotes.
''' </summary>
Public Module dataReaderExtensions

    <System.Runtime.CompilerServices.Extension()>
    Public Function ReadNullAsEmptyString(ByVal reader As IDataReader, ByVal fieldName As String) As String
        Try
            ' An unknown field name makes reader.Item throw, which the Catch below turns into an
            ' empty string.
            If IsDBNull(reader.Item(fieldName)) Then
                Return String.Empty
            Else
                ' CStr also converts non-text columns, so an integer 42 comes back as "42".
                Return CStr(reader.Item(fieldName))
            End If
        Catch ex As Exception
            ' Callers cannot tell a missing column or failed conversion from a genuine null.
            Return String.Empty
        End Try
    End Function

    ''' <summary>
    ''' The default fallback is 1, not 0, so a null or unreadable field gives 1 unless the caller
    ''' passes another value.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function ReadNullAsZeroInteger(ByVal reader As IDataReader, ByVal fieldName As String, Optional ByVal returnData As Integer = 1) As Integer
        Try
            If IsDBNull(reader.Item(fieldName)) Then
                Return returnData
            Else
                ' CInt rounds halves to even (2.5 gives 2, 3.5 gives 4), and a value outside
                ' Integer range overflows into the Catch and yields returnData.
                Return CInt(reader.Item(fieldName))
            End If
        Catch ex As Exception
            Return returnData
        End Try
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function ReadNullAsZeroDecimal(ByVal reader As IDataReader, ByVal fieldName As String, Optional ByVal returnData As Decimal = 0) As Decimal
        Try
            If IsDBNull(reader.Item(fieldName)) Then
                Return returnData
            Else
                ' Text columns are parsed with the current culture, and unparseable text falls to
                ' the Catch.
                Return CDec(reader.Item(fieldName))
            End If
        Catch ex As Exception
            Return returnData
        End Try
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function ReadStringOrEmpty(ByVal reader As IDataReader, ByVal fieldOrdinal As Integer, Optional ByVal returndata As String = "") As String
        Try
            ' An ordinal outside the column range throws, and the Catch returns returndata.
            If IsDBNull(reader.Item(fieldOrdinal)) Then
                Return returndata
            Else
                Return CStr(reader.Item(fieldOrdinal))
            End If
        Catch ex As Exception
            Return returndata
        End Try
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function ReadIntegerOrZero(ByVal reader As IDataReader, ByVal fieldOrdinal As Integer, Optional ByVal returndata As Integer = 0) As Integer
        Try
            If IsDBNull(reader.Item(fieldOrdinal)) Then
                Return returndata
            Else
                ' The same banker's rounding and overflow fallback as the name-based integer
                ' reader apply here.
                Return CInt(reader.Item(fieldOrdinal))
            End If
        Catch ex As Exception
            Return returndata
        End Try
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function ReadDecimalOrZero(ByVal reader As IDataReader, ByVal fieldOrdinal As Integer, Optional ByVal returnData As Decimal = 0) As Decimal
        Try
            If IsDBNull(reader.Item(fieldOrdinal)) Then
                Return returnData
            Else
                Return CDec(reader.Item(fieldOrdinal))
            End If
        Catch ex As Exception
            Return returnData
        End Try
    End Function

    ''' <summary>
    ''' The default of Nothing gives Date.MinValue when the field is null or unreadable.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function ReadDateTimeOr19000101(ByVal reader As IDataReader, ByVal fieldOrdinal As Integer, Optional ByVal returndata As Date = Nothing) As Date
        Try
            If IsDBNull(reader.Item(fieldOrdinal)) Then
                Return returndata
            Else
                ' String columns are parsed as dates by the current culture, so the same text can
                ' succeed or fail depending on machine settings.
                Return CDate(reader.Item(fieldOrdinal))
            End If
        Catch ex As Exception
            Return returndata
        End Try
    End Function

    ''' <summary>
    ''' The return type is Object, though a String is always returned.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()>
    Public Function PrepMySQLString(ByVal str As String) As Object
        ' The input is returned as is, with no quoting; only Nothing becomes String.Empty.
        If String.IsNullOrEmpty(str) Then
            str = String.Empty
        End If
        Return str
    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function PreparaStr(ByVal str As String) As Object
        ' Nothing must become String.Empty first, or the Replace call below would throw.
        If String.IsNullOrEmpty(str) Then
            str = String.Empty
        End If
        ' Doubling each single quote keeps the text inside one SQL literal: it's becomes 'it''s'.
        ' Nothing or an empty input gives ''.
        str = str.Replace("'", "''")
        ' Callers can concatenate the result straight into SQL text without adding their own
        ' quotes.
        Return "'" & str & "'"
    End Function

End Module
