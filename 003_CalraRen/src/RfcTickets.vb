' Looks up point-of-sale tickets and reports whether each one can still be invoiced. TicketSearch
' splits a ticket code into branch, folio, date and check digit and applies date-window rules. It
' then finds the branch's sales server through Leer_SvrVtas and reads the header, items, discounts
' and payments from that server's BDWeb database. Last, it calls ValidarNota to see whether a type
' "F" invoice already exists and, if so, loads its PDF and XML as Base64. AllTicketSearch and
' AllTicketSearchTxt list WebCta rows as objects or as text, and the Get* wrappers store request
' details, run a search, read back mDllStatus and mDllMsg, and record the call with AddToCardex.
' Option Compare Text makes the string comparisons and Like in this file case-insensitive.
Option Compare Text
Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Serialization
Imports System.Net.Http
Imports System.Threading.Tasks
Imports CalraRen.SubsFunc
Imports CalraRen.SubsFunc_Generic
Imports System.ServiceModel.Channels
Imports System.ComponentModel.DataAnnotations
Imports System.Xml.Serialization
Imports System.IO
Public Class RfcTickets


    ''' <summary>
    ''' Connection and adapter used only by Leer_SvrVtas to read the branch table; the connection is
    ''' given its string and opened again on each call.
    ''' </summary>
    Private ReadOnly cnnBDRFC As New System.Data.SqlClient.SqlConnection
    Private ReadOnly dapClientes As New System.Data.SqlClient.SqlDataAdapter
    Private cmdClientes As New System.Data.SqlClient.SqlCommand
    Private darClientes As SqlClient.SqlDataReader
    Private strClientes As String
    Private strBDRFC As String
    ''' <summary>
    ''' Set to True by ValidarNota when its lookup throws and reset at the start of every
    ''' ValidarNota call; TicketSearch reads it right after awaiting ValidarNota.
    ''' </summary>
    Private mBolErrorNota As Boolean


    ''' <summary>
    ''' Turns punctuation and path characters into spaces so a name can go into a file name. Double
    ''' spaces are collapsed in a single pass that runs before hyphens are replaced, so some runs
    ''' survive: "Alfa, S.A." becomes "Alfa S A " while "X - Y" becomes "X   Y" with three spaces.
    ''' ValidarNota builds the expected PDF and XML names with it, so any change here changes which
    ''' files are found.
    ''' </summary>
    Public Function Elimina_caracteres(strF) As String
        strF = Replace(strF, ".", " ")
        strF = Replace(strF, ",", " ")
        strF = Replace(strF, "'", " ")
        strF = Replace(strF, "\", " ")
        strF = Replace(strF, "/", " ")
        strF = Replace(strF, ":", " ")
        strF = Replace(strF, "*", " ")
        strF = Replace(strF, "?", " ")
        strF = Replace(strF, "<", " ")
        strF = Replace(strF, ">", " ")
        strF = Replace(strF, "|", " ")
        strF = Replace(strF, Chr(34), " ")
        strF = Replace(strF, "  ", " ")
        strF = Replace(strF, "-", " ")

        Return strF
    End Function

    ''' <summary>
    ''' Reads the RfcSuc row whose RfcSuc_Cve equals mSuc from the yearly BDRfc database. It takes
    ''' the branch name from column 1 and the sales server address from column 2, and builds
    ''' mStrBDWebConn for the BDWeb catalog on that server. When no row matches, mExisteRfc stays
    ''' False and mStrBDWebConn keeps whatever value it had. Errors are logged and set
    ''' mBolProcessError instead of propagating.
    ''' </summary>
    Private Sub Leer_SvrVtas()

        ' The connection string depends on the current year, so it is rebuilt on every call.
        Asignar_ConexionBD()

        Try
            mExisteRfc = False

            cnnBDRFC.ConnectionString = mstrCnnBDRFC
            cnnBDRFC.Open()
            strClientes = "SELECT * FROM RfcSuc WHERE RfcSuc_Cve = @suc"
            cmdClientes = New SqlClient.SqlCommand(strClientes, cnnBDRFC)
            cmdClientes.Parameters.AddWithValue("@suc", mSuc)
            dapClientes.SelectCommand = New SqlClient.SqlCommand(strClientes, cnnBDRFC)
            dapClientes.SelectCommand.Parameters.AddWithValue("@suc", mSuc)
            darClientes = cmdClientes.ExecuteReader

            ' Only the first matching row is used; the Exit Sub below still passes through
            ' Finally, which closes the reader and the connection.
            If darClientes.HasRows Then
                If darClientes.Read Then
                    Try
                        mNomSuc = darClientes.ReadStringOrEmpty(1).Trim
                    Catch ex As Exception
                        mNomSuc = ""
                    End Try
                    Try
                        mPathSvrVta = darClientes.ReadStringOrEmpty(2).Trim
                    Catch ex As Exception
                        mPathSvrVta = ""
                    End Try

                    mExisteRfc = True 'Se encontro la sucursal con el nombre del servidor de ventas...
                    ' This BDWeb connection is where TicketSearch and both list searches read
                    ' WebCta and the vwCdx, vwDsc and vwPag views. POOLING=FALSE makes each Open
                    ' create a new physical connection.
                    mStrBDWebConn = "Data Source=" & mPathSvrVta & ";User ID=sa;Password=" & mstrPswSql & ";Initial Catalog=BDWeb;POOLING=FALSE;Connection Timeout=" & CStr(mIntSQLTimeOut)
                    Exit Sub
                End If
            End If

        Catch ex As Exception

            mDllMsg = ex.Message.ToString
            WriteErrorLog(mDllMsg)
            mBolProcessError = True

        Finally
            dapClientes.Dispose()
            If darClientes IsNot Nothing Then darClientes.Close()
            cnnBDRFC.Close()

        End Try

    End Sub

    ''' <summary>
    ''' Names the invoicing database after the license key and the current year. For example,
    ''' license "ABC" gives "BDRfc_ABC_" followed by the four-digit year, so calls made in a new
    ''' year connect to a different database.
    ''' </summary>
    Private Sub Asignar_ConexionBD()
        modAno = CStr(Today.Year)
        strBDRFC = "BDRfc_" & modClaveLicencia & "_" & modAno
        mstrCnnBDRFC = "Data Source=" & mstrSvrSql & ";User ID=sa;Password=" & mstrPswSql & ";Initial Catalog=" & strBDRFC & ";POOLING=FALSE;Connection Timeout=" & CStr(mIntSQLTimeOut)
    End Sub


    ''' <summary>
    ''' Returns WebCta rows as text lines. count goes through CInt inside the Try, so a non-numeric
    ''' value lands in the Catch and the exception message is returned with mDllStatus "500".
    ''' Configuration or parameter failures also return their message as the text, in place of
    ''' ticket lines.
    ''' </summary>
    Public Async Function AllTicketSearchTxt(count As String) As Task(Of String)

        Dim readerSucursales As New DataTable

        If Not Await SubsFunc_Generic.ReadCFGJSONFile() Then
            mDllStatus = "500"
            mDllMsg = "Error leyendo configuracion"
            WriteErrorLog(mDllMsg)
            Return mDllMsg
        End If

        If Not SubsFunc.ReadRfcParametros Then
            mDllStatus = "500"
            mDllMsg = "Error leyendo parametros de facturacion."
            WriteErrorLog(mDllMsg)
            Return mDllMsg
        End If

        Try
            ' CInt turns count into an integer before it is put into the SQL text. TOP has no
            ' ORDER BY, so the rows come back in whatever order the server yields.
            strSQLQuery = "SELECT TOP " & CInt(count).ToString & " * FROM WebCta"
            Using cnnODBC As New Data.SqlClient.SqlConnection(mStrBDWebConn)

                Using cmdODBC As New System.Data.SqlClient.SqlCommand(strSQLQuery, cnnODBC)
                    cmdODBC.CommandType = System.Data.CommandType.Text
                    Using dapODBC As New SqlClient.SqlDataAdapter(cmdODBC)
                        Await Task.Run(Function() dapODBC.Fill(readerSucursales))
                    End Using
                End Using
            End Using

            'Iterate the DataTable rows to populate a list with the data
            Dim ticketList As New List(Of String)


            For Each row In readerSucursales.Rows
                Dim folio As String = String.Empty
                Dim fecha As String = String.Empty
                Dim folioFecha As String = String.Empty
                Dim sub1 As String = String.Empty
                Dim descuento As String = String.Empty
                Dim neto As String = String.Empty
                Dim iva As String = String.Empty
                Dim total As String = String.Empty
                Dim caja As String = String.Empty
                Dim propina As String = String.Empty


                Try
                    ' Columns are read by position: 0 is caja, 1 the folio, 2 the date, and 3 to 8
                    ' the amounts. Amounts are right-aligned to 12 characters, and caja is
                    ' zero-padded to 5, so 7 becomes "00007".
                    folio = row(1).trim
                    fecha = CDate(row(2)).ToString("MMddyy").Trim
                    ' folioFecha holds only the check digit; placed after folio and the MMddyy
                    ' date, it completes the 13-character ticket code that TicketSearch accepts.
                    folioFecha = CStr(Rfc_Facturar.ChecksumEAN13(folio & fecha))
                    sub1 = CStr(row(3).ToString.PadLeft(12, " "))
                    descuento = CStr(row(4).ToString.PadLeft(12, " "))
                    neto = CStr(row(5).ToString.PadLeft(12, " "))
                    iva = CStr(row(6).ToString.PadLeft(12, " "))
                    total = CStr(row(7).ToString.PadLeft(12, " "))
                    propina = CStr(row(8).ToString.PadLeft(12, " "))
                    caja = CStr(row(0).ToString.PadLeft(5, "0"))


                Catch ex As Exception
                    ticketList.Add(folio & fecha & folioFecha & "  Error!!")
                End Try
                ticketList.Add(folio & fecha & folioFecha & " " & sub1 & " " & descuento & " " & neto & " " & iva & " " & total & "   " & propina & "   " & caja)
            Next

            ' Lines are joined with CRLF; a table with no rows yields an empty string.
            Return String.Join(vbCrLf, ticketList.ToArray)

        Catch ex As Exception
            mDllMsg = ex.Message
            mDllStatus = "500"
            Return mDllMsg
        End Try
    End Function


    ''' <summary>
    ''' Builds TicketInfoMin objects from WebCta, fetching the whole table and stopping once count
    ''' rows have been visited. Cont counts every row, including those that fail conversion and are
    ''' dropped by the empty Catch. With count = 10 and two bad rows among the first ten, eight
    ''' tickets come back. A count of 0 or less still visits one row, because Cont reaches 1 before
    ''' the first comparison.
    ''' </summary>
    Public Async Function AllTicketSearch(count As Integer) As Task(Of AllTicketsResponse)

        Dim readerSucursales As New DataTable
        Dim listaSucursales As New List(Of TicketInfoMin)
        Dim response As New AllTicketsResponse With {
            .status = "200",
            .msg = "200"
        }

        ' On these early returns response still says status "200". GetAllTickets copies mDllStatus
        ' and mDllMsg over status and msg, so callers going through it see "500".
        If Not Await SubsFunc_Generic.ReadCFGJSONFile() Then
            mDllStatus = "500"
            mDllMsg = "Error leyendo configuracion"
            WriteErrorLog(mDllMsg)
            Return response
        End If

        If Not SubsFunc.ReadRfcParametros Then
            mDllStatus = "500"
            mDllMsg = "Error leyendo parametros de facturacion."
            WriteErrorLog(mDllMsg)
            Return response
        End If

        Try
            strSQLQuery = "SELECT * FROM WebCta"
            Using cnnODBC As New Data.SqlClient.SqlConnection(mStrBDWebConn)

                Using cmdODBC As New System.Data.SqlClient.SqlCommand(strSQLQuery, cnnODBC)
                    cmdODBC.CommandType = System.Data.CommandType.Text
                    Using dapODBC As New SqlClient.SqlDataAdapter(cmdODBC)
                        Await Task.Run(Function() dapODBC.Fill(readerSucursales))
                    End Using
                End Using
            End Using

            'Iterate the DataTable rows to populate a list with the data
            Dim Cont As Integer = 0
            For Each row In readerSucursales.Rows
                Try

                    ' CDate on column 2 and CDec on columns 3 to 8 throw on DBNull or non-numeric
                    ' values, which leaves the row out.
                    Dim folio As String = row(1).ToString.Trim
                    Dim fecha As DateTime = CDate(row(2))
                    Dim fechaTkt As String = fecha.ToString("MMddyy").Trim
                    Dim ter As New TicketInfoMin With {
                    .Folio = folio,
                    .Fecha = fechaTkt,
                    .Ticket = folio & fechaTkt & Rfc_Facturar.ChecksumEAN13(folio & fechaTkt),
                    .SubTotal = CDec(row(3)),
                    .Descuento = CDec(row(4)),
                    .Neto = CDec(row(5)),
                    .Iva = CDec(row(6)),
                    .Total = CDec(row(7)),
                    .Propina = CDec(row(8))
                }

                    response.Tickets.Add(ter)
                Catch ex As Exception

                End Try
                Cont += 1
                If Cont >= count Then
                    Exit For
                End If
            Next
            mDllStatus = "200"
            mDllMsg = "Ok."
            response.status = "200"
            ' count is the number of tickets actually added, which can be lower than the count
            ' argument.
            response.count = response.Tickets.Count
            response.msg = "Ok"

        Catch ex As Exception
            response.status = "500"
            response.count = 0
            response.msg = ex.Message
            mDllMsg = ex.Message
            mDllStatus = "500"
        End Try
        Return response

    End Function

    ''' <summary>
    ''' Validates a ticket code and gathers everything needed to show or invoice it. The code must
    ''' be 13 characters (folio, MMddyy date, check digit) or 16 (a three-digit branch first); a
    ''' 13-character code is treated as branch "000". Each failed rule sets mDllStatus and mDllMsg,
    ''' logs and returns early with status False. Read failures also set success to False. On
    ''' success the response carries the amounts and tables, and factura tells whether an invoice
    ''' already exists.
    ''' </summary>
    Public Async Function TicketSearch(stTicket As String) As Task(Of RfcTicketResponse)

        Dim strTotal As String = CStr(0)
        Dim lngCta_Credito As Boolean = False
        Dim stTickCaja As String
        Dim dblTotal As Decimal
        Decimal.TryParse(strTotal, dblTotal)

        Dim ticketResponse As New RfcTicketResponse With {
            .nota = stTicket,
            .status = False,
            .success = True,
            .factura = False
        }

        ' These shared values describe a found invoice. Clearing them first keeps the previous
        ' request's invoice data, including the Base64 files, out of this response when
        ' ValidarNota finds none or cannot read the files.
        mStr64Pdf = String.Empty
        mStr64Xml = String.Empty
        mDllRFC = String.Empty
        mDllRazonSocial = String.Empty
        mDllSerie = String.Empty
        mDllUUID = String.Empty
        mDllFolio = String.Empty

        Dim ctReader As SqlClient.SqlDataReader

        If Not Await SubsFunc_Generic.ReadCFGJSONFile() Then
            mDllStatus = "500"
            WriteErrorLog(mDllMsg)
            ticketResponse.code = mDllStatus
            ticketResponse.status = False
            Return ticketResponse
        End If

        ' Copies the license and SQL server from the configuration into the values
        ' Asignar_ConexionBD uses, so they must be set before Leer_SvrVtas runs.
        modClaveLicencia = mStrRfcLic
        mstrSvrSql = mStrRfcSvrSQL
        mstrPswSql = "<SQL_PASSWORD>"

        modAno = CStr(Today.Year)

        If Not Await SubsFunc_Generic.ReadCFGJSONFile() Then
            mDllStatus = "500"
            WriteErrorLog(mDllMsg)
            Return ticketResponse
        End If

        If Not SubsFunc.ReadRfcParametros Then
            mDllStatus = "500"
            mDllMsg = "Error leyendo parametros de facturacion."
            WriteErrorLog(mDllMsg)
            ticketResponse.code = mDllStatus
            ticketResponse.status = False
            Return ticketResponse
        End If

        ' Len of Nothing is 0, so a missing ticket falls into Case Else like any other wrong
        ' length.
        Select Case Len(stTicket)
            Case 13
                stTickCaja = "000" & stTicket
            Case 16
                stTickCaja = stTicket
            Case Else
                mDllStatus = "400"
                mDllMsg = "Número de Ticket no" & ChrW(160) & "valido"
                WriteErrorLog(mDllMsg)
                ticketResponse.code = mDllStatus
                ticketResponse.status = False
                Return ticketResponse
        End Select

        ' For a 13-character ticket T, stTickCaja is "000" & T. Characters 0-2 are the branch, 3-8
        ' the folio, 9-14 the MMddyy date and 15 the check digit.
        mStrSucurTicket = stTickCaja.Substring(0, 3)
        mStrFolioTicket = stTickCaja.Substring(3, 6)
        mStrFechaTicket = stTickCaja.Substring(9, 6)

        ' mSuc is the key Leer_SvrVtas uses to find the branch's server.
        mSuc = mStrSucurTicket
        ' A non-numeric branch is rejected as an invalid ticket.
        If Not Integer.TryParse(mSuc, mintSuc) Then
            mDllStatus = "400"
            mDllMsg = "Número de Ticket no" & ChrW(160) & "valido"
            WriteErrorLog(mDllMsg)
            ticketResponse.code = mDllStatus
            ticketResponse.status = False
            Return ticketResponse
        End If

        ' Se Agrego 30.11.11 Para que funcione con fecha de ticket del 2015 ojo ajustar
        mStrFechaTicket = mStrFechaTicket.Substring(0, 4) & "20" & mStrFechaTicket.Substring(4, 2)

        ' DateSerial rolls an out-of-range month or day over into the next month or year instead
        ' of failing. Non-digit characters are rejected as an invalid ticket.
        If Not mStrFechaTicket Like "########" Then
            mDllStatus = "400"
            mDllMsg = "Número de Ticket no" & ChrW(160) & "valido"
            WriteErrorLog(mDllMsg)
            ticketResponse.code = mDllStatus
            ticketResponse.status = False
            Return ticketResponse
        End If
        mDatFecTkt = DateSerial(CInt(mStrFechaTicket.Substring(4, 4)), CInt(mStrFechaTicket.Substring(0, 2)), CInt(mStrFechaTicket.Substring(2, 2)))

        WriteDebugLog("Datos de la nota " & stTicket & " --> Sucursal: " & mStrSucurTicket & " Folio: " & mStrFolioTicket & " Fecha: " & mDatFecTkt.ToString("yyyy-MM-dd"))

        ' A "1" at position 38 of mVecRfc limits tickets to the current month. Only the MM digits
        ' are compared, not the year. Otherwise the age limit in mintDias applies.
        If mVecRfc.Substring(38, 1) = "1" Then

            If Not Now.Month.ToString.PadLeft(2, "0") = mStrFechaTicket.Substring(0, 2) Then
                mDllStatus = "400"
                mDllMsg = "Solo Tickets del Mes"
                WriteErrorLog(mDllMsg)
                ticketResponse.code = mDllStatus
                Return ticketResponse
            End If
        Else

            ' Counts whole days from the ticket date (at midnight) to now. With mintDias = 30, a
            ' ticket 31 days old is refused, and the message shows the earliest accepted date,
            ' today minus 30 days. With mintDias = 0, tickets from before today are refused.
            If CInt(DateDiff(DateInterval.Day, mDatFecTkt, Now)) > mintDias Then

                ' Date despues de meses... para comparar 
                Dim dtDespuesDeMeses As Date
                dtDespuesDeMeses = DateAdd(DateInterval.Day, -mintDias, Now)

                If mintDias = 0 Then
                    mDllStatus = "400"
                    mDllMsg = "Sólo Tickets de hoy" & dtDespuesDeMeses.Date.ToShortDateString
                    WriteErrorLog(mDllMsg)
                Else
                    mDllStatus = "400"
                    mDllMsg = "Sólo desde " & dtDespuesDeMeses.Date.ToShortDateString
                    WriteErrorLog(mDllMsg)
                End If

                ticketResponse.code = mDllStatus
                Return ticketResponse
            End If
        End If


        Dim intVecTemp As Integer

        ' Aqui se valida Long. Total de ticket validar completo 13 digitos su Checksum
        intVecTemp = Rfc_Facturar.ChecksumEAN13(stTickCaja.Substring(3, 6) & stTickCaja.Substring(9, 6))

        Dim intCveFac As Integer

        ' A non-digit last character is rejected as an invalid ticket.
        If Not Integer.TryParse(stTicket.Substring(stTicket.Length - 1, 1), intCveFac) OrElse Not intVecTemp = intCveFac Then
            mDllStatus = "400"
            mDllMsg = "Número de Ticket no" & ChrW(160) & "valido"
            WriteErrorLog(mDllMsg)
            ticketResponse.status = False
            ticketResponse.code = mDllStatus
            Return ticketResponse
        End If

        ' Points mStrBDWebConn at the branch's sales server; every query below goes to that
        ' server.
        Leer_SvrVtas()
        WriteDebugLog("BDRfc Instancia: " & mstrSvrSql)
        WriteDebugLog("BDWeb Instancia: " & mPathSvrVta)

        Dim lngExisteTkt As Boolean = False
        Dim SqlQuery As String
        ' The ticket is looked up by folio alone; the branch and date from the code take no part
        ' in this query. If several rows share the folio, the Do loop keeps the values of the last
        ' row read.
        SqlQuery = "SELECT * FROM WebCta WHERE WebCta_Fol = @fol"
        Try
            Using connODBC = New Data.SqlClient.SqlConnection(mStrBDWebConn)
                connODBC.Open()
                Dim ccmd As New SqlClient.SqlCommand(SqlQuery, connODBC)
                ccmd.Parameters.AddWithValue("@fol", mStrFolioTicket)
                ctReader = ccmd.ExecuteReader
                If ctReader.HasRows Then
                    Do While ctReader.Read
                        mBNFecha = ctReader.ReadDateTimeOr19000101(2)
                        mBNSuma = ctReader.ReadDecimalOrZero(3)
                        mBNDesc = ctReader.ReadDecimalOrZero(4)
                        mBNSubTotal = ctReader.ReadDecimalOrZero(5)
                        mBNIva = ctReader.ReadDecimalOrZero(6)
                        mBNTotal = ctReader.ReadDecimalOrZero(7)
                        mBNPropinas = ctReader.ReadDecimalOrZero(8)
                    Loop
                    lngExisteTkt = True
                End If
                connODBC.Close()
            End Using
        Catch ex As Exception
            mDllStatus = "500"
            lngExisteTkt = False 'No va a permitir generar una factura en uno de mas...
            ' A read failure is logged and reported as a server error.
            mDllMsg = "Error leyendo ticket..."
            WriteErrorLog(mDllMsg & " -- " & ex.Message)
            ticketResponse.success = False
            ticketResponse.code = mDllStatus
            ticketResponse.status = False
            Return ticketResponse
        End Try

        If Not lngExisteTkt Then
            mDllStatus = "400"
            mDllMsg = "No existe el Ticket"
            WriteErrorLog(mDllMsg)
            ticketResponse.code = mDllStatus
            ticketResponse.status = False
            Return ticketResponse
        End If

        If mBNTotal = 0 Then
            mDllStatus = "400"
            mDllMsg = "Ticket en cero..."
            WriteErrorLog(mDllMsg)
            ticketResponse.code = mDllStatus
            ticketResponse.status = False
            Return ticketResponse
        End If

        ' The item, discount and payment views are each filled on their own connection with the
        ' same folio parameter, with Fill running through Task.Run.
        SqlQuery = "SELECT * FROM vwCdx WHERE aFol = @fol"
        Dim dtArticulos As New DataTable
        Dim dtDescuentos As New DataTable
        Dim dtPagos As New DataTable
        mBNdtArticulos = New DataTable
        Try
            Using connODBC As New Data.SqlClient.SqlConnection(mStrBDWebConn)
                Using cmdODBC As New System.Data.SqlClient.SqlCommand(SqlQuery, connODBC)

                    cmdODBC.CommandType = System.Data.CommandType.Text
                    cmdODBC.Parameters.AddWithValue("@fol", mStrFolioTicket)
                    Using dapODBC As New SqlClient.SqlDataAdapter(cmdODBC)

                        Await Task.Run(Function() dapODBC.Fill(dtArticulos))

                    End Using
                End Using
            End Using
            ' Items are copied into a fixed five-column table, so the response always has these
            ' column names. extension is computed here as quantity times net unit price; for
            ' example, 3 × 12.50 gives 37.50.
            mBNdtArticulos.Columns.Add("descripcion", GetType(String))
            mBNdtArticulos.Columns.Add("cantidad", GetType(Decimal))
            mBNdtArticulos.Columns.Add("unitario", GetType(Decimal))
            mBNdtArticulos.Columns.Add("extension", GetType(Decimal))
            mBNdtArticulos.Columns.Add("grabado", GetType(String))
            For Each Row As DataRow In dtArticulos.Rows
                Dim dr As DataRow = mBNdtArticulos.NewRow()
                dr("descripcion") = Row("aDes").ToString().Trim()

                dr("cantidad") = Row("aCan")
                dr("unitario") = Row("aUniNet")
                dr("extension") = Row("aCan") * Row("aUniNet")
                dr("grabado") = Row("aTabIva")

                mBNdtArticulos.Rows.Add(dr)
            Next

        Catch ex As Exception
            ticketResponse.success = False
            mDllStatus = "500"
            mDllMsg = "Error leyendo articulos..."
            WriteErrorLog(mDllMsg)
            ticketResponse.code = mDllStatus
            ticketResponse.status = False
            Return ticketResponse
        End Try

        ' A ticket with no item rows is refused before discounts and payments are read.
        If mBNdtArticulos.Rows.Count = 0 Then
            mDllStatus = "400"
            mDllMsg = "Cuenta sin Productos..."
            WriteErrorLog(mDllMsg)
            ticketResponse.code = mDllStatus
            ticketResponse.status = False
            Return ticketResponse
        End If


        mBNdtDescuentos = New DataTable
        SqlQuery = "SELECT * FROM vwDsc WHERE aFol = @fol"
        Try
            Using connODBC As New Data.SqlClient.SqlConnection(mStrBDWebConn)
                Using cmdODBC As New System.Data.SqlClient.SqlCommand(SqlQuery, connODBC)

                    cmdODBC.CommandType = System.Data.CommandType.Text
                    cmdODBC.Parameters.AddWithValue("@fol", mStrFolioTicket)
                    Using dapODBC As New SqlClient.SqlDataAdapter(cmdODBC)

                        Await Task.Run(Function() dapODBC.Fill(dtDescuentos))

                    End Using
                End Using
            End Using
            ' Only the description and the aImp amount are kept for each discount row.
            mBNdtDescuentos.Columns.Add("descripcion", GetType(String))
            mBNdtDescuentos.Columns.Add("unitario", GetType(Decimal))
            For Each Row As DataRow In dtDescuentos.Rows
                Dim dr As DataRow = mBNdtDescuentos.NewRow()
                dr("descripcion") = Row("aDes").ToString().Trim()
                dr("unitario") = Row("aImp")

                mBNdtDescuentos.Rows.Add(dr)
            Next

        Catch ex As Exception
            ticketResponse.success = False
            mDllStatus = "500"
            mDllMsg = "Error leyendo descuentos..."
            WriteErrorLog(mDllMsg)
            ticketResponse.code = mDllStatus
            ticketResponse.status = False
            Return ticketResponse
        End Try


        mBNdtPagos = New DataTable
        SqlQuery = "SELECT * FROM vwPag WHERE aFol = @fol"
        Try
            Using connODBC As New Data.SqlClient.SqlConnection(mStrBDWebConn)
                Using cmdODBC As New System.Data.SqlClient.SqlCommand(SqlQuery, connODBC)

                    cmdODBC.CommandType = System.Data.CommandType.Text
                    cmdODBC.Parameters.AddWithValue("@fol", mStrFolioTicket)
                    Using dapODBC As New SqlClient.SqlDataAdapter(cmdODBC)

                        Await Task.Run(Function() dapODBC.Fill(dtPagos))

                    End Using
                End Using
            End Using

            mBNdtPagos.Columns.Add("descripcion", GetType(String))
            mBNdtPagos.Columns.Add("unitario", GetType(Decimal))
            For Each Row As DataRow In dtPagos.Rows
                ' Any payment whose aPlu starts with "93" marks the account as credit. The loop
                ' stops there and the ticket is refused, so the partly filled mBNdtPagos is never
                ' returned.
                If Row("aPlu").ToString.StartsWith("93") Then
                    lngCta_Credito = True
                    Exit For
                End If
                Dim dr As DataRow = mBNdtPagos.NewRow()
                dr("descripcion") = Row("aDes").ToString.Trim
                dr("unitario") = Row("aImp")
                mBNdtPagos.Rows.Add(dr)

            Next

            If lngCta_Credito Then
                mDllStatus = "400"
                mDllMsg = "Cuenta a credito..."
                WriteErrorLog(mDllMsg)
                ticketResponse.code = mDllStatus
                ticketResponse.status = False
                Return ticketResponse
            End If

        Catch ex As Exception
            ticketResponse.success = False
            mDllStatus = "500"
            mDllMsg = "Error leyendo pagos..."
            WriteErrorLog(mDllMsg)
            ticketResponse.code = mDllStatus
            ticketResponse.status = False
            Return ticketResponse
        End Try
        ' ValidarNota returns True when no type "F" invoice exists for the folio, and False when
        ' one does, filling facturaNota. mBolErrorNota is checked first because ValidarNota's
        ' error path also returns True.
        Dim validation = Await ValidarNota(stTicket)
        If mBolErrorNota Then
            ticketResponse.success = False
            mDllStatus = "500"
            mDllMsg = "Error validando factura..."
            WriteErrorLog(mDllMsg)
            ticketResponse.code = mDllStatus
            ticketResponse.status = False
            Return ticketResponse
        End If
        ' Both outcomes give status True and code "200"; only factura and datosFactura tell the
        ' caller that the ticket was already invoiced.
        If validation Then
            mDllStatus = "200"
            mDllMsg = "Ticket Encontrado"

        Else
            mDllStatus = "200"
            mDllMsg = "Ticket Ya facturado"
            ticketResponse.factura = True
            ticketResponse.datosFactura = facturaNota
        End If

        ticketResponse.code = mDllStatus
        ticketResponse.fechaNota = mBNFecha.ToString("dd-MM-yyyy")
        ticketResponse.status = True
        ticketResponse.msg = mDllMsg
        ticketResponse.iva = mBNIva
        ticketResponse.articulos = mBNdtArticulos
        ticketResponse.descuento = mBNDesc
        ticketResponse.descuentos = mBNdtDescuentos
        ticketResponse.pagos = mBNdtPagos
        ticketResponse.propinas = mBNPropinas
        ticketResponse.subtotal = mBNSubTotal
        ticketResponse.suma = mBNSuma
        ticketResponse.total = mBNTotal

        Return ticketResponse
    End Function

    ''' <summary>
    ''' Looks in vwRfcFacturas for a type "F" invoice whose aFolioNota matches the ticket's folio.
    ''' The folio goes to Integer and back, so "001234" is searched as "1234", and a non-numeric
    ''' folio becomes 0. If rows exist, the first by aFactura supplies the invoice data, the PDF and
    ''' XML are read as Base64 into facturaNota, and the result is False. No row returns True; an
    ''' exception sets mBolErrorNota and returns True.
    ''' </summary>
    Public Async Function ValidarNota(stTicket As String) As Task(Of Boolean)
        Dim Fnota As Integer
        Dim cnnB As New SqlClient.SqlConnection
        Dim dadtA As New SqlClient.SqlDataAdapter
        Dim cmdt As New SqlClient.SqlCommand
        Dim cursor As New DataView
        Dim valores As New DataTable
        Dim tray3 As SqlDataReader
        mBolErrorNota = False

        Try
            modAno = CStr(Today.Year)

            ' Both folders use the current year rather than the invoice date. An invoice whose
            ' files sit under another year's folder is logged as missing, and its Base64 fields
            ' stay empty.
            mPathPdf = mPathDocs & "FE\Ventas\Pdf\" & modAno & "\"
            mPathCfd = mPathDocs & "FE\Ventas\Cfd\" & modAno & "\"

            Select Case Len(stTicket)
                Case 13
                    stTicket = "000" & stTicket
                Case 16
                    stTicket = stTicket
            End Select

            mFolX = stTicket.Substring(3, 6)

            Try
                Fnota = mFolX
            Catch ex As Exception
                Fnota = 0
            End Try

            cnnB.ConnectionString = mStrBDRfcConn
            Await cnnB.OpenAsync()
            Dim Dzon As String


            Dzon = "SELECT * FROM vwRfcFacturas WHERE aTipo = @tipo AND aFolioNota = @folioNota ORDER BY aFactura"

            cmdt = New SqlClient.SqlCommand(Dzon, cnnB)
            cmdt.Parameters.AddWithValue("@tipo", "F")
            cmdt.Parameters.AddWithValue("@folioNota", CStr(Fnota))
            dadtA.SelectCommand = New SqlClient.SqlCommand(Dzon, cnnB)
            dadtA.SelectCommand.Parameters.AddWithValue("@tipo", "F")
            dadtA.SelectCommand.Parameters.AddWithValue("@folioNota", CStr(Fnota))
            tray3 = Await cmdt.ExecuteReaderAsync

            If tray3.HasRows Then

                If tray3.Read Then
                    ' Columns are read by position: 0 folio, 1 date, 2 RFC, 3 razón social, 24
                    ' serie, 47 UUID.
                    mDllUUID = tray3(47).ToString()
                    mDllSerie = tray3(24).ToString()
                    mDllFolio = tray3(0).ToString()
                    mDllRFC = tray3(2).ToString()
                    mDllRazonSocial = tray3(3).ToString()
                    mDllUUID = mDllUUID.Trim()
                    mDllSerie = mDllSerie.Trim()
                    mDllFolio = mDllFolio.Trim()
                    mDllRFC = mDllRFC.Trim()
                    mDllRazonSocial = mDllRazonSocial.Trim()

                    ' mDllMsg and mDllStatus are borrowed here to hold the invoice date and the
                    ' cleaned razón social for the file name; TicketSearch sets both again after
                    ' ValidarNota returns.
                    mDllMsg = CDate(tray3(1)).ToString("dd-MM-yyyy").Trim


                    Try
                        mDllStatus = Elimina_caracteres(tray3(3).ToString.Trim)
                    Catch ex As Exception
                        WriteErrorLog("error elimina-caracteres(darcdx) -- " & ex.Message)
                        mDllStatus = Elimina_caracteres(tray3(3).ToString.Trim)
                    End Try

                    ' For example, serie "A", folio "152" and razón social "Alfa, S.A." give
                    ' "A00000152 ", then the dd-MM-yyyy date, then " Alfa S A " with the trailing
                    ' space left by Elimina_caracteres. ".pdf" or ".xml" is appended for each
                    ' folder.
                    Dim vfilePdf As String = mDllSerie.Trim() & mDllFolio.PadLeft(8, "0").Trim() & " " & mDllMsg & " " & mDllStatus

                    Try
                        ' Verificar si el archivo existe antes de leerlo

                        If IO.File.Exists(mPathPdf & vfilePdf & ".pdf") Then

                            ' A missing or unreadable file is only logged; the invoice data is
                            ' still returned with that Base64 field empty.
                            mStr64Pdf = Convert.ToBase64String(File.ReadAllBytes(mPathPdf & vfilePdf & ".pdf"))

                        Else

                            WriteErrorLog("Archivo " & mPathPdf & mDoc & ".pdf no se encontro!")

                        End If
                    Catch ex As Exception
                        WriteErrorLog("error pdf-bytes 1 ya fact -- " & ex.Message)
                    End Try

                    Try
                        ' Verificar si el archivo existe antes de leerlo

                        If IO.File.Exists(mPathCfd & vfilePdf & ".xml") Then

                            mStr64Xml = Convert.ToBase64String(File.ReadAllBytes(mPathCfd & vfilePdf & ".xml"))

                        Else

                            WriteErrorLog("Archivo " & mPathPdf & mDoc & ".xml no se encontro!")

                        End If

                    Catch ex As Exception
                        WriteErrorLog("error xml-bytes 1 ya fact -- " & ex.Message)
                    End Try
                    facturaNota = New DatosFactura With {
                            .pdfFile64 = mStr64Pdf,
                            .xmlFile64 = mStr64Xml,
                            .folio = mDllFolio,
                            .fecha = mDllMsg,
                            .fileName = vfilePdf,
                            .rfc = mDllRFC,
                            .uuid = mDllUUID,
                            .razonSocial = mDllRazonSocial,
                            .serie = mDllSerie
                    }

                    ' The reader, command and connection are not in Using blocks, so each exit
                    ' path closes them itself.
                    cmdt.Dispose()
                    dadtA.Dispose()
                    tray3.Close()
                    cnnB.Close()
                    cnnB.Dispose()
                    Return False
                Else

                    cmdt.Dispose()
                    dadtA.Dispose()
                    tray3.Close()
                    cnnB.Close()
                    cnnB.Dispose()
                    Return False
                End If

            Else

                cmdt.Dispose()
                dadtA.Dispose()
                tray3.Close()
                cnnB.Close()
                cnnB.Dispose()
                Return True
            End If


        Catch ex As Exception
            mBolErrorNota = True
            WriteErrorLog("error validar nota -- " & ex.Message)
            cmdt.Dispose()
            dadtA.Dispose()
            cnnB.Close()
            cnnB.Dispose()
            Return True
        End Try

    End Function


    ''' <summary>
    ''' Handles a single ticket: stores the request details in shared values and times TicketSearch.
    ''' It then replaces msg with mDllMsg, the last message set during the search, and logs the
    ''' elapsed milliseconds padded to ten digits. Finally it records the call with AddToCardex and
    ''' returns the response as indented JSON.
    ''' </summary>
    Public Async Function GetTicket(ticket As String, GUID As String, ip As String, uri As String, userid As String, username As String, method As String) As Task(Of String)

        Dim serverStopwatch As New Stopwatch
        serverStopwatch.Start()

        mIp = ip
        mStrGUID = GUID
        mStrUri = uri
        mStrUserid = userid
        mStrUsername = username
        mGC = ticket
        Dim response = Await TicketSearch(ticket)
        serverStopwatch.Stop()
        response.request = method
        response.msg = mDllMsg
        WriteDebugLog("IP ADDR: " & mIp & " -- Function GetTicket: " & ticket & " status: " & response.status.ToString & " Msg: " & response.msg & " Time elapsed: " & serverStopwatch.ElapsedMilliseconds.ToString.PadLeft(10, "0"c) & " ms")
        AddToCardex(uri, method, mDllStatus, mDllMsg, userid, username, ticket)
        Return JsonConvert.SerializeObject(response, Newtonsoft.Json.Formatting.Indented).ToString

    End Function


    ''' <summary>
    ''' Same flow for the list: status and msg in the JSON are replaced by mDllStatus and mDllMsg,
    ''' and count is passed as AddToCardex's last argument.
    ''' </summary>
    Public Async Function GetAllTickets(count As Integer, GUID As String, ip As String, uri As String, userid As String, username As String, method As String) As Task(Of String)

        mIp = ip
        mStrGUID = GUID
        mStrUri = uri
        mStrUserid = userid
        mStrUsername = username
        mGC = "All Tickets"
        Dim response = Await AllTicketSearch(count)
        response.request = method
        response.msg = mDllMsg
        response.status = mDllStatus
        AddToCardex(uri, method, mDllStatus, mDllMsg, userid, username, CStr(count))
        Return JsonConvert.SerializeObject(response, Newtonsoft.Json.Formatting.Indented).ToString
    End Function


    ''' <summary>
    ''' The string from AllTicketSearchTxt is returned as is, either ticket lines or an error
    ''' message, and an empty string is passed as AddToCardex's last argument.
    ''' </summary>
    Public Async Function GetAllTicketsTxt(count As String, GUID As String, ip As String, uri As String, userid As String, username As String, method As String) As Task(Of String)

        mIp = ip
        mStrGUID = GUID
        mStrUri = uri
        mStrUserid = userid
        mStrUsername = username
        mGC = "All Tickets"
        Dim response = Await AllTicketSearchTxt(count)
        AddToCardex(uri, method, mDllStatus, mDllMsg, userid, username, "")
        Return response
    End Function

End Class
