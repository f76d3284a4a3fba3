' Looks up PLU records in the PdvPlu table whose key starts with a given prefix and returns the
' outcome as an indented JSON string with a count, message, status and the matching rows. Both
' functions follow the same path. They copy the request context into shared Vars fields and load a
' configuration file. They pick one SELECT text from flag arguments and fill the shared
' Vars.dtPdvPlu table on a background thread. Finally they set the status from the row count and
' record the call through SubsFunc.AddToCardex. GetPlus maps each row into a Plu object, while
' GetPlusV2 returns the filled DataTable itself. Option Compare Text makes the string comparisons
' below, such as nonull = "1" and mPlu.Mod = "", case-insensitive.
Option Compare Text
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Public Class Pdv_Plus

#Region "GetPlus"
    ''' <summary>
    ''' Status ends as "200" when rows are found, "500" when configuration fails or an exception is
    ''' caught, and "404" whenever the final table has no rows.
    ''' </summary>
    Public Async Function GetPlus(query As String, stip As String, stguid As String, uri As String, userid As String, username As String, param As String, nonull As String, method As String) As System.Threading.Tasks.Task(Of String)

        Dim mSql_Command As String
        Vars.mIp = stip
        Vars.mStrGUID = stguid
        Vars.mStrUri = uri
        Vars.mStrUserid = userid
        Vars.mStrUsername = username
        ' A fresh table is needed because SqlDataAdapter.Fill appends to whatever rows a table
        ' already holds.
        Vars.dtPdvPlu = New DataTable

        Dim mList As New List(Of Plu)

        Dim rs As New PlusResponse
        ' The table is still empty here, so count starts at 0; it is recomputed after the query.
        rs.count = Vars.dtPdvPlu.Rows.Count
        rs.msg = "plus found"
        rs.status = "200"
        rs.plus = mList
        rs.query = query

        Try
            ' On a configuration failure the function returns at once with status 500, before the
            ' AddToCardex call at the end.
            Dim mBool = Await SubsFunc_Generic.ReadCFGJSONFile(False, "", False)
            If mBool = False Then
                rs.msg = Vars.mDllMsg
                rs.status = "500"
                Return JsonConvert.SerializeObject(rs, Formatting.Indented).ToString

            End If

            ' The LIKE pattern is a prefix match: query "12" matches keys "12" and "1234", and an
            ' empty or Nothing query matches every row. The value goes in as a parameter, but % or
            ' _ inside it still act as LIKE wildcards.
            mSql_Command = "
SELECT [PdvPlu_Cve]
      ,[PdvPlu_NomL]
      ,[PdvPlu_NomC]
      ,[PdvPlu_Pre1]
      ,[PdvPlu_Tab]
      ,[PdvPlu_Mod]
      ,[PdvPlu_Pre2]
      ,[PdvPlu_Pre3]
      ,[PdvPlu_Pre4]
      ,[PdvPlu_Pre5]
      ,[PdvPlu_Pre6]
      ,[PdvPlu_Pre7]
      ,[PdvPlu_Pre8]
      ,[PdvPlu_Pre9]
      ,[PdvPlu_TabIva]
  FROM PdvPlu
  WHERE PdvPlu_Cve LIKE @query + '%'"

            ' With nonull = "1", a '0' in Tab, Mod or TabIva becomes NULL, and the serializer
            ' settings at the end then drop those keys from the JSON.
            If nonull = "1" Then
                mSql_Command = "
SELECT [PdvPlu_Cve]
      ,[PdvPlu_NomL]
      ,[PdvPlu_NomC]
      ,[PdvPlu_Pre1]
      ,NULLIF([PdvPlu_Tab], '0') as [PdvPlu_Tab]
      ,NULLIF([PdvPlu_Mod], '0') as [PdvPlu_Mod]
      ,[PdvPlu_Pre2]
      ,[PdvPlu_Pre3]
      ,[PdvPlu_Pre4]
      ,[PdvPlu_Pre5]
      ,[PdvPlu_Pre6]
      ,[PdvPlu_Pre7]
      ,[PdvPlu_Pre8]
      ,[PdvPlu_Pre9]
      ,NULLIF([PdvPlu_TabIva], '0') as [PdvPlu_TabIva]
  FROM PdvPlu
  WHERE PdvPlu_Cve LIKE @query + '%'"
            End If

            'Regresar plus sin modificadores ni tableros
            If param = "1" Then
                ' This check runs after the nonull one, so param = "1" wins and only key and names
                ' are returned, limited to keys of at most three characters.
                mSql_Command = "
