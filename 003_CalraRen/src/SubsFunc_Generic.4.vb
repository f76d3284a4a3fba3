' Local SQLite storage for a point-of-sale client's catalog of locations and branches,
' single-column settings, last-sale report data and a run counter, plus two generic
' DataTable-to-object mappers. Every database method opens its own connection from
' Vars.mStrSQLiteDataDBConnString, so calls are independent and there is no shared transaction.
' Errors are caught inside each method and reported as a False result, an empty table or a log
' entry, and a few of them also show a message box. The branch catalog is rebuilt by
' SaveSQLiteLocSuc, which deletes the client's rows before inserting, and GetLocSQLite reads it
' back and refreshes Vars.idxSQLiteLoc.
Option Compare Text

Imports System.Drawing.Printing
Imports System.Reflection
Imports System.Runtime.CompilerServices
Imports System.Security.Cryptography
Imports System.Web
Imports System.Windows.Forms
Imports log4net
Imports Newtonsoft.Json
Imports OtpNet
Imports CalraRen.dataReaderExtensions

Partial Module SubsFunc_Generic
   Private Function GetObject_DataTable_To_ListOfT_v2(Of I As Class)(ByVal row As DataRow, ByVal columnsName As List(Of String)) As I
      ' Created outside the Try, so a type with no public parameterless constructor throws to the
      ' caller instead of being logged.
      Dim Myobject As I = CType(Activator.CreateInstance(GetType(I)), I)

      Try
         Dim Properties As PropertyInfo() = GetType(I).GetProperties()
         For Each objProp In Properties
            Dim columnName As String = columnsName.Find(Function(name) name = objProp.Name)

            If Not String.IsNullOrEmpty(columnName) Then
               Dim I_value As Object = row(columnName)
               ' A DBNull cell leaves the property at the value the constructor gave it.
               If Not IsDBNull(I_value) Then
                  ' For Nullable(Of T) properties the cell is converted to T. For example, a
                  ' Decimal 12.5 going to an Integer? property becomes Int32 12, because
                  ' Convert.ChangeType rounds half to even.
                  If (Nullable.GetUnderlyingType(objProp.PropertyType) IsNot Nothing) Then
                     objProp.SetValue(Myobject, Convert.ChangeType(I_value, Type.GetType(Nullable.GetUnderlyingType(objProp.PropertyType).ToString)), Nothing)
                  Else
                     objProp.SetValue(Myobject, Convert.ChangeType(I_value, Type.GetType(objProp.PropertyType.ToString)), Nothing)
                  End If
               End If
            End If
         Next
         Return Myobject
      Catch ex As Exception
         ' A failed conversion is logged. The object comes back with only the properties set
         ' before the failing one.
         WriteErrorLog("GetObject_DataTable_To_ListOfT_v2 - " & ex.Message)
         Return Myobject
      End Try
   End Function

   Function DataTable_To_ListOf_v3(Of I As Class)(ByVal dt As DataTable) As List(Of I)
      Dim LDatos As New List(Of I)
      Try
         'DataTable a JSON
         Dim json As Object = JsonConvert.SerializeObject(dt, Vars.JSONDecimalSettings)

         'JSON a Lista
         LDatos = JsonConvert.DeserializeObject(Of List(Of I))(json)
      Catch ex As Exception
         ' On any failure the list created above is returned empty, not Nothing.
         WriteErrorLog("DataTable_To_ListOf_v3 - " & ex.Message)
      End Try
      Return LDatos
   End Function

