' Reads one electronic invoice XML in the cfd/4 namespace, copies its header amounts, receptor
' RFC, retained and transferred tax figures and complement UUID into the module's public fields,
' and upserts them as one row of the RfcAnaImp SQL Server table. GrabarAnalisisImpuestos drives
' the flow. RevisaBdRfcAnaImp first makes sure the table exists, then the fields are reset and
' filled from the XML, GetClientNumberByRfc maps the RFC to a client number, and
' SaveRfcAnalisisImp writes the fields. The values pass through shared module fields rather than
' parameters, so SaveRfcAnalisisImp must run after a parse, and two parses running at once would
' overwrite each other's values. Option Compare Text makes every = string test here
' case-insensitive, including the UUID check.
Option Compare Text
Imports System.Data.SqlClient
Imports System.Xml
Imports System.Xml.Linq
Module ModuleAnalisisImp

    ''' <summary>
    ''' Taxable bases per rate or tax code. These and the amounts below are overwritten rather than
    ''' summed, so each holds the last matching entry of its kind.
    ''' </summary>
    Public mAnaImpBas16 As Decimal
    Public mAnaImpBase8 As Decimal
    Public mAnaImpBase0 As Decimal
    Public mAnaImpBaseEx As Decimal
    Public mAnaImpBaseIeps As Decimal
    Public mAnaImpBaseIsrRetm As Decimal
    Public mAnaImpBaseIsrTras As Decimal
    Public mAnaImpBaseIepsRet As Decimal
    Public mAnaImpBaseIvaRet As Decimal

    ''' <summary>
    ''' Tax amounts taken from the Importe attributes, paired with the bases above by tax code and
    ''' rate.
    ''' </summary>
    Public mAnaImpIva16 As Decimal
    Public mAnaImpIva8 As Decimal
    Public mAnaImpIva0 As Decimal
    Public mAnaImpIvaEx As Decimal
    Public mAnaImpIeps As Decimal
    Public mAnaImpIsrRet As Decimal
    Public mAnaImpIsrTras As Decimal
    Public mAnaImpIvaRet As Decimal
    Public mAnaImpIepsRet As Decimal

    ''' <summary>
    ''' Header totals from the root element's SubTotal, Descuento and Total attributes.
    ''' </summary>
    Public mAnaImpSub As Decimal
    Public mAnaImpDsc As Decimal
    Public mAnaImpTot As Decimal

    ''' <summary>
    ''' mAnaImpFac is a string here but is bound as an SQL int when saving, so a non-numeric Folio
    ''' makes the save fail.
    ''' </summary>
    Public mAnaImpFac As String
    Public mAnaImpSer As String
    Public mAnaImpCli As String
    Public mAnaImpRfc As String
    Public mAnaImpUuid As String
    ''' <summary>
    ''' Holds the time of parsing when the root has no Fecha attribute.
    ''' </summary>
    Public mAnaImpFec As Date

    ''' <summary>
    ''' Returns True only when the table check passes, the UUID check passes and the save succeeds,
    ''' and False otherwise. Loading the XML and converting attributes happen outside any Try, so a
    ''' missing file, a DTD, or an attribute that does not convert to Decimal or Date throws to the
    ''' caller. With checkUuid set, uuid is the value the invoice's own UUID must equal.
    ''' </summary>
    Public Function GrabarAnalisisImpuestos(ByVal strXml As String, Optional ByVal bypass As Boolean = False, Optional ByVal checkUuid As Boolean = False, Optional ByVal uuid As String = "") As Boolean

        ' With bypass False this opens a connection and may create the table. A failure there
        ' returns False before any parsing.
        If RevisaBdRfcAnaImp(bypass) Then
            Dim td As XDocument

            ' Every field is reset first because each attribute below is assigned only when
            ' present. Without the reset, a value from the previous invoice would carry over into
            ' this one.
            mAnaImpBas16 = 0
            mAnaImpBase8 = 0
            mAnaImpBase0 = 0
            mAnaImpBaseEx = 0
            mAnaImpBaseIeps = 0
            mAnaImpBaseIsrRetm = 0
            mAnaImpBaseIsrTras = 0
            mAnaImpIvaRet = 0
            mAnaImpBaseIvaRet = 0
            mAnaImpBaseIepsRet = 0
            mAnaImpIepsRet = 0
            mAnaImpIva16 = 0
            mAnaImpIva8 = 0
            mAnaImpIva0 = 0
            mAnaImpIvaEx = 0
            mAnaImpIeps = 0
            mAnaImpIsrRet = 0
            mAnaImpIsrTras = 0
            mAnaImpSub = 0
            mAnaImpDsc = 0
            mAnaImpTot = 0
            mAnaImpFac = String.Empty
            mAnaImpSer = String.Empty
            mAnaImpRfc = String.Empty
            mAnaImpUuid = String.Empty
            mAnaImpCli = String.Empty
            mAnaImpFec = DateTime.Now
            ' Every element lookup below uses this namespace, while attributes are read without
            ' one. Elements in another namespace are not found, and their fields stay zero.
            Dim nameS As XNamespace = "http://www.sat.gob.mx/cfd/4"

            ' XmlReader.Create with a String argument treats it as a URI or file path, so strXml
            ' must name the XML, not contain it. DtdProcessing.Prohibit makes a document with a
            ' DTD throw instead of being parsed.
            Using rdr As XmlReader = XmlReader.Create(strXml, New XmlReaderSettings With {.DtdProcessing = DtdProcessing.Prohibit})
                td = XDocument.Load(rdr)
            End Using

            ' td.Elements yields only the root element, whatever its name, so the header
            ' attributes come from the root even when it is not a Comprobante.
            For Each el In td.Elements
                If el.Attributes("Serie").Any Then _
                    mAnaImpSer = el.Attribute("Serie").Value
                If el.Attributes("Folio").Any Then _
                    mAnaImpFac = el.Attribute("Folio").Value
                ' The attribute text is converted implicitly to Date here and to Decimal below,
                ' using the current culture. A value that cannot be converted throws.
                If el.Attributes("Fecha").Any Then _
                    mAnaImpFec = el.Attribute("Fecha").Value
                If el.Attributes("SubTotal").Any Then _
                    mAnaImpSub = el.Attribute("SubTotal").Value
                If el.Attributes("Descuento").Any Then _
                    mAnaImpDsc = el.Attribute("Descuento").Value
                If el.Attributes("Total").Any Then _
                    mAnaImpTot = el.Attribute("Total").Value
            Next

            ' Receptor is found only as a direct child of a root Comprobante. If there are
            ' several, the last Rfc wins.
            For Each el In td.Elements(nameS + "Comprobante").Elements(nameS + "Receptor")
                If el.Attributes("Rfc").Any Then _
                    mAnaImpRfc = el.Attribute("Rfc").Value
            Next

            ' Only Impuestos elements that are direct children of Comprobante are read, so
            ' per-concept taxes nested deeper are ignored.
            For Each el In td.Descendants(nameS + "Comprobante").Elements(nameS + "Impuestos")
                ' Codes 001, 002 and 003 route to the IsrRet, IvaRet and IepsRet fields, and any
                ' other code is skipped. A repeated code overwrites: two 002 retentions of 10.00
                ' and 5.00 leave mAnaImpIvaRet at 5.00.
                For Each ra As XElement In el.Elements(nameS + "Retenciones").Elements
                    If ra.Attributes("Impuesto").Any Then
                        If ra.Attribute("Impuesto").Value = "001" Then
                            If ra.Attributes("Base").Any Then _
                                mAnaImpBaseIsrRetm = ra.Attribute("Base").Value
                            If ra.Attributes("Importe").Any Then _
                                mAnaImpIsrRet = ra.Attribute("Importe").Value
                        ElseIf ra.Attribute("Impuesto").Value = "002" Then
                            If ra.Attributes("Base").Any Then _
                                mAnaImpBaseIvaRet = ra.Attribute("Base").Value
                            If ra.Attributes("Importe").Any Then _
                                mAnaImpIvaRet = ra.Attribute("Importe").Value
                        ElseIf ra.Attribute("Impuesto").Value = "003" Then
                            If ra.Attributes("Base").Any Then _
                                mAnaImpBaseIepsRet = ra.Attribute("Base").Value
                            If ra.Attributes("Importe").Any Then _
                                mAnaImpIepsRet = ra.Attribute("Importe").Value
                        End If
                    End If
                Next

                ' Traslados are matched by tax code plus rate. As with retentions, a later entry
                ' with the same code and rate replaces the earlier one instead of adding to it.
                For Each tra As XElement In el.Elements(nameS + "Traslados").Elements
                    If tra.Attributes("Impuesto").Any Then
                        ' CStr on a missing TasaOCuota attribute gives Nothing, which matches none
                        ' of the rate branches, so a traslado without a rate is skipped unless its
                        ' TipoFactor is Exento. The rate
                        ' must also match the text exactly with six decimals, so "0.16" falls
                        ' through.
                        If tra.Attribute("Impuesto").Value = "002" And CStr(tra.Attribute("TasaOCuota")) = "0.000000" Then
                            If tra.Attributes("Base").Any Then _
                                    mAnaImpBase0 = tra.Attribute("Base").Value
                            If tra.Attributes("Importe").Any Then _
                                mAnaImpIva0 = tra.Attribute("Importe").Value
                        ElseIf tra.Attribute("Impuesto").Value = "002" And CStr(tra.Attribute("TasaOCuota")) = "0.080000" Then
                            If tra.Attributes("Base").Any Then _
                                    mAnaImpBase8 = tra.Attribute("Base").Value
                            If tra.Attributes("Importe").Any Then _
                                mAnaImpIva8 = tra.Attribute("Importe").Value
                        ElseIf tra.Attribute("Impuesto").Value = "002" And CStr(tra.Attribute("TasaOCuota")) = "0.160000" Then
                            If tra.Attributes("Base").Any Then _
                                    mAnaImpBas16 = tra.Attribute("Base").Value
                            If tra.Attributes("Importe").Any Then _
                                mAnaImpIva16 = tra.Attribute("Importe").Value
                        ElseIf tra.Attribute("Impuesto").Value = "003" And CStr(tra.Attribute("TasaOCuota")) = "0.080000" Then
                            If tra.Attributes("Base").Any Then _
                                mAnaImpBaseIeps = tra.Attribute("Base").Value
                            If tra.Attributes("Importe").Any Then _
                        mAnaImpIeps = tra.Attribute("Importe").Value
                        ElseIf tra.Attribute("Impuesto").Value = "002" And CStr(tra.Attribute("TipoFactor")) = "Exento" Then
                            If tra.Attributes("Base").Any Then _
                                    mAnaImpBaseEx = tra.Attribute("Base").Value
                            If tra.Attributes("Importe").Any Then _
                                mAnaImpIvaEx = tra.Attribute("Importe").Value
                        End If
                    End If
                Next
            Next

            ' Any child of Complemento with a UUID attribute supplies the UUID. When more than one
            ' does, the last one read is kept.
            For Each el In td.Descendants(nameS + "Comprobante").Elements(nameS + "Complemento")
                For Each tf As XElement In el.Elements
                    If tf.Attributes("UUID").Any Then _
                            mAnaImpUuid = tf.Attribute("UUID").Value
                Next
            Next

            ' Without an RFC no lookup happens and the client stays empty. A lookup that finds
            ' nothing also yields an empty string.
            If Not String.IsNullOrEmpty(mAnaImpRfc) Then
                mAnaImpCli = GetClientNumberByRfc(mAnaImpRfc)
            End If

            ' Copying the parsed UUID into uuid makes the comparison below always succeed, so the
            ' check only restricts the save when checkUuid is True.
            If Not checkUuid Then
                uuid = mAnaImpUuid
            End If

            ' When checkUuid is True and the UUIDs differ, nothing is saved and False is returned.
            ' The comparison ignores case.
            If mAnaImpUuid = uuid Then
                If SaveRfcAnalisisImp() Then Return True
            End If

        End If
        Return False
    End Function

    ''' <summary>
    ''' Upserts the current module fields, keyed on Factura plus Serie, and returns True when the
    ''' batch runs without an exception. Whether a row was inserted or updated is not reported.
    ''' Every failure, including the conversion of a parameter value, is logged and returns False.
    ''' </summary>
    Public Function SaveRfcAnalisisImp() As Boolean
        Try
            ' The batch inserts when no row has the same Factura and Serie, and otherwise updates
            ' that row, rewriting every column. The Uuid column has a unique index, so an insert
            ' or update that would give a second row the same UUID fails and the method returns
            ' False.
            Dim qry As String = "IF NOT EXISTS (SELECT RfcAnaImp_Factura, RfcAnaImp_Serie FROM RfcAnaImp " &
                                "WHERE RfcAnaImp_Factura = @factura AND RfcAnaImp_Serie = @serie) " &
                                "BEGIN " &
                                "INSERT INTO RfcAnaImp (RfcAnaImp_Factura, RfcAnaImp_Serie, RfcAnaImp_Cli, " &
                                "RfcAnaImp_Rfc, RfcAnaImp_Fecha, RfcAnaImp_Uuid, RfcAnaImp_SubTotal, " &
                                "RfcAnaImp_Descuento, RfcAnaImp_Total, RfcAnaImp_Base16, " &
                                "RfcAnaImp_Base8, RfcAnaImp_Base0, RfcAnaImp_BaseEx, " &
                                "RfcAnaImp_BaseIeps, RfcAnaImp_BaseIvaRet, " &
                                "RfcAnaImp_BaseIsrRet, RfcAnaImp_BaseIepsRet, RfcAnaImp_BaseIsrTras, " &
                                "RfcAnaImp_Iva16, RfcAnaImp_Iva8, RfcAnaImp_Iva0, " &
                                "RfcAnaImp_IvaEx, RfcAnaImp_Ieps, " &
                                "RfcAnaImp_IvaRet, RfcAnaImp_IsrRet, RfcAnaImp_IepsRet, " &
                                "RfcAnaImp_IsrTras) VALUES (@factura, @serie, @cliente, @rfc, @fecha, " &
                                "@uuid, @subTotal, @descuento, @total, @base16, @base8, @base0, @baseEx, " &
                                "@baseIeps, @baseIvaRet, @baseIsrRet, @baseIepsRet, @baseIsrTras, " &
                                "@iva16, @iva8, @iva0, @ivaEx, @ieps, @ivaRet, @isrRet, @iepsRet, " &
                                "@isrTras );SELECT 1; " &
                                "END " &
                                "ELSE " &
                                "BEGIN " &
                                "UPDATE RfcAnaImp " &
                                "Set RfcAnaImp_Factura = @factura, RfcAnaImp_Serie = @serie, " &
                                "RfcAnaImp_Cli = @cliente, RfcAnaImp_Rfc = @rfc, RfcAnaImp_Fecha = @fecha, " &
                                "RfcAnaImp_Uuid = @uuid, RfcAnaImp_SubTotal = @subTotal, " &
                                "RfcAnaImp_Descuento = @descuento, RfcAnaImp_Total = @total, " &
                                "RfcAnaImp_Base16 = @base16, RfcAnaImp_Base8 = @base8, " &
                                "RfcAnaImp_Base0 = @base0, RfcAnaImp_BaseEx = @baseEx, " &
                                "RfcAnaImp_BaseIeps = @baseIeps, RfcAnaImp_BaseIvaRet = @baseIvaRet, " &
                                "RfcAnaImp_BaseIsrRet = @baseIsrRet, RfcAnaImp_BaseIepsRet = @baseIepsRet, " &
                                "RfcAnaImp_BaseIsrTras = @baseIsrTras, " &
                                "RfcAnaImp_Iva16 = @iva16, RfcAnaImp_Iva8 = @iva8, RfcAnaImp_Iva0 = @iva0, " &
                                "RfcAnaImp_IvaEx = @ivaEx, RfcAnaImp_Ieps = @ieps, " &
                                "RfcAnaImp_IvaRet = @ivaRet, RfcAnaImp_IsrRet = @isrRet, " &
                                "RfcAnaImp_IepsRet = @iepsRet, RfcAnaImp_IsrTras = @isrTras " &
                                "WHERE RfcAnaImp_Factura = @factura AND RfcAnaImp_Serie = @serie; " &
                                "SELECT 0; " &
                                "END"

            ' Disposing the connection and command through Using closes them on both the success
            ' and the exception path.
            Using conn As New SqlConnection(mStrBDRfcConn)
                Using comando As New SqlCommand()
                    comando.Connection = conn
                    comando.CommandType = CommandType.Text
                    comando.CommandText = qry

                    With comando
                        ' Folio is held as text but bound as SqlDbType.Int, so it is converted
                        ' when the command runs. "12" is stored as 12, while "A12" fails and the
                        ' save returns False.
                        .Parameters.Add("@factura", SqlDbType.Int).Value = mAnaImpFac
                        .Parameters.Add("@serie", SqlDbType.VarChar).Value = mAnaImpSer
                        .Parameters.Add("@cliente", SqlDbType.VarChar).Value = mAnaImpCli
                        .Parameters.Add("@rfc", SqlDbType.VarChar).Value = mAnaImpRfc
                        .Parameters.Add("@fecha", SqlDbType.DateTime).Value = mAnaImpFec
                        .Parameters.Add("@uuid", SqlDbType.VarChar).Value = mAnaImpUuid
                        .Parameters.Add("@subTotal", SqlDbType.Decimal).Value = mAnaImpSub
                        .Parameters.Add("@descuento", SqlDbType.Decimal).Value = mAnaImpDsc
                        .Parameters.Add("@total", SqlDbType.Decimal).Value = mAnaImpTot
                        .Parameters.Add("@base16", SqlDbType.Decimal).Value = mAnaImpBas16
                        .Parameters.Add("@base8", SqlDbType.Decimal).Value = mAnaImpBase8
                        .Parameters.Add("@base0", SqlDbType.Decimal).Value = mAnaImpBase0
                        .Parameters.Add("@baseEx", SqlDbType.Decimal).Value = mAnaImpBaseEx
                        .Parameters.Add("@baseIeps", SqlDbType.Decimal).Value = mAnaImpBaseIeps
                        .Parameters.Add("@baseIvaRet", SqlDbType.Decimal).Value = mAnaImpBaseIvaRet
                        .Parameters.Add("@baseIsrRet", SqlDbType.Decimal).Value = mAnaImpBaseIsrRetm
                        .Parameters.Add("@baseIepsRet", SqlDbType.Decimal).Value = mAnaImpBaseIepsRet
                        .Parameters.Add("@baseIsrTras", SqlDbType.Decimal).Value = mAnaImpBaseIsrTras
                        .Parameters.Add("@iva16", SqlDbType.Decimal).Value = mAnaImpIva16
                        .Parameters.Add("@iva8", SqlDbType.Decimal).Value = mAnaImpIva8
                        .Parameters.Add("@iva0", SqlDbType.Decimal).Value = mAnaImpIva0
                        .Parameters.Add("@ivaEx", SqlDbType.Decimal).Value = mAnaImpIvaEx
                        .Parameters.Add("@ieps", SqlDbType.Decimal).Value = mAnaImpIeps
                        .Parameters.Add("@ivaRet", SqlDbType.Decimal).Value = mAnaImpIvaRet
                        .Parameters.Add("@isrRet", SqlDbType.Decimal).Value = mAnaImpIsrRet
                        .Parameters.Add("@iepsRet", SqlDbType.Decimal).Value = mAnaImpIepsRet
                        .Parameters.Add("@isrTras", SqlDbType.Decimal).Value = mAnaImpIsrTras
                    End With
                    conn.Open()

                    ' The batch returns 1 after an insert and 0 after an update. The value is
                    ' read, but the method's result does not depend on it.
                    Dim ret As Integer = comando.ExecuteScalar()
                    comando.Parameters.Clear()

                End Using
            End Using

        Catch ex As Exception
            ' The message carries mStrGUID and mIp so that the logged failure can be matched to
            ' its session.
            WriteErrorLog("SessionID: " & mStrGUID & " -- " & mIp & " -- Error en SaveRfcAnalisisImp - " & ex.Message, False, ex)
            Return False
        End Try
        Return True
    End Function

    ''' <summary>
    ''' Declared without a return type, so under Option Strict Off it returns Object, holding a
    ''' String. The string is empty when the RFC is unknown, when its client column is NULL, or when
    ''' the query fails. Only the first matching row is used.
    ''' </summary>
    Public Function GetClientNumberByRfc(ByVal rfc As String)
        Dim cli As String = String.Empty
        Try

            Using conn As New SqlConnection(mStrBDRfcConn)
                conn.Open()
                Using comando As New SqlCommand()
                    comando.Connection = conn
                    ' The command has to be attached to the transaction, because SqlClient refuses
                    ' to run a command on a connection that has a pending local transaction unless
                    ' the command is enlisted in it.
                    Using tr As SqlTransaction = conn.BeginTransaction()
                        comando.Transaction = tr
                        comando.CommandText = "SELECT RfcClientes_Cli FROM RfcClientes WHERE RfcClientes_ClaveRfc = @rfc"
                        comando.Parameters.AddWithValue("@rfc", rfc)
                        Using tr2 = comando.ExecuteReader()
                            If tr2.Read Then
                                If Not tr2.IsDBNull(0) Then
                                    ' GetString requires a character column. Any other type
                                    ' throws, and the catch leaves the result empty.
                                    cli = tr2.GetString(0)
                                End If
                            End If
                        End Using
                        tr.Commit()

                    End Using
                End Using

            End Using


        Catch ex As Exception
            WriteErrorLog("SessionID: " & mStrGUID & " -- " & mIp & " -- Error en GetClientNumberByRfc - " & ex.Message, False, ex)
        End Try
        ' If a failure comes after the read, such as a failing commit, cli already holds the value
        ' read and that value is still returned.
        Return cli

    End Function

    ''' <summary>
    ''' Returns True when the RfcAnaImp table already exists or has just been created, and False
    ''' after logging any connection or DDL error. With bypass set it returns True at once, without
    ''' opening a connection.
    ''' </summary>
    Public Function RevisaBdRfcAnaImp(Optional ByVal bypass As Boolean = False) As Boolean
        If bypass Then Return True
        Dim tabla As Boolean = False
        Dim dConn As SqlConnection = Nothing
        Try
            Dim qry As String
            dConn = New SqlConnection
            Dim dCmd As New SqlCommand
            dConn = New SqlConnection With {.ConnectionString = mStrBDRfcConn}
            dConn.Open()
            dCmd.Connection = dConn
            ' GetSchema("Columns") lists the columns of every table in the database. The table
            ' counts as present when at least one column row names it, in whatever schema it
            ' lives.
            If dConn.GetSchema("Columns").Select("TABLE_NAME = 'RfcAnaImp'").Length = 0 Then
                ' crear la tabla 
                qry = "CREATE TABLE [RfcAnaImp] " &
                        "(  " &
                        " [id] int  IDENTITY(1,1) NOT NULL, " &
                        " [RfcAnaImp_Factura] int  NOT NULL, " &
                        " [RfcAnaImp_Serie] varchar(50) COLLATE Modern_Spanish_CI_AS  NULL, " &
                        " [RfcAnaImp_Cli] varchar(5) COLLATE Modern_Spanish_CI_AS  NOT NULL, " &
                        " [RfcAnaImp_Rfc] varchar(20) COLLATE Modern_Spanish_CI_AS  NOT NULL, " &
                        " [RfcAnaImp_Fecha] datetime  NOT NULL, " &
                        " [RfcAnaImp_Uuid] varchar(40) COLLATE Modern_Spanish_CI_AS DEFAULT 0 NOT NULL, " &
                        " [RfcAnaImp_SubTotal] decimal(19,4) DEFAULT 0 NOT NULL, " &
                        " [RfcAnaImp_Descuento] decimal(19,4) DEFAULT 0 NOT NULL, " &
                        " [RfcAnaImp_Total] decimal(19,4) DEFAULT 0 NOT NULL, " &
                        " [RfcAnaImp_Base16] decimal(19,4) DEFAULT 0 NOT NULL, " &
                        " [RfcAnaImp_Base8] decimal(19,4) DEFAULT 0 NOT NULL, " &
                        " [RfcAnaImp_Base0] decimal(19,4) DEFAULT 0 NOT NULL, " &
                        " [RfcAnaImp_BaseEx] decimal(19,4) DEFAULT 0 NOT NULL, " &
                        " [RfcAnaImp_BaseIeps] decimal(19,4) DEFAULT 0 NOT NULL, " &
                        " [RfcAnaimp_BaseIvaRet] decimal(19,4) DEFAULT 0 NOT NULL, " &
                        " [RfcAnaimp_BaseIsrRet] decimal(19,4) DEFAULT 0 NOT NULL, " &
                        " [RfcAnaimp_BaseIepsRet] decimal(19,4) DEFAULT 0 NOT NULL, " &
                        " [RfcAnaImp_BaseIsrTras] decimal(19,4) DEFAULT 0 NOT NULL, " &
                        " [RfcAnaImp_Iva16] decimal(19,4) DEFAULT 0 NOT NULL, " &
                        " [RfcAnaImp_Iva8] decimal(19,4) DEFAULT 0 NOT NULL, " &
                        " [RfcAnaImp_Iva0] decimal(19,4) DEFAULT 0 NOT NULL, " &
                        " [RfcAnaImp_IvaEx] decimal(19,4) DEFAULT 0 NOT NULL, " &
                        " [RfcAnaImp_Ieps] decimal(19,4) DEFAULT 0 NOT NULL, " &
                        " [RfcAnaimp_IvaRet] decimal(19,4) DEFAULT 0 NOT NULL, " &
                        " [RfcAnaImp_IsrRet] decimal(19,4) DEFAULT 0 NOT NULL, " &
                        " [RfcAnaImp_IepsRet] decimal(19,4) DEFAULT 0 NOT NULL, " &
                        " [RfcAnaImp_IsrTras] decimal(19,4) DEFAULT 0 NOT NULL " &
                        "); " &
                         "CREATE NONCLUSTERED INDEX [Fac-Ser] ON [dbo].[RfcAnaImp] " &
                        "( " &
                        "  [RfcAnaImp_Factura] ASC, " &
                        "  [RfcAnaImp_Serie] ASC " &
                        "); " &
                        "CREATE NONCLUSTERED INDEX [Cli-Rfc] ON [dbo].[RfcAnaImp] " &
                            "( " &
                            "  [RfcAnaImp_Cli] ASC, " &
                            "  [RfcAnaImp_Rfc] ASC " &
                            "); " &
                            "CREATE NONCLUSTERED INDEX [Fecha] ON [dbo].[RfcAnaImp] " &
                            "( " &
                            "  [RfcAnaImp_Fecha] ASC " &
                            "); " &
                            "CREATE UNIQUE NONCLUSTERED INDEX [Uuid] ON [dbo].[RfcAnaImp] " &
                            "( " &
                            "  [RfcAnaImp_Uuid] ASC " &
                            "); " &
                            "ALTER TABLE [RfcAnaImp] ADD CONSTRAINT [PK__RfcAnaIm__3213E83FFE57831C] PRIMARY KEY CLUSTERED ([id]) WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON)   ON [PRIMARY]; "

                ' The table, four secondary indexes and the primary key are created in one batch.
                ' If a statement fails, the error is logged and the method returns False, and any
                ' statements that already ran stay in effect.
                dCmd.CommandText = qry
                dCmd.ExecuteNonQuery()

            End If

            ' Reached once the check is done, whether or not the table had to be created.
            tabla = True

            dConn.Close()
            dConn.Dispose()

        Catch ex As Exception
            WriteErrorLog("SessionID: " & mStrGUID & " -- " & mIp & " -- Error al crear tabla RfcAnaImp - " & ex.Message, False, ex)
        Finally
            ' This Dispose covers the exception path. After the normal path it repeats the earlier
            ' Dispose, which has no further effect.
            If dConn IsNot Nothing Then dConn.Dispose()
        End Try
        Return tabla
    End Function

End Module