SELECT [PdvPlu_Cve]
      ,[PdvPlu_NomL]
      ,[PdvPlu_NomC]
  FROM PdvPlu
  WHERE PdvPlu_Cve LIKE @query + '%'  AND LEN(PdvPlu_Cve) <= 3"
            End If

            Using mysqlcon As New SqlConnection(Vars.mStrBDPdvConn)
                Using mCommand As New SqlCommand(mSql_Command, mysqlcon)

                    mCommand.CommandType = CommandType.Text
                    mCommand.Parameters.AddWithValue("@query", If(query, ""))
                    Using mAdaptador As New SqlDataAdapter(mCommand)

                        ' Fill opens and closes the connection itself; Task.Run keeps the blocking
                        ' call off the caller's thread.
                        Await Task.Run(Function() mAdaptador.Fill(Vars.dtPdvPlu))

                    End Using

                End Using

            End Using
            ' Stripping the prefix turns, for example, PdvPlu_Pre1 into Pre1, which is the name
            ' the row.Field calls below expect; any rename error is ignored.
            Try
                For Each column As DataColumn In Vars.dtPdvPlu.Columns
                    column.ColumnName = column.ColumnName.Replace("PdvPlu_", "")

                Next

            Catch ex As Exception

            End Try

            Vars.dtPdvPlu = SubsFunc_Generic.Trim_Datatable(Vars.dtPdvPlu)

            For Each row As DataRow In Vars.dtPdvPlu.Rows

                Dim mPlu As Plu
                ' Under param = "1" only the three name columns exist, so reading the others would
                ' throw.
                If param = "1" Then
                    mPlu = New Plu With
                          {
                    .Cve = row.Field(Of String)("Cve"),
                    .NomC = row.Field(Of String)("NomC"),
                    .NomL = row.Field(Of String)("NomL")
                     }

                Else
                    ' Field(Of String) yields Nothing for a NULL column, but Field(Of Decimal)
                    ' throws on a NULL price, which sends control to the outer Catch.
                    mPlu = New Plu With
                          {
                    .Cve = row.Field(Of String)("Cve"),
                    .Mod = row.Field(Of String)("Mod"),
                    .NomC = row.Field(Of String)("NomC"),
                    .NomL = row.Field(Of String)("NomL"),
                    .Pre1 = row.Field(Of Decimal)("Pre1"),
                    .Pre2 = row.Field(Of Decimal)("Pre2"),
                    .Pre3 = row.Field(Of Decimal)("Pre3"),
                    .Pre4 = row.Field(Of Decimal)("Pre4"),
                    .Pre5 = row.Field(Of Decimal)("Pre5"),
                    .Pre6 = row.Field(Of Decimal)("Pre6"),
                    .Pre7 = row.Field(Of Decimal)("Pre7"),
                    .Pre8 = row.Field(Of Decimal)("Pre8"),
                    .Pre9 = row.Field(Of Decimal)("Pre9"),
                    .Tab = row.Field(Of String)("Tab"),
                    .TabIva = row.Field(Of String)("TabIva")
                     }

                    ' Turning empty codes into Nothing lets the null-ignoring serializer omit them
                    ' when nonull = "1".
                    If mPlu.Mod = "" Then
                        mPlu.Mod = Nothing

                    End If

                    If mPlu.Tab = "" Then
                        mPlu.Tab = Nothing

                    End If

                    If mPlu.TabIva = "" Then
                        mPlu.TabIva = Nothing

                    End If

                End If

                mList.Add(mPlu)

            Next
            rs.status = "200"
            ' For example, three matching rows give the message "3 plus found".
            rs.msg = Vars.dtPdvPlu.Rows.Count & " plus found"

        Catch ex As Exception
            SubsFunc_Generic.WriteErrorLog("GetPlus //>> " & ex.Message, False, Nothing)
            rs.status = "500"
            rs.msg = ex.Message

        End Try

        ' A failed query leaves the table empty, so status becomes 404 even after the Catch set
        ' 500, while msg keeps the exception text.
        rs.count = Vars.dtPdvPlu.Rows.Count
        If rs.count = 0 Then
            rs.status = "404"

        End If
        rs.plus = mList
        ' Each call that gets past the configuration check is recorded with its final status and
        ' message.
        SubsFunc.AddToCardex(Vars.mStrUri, method, rs.status, rs.msg, Vars.mStrUserid, Vars.mStrUsername, query)
        If nonull = "1" Then
            ' DefaultValueHandling.Ignore also omits zero prices and a zero count, not only null
            ' fields.
            Return JsonConvert.SerializeObject(rs, Formatting.Indented, New JsonSerializerSettings() With {.NullValueHandling = NullValueHandling.Ignore, .DefaultValueHandling = DefaultValueHandling.Ignore}).ToString

        Else
            Return JsonConvert.SerializeObject(rs, Formatting.Indented).ToString

        End If

    End Function
#End Region