#Region "Sucursales"
   ''' <summary>
   ''' Gets the locations and branches for local SQLite
   ''' </summary>
   ''' <param name="client">Client key to filter</param>
   ''' <returns>DataTable</returns>
   Public Function GetLocSQLite(ByVal client As String) As DataTable
      Dim data As New DataTable
      Try
         ' CInt throws on a non-numeric client key; the Catch logs it and an empty table is
         ' returned.
         Vars.strSQLQuery = "SELECT id, cliente, localizacion, sucursal, descripcion FROM pdvLocSuc WHERE cliente = '" & CInt(client) & "' ORDER BY localizacion"
         Using connection As New SQLite.SQLiteConnection(Vars.mStrSQLiteDataDBConnString)
            Dim adapter As New SQLite.SQLiteDataAdapter(Vars.strSQLQuery, connection)
            adapter.Fill(data)
         End Using

         ' BuildIndex receives column 2, localizacion. When the query returns no rows, the index
         ' left by the previous call stays in Vars.idxSQLiteLoc.
         If data.Rows.Count > 0 Then
            Vars.idxSQLiteLoc = BuildIndex(data, 2)
         End If
      Catch ex As Exception
         WriteErrorLog("GetLocSucSQLite " & ex.Message)
      End Try
      Return data
   End Function
   ''' <summary>
   ''' Saves client branch response to SQLite database
   ''' </summary>
   ''' <param name="dt">Data table with branches</param>
   ''' <param name="cliente">Client key</param>
   ''' <returns>Boolean</returns>
   Public Function SaveSQLiteLocSuc(ByVal dt As DataTable, ByVal cliente As Integer) As Boolean
      ' The client's branch catalog is replaced: every existing row for the client is deleted,
      ' then each row of dt is inserted.
      Dim mryBol As Boolean = False
      Try
         'Limpia el catalogo del cliente 
         Vars.strSQLQuery = "DELETE FROM pdvLocSuc WHERE cliente = @cliente"
         Using mConn As New SQLite.SQLiteConnection(Vars.mStrSQLiteDataDBConnString)
            Using mCmd As New SQLite.SQLiteCommand(Vars.strSQLQuery, mConn)
               mConn.Open()
               mCmd.CommandType = CommandType.Text
               mCmd.Parameters.Add("@cliente", DbType.Int32)
               mCmd.Parameters("@cliente").Value = cliente
               mCmd.ExecuteNonQuery()
               mCmd.Parameters.Clear()
               mConn.Close()
            End Using
         End Using
      Catch ex As Exception
         WriteErrorLog("SaveSQLiteLocSuc Del " & ex.Message)
         MsgBox("Error grabando sucursales - " & ex.Message)
         ' If the delete fails, nothing is inserted and the old catalog stays in place.
         Return False
      End Try

      ' The result is True only if at least one row was stored and no row failed. With rows A, B
      ' and C where B fails, mryBol ends True after C but anyRowFailed makes the result False. An
      ' empty dt returns False even though the delete ran.
      Dim anyRowFailed As Boolean = False
      For Each dr As DataRow In dt.Rows
         Dim idx As Integer
         Dim desc As String
         Dim suc As Integer
         Dim sqlQuery As String

         Try
            ' No column list is given, so the values must follow the table's column order exactly;
            ' the first column receives NULL.
            sqlQuery = "INSERT OR REPLACE INTO pdvLocSuc VALUES (NULL, @cliente, @localizacion, @sucursal, @descripcion)"

            ' CInt and CStr throw on a DBNull or non-numeric cell; that row is logged and skipped,
            ' and the loop goes on.
            idx = CInt(dr("localizacion"))
            desc = CStr(dr("descripcion"))
            suc = CInt(dr("sucursal"))

            ' Each row uses its own connection with no transaction, so rows written before a
            ' failing row remain stored.
            Using myConn As New SQLite.SQLiteConnection(Vars.mStrSQLiteDataDBConnString)
               Using myCmd As New SQLite.SQLiteCommand(sqlQuery, myConn)
                  myConn.Open()
                  myCmd.CommandType = CommandType.Text
                  myCmd.Parameters.Add("@cliente", DbType.Int32)
                  myCmd.Parameters("@cliente").Value = cliente
                  myCmd.Parameters.Add("@localizacion", DbType.Int32)
                  myCmd.Parameters("@localizacion").Value = idx
                  myCmd.Parameters.Add("@sucursal", DbType.Int32)
                  myCmd.Parameters("@sucursal").Value = suc
                  myCmd.Parameters.Add("@descripcion", DbType.String)
                  myCmd.Parameters("@descripcion").Value = desc
                  myCmd.ExecuteNonQuery()
                  myCmd.Parameters.Clear()
                  myConn.Close()

                  ' mryBol is overwritten per row; anyRowFailed records any earlier failure.
                  mryBol = True
               End Using
            End Using
         Catch ex As Exception
            mryBol = False
            anyRowFailed = True
            WriteErrorLog("SaveSQLiteLocSuc " & ex.Message)
         End Try
      Next

      Return mryBol AndAlso Not anyRowFailed
   End Function
   ''' <summary>
   ''' Saves client location response to SQLite database
   ''' </summary>
   ''' <param name="dt">Data table with location</param>
   ''' <param name="cliente">Client key</param>
   ''' <returns>Boolean</returns>
   Public Function SaveSQLiteLocOld(ByVal dt As DataTable, ByVal cliente As Integer) As Boolean
      ' The result is True only when every row was stored. An empty dt returns False.
      Dim mryBol As Boolean = False
      Dim anyRowFailed As Boolean = False
      For Each dr As DataRow In dt.Rows
         Dim idx As Integer
         Dim desc As String
         Dim sqlQuery As String

         Try
            sqlQuery = "
     IF EXISTS ( SELECT cliente, localizacion, descripcion FROM pdvloc WHERE cliente = @cliente, localizacion = @localizacion )
       BEGIN
         UPDATE pdvloc SET descripcion = @descripcion WHERE cliente = @cliente, localizacion = @localizacion;
         SELECT 1;
       END
     ELSE
       BEGIN
         INSERT INTO pdvloc (cliente, localizacion, descripcion) VALUES (@cliente, @localizacion, @descripcion);
         SELECT 0;
       END"

            ' The location row is written positionally: NULL first, then client, location key and
            ' description.
            sqlQuery = "INSERT OR REPLACE INTO pdvLoc VALUES (NULL, @cliente, @localizacion, @descripcion)"

            ' The source table must have PdvLoc_Cve and PdvLoc_Des columns; a missing column
            ' throws inside this row's Try and counts as a failed row.
            idx = CInt(dr("PdvLoc_Cve"))
            desc = CStr(dr("PdvLoc_Des"))

            Using myConn As New SQLite.SQLiteConnection(Vars.mStrSQLiteDataDBConnString)
               Using myCmd As New SQLite.SQLiteCommand(sqlQuery, myConn)
                  myConn.Open()
                  myCmd.CommandType = CommandType.Text
                  myCmd.Parameters.Add("@cliente", DbType.Int32)
                  myCmd.Parameters("@cliente").Value = cliente
                  myCmd.Parameters.Add("@localizacion", DbType.Int32)
                  myCmd.Parameters("@localizacion").Value = idx
                  myCmd.Parameters.Add("@descripcion", DbType.String)
                  myCmd.Parameters("@descripcion").Value = desc
                  myCmd.ExecuteNonQuery()
                  myCmd.Parameters.Clear()
                  myConn.Close()

                  mryBol = True
               End Using
            End Using
         Catch ex As Exception
            mryBol = False
            anyRowFailed = True
            WriteErrorLog("SaveSQLiteLoc " & ex.Message)
         End Try
      Next

      Return mryBol AndAlso Not anyRowFailed
   End Function
   ''' <summary>
   ''' Deletes a location for a client from SQLite database
   ''' </summary>
   ''' <param name="cliente">Client key</param>
   ''' <param name="sucursal">Location key</param>
   ''' <returns>Boolean</returns>
   Public Function DeleteSQLiteLocSuc(ByVal cliente As Integer, ByVal sucursal As Integer) As Boolean
      ' Removes only the rows that match both the client and the branch key.
      Dim mryBol As Boolean = False

      Try

         'Limpia el catalogo del cliente 
         Vars.strSQLQuery = "DELETE FROM pdvLocSuc WHERE cliente = @cliente AND sucursal = @sucursal"

         Using myConn As New SQLite.SQLiteConnection(Vars.mStrSQLiteDataDBConnString)
            Using myCmd As New SQLite.SQLiteCommand(Vars.strSQLQuery, myConn)
               myConn.Open()
               myCmd.CommandType = CommandType.Text
               myCmd.Parameters.Add("@cliente", DbType.Int32)
               myCmd.Parameters("@cliente").Value = cliente
               myCmd.Parameters.Add("@sucursal", DbType.Int32)
               myCmd.Parameters("@sucursal").Value = sucursal
               myCmd.ExecuteNonQuery()
               myCmd.Parameters.Clear()
               myConn.Close()

               ' True means the statement ran, even if no row matched, because the affected-row
               ' count is ignored.
               mryBol = True
            End Using
         End Using
      Catch ex As Exception
         mryBol = False
         WriteErrorLog("DeleteSQLiteLocSuc " & ex.Message)
      End Try

      Return mryBol
   End Function
   ''' <summary>
   ''' Deletes a location for a client from lite
   ''' </summary>
   ''' <param name="cliente"> Client key</param>
   ''' <returns>True or false</returns>
   Public Function DeleteSQLiteLoc(ByVal cliente As Integer) As Boolean
      ' Borra location anterior que corresponde a las sucursales, para reescribirlo
      Dim mryBol As Boolean = False

      Try
         ' Deletes every pdvLoc row for the client and leaves pdvLocSuc untouched.
         Vars.strSQLQuery = "DELETE FROM pdvLoc WHERE cliente = @cliente"

         Using myConn As New SQLite.SQLiteConnection(Vars.mStrSQLiteDataDBConnString)
            Using myCmd As New SQLite.SQLiteCommand(Vars.strSQLQuery, myConn)
               myConn.Open()
               myCmd.CommandType = CommandType.Text
               myCmd.Parameters.Add("@cliente", DbType.Int32)
               myCmd.Parameters("@cliente").Value = cliente
               myCmd.ExecuteNonQuery()
               myCmd.Parameters.Clear()
               myConn.Close()

               mryBol = True
            End Using
         End Using
      Catch ex As Exception
         mryBol = False
         WriteErrorLog("DeleteSQLiteLoc " & ex.Message)
      End Try

      Return mryBol
   End Function
