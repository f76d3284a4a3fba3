''' <summary>
''' Extension methods read IDataReader columns and map DBNull to a default: an empty string, 0, or
''' 1900-01-01. The ordinal-based readers also return that default when the read or cast throws, so
''' a bad ordinal or a type mismatch looks the same as a null. Two helpers normalise null strings
''' for building SQL text.
''' </summary>
Module dataReaderExtensions


    ''' <summary>
    ''' Unlike the ordinal-based readers, this one lets failures such as an unknown column name or a
    ''' non-string value reach the caller.
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> Public Function ReadNullAsEmptyString(ByVal reader As IDataReader, ByVal fieldName As String) As String
        Try
            If IsDBNull(reader.Item(fieldName)) Then Return String.Empty
            Return CType(reader.Item(fieldName), String)
        Catch ex As Exception
            Throw
        End Try
    End Function

    <System.Runtime.CompilerServices.Extension()> Public Function ReadStringOrEmpty(ByVal reader As IDataReader, ByVal fieldOrdinal As Integer) As String
        Try
            If IsDBNull(reader.Item(fieldOrdinal)) Then Return ""
            Return CType(reader.Item(fieldOrdinal), String)
        Catch ex As Exception
            Return ""
        End Try
    End Function

    <System.Runtime.CompilerServices.Extension()> Public Function ReadIntegerOrZero(ByVal reader As IDataReader, ByVal fieldOrdinal As Integer) As Integer
        Try
            If IsDBNull(reader.Item(fieldOrdinal)) Then Return 0
            ' CType from Object follows VB conversion rules, so a Long or a numeric string
            ' converts. An out-of-range value throws and is caught, giving 0.
            Return CType(reader.Item(fieldOrdinal), Integer)
        Catch ex As Exception
            Return 0
        End Try
    End Function

    <System.Runtime.CompilerServices.Extension()> Public Function ReadDecimalOrZero(ByVal reader As IDataReader, ByVal fieldOrdinal As Integer) As Decimal
        Try
            If IsDBNull(reader.Item(fieldOrdinal)) Then Return 0D
            Return CType(reader.Item(fieldOrdinal), Decimal)
        Catch ex As Exception
            Return 0D
        End Try
    End Function

    <System.Runtime.CompilerServices.Extension()> Public Function ReadDateTimeOr19000101(ByVal reader As IDataReader, ByVal fieldOrdinal As Integer) As Date
        Try
            If IsDBNull(reader.Item(fieldOrdinal)) Then Return DateSerial(1900, 1, 1)
            Return CDate(reader.Item(fieldOrdinal))
        Catch ex As Exception
            Return DateSerial(1900, 1, 1)
        End Try
    End Function

    <System.Runtime.CompilerServices.Extension()> Public Function ReadDoubleOrZero(ByVal reader As IDataReader, ByVal fieldOrdinal As Integer) As Double
        Try
            If IsDBNull(reader.Item(fieldOrdinal)) Then Return 0
            Return CType(reader.Item(fieldOrdinal), Double)
        Catch ex As Exception
            Return 0.0
        End Try
    End Function

    ''' <summary>
    ''' It declares no return type, so it returns Object. Null and empty both become String.Empty,
    ''' and any other input passes through unchanged.
    ''' </summary>
    Public Function PrepMySQLString(ByVal str As String)
        If String.IsNullOrEmpty(str) Then str = String.Empty
        Return str
    End Function

    Public Function PreparaStr(ByVal str As String)
        If String.IsNullOrEmpty(str) Then str = String.Empty
        ' This quotes the value as a SQL string literal by doubling embedded apostrophes, so it's
        ' becomes 'it''s' and null becomes ''.
        Return "'" & str.Replace("'", "''") & "'"
    End Function


End Module
