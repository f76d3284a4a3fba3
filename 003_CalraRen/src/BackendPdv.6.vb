' Two request handlers on the partial BackendPdv class, each returning a JSON string: one opens an
' account by inserting a PdvCta row, the other changes an account's status and returns the updated
' row. Both first copy the caller's IP, request GUID, URI and method into the shared fields mIp,
' mStrGUID, mStrUri and mMethod, which later feed every log line and the details text of every
' error JSON. Both then reload the backend configuration before any database work. Any exception
' is logged at level 3 with the exception and turned into a generic Spanish error JSON.
Option Compare Text

Imports System.Data.SqlClient
Imports System.Net.Http
Imports System.Threading.Tasks
Imports Newtonsoft.Json
Imports CalraRen.BackendPdv

Partial Public Class BackendPdv

    ''' <summary>
    ''' Opens an account from a JSON body (CuentaAbrir) and answers with the CuentaVista that was
    ''' inserted, with its new identity, or with an error JSON if an open row for that account
    ''' number already exists.
    ''' </summary>
    Async Function PostCuentaAbrir(ByVal value As String, ByVal stip As String, ByVal stguid As String, ByVal uri As String, ByVal method As String) As Task(Of String)
        Dim returnValue As String = Nothing

        mIp = stip
        mStrGUID = stguid
        mStrUri = uri
        mMethod = method
        ' Default answer, returned unchanged only when the configuration cannot be read.
        returnValue = JsonConvert.SerializeObject(New With {
            .timestamp = Date.Now.ToString("yyyy-MM-dd HH:mm:ss"),
            .message = "Could not open JPA EntityManager",
            .details = "uri=" & mStrUri & ";client=" & mIp.Trim,
            .error = "Not Found"
        })

        Try

            ' On failure this jumps straight to skipreturn, so the request/response log line is
            ' not written and the default Not Found JSON goes back.
            If Not ReadBackEndCFGJSONFILE(False) Then
                WriteBackendLog(mStrGUID & " -- " & mIp & " -- " & mMethod & " -- " & mStrUri & " -- Error ReadBackEndCFGJSONFILE.", 3, Nothing)
                GoTo skipreturn
            End If

            ' A malformed body throws here and ends in the Catch block.
            Dim rawCuentaAbrir = (JsonConvert.DeserializeObject(Of CuentaAbrir)(value))
            Dim rawNumCuenta As String = rawCuentaAbrir.num_cuenta

            Dim rawTipoCuenta As Integer = rawCuentaAbrir.tipo_cuenta

            Dim rawNomCta As Object = DBNull.Value

            ' Numeric account numbers are normalised to six digits, e.g. "42" becomes "000042";
            ' CInt rounds, so "7.6" becomes "000008". Non-numeric values are stored as sent.
            If IsNumeric(rawNumCuenta) Then
                rawNumCuenta = CInt(rawNumCuenta).ToString().PadLeft(6, "0")
            End If

            ' A tipo_cuenta of -1 means the type is looked up from the POS, passed as a two-digit
            ' string, e.g. pos 3 becomes "03".
            If rawTipoCuenta = -1 Then
                rawTipoCuenta = Await GetTipoByPosAsync(CInt(rawCuentaAbrir.pos).ToString().PadLeft(2, "0"))
            End If

            ' One timestamp feeds hora, fecha, dia and @PdvCta_Fec so they all describe the same
            ' moment.
            Dim date_now = DateTime.Now

            ' This object supplies both the SQL parameter values and the success response body, so
            ' fields changed here change both. Apart from the request values, every field is a
            ' fixed starting value for a new account. Example: hora for 9:05 is "09:05".
            Dim insertInto As New CuentaVista With {
                .id = 0,
                .hora = date_now.Hour.ToString().PadLeft(2, "0") & ":" & date_now.Minute.ToString().PadLeft(2, "0"),
                .fecha = date_now.ToString("yyyyMMdd HH:mm:ss"),
                .pos = CInt(rawCuentaAbrir.pos).ToString().PadLeft(2, "0"),
                .cuenta = rawNumCuenta,
                .num_personas = rawCuentaAbrir.num_personas,
                .num_notas = rawCuentaAbrir.num_notas,
                .empleado_abridor_num = rawCuentaAbrir.num_empleado,
                .tipo_cuenta = "5",
                .cliente = Nothing,
                .sub = 0.0,
                .iva = 0.0,
                .cre = 0.0,
                .cam = 0.0,
                .caja = Nothing,
                .folio = 0,
                .locacion = "1",
                .hrc = Nothing,
                .sta = "0",
                .env = 0,
                .nombre_cuenta = rawCuentaAbrir.nombre_cuenta,
                .numero_impreso = 0,
                .tip_vxt = "0",
                .estado_abierto = "0",
                .pro = "0",
                .pago1 = 0.0,
                .pago2 = 0.0,
                .pago3 = 0.0,
                .pago4 = 0.0,
                .pago5 = 0.0,
                .pago6 = 0.0,
                .pago7 = 0.0,
                .pago8 = 0.0,
                .pago9 = 0.0,
                .folio_txt = Nothing,
                .dia = date_now.Day,
                .tipo = rawTipoCuenta,
                .hom = 1,
                .fwd = "0",
                .nota = "1",
                .sta_es_efe = "0",
                .num_pro = Nothing,
                .sub_cal = 0.0,
                .iva_cal = 0.0,
                .sta_web = 0
            }

            ' With VB's = on strings, Nothing and "" compare equal, so both a missing and an empty
            ' name are written as DBNull.
            If rawCuentaAbrir.nombre_cuenta = Nothing Then
                rawNomCta = DBNull.Value
            Else
                rawNomCta = rawCuentaAbrir.nombre_cuenta
            End If

            ' The UPDLOCK, HOLDLOCK hint keeps the existence check locked until COMMIT, so two
            ' concurrent opens of the same account number cannot both find no open row and both
            ' insert. XACT_ABORT rolls the whole transaction back on any runtime error. The batch
            ' returns either the new identity or the sentinel -128.
            Dim query As String =
        "
SET XACT_ABORT ON;
BEGIN TRAN;
IF NOT EXISTS ( SELECT PdvCta_Cta FROM PdvCta WITH (UPDLOCK, HOLDLOCK) WHERE PdvCta_Cta = @PdvCta_Cta AND PdvCta_StaAbi = @PdvCta_StaAbi )
BEGIN
    INSERT INTO PdvCta (
        PdvCta_Hor,
        PdvCta_Fec,
        PdvCta_Pos,
        PdvCta_Cta,
        PdvCta_Per,
        PdvCta_Not,
        PdvCta_Abr,
        PdvCta_Cla,
        PdvCta_Cli,
        PdvCta_Sub,
        PdvCta_Iva,
        PdvCta_Cre,
        PdvCta_Cam,
        PdvCta_Fol,
        PdvCta_Loc,
        PdvCta_Sta,
        PdvCta_Env,
        PdvCta_NomCta,
        PdvCta_NumImp,
        PdvCta_TipVxt,
        PdvCta_StaAbi,
        PdvCta_Pro,
        PdvCta_91,
        PdvCta_92,
        PdvCta_93,
        PdvCta_94,
        PdvCta_95,
        PdvCta_96,
        PdvCta_97,
        PdvCta_98,
        PdvCta_99,
        PdvCta_Dia,
        PdvCta_Tip,
        PdvCta_Hom,
        PdvCta_Fwd,
        PdvCta_Nota,
        PdvCta_StaEsEfe,
        PdvCta_SubCalc,
        PdvCta_IvaCalc,
        PdvCta_StaWeb,
        PdvCta_Hrc,
        PdvCta_Caj,
        PdvCta_FolTxt
    )
    VALUES
        (
            @PdvCta_Hor, @PdvCta_Fec, @PdvCta_Pos, @PdvCta_Cta, @PdvCta_Per, @PdvCta_Not, @PdvCta_Abr, @PdvCta_Cla, @PdvCta_Cli,
            @PdvCta_Sub, @PdvCta_Iva, @PdvCta_Cre, @PdvCta_Cam, @PdvCta_Fol, @PdvCta_Loc, @PdvCta_Sta, @PdvCta_Env, @PdvCta_NomCta, @PdvCta_NumImp,
            @PdvCta_TipVxt, @PdvCta_StaAbi, @PdvCta_Pro, @PdvCta_91, @PdvCta_92, @PdvCta_93, @PdvCta_94, @PdvCta_95, @PdvCta_96, @PdvCta_97,
            @PdvCta_98, @PdvCta_99, @PdvCta_Dia, @PdvCta_Tip, @PdvCta_Hom, @PdvCta_Fwd, @PdvCta_Nota, @PdvCta_StaEsEfe, @PdvCta_SubCalc,
            @PdvCta_IvaCalc, @PdvCta_StaWeb, @PdvCta_Hrc, @PdvCta_Caj, @PdvCta_FolTxt
        );
    SELECT SCOPE_IDENTITY();
    END
ELSE
BEGIN
    SELECT -128;
END
COMMIT TRAN;"

            Dim executeScalar As Object

            ' The Using blocks dispose the command and connection even when ExecuteScalar throws.
            Using objConexion As New SqlConnection(mStrBDPdvConn)

                Using objComando As New SqlCommand

                    With objComando

                        .Connection = objConexion

                        .CommandType = CommandType.Text

                        .CommandText = query
                    End With

                    ' Cli, Caj, Hrc and FolTxt are sent as DBNull whatever insertInto holds, and
                    ' @PdvCta_Fec takes the DateTime itself rather than the formatted fecha
                    ' string.
                    With objComando.Parameters

                        .Add("@PdvCta_Hor", SqlDbType.Char).Value = insertInto.hora
                        .Add("@PdvCta_Fec", SqlDbType.DateTime).Value = date_now
                        .Add("@PdvCta_Pos", SqlDbType.Char).Value = insertInto.pos
                        .Add("@PdvCta_Cta", SqlDbType.Char).Value = insertInto.cuenta
                        .Add("@PdvCta_Per", SqlDbType.Int).Value = insertInto.num_personas
                        .Add("@PdvCta_Not", SqlDbType.Int).Value = insertInto.num_notas
                        .Add("@PdvCta_Abr", SqlDbType.Char).Value = insertInto.empleado_abridor_num
                        .Add("@PdvCta_Cla", SqlDbType.Char).Value = insertInto.tipo_cuenta
                        .Add("@PdvCta_Cli", SqlDbType.Char).Value = DBNull.Value

                        .Add("@PdvCta_Sub", SqlDbType.Decimal).Value = insertInto.sub
                        .Add("@PdvCta_Iva", SqlDbType.Decimal).Value = insertInto.iva
                        .Add("@PdvCta_Cre", SqlDbType.Decimal).Value = insertInto.cre
                        .Add("@PdvCta_Cam", SqlDbType.Decimal).Value = insertInto.cam

                        .Add("@PdvCta_Caj", SqlDbType.Char).Value = DBNull.Value
                        .Add("@PdvCta_Fol", SqlDbType.Int).Value = insertInto.folio
                        .Add("@PdvCta_Loc", SqlDbType.Char).Value = insertInto.locacion
                        .Add("@PdvCta_Hrc", SqlDbType.Char).Value = DBNull.Value

                        .Add("@PdvCta_Sta", SqlDbType.Char).Value = insertInto.sta
                        .Add("@PdvCta_Env", SqlDbType.Int).Value = insertInto.env
                        .Add("@PdvCta_NomCta", SqlDbType.Char).Value = rawNomCta
                        .Add("@PdvCta_NumImp", SqlDbType.Int).Value = insertInto.numero_impreso
                        .Add("@PdvCta_TipVxt", SqlDbType.Char).Value = insertInto.tip_vxt
                        ' estado_abierto "0" is both the value inserted and the value the
                        ' duplicate check matches, so these must stay in step.
                        .Add("@PdvCta_StaAbi", SqlDbType.Char).Value = insertInto.estado_abierto
                        .Add("@PdvCta_Pro", SqlDbType.Decimal).Value = insertInto.pro
                        .Add("@PdvCta_91", SqlDbType.Decimal).Value = insertInto.pago1
                        .Add("@PdvCta_92", SqlDbType.Decimal).Value = insertInto.pago2
                        .Add("@PdvCta_93", SqlDbType.Decimal).Value = insertInto.pago3
                        .Add("@PdvCta_94", SqlDbType.Decimal).Value = insertInto.pago4
                        .Add("@PdvCta_95", SqlDbType.Decimal).Value = insertInto.pago5
                        .Add("@PdvCta_96", SqlDbType.Decimal).Value = insertInto.pago6
                        .Add("@PdvCta_97", SqlDbType.Decimal).Value = insertInto.pago7
                        .Add("@PdvCta_98", SqlDbType.Decimal).Value = insertInto.pago8
                        .Add("@PdvCta_99", SqlDbType.Decimal).Value = insertInto.pago9
                        .Add("@PdvCta_FolTxt", SqlDbType.Char).Value = DBNull.Value

                        .Add("@PdvCta_Dia", SqlDbType.Int).Value = insertInto.dia
                        .Add("@PdvCta_Tip", SqlDbType.Int).Value = insertInto.tipo
                        .Add("@PdvCta_Hom", SqlDbType.Int).Value = insertInto.hom
                        .Add("@PdvCta_Fwd", SqlDbType.Char).Value = insertInto.fwd
                        .Add("@PdvCta_Nota", SqlDbType.Char).Value = insertInto.nota
                        .Add("@PdvCta_StaEsEfe", SqlDbType.Char).Value = insertInto.sta_es_efe
                        .Add("@PdvCta_NumPro", SqlDbType.Char).Value = DBNull.Value
                        .Add("@PdvCta_SubCalc", SqlDbType.Decimal).Value = insertInto.sub_cal
                        .Add("@PdvCta_IvaCalc", SqlDbType.Decimal).Value = insertInto.iva_cal
                        .Add("@PdvCta_StaWeb", SqlDbType.Int).Value = insertInto.sta_web

                    End With

                    objConexion.Open()

                    ' Devuelve el PdvCta_Ide insertado en la BD.
                    executeScalar = objComando.ExecuteScalar

                    objComando.Parameters.Clear()

                    objConexion.Close()

                End Using

            End Using

            ' -128 means an open row already existed and nothing was inserted; the caller gets an
            ' error JSON instead of an account.
            If executeScalar = -128 Then
                returnValue = JsonConvert.SerializeObject(New With {
                    .timestamp = Date.Now.ToString("yyyy-MM-dd HH:mm:ss"),
                    .message = "La cuenta que desea abrir ya se encuentra abierta",
                    .details = "uri=" & mStrUri & ";client=" & mIp.Trim(),
                    .error = "La cuenta que desea abrir ya se encuentra abierta"
                })
            Else
                ' The identity returned by SCOPE_IDENTITY becomes the id, so the response matches
                ' the inserted row.
                insertInto.id = CInt(executeScalar)
                returnValue = JsonConvert.SerializeObject(insertInto).ToString()
            End If

            WriteBackendLog(mStrGUID & " -- " & mIp & " -- " & mMethod & " -- " & mStrUri & " -- Request: & " & value & " Response: " & returnValue, 0, Nothing)

        Catch ex As Exception
            ' Covers bad JSON, conversion errors from CInt and database errors, and replaces any
            ' earlier return value with the generic error JSON.
            WriteBackendLog(mStrGUID & " -- " & mIp & " -- " & mMethod & " -- " & mStrUri & " -- ERROR Request: " & value, 3, ex)
            returnValue = JsonConvert.SerializeObject(New With {
                .timestamp = Date.Now.ToString("yyyy-MM-dd HH:mm:ss"),
                .message = "Ha ocurrido un error al abrir esta cuenta. Contacte con soporte técnico.",
                .details = "uri=" & mStrUri & ";client=" & mIp.Trim(),
                .error = "Ha ocurrido un error al abrir esta cuenta. Contacte con soporte técnico."
            })
        End Try

' Reached only from the configuration failure above, so the default JSON is returned.
skipreturn:

        Return returnValue

    End Function


    ''' <summary>
    ''' Sets the status of account cuentaid to the status in the JSON body and answers with the
    ''' updated account as a CuentaVista. The default JSON, with null message and error, is returned
    ''' when the configuration cannot be read, when the update yields no row, or when the row cannot
    ''' be converted.
    ''' </summary>
    Async Function PostCambiarStatus(ByVal cuentaid As String, ByVal value As String, ByVal stip As String, ByVal stguid As String, ByVal uri As String, ByVal method As String) As Task(Of String)
        Dim returnValue As String = Nothing

        mIp = stip
        mStrGUID = stguid
        mStrUri = uri
        mMethod = method
        returnValue = JsonConvert.SerializeObject(New With {
            .timestamp = Date.Now.ToString("yyyy-MM-dd HH:mm:ss"),
            .message = Nothing,
            .details = "uri=" & mStrUri & ";client=" & mIp.Trim,
            .error = Nothing
        })

        Try

            ' Unlike PostCuentaAbrir, this returns directly, so nothing beyond the error line is
            ' logged.
            If Not ReadBackEndCFGJSONFILE(False) Then
                WriteBackendLog(mStrGUID & " -- " & mIp & " -- " & mMethod & " -- " & mStrUri & " -- Error ReadBackEndCFGJSONFILE.", 3, Nothing)
                Return returnValue
            End If

            ' The body is deserialized before cuentaid is checked, so a malformed body throws even
            ' when the id is not numeric.
            Dim rawCambiarStatus As String = (JsonConvert.DeserializeObject(Of CuentaIdCambiarStatus)(value)).status
            ' A non-numeric id skips the update and returns an empty string. The label sits inside
            ' the Try, so this path is still logged.
            If Not IsNumeric(cuentaid) Then
                returnValue = String.Empty
                GoTo skipreturn
            End If

            ' UpdCuentaEstado logs its own failures and then returns an empty table.
            dtCuenta = Await Task.Run(Function() New be With {.mintPdvCta_Con_ = cuentaid, .mstrPdvCta_Sta_ = rawCambiarStatus}.UpdCuentaEstado())

            ' Only the first row of the shared dtCuenta table is used, converted with RowToObject
            ' mode 1.
            If dtCuenta.Rows.Count > 0 Then

                Dim Cuenta As CuentaVista = RowToObject(dtCuenta.Rows(0), 1, Nothing)

                If Not IsNothing(Cuenta) Then
                    ' Serialized with JSONDecimalSettings, whereas PostCuentaAbrir uses the
                    ' default settings.
                    returnValue = JsonConvert.SerializeObject(Cuenta, JSONDecimalSettings).ToString()
                End If

            End If

' Both the normal path and the non-numeric-id path arrive here and are logged at level 0 with the
' request and the response.
skipreturn:

            WriteBackendLog(mStrGUID & " -- " & mIp & " -- " & mMethod & " -- " & mStrUri & " -- Request: & " & value & " Response: " & returnValue, 0, Nothing)

        Catch ex As Exception

            ' Any exception from deserializing, updating or converting is logged with the
            ' exception and answered with the same generic error JSON that PostCuentaAbrir uses.
            WriteBackendLog(mStrGUID & " -- " & mIp & " -- " & mMethod & " -- " & mStrUri & " -- ERROR Request: " & value, 3, ex)
            returnValue = JsonConvert.SerializeObject(New With {
                .timestamp = Date.Now.ToString("yyyy-MM-dd HH:mm:ss"),
                .message = "Ha ocurrido un error al abrir esta cuenta. Contacte con soporte técnico.",
                .details = "uri=" & mStrUri & ";client=" & mIp.Trim(),
                .error = "Ha ocurrido un error al abrir esta cuenta. Contacte con soporte técnico."
            })

        End Try
        ' The result is one of four values: the serialized account, the default JSON, an empty
        ' string, or the error JSON.
        Return returnValue

    End Function

End Class