#End Region

#Region "Preferences"
   ''' <summary>
   ''' This and the next two setters each update one column of the settings row whose suc is 0. The
   ''' value is stored as given, with no range check.
   ''' </summary>
   Function SetBolShowLocationReports(ByVal st As Integer) As Boolean
      'grabar el dato recibido
      Try

         Using myConn As New SQLite.SQLiteConnection(Vars.mStrSQLiteDataDBConnString)
            Using myCmd As New SQLite.SQLiteCommand("UPDATE WebAPI_Pdv_Prm SET bolShowLocReports = @bolShowLocReports WHERE suc = @Cve;", myConn)
               myCmd.CommandType = CommandType.Text
               myCmd.Parameters.Add("@Cve", DbType.Int32)
               myCmd.Parameters("@Cve").Value = 0
               myCmd.Parameters.Add("@bolShowLocReports", DbType.Int32)
               myCmd.Parameters("@bolShowLocReports").Value = st
               myConn.Open()
               myCmd.ExecuteNonQuery()
               myConn.Close()
            End Using
         End Using

         ' Returns True even when no suc = 0 row exists, because an UPDATE that matches nothing
         ' raises no error.
         Return True
      Catch ex As Exception
         WriteErrorLog("SetBolShowLocationReports - " & ex.Message)
         Return False
      End Try
   End Function
   Function SetBolLocationReports(ByVal st As Integer) As Boolean
      'grabar el dato recibido
      Try

         Using myConn As New SQLite.SQLiteConnection(Vars.mStrSQLiteDataDBConnString)
            Using myCmd As New SQLite.SQLiteCommand("UPDATE WebAPI_Pdv_Prm SET bolLocReports = @bolLocReports WHERE suc = @Cve;", myConn)
               myCmd.CommandType = CommandType.Text
               myCmd.Parameters.Add("@Cve", DbType.Int32)
               myCmd.Parameters("@Cve").Value = 0
               myCmd.Parameters.Add("@bolLocReports", DbType.Int32)
               myCmd.Parameters("@bolLocReports").Value = st
               myConn.Open()
               myCmd.ExecuteNonQuery()
               myConn.Close()
            End Using
         End Using

         Return True
      Catch ex As Exception
         WriteErrorLog("SetBolLocationReports - " & ex.Message)
         Return False
      End Try
   End Function
   ''' <summary>
   ''' Same single-row update pattern as above, applied to bolLocSuc00.
   ''' </summary>
   Function SetBolLocSuc00(ByVal st As Integer) As Boolean
      'grabar el dato recibido
      Try

         Using myConn As New SQLite.SQLiteConnection(Vars.mStrSQLiteDataDBConnString)
            Using myCmd As New SQLite.SQLiteCommand("UPDATE WebAPI_Pdv_Prm SET bolLocSuc00 = @bolLocSuc00 WHERE suc = @Cve;", myConn)
               myCmd.CommandType = CommandType.Text
               myCmd.Parameters.Add("@Cve", DbType.Int32)
               myCmd.Parameters("@Cve").Value = 0
               myCmd.Parameters.Add("@bolLocSuc00", DbType.Int32)
               myCmd.Parameters("@bolLocSuc00").Value = st
               myConn.Open()
               myCmd.ExecuteNonQuery()
               myConn.Close()
            End Using
         End Using

         Return True
      Catch ex As Exception
         WriteErrorLog("SetBolLocSuc00 - " & ex.Message)
         Return False
      End Try
   End Function

#End Region

   ''' <summary>
   ''' Gets the digits only of the string that came as parameter
   ''' </summary>
   ''' <param name="input">String to clean up digits</param>
   ''' <returns></returns>
   Function GetDigits(ByVal input As String) As String
      ' Char.IsDigit accepts any Unicode decimal digit, not only 0 to 9. For example, "(55) 12-34"
      ' gives "551234". A Nothing input throws from Where.
      Dim clean = input
      Return New String(clean.Where(Function(c) Char.IsDigit(c)).ToArray)
   End Function