#Region "GetPlus V2"
    ''' <summary>
    ''' This variant also stores terminal, nomL and nomC in Vars, and it returns the raw table,
    ''' whose column aliases become the JSON keys.
    ''' </summary>
    Public Async Function GetPlusV2(query As String, stip As String, stguid As String, uri As String, userid As String, username As String, param As String, method As String, terminal As String, nomL As String, nomC As String) As System.Threading.Tasks.Task(Of String)

        Dim mSql_Command As String
        Vars.mIp = stip
        Vars.mStrGUID = stguid
        Vars.mStrUri = uri
        Vars.mStrUserid = userid
        Vars.mStrUsername = username
        Vars.mStrNomL = nomL
        Vars.mStrNomC = nomC
        Vars.mStrTerminal = terminal
        Vars.dtPdvPlu = New DataTable

        Dim mList As New List(Of PluV2)

        Dim rs As New PlusResponseV2
        rs.count = Vars.dtPdvPlu.Rows.Count
        rs.msg = "plus found"
        rs.status = "200"
        rs.plus = New DataTable
        rs.query = query

        Try
            ' This variant reads its settings through ReadBackEndCFGJSONFILE, and a failure
            ' returns status 500 without recording the call.
            If Not SubsFunc_Generic.ReadBackEndCFGJSONFILE(True) Then
                rs.msg = Vars.mDllMsg
                rs.status = "500"
                Return JsonConvert.SerializeObject(rs, Formatting.Indented).ToString

            End If

            ' Keys are trimmed in SQL here instead of in code. Category is 1 for keys shorter than
            ' five characters, so "123" gives 1 and "12345" gives 0, with SQL Server converting
            ' '5' to a number.
            mSql_Command = "
SELECT LTRIM( RTRIM( [PdvPlu_Cve] ) ) as plu
      ,LTRIM( RTRIM( [PdvPlu_NomL] ) ) as nombre_largo
      ,LTRIM( RTRIM( [PdvPlu_NomC] ) ) as nombre_corto
      ,[PdvPlu_Pre1] as precio1
      ,[PdvPlu_Pre2] as precio2
      ,[PdvPlu_Pre3] as precio3
      ,[PdvPlu_Pre4] as precio4
      ,[PdvPlu_Pre5] as precio5
      ,[PdvPlu_Pre6] as precio6
      ,[PdvPlu_Pre7] as precio7
      ,[PdvPlu_Pre8] as precio8
      ,[PdvPlu_Pre9] as precio9
      ,[PdvPlu_TabIva] as tabla_iva
      ,[PdvPlu_Tab] as tablero_mods
      ,[PdvPlu_Mod] as mod
      ,[PdvPlu_Vec] as vec,
CASE

        WHEN LEN(PdvPlu_Cve) < '5' THEN
        cast(1 as bit) ELSE cast(0 as bit)
END AS category
  FROM PdvPlu
  WHERE PdvPlu_Cve LIKE @query + '%'"

            'Regresar plus sin modificadores ni tableros
            If param = "1" Then
                ' As in GetPlus, param = "1" returns only trimmed key and names for keys of at
                ' most three characters.
                mSql_Command = "
SELECT LTRIM( RTRIM( [PdvPlu_Cve] ) ) as plu
      ,LTRIM( RTRIM( [PdvPlu_NomL] ) ) as nombre_largo
      ,LTRIM( RTRIM( [PdvPlu_NomC] ) ) as nombre_corto
  FROM PdvPlu
  WHERE PdvPlu_Cve LIKE @query + '%'  AND LEN(PdvPlu_Cve) <= 3"
            End If

            Using mysqlcon As New SqlConnection(Vars.mStrBDPdvConn)
                Using mCommand As New SqlCommand(mSql_Command, mysqlcon)

                    mCommand.CommandType = CommandType.Text
                    mCommand.Parameters.AddWithValue("@query", If(query, ""))
                    Using mAdaptador As New SqlDataAdapter(mCommand)

                        ' Rows are appended to the freshly created shared table, as in GetPlus.
                        Await Task.Run(Function() mAdaptador.Fill(Vars.dtPdvPlu))

                    End Using

                End Using

            End Using
            Try
                For Each column As DataColumn In Vars.dtPdvPlu.Columns
                    column.ColumnName = column.ColumnName.Replace("PdvPlu_", "")

                Next

            Catch ex As Exception

            End Try

            rs.status = "200"
            rs.msg = Vars.dtPdvPlu.Rows.Count & " plus found"

        Catch ex As Exception
            ' The log entry uses the same "GetPlus" label as the first function.
            SubsFunc_Generic.WriteErrorLog("GetPlus //>> " & ex.Message, False, Nothing)
            rs.status = "500"
            rs.msg = ex.Message

        End Try

        ' As in GetPlus, an empty result, including one caused by an exception, ends with status
        ' 404.
        rs.count = Vars.dtPdvPlu.Rows.Count
        If rs.count = 0 Then
            rs.status = "404"

        End If

        ' Json.NET writes the DataTable as an array of objects, one per row, keyed by column name.
        rs.plus = Vars.dtPdvPlu
        SubsFunc.AddToCardex(Vars.mStrUri, method, rs.status, rs.msg, Vars.mStrUserid, Vars.mStrUsername, query)

        ' No null-ignoring settings are used here, so NULL columns appear in the JSON as null.
        Return JsonConvert.SerializeObject(rs, Formatting.Indented).ToString

    End Function
#End Region

End Class