#Region "Generar reportes"
   ''' <summary>
   ''' Gets data for saved/changing values thable to determine last sales and year for reports
   ''' </summary>
   ''' <param name="client">Client key to filter</param>
   ''' <param name="suc">Location key to filter</param>
   ''' <returns>Data table with results</returns>
   Function QueryGenerateReportsData(client As Integer, suc As Integer) As DataTable
      ' Returns every column of the report row for one client and branch. If no row exists the
      ' table comes back with no rows, and on error it comes back empty after a message box is
      ' shown.
      Dim data As New DataTable
      Try
         Dim clientKey As Integer
         ' The Integer arguments are turned into strings and parsed back, so both keys end up
         ' equal to the values passed in.
         Integer.TryParse(client, clientKey)
         Dim sucKey As Integer
         Integer.TryParse(suc, sucKey)

         ' Both keys are Integers, so the formatted SQL holds only numeric literals.
         Dim sqlQuery As String = String.Format("SELECT * FROM repsData WHERE client = {0} AND suc = {1}", clientKey, sucKey)

         Using connection As New SQLite.SQLiteConnection(Vars.mStrSQLiteDataDBConnString)
            Dim adapter As New SQLite.SQLiteDataAdapter(sqlQuery, connection)
            adapter.Fill(data)
         End Using

      Catch ex As Exception
         MsgBox(ex.Message)
      End Try
      Return data
   End Function
   ''' <summary>
   ''' Saves datetime and year for report day for last sale on a client
   ''' </summary>
   ''' <param name="client">Client key</param>
   ''' <param name="suc">Location key</param>
   ''' <param name="salesdate">Date of last sale of the client</param>
   ''' <param name="salesyear">Year of the sale</param>
   ''' <returns>True or false if save is sucessful</returns>
   Public Function SaveGenerateReportsData(ByVal client As Integer, ByVal suc As Integer, ByVal salesdate As DateTime, ByVal salesyear As String) As Boolean
      Dim sqlQuery As String = "INSERT OR REPLACE INTO repsData VALUES (NULL, @client, @suc, @lastSalesDate, @lastSalesYear)"
      ' This upsert needs a unique constraint on (client, suc). On a conflict it updates only the
      ' date and year, so the existing row keeps its other columns.
      sqlQuery = "
INSERT INTO repsData (client, suc, lastSalesDate, lastSalesYear) VALUES (@client, @suc, @lastSalesDate, @lastSalesYear)
ON CONFLICT(client, suc) DO UPDATE
SET lastSalesDate = excluded.lastSalesDate, lastSalesYear = excluded.lastSalesYear;"
      Try
         Using myConn As New SQLite.SQLiteConnection(Vars.mStrSQLiteDataDBConnString)
            Using myCmd As New SQLite.SQLiteCommand(sqlQuery, myConn)
               myCmd.CommandType = CommandType.Text
               myCmd.Parameters.Add("@client", DbType.Int32)
               myCmd.Parameters("@client").Value = client
               myCmd.Parameters.Add("@suc", DbType.Int32)
               myCmd.Parameters("@suc").Value = suc
               ' The parameter is typed DbType.Date, and the value is stored the way the SQLite
               ' provider writes that type.
               myCmd.Parameters.Add("@lastSalesDate", DbType.Date)
               myCmd.Parameters("@lastSalesDate").Value = salesdate
               myCmd.Parameters.Add("@lastSalesYear", DbType.String)
               myCmd.Parameters("@lastSalesYear").Value = salesyear
               myConn.Open()
               myCmd.ExecuteNonQuery()
               myConn.Close()
            End Using
         End Using
         Return True
      Catch ex As Exception
         ' The failure is shown to the user rather than written to the error log, unlike the other
         ' savers here.
         MsgBox(ex.Message)
         Return False
      End Try
   End Function
#End Region

   Function UrlIsValid(ByVal url As String) As Boolean
      Dim valid As Boolean = True

      Return valid
   End Function


   Function GetTimesRunning() As Integer
      ' The function's return value starts as the in-memory count, so a failed query or a missing
      ' suc = 0 row returns Vars.mIntTimesRunning unchanged.
      GetTimesRunning = Vars.mIntTimesRunning
      Try

         Vars.strSQLQuery = "SELECT timesRunning FROM WebAPI_Pdv_Prm WHERE suc = 0"
         Using myConn As New SQLite.SQLiteConnection(Vars.mStrSQLiteDataDBConnString)
            Using myCmd As New SQLite.SQLiteCommand(Vars.strSQLQuery, myConn)
               myConn.Open()
               Using rrd As SQLite.SQLiteDataReader = myCmd.ExecuteReader()
                  If rrd.HasRows Then
                     ' If several rows match, the value from the last row read is the one
                     ' returned.
                     Do While rrd.Read()
                        ' Read through the dataReaderExtensions helper, which is called with the
                        ' column name and the argument 1.
                        GetTimesRunning = dataReaderExtensions.ReadNullAsZeroInteger(rrd, "timesRunning", 1)
                     Loop
                  End If
               End Using
            End Using
         End Using
      Catch ex As Exception
         WriteErrorLog("GetTimesRunning - " & ex.Message)
      End Try
   End Function

   ''' <summary>
   ''' Writes the run count to the suc = 0 settings row; the in-memory Vars.mIntTimesRunning is not
   ''' touched here.
   ''' </summary>
   Function SetTimesRunning(ByVal times As Integer) As Boolean
      'grabar el dato recibido
      Try

         Using myConn As New SQLite.SQLiteConnection(Vars.mStrSQLiteDataDBConnString)
            Using myCmd As New SQLite.SQLiteCommand("UPDATE WebAPI_Pdv_Prm SET timesRunning = @timerRunning WHERE suc = @Cve;", myConn)
               myCmd.CommandType = CommandType.Text
               myCmd.Parameters.Add("@Cve", DbType.Int32)
               myCmd.Parameters("@Cve").Value = 0
               myCmd.Parameters.Add("@timerRunning", DbType.Int32)
               myCmd.Parameters("@timerRunning").Value = times
               myConn.Open()
               myCmd.ExecuteNonQuery()
               myConn.Close()
            End Using
         End Using

         ' True only means the statement ran without error, not that a row was changed.
         Return True
      Catch ex As Exception
         WriteErrorLog("SetTimesRunning - " & ex.Message)
         Return False
      End Try
   End Function

   ''' <summary>
   ''' Stores the interval as given in the suc = 0 row. It does not change any timer that is already
   ''' running.
   ''' </summary>
   Function SetTaskInterval(ByVal interval As Integer) As Boolean
      'grabar el dato recibido
      Try
         Using myConn As New SQLite.SQLiteConnection(Vars.mStrSQLiteDataDBConnString)
            Using myCmd As New SQLite.SQLiteCommand("UPDATE WebAPI_Pdv_Prm SET taskInterval = @taskInterval WHERE suc = @Cve;", myConn)
               myCmd.CommandType = CommandType.Text
               myCmd.Parameters.Add("@Cve", DbType.Int32)
               myCmd.Parameters("@Cve").Value = 0
               myCmd.Parameters.Add("@taskInterval", DbType.Int32)
               myCmd.Parameters("@taskInterval").Value = interval
               myConn.Open()
               myCmd.ExecuteNonQuery()
               myConn.Close()
            End Using
         End Using

         Return True
      Catch ex As Exception
         WriteErrorLog("SetTaskInterval - " & ex.Message)
         Return False
      End Try
   End Function

End Module
