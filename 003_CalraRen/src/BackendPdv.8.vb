' Data-access helpers for the point-of-sale database: each nested class holds its inputs in public
' fields that the caller sets before calling its single method. That method builds a SQL text
' command on the shared connection string and returns a DataTable, a Boolean or a count. Reads go
' through SqlDataAdapter.Fill, which opens and closes the connection itself, while the update in
' ba and the count in bd open it explicitly. Every method logs failures through WriteBackendLog
' with the shared request values. All but bd then swallow the exception and return an empty or
' partly filled table, or False, so an empty result can mean either no rows or an error.
Imports System.Data.SqlClient

Partial Public Class BackendPdv
    Partial Friend NotInheritable Class az
        ''' <summary>
        ''' Employee key filter for GetEmployee; when Nothing or empty, the query returns every row
        ''' of vwEmp.
        ''' </summary>
        Public mstrPdvEmp_Cve_ As String

        ''' <summary>
        ''' Reads employees from the vwEmp view under Spanish aliases. Text columns are trimmed on
        ''' both sides, and status and shift are cast to INT so they come back as integers.
        ''' </summary>
        Friend Function GetEmployee() As DataTable
            Dim dtEmployee As New DataTable

            Try

                Dim strQueryString As String = "
SELECT
    LTRIM( RTRIM( [aCve] ) ) AS id,
    LTRIM( RTRIM( [aNomL] ) ) AS nombre_largo,
    LTRIM( RTRIM( [aNomC] ) ) AS nombre_corto,
    [aAut] AS autorizacion,
    LTRIM( RTRIM( [aPsw] ) ) AS contrasena,
    LTRIM( RTRIM( [aEmail] ) ) AS correo,
    CAST( [aSta] AS INT ) AS status,
    CAST( [aTur] AS INT ) AS turno,
    [aVec] AS vec,
    [aVecEmpPos] AS vec_emp_pos,
    [aMaxCta] AS max_ctas
FROM
    [BDPdv].[dbo].[vwEmp]"

                ' The WHERE clause is appended only for a non-empty key, so an empty key lists all
                ' employees rather than matching none.
                If Not String.IsNullOrEmpty(mstrPdvEmp_Cve_) Then
                    strQueryString &= " WHERE [aCve] = @aCve"
                End If

                Using clnConnection As New Data.SqlClient.SqlConnection(mStrBDPdvConn)
                    Using cmdCommand As New Data.SqlClient.SqlCommand(strQueryString, clnConnection)
                        cmdCommand.CommandType = CommandType.Text
                        ' @aCve is bound even when the WHERE clause was not appended, and a
                        ' parameter the text never references has no effect. The If sends an empty
                        ' string instead of Nothing.
                        cmdCommand.Parameters.AddWithValue("@aCve", If(mstrPdvEmp_Cve_, String.Empty))
                        Using adpAdapter As New Data.SqlClient.SqlDataAdapter(cmdCommand)
                            ' Fill opens and closes the connection itself, so no explicit Open is
                            ' needed here.
                            adpAdapter.Fill(dtEmployee)
                        End Using
                    End Using
                End Using
            Catch ex As Exception

                ' The failure is logged and swallowed; dtEmployee is still returned and may be
                ' empty or partly filled.
                WriteBackendLog(mStrGUID & " -- " & mip & " -- " & mmethod & " -- " & mstruri & " -- ERROR: ", 3, ex)
            End Try

            Return dtEmployee
        End Function

    End Class

    Friend NotInheritable Class ba
        ''' <summary>
        ''' New value written to PdvEmp_Sta.
        ''' </summary>
        Public mintPdvEmp_Sta_ As Integer
        ''' <summary>
        ''' Key of the employee row whose status is changed.
        ''' </summary>
        Public mstrPdvEmp_Cve_ As String

        ''' <summary>
        ''' Sets the status of the employee with the given key. True only means no exception
        ''' occurred: the row count from ExecuteNonQuery is discarded, so a key that matches no row
        ''' still returns True.
        ''' </summary>
        Friend Function InsEmpleado() As Boolean

            Try

                Dim strQuery As String = "
UPDATE PdvEmp
SET PdvEmp.PdvEmp_Sta = @PdvEmp_Sta
WHERE
    PdvEmp_Cve = @PdvEmp_Cve"

                Using clnConnection As New Data.SqlClient.SqlConnection(Vars.mStrBDPdvConn)
                    Using cmdCommand As New SqlCommand
                        With cmdCommand
                            .Connection = clnConnection
                            .CommandType = CommandType.Text
                            .CommandText = strQuery

                            With .Parameters
                                .Add("@PdvEmp_Sta", SqlDbType.Int).Value = mintPdvEmp_Sta_
                                .Add("@PdvEmp_Cve", SqlDbType.Char).Value = mstrPdvEmp_Cve_
                            End With

                            ' ExecuteNonQuery needs an open connection, unlike Fill. The Using
                            ' block disposes the connection even if execution throws before Close.
                            clnConnection.Open()
                            .ExecuteNonQuery()
                            clnConnection.Close()

                        End With
                    End Using

                End Using

            Catch ex As Exception
                ' Any failure, from opening the connection to running the update, is logged and
                ' reported to the caller as False.
                WriteBackendLog(Vars.mStrGUID & " -- " & Vars.mip & " -- " & Vars.mmethod & " -- " & Vars.mstruri & " -- ERROR: ", 3, ex)

                Return False
            End Try

            Return True
        End Function

    End Class

    Friend NotInheritable Class bb
        ''' <summary>
        ''' Value compared with PdvCdx_Ptr; left at its default of 0, it selects rows whose
        ''' PdvCdx_Ptr equals '0'.
        ''' </summary>
        Public mintPdvEmp_Sta_ As Integer

        ''' <summary>
        ''' Returns the PdvCdx rows whose PdvCdx_Ptr equals mintPdvEmp_Sta_, ordered by id
        ''' ascending, with bono cast to varchar. After a logged error the table comes back empty or
        ''' partly filled.
        ''' </summary>
        Friend Function GetCuentasByEmpleado() As DataTable
            Dim dtCtas As New DataTable

            Try

                ' The integer is concatenated into the SQL text inside quotes rather than bound as
                ' a parameter. For example, 12 becomes PdvCdx_Ptr = '12' and the server compares
                ' the column against that literal.
                Dim strQuery As String = "
SELECT
    PdvCdx.PdvCdx_Cve AS id,
    PdvCdx.PdvCdx_Ptr AS cuenta_perteneciente,
    PdvCdx.PdvCdx_Hor AS hora,
    PdvCdx.PdvCdx_Fec AS fecha,
    PdvCdx.PdvCdx_Pos AS pos,
    PdvCdx.PdvCdx_Cta AS cuenta_id,
    PdvCdx.PdvCdx_Not AS [not],
    PdvCdx.PdvCdx_StaEnv AS sta_env,
    PdvCdx.PdvCdx_Can AS can,
    PdvCdx.PdvCdx_Uni AS uni,
    PdvCdx.PdvCdx_Sub AS sub,
    PdvCdx.PdvCdx_Vod AS vod,
    PdvCdx.PdvCdx_GteCanc AS cancelado_gerente,
    PdvCdx.PdvCdx_HorCanc AS hora_cancelado,
    PdvCdx.PdvCdx_Plu AS plu_id,
    PdvCdx.PdvCdx_Iva AS iva,
    PdvCdx.PdvCdx_Abr AS abr,
    PdvCdx.PdvCdx_Ord AS ord,
    PdvCdx.PdvCdx_Loc AS loc,
    PdvCdx.PdvCdx_Mca AS mca,
    PdvCdx.Pdvcdx_Reo AS reo,
    PdvCdx.PdvCdx_NomL AS nombre_largo,
    PdvCdx.PdvCdx_NomC AS nombre_corto,
    PdvCdx.PdvCdx_VodImp AS vod_imp,
    PdvCdx.PdvCdx_StaAbi AS status_abierto,
    PdvCdx.PdvCdx_Fwd AS fwd,
    PdvCdx.PdvCdx_Sku AS sku,
    PdvCdx.PdvCdx_NumVen AS num_vendedor,
    CAST( PdvCdx.PdvCdx_Bono AS varchar ) AS bono,
    PdvCdx.PdvCdx_StaCort AS sta_cort,
    PdvCdx.PdvCdx_TabIva AS tab_iva,
    PdvCdx.PdvCdx_SubCalc AS sub_calc,
    PdvCdx.PdvCdx_IvaCalc AS iva_calc,
    PdvCdx.PdvCdx_DscCalc AS dsc_calc
FROM
    dbo.PdvCdx
WHERE
    PdvCdx.PdvCdx_Ptr = '" & mintPdvEmp_Sta_ & "'
ORDER BY
    id ASC"

                Using clnConnection As New Data.SqlClient.SqlConnection(Vars.mStrBDPdvConn)
                    Using cmdCommand As New Data.SqlClient.SqlCommand(strQuery, clnConnection)
                        cmdCommand.CommandType = CommandType.Text

                        Using adpAdapter As New Data.SqlClient.SqlDataAdapter(cmdCommand)
                            adpAdapter.Fill(dtCtas)
                        End Using
                    End Using
                End Using
            Catch ex As Exception

                WriteBackendLog(Vars.mStrGUID & " -- " & Vars.mip & " -- " & Vars.mmethod & " -- " & Vars.mstruri & " -- ERROR: ", 3, ex)
            End Try

            Return dtCtas
        End Function

    End Class

    Friend NotInheritable Class bc
        ''' <summary>
        ''' Chooses the filter in GetCuentaByType: 0 all accounts, 1 open state plus status, 2
        ''' opener plus both states, 3 a single PdvCta_Con. Any other value returns an empty table
        ''' without querying.
        ''' </summary>
        Public mintPdvCta_Sta_ As Integer
        Public mstrPdvCta_StaAbi_ As String
        Public mstrPdvCta_Sta_ As String
        Public mstrPdvCta_Abr_ As String

        ''' <summary>
        ''' Reads PdvCta account rows under the filter chosen by mintPdvCta_Sta_. The date comes
        ''' back as text via CONVERT style 25, and empleado_abridor is always NULL in the result.
        ''' </summary>
        Friend Function GetCuentaByType() As DataTable

            Dim dtCuentas As New DataTable
            Try
                Dim strQuery As String = "
SELECT
    PdvCta.PdvCta_Con AS id,
    PdvCta.PdvCta_Hor AS hora,
    CONVERT ( VARCHAR, PdvCta.PdvCta_Fec, 25 ) AS fecha,
    PdvCta.PdvCta_Pos AS pos,
    PdvCta.PdvCta_Cta AS cuenta,
    PdvCta.PdvCta_Per AS num_personas,
    PdvCta.PdvCta_Not AS num_notas,
    PdvCta.PdvCta_Abr AS empleado_abridor_num,
    NULL AS empleado_abridor,
    PdvCta.PdvCta_Cla AS tipo_cuenta,
    PdvCta.PdvCta_Cli AS cliente,
    PdvCta.PdvCta_Sub AS sub,
    PdvCta.PdvCta_Iva AS iva,
    PdvCta.PdvCta_Cre AS cre,
    PdvCta.PdvCta_Cam AS cam,
    PdvCta.PdvCta_Caj AS caja,
    PdvCta.PdvCta_Fol AS folio,
    PdvCta.PdvCta_Loc AS locacion,
    PdvCta.PdvCta_Hrc AS hrc,
    PdvCta.PdvCta_Sta AS sta,
    PdvCta.PdvCta_Env AS env,
    PdvCta.PdvCta_NomCta AS nombre_cuenta,
    PdvCta.PdvCta_NumImp AS numero_impreso,
    PdvCta.PdvCta_TipVxt AS tip_vxt,
    PdvCta.PdvCta_StaAbi AS estado_abierto,
    CAST ( PdvCta.PdvCta_Pro AS VARCHAR ) AS pro,
    PdvCta.PdvCta_91 AS pago1,
    PdvCta.PdvCta_92 AS pago2,
    PdvCta.PdvCta_93 AS pago3,
    PdvCta.PdvCta_94 AS pago4,
    PdvCta.PdvCta_95 AS pago5,
    PdvCta.PdvCta_96 AS pago6,
    PdvCta.PdvCta_97 AS pago7,
    PdvCta.PdvCta_98 AS pago8,
    PdvCta.PdvCta_99 AS pago9,
    PdvCta.PdvCta_FolTxt AS folio_txt,
    PdvCta.PdvCta_Dia AS dia,
    PdvCta.PdvCta_Tip AS tipo,
    PdvCta.PdvCta_Hom AS hom,
    PdvCta.PdvCta_Fwd AS fwd,
    PdvCta.PdvCta_Nota AS nota,
    PdvCta.PdvCta_StaEsEfe AS sta_es_efe,
    PdvCta.PdvCta_NumPro AS num_pro,
    PdvCta.PdvCta_SubCalc AS sub_cal,
    PdvCta.PdvCta_IvaCalc AS iva_cal,
    PdvCta.PdvCta_StaWeb AS sta_web
FROM
    dbo.PdvCta "

                Select Case mintPdvCta_Sta_

                    ' Case 0 has no statements, so no WHERE clause is added and every account is
                    ' returned; VB does not fall through into Case 1.
                    Case 0
                    Case 1
                        strQuery &= " WHERE PdvCta_StaAbi = @PdvCta_StaAbi AND PdvCta_Sta = @PdvCta_Sta"
                    Case 2
                        ' Case 2 narrows Case 1 by opener: with mstrPdvCta_Abr_ = "5", only rows
                        ' with PdvCta_Abr = '5' that also match both state fields are returned.
                        strQuery &= " WHERE PdvCta_Abr = @PdvCta_Abr AND PdvCta_StaAbi = @PdvCta_StaAbi AND PdvCta_Sta = @PdvCta_Sta"
                    Case 3
                        strQuery &= " WHERE PdvCta_Con = @PdvCta_Con"

                    Case Else
                        ' Unknown selectors exit before any connection is made, returning a table
                        ' with no columns and no rows.
                        Return dtCuentas

                End Select

                Using clnConnection As New SqlClient.SqlConnection(Vars.mStrBDPdvConn)
                    Using cmdCommand As New SqlClient.SqlCommand(strQuery, clnConnection)
                        cmdCommand.CommandType = CommandType.Text

                        ' All four parameters are bound whatever the case; ones the chosen WHERE
                        ' clause does not reference have no effect. Fields left Nothing are sent
                        ' as empty strings, which match only empty column values.
                        With cmdCommand.Parameters
                            .AddWithValue("@PdvCta_StaAbi", If(mstrPdvCta_StaAbi_, String.Empty))
                            .AddWithValue("@PdvCta_Sta", If(mstrPdvCta_Sta_, String.Empty))
                            .AddWithValue("@PdvCta_Abr", If(mstrPdvCta_Abr_, String.Empty))
                            .AddWithValue("@PdvCta_Con", If(mstrPdvCta_Abr_, String.Empty))
                        End With

                        Using adpAdapter As New SqlClient.SqlDataAdapter(cmdCommand)
                            adpAdapter.Fill(dtCuentas)
                        End Using
                    End Using
                End Using

            Catch ex As Exception

                ' The error is logged and swallowed, so the caller receives dtCuentas, which may
                ' be empty, exactly as for a filter that matches nothing.
                WriteBackendLog(mStrGUID & " - - " & mip & " -- " & mmethod & " -- " & mstruri & " -- ERROR GetCuentaByTypeAsync ", 3, ex)
            End Try

            Return dtCuentas
        End Function

    End Class

    Friend NotInheritable Class bd
        ''' <summary>
        ''' Opener value compared with PdvCta_Abr; Nothing is sent as an empty string.
        ''' </summary>
        Public mstrPdvCta_Abr_ As String
        ''' <summary>
        ''' Open-state value compared with PdvCta_StaAbi; Nothing is sent as an empty string.
        ''' </summary>
        Public mstrPdvCta_StaAbi As String

        ''' <summary>
        ''' Counts the accounts with this opener and open state. COUNT on a column skips rows where
        ''' PdvCta_Cta is NULL. COUNT always yields an integer, so ExecuteScalar never returns
        ''' Nothing here. After a failure the error is logged and passed on to the caller.
        ''' </summary>
        Friend Function GetCuentCountAllCuentasEmpleado() As Integer
            Dim intCta As Integer

            Try

                Dim strQuery As String = "
SELECT COUNT(PdvCta_Cta) FROM PdvCta
WHERE PdvCta_Abr = @PdvCta_Abr AND PdvCta_StaAbi = @PdvCta_StaAbi"

                Using clnConnection As New SqlClient.SqlConnection(Vars.mStrBDPdvConn)
                    Using cmdCommand As New SqlClient.SqlCommand(strQuery, clnConnection)
                        cmdCommand.Connection = clnConnection
                        cmdCommand.CommandType = CommandType.Text
                        cmdCommand.CommandText = strQuery

                        cmdCommand.Parameters.AddWithValue("@PdvCta_Abr", If(mstrPdvCta_Abr_, String.Empty))
                        cmdCommand.Parameters.AddWithValue("@PdvCta_StaAbi", If(mstrPdvCta_StaAbi, String.Empty))

                        ' ExecuteScalar needs an open connection, so Open comes after the
                        ' parameters are set and right before the read.
                        clnConnection.Open()
                        ' CInt converts the boxed COUNT result; opener and state values that match
                        ' no rows yield 0.
                        intCta = CInt(cmdCommand.ExecuteScalar())
                        clnConnection.Close()
                    End Using
                End Using

            Catch ex As Exception
                WriteBackendLog(mStrGUID & " - - " & mip & " -- " & mmethod & " -- " & mstruri & " -- ERROR GetCuentaCountAllCuentasEmpleadoAsync ", 3, ex)
                ' Throw without an operand rethrows the same exception with its stack trace, so
                ' the Return below runs only on success.
                Throw
            End Try

            Return intCta
        End Function

    End Class

    Friend NotInheritable Class be
        ''' <summary>
        ''' Account key, held as a String but bound as SqlDbType.Int, so it must contain an integer
        ''' in text form such as "42". Otherwise the command fails and the Catch returns an empty
        ''' table.
        ''' </summary>
        Public mintPdvCta_Con_ As String
        ''' <summary>
        ''' New value written to PdvCta_Sta.
        ''' </summary>
        Public mstrPdvCta_Sta_ As String

        ''' <summary>
        ''' Sets the status of one account and returns that account's row. The SELECT runs after the
        ''' UPDATE in the same batch, so sta already shows the new value. If no account has the key,
        ''' IF EXISTS skips both statements, no result set comes back and the table stays empty.
        ''' </summary>
        Friend Function UpdCuentaEstado() As DataTable
            Dim dtCuentas As New DataTable

            Try

                Dim strQuery As String = "
IF EXISTS ( SELECT PdvCta_Con FROM PdvCta WHERE PdvCta_Con = @PdvCta_Con )
BEGIN
    UPDATE PdvCta
        SET PdvCta_Sta = @PdvCta_Sta
    WHERE
        PdvCta_Con = @PdvCta_Con;
    SELECT
        PdvCta.PdvCta_Con AS id,
        PdvCta.PdvCta_Hor AS hora,
        CONVERT ( VARCHAR, PdvCta.PdvCta_Fec, 25 ) AS fecha,
        PdvCta.PdvCta_Pos AS pos,
        PdvCta.PdvCta_Cta AS cuenta,
        PdvCta.PdvCta_Per AS num_personas,
        PdvCta.PdvCta_Not AS num_notas,
        PdvCta.PdvCta_Abr AS empleado_abridor_num,
        NULL AS empleado_abridor,
        PdvCta.PdvCta_Cla AS tipo_cuenta,
        PdvCta.PdvCta_Cli AS cliente,
        PdvCta.PdvCta_Sub AS sub,
        PdvCta.PdvCta_Iva AS iva,
        PdvCta.PdvCta_Cre AS cre,
        PdvCta.PdvCta_Cam AS cam,
        PdvCta.PdvCta_Caj AS caja,
        PdvCta.PdvCta_Fol AS folio,
        PdvCta.PdvCta_Loc AS locacion,
        PdvCta.PdvCta_Hrc AS hrc,
        PdvCta.PdvCta_Sta AS sta,
        PdvCta.PdvCta_Env AS env,
        PdvCta.PdvCta_NomCta AS nombre_cuenta,
        PdvCta.PdvCta_NumImp AS numero_impreso,
        PdvCta.PdvCta_TipVxt AS tip_vxt,
        PdvCta.PdvCta_StaAbi AS estado_abierto,
        CAST ( PdvCta.PdvCta_Pro AS VARCHAR ) AS pro,
        PdvCta.PdvCta_91 AS pago1,
        PdvCta.PdvCta_92 AS pago2,
        PdvCta.PdvCta_93 AS pago3,
        PdvCta.PdvCta_94 AS pago4,
        PdvCta.PdvCta_95 AS pago5,
        PdvCta.PdvCta_96 AS pago6,
        PdvCta.PdvCta_97 AS pago7,
        PdvCta.PdvCta_98 AS pago8,
        PdvCta.PdvCta_99 AS pago9,
        PdvCta.PdvCta_FolTxt AS folio_txt,
        PdvCta.PdvCta_Dia AS dia,
        PdvCta.PdvCta_Tip AS tipo,
        PdvCta.PdvCta_Hom AS hom,
        PdvCta.PdvCta_Fwd AS fwd,
        PdvCta.PdvCta_Nota AS nota,
        PdvCta.PdvCta_StaEsEfe AS sta_es_efe,
        PdvCta.PdvCta_NumPro AS num_pro,
        PdvCta.PdvCta_SubCalc AS sub_cal,
        PdvCta.PdvCta_IvaCalc AS iva_cal,
        PdvCta.PdvCta_StaWeb AS sta_web
    FROM
        dbo.PdvCta
    WHERE
        PdvCta_Con = @PdvCta_Con;
END
"
                Using clnconnection As New SqlClient.SqlConnection(Vars.mStrBDPdvConn)
                    Using cmdcommand As New SqlClient.SqlCommand(strQuery, clnconnection)
                        cmdcommand.CommandType = CommandType.Text
                        cmdcommand.CommandType = CommandType.Text
                        cmdcommand.CommandText = strQuery

                        With cmdcommand.Parameters
                            ' The String key is converted to an integer when the command runs; a
                            ' non-numeric value fails there and is caught below.
                            .Add("@PdvCta_Con", SqlDbType.Int).Value = mintPdvCta_Con_
                            .Add("@PdvCta_Sta", SqlDbType.Char).Value = mstrPdvCta_Sta_
                        End With

                        ' Fill runs the whole batch. The UPDATE returns no rows, so the table is
                        ' built from the SELECT result alone, giving one row for an existing key.
                        Using adpAdapter As New Data.SqlClient.SqlDataAdapter(cmdcommand)
                            adpAdapter.Fill(dtCuentas)
                        End Using
                    End Using
                End Using
            Catch ex As Exception

                ' The error is logged and swallowed; the caller gets an empty table,
                ' indistinguishable from an unknown key.
                WriteBackendLog(Vars.mStrGUID & " - - " & Vars.mip & " -- " & Vars.mmethod & " -- " & Vars.mstruri & " -- ERROR RowToObject ", 3, ex)

            End Try

            Return dtCuentas

        End Function

    End Class

    Friend NotInheritable Class bf
        ''' <summary>
        ''' Account key as a String bound as SqlDbType.Int, so it must hold an integer in text form,
        ''' as in UpdCuentaEstado.
        ''' </summary>
        Public mintPdvCta_Con_ As String
        ''' <summary>
        ''' New account name written to PdvCta_NomCta.
        ''' </summary>
        Public mstrPdvCta_NomCta_ As String

        ''' <summary>
        ''' Renames one account and returns its row with the same guarded UPDATE-then-SELECT batch
        ''' as UpdCuentaEstado. Here nombre_cuenta is trimmed on both sides, while UpdCuentaEstado
        ''' returns it untrimmed.
        ''' </summary>
        Friend Function UpdCuentaName() As DataTable
            Dim dtCuenta As New DataTable

            Try

                Dim strQuery As String = "
IF EXISTS ( SELECT PdvCta_Con FROM PdvCta WHERE PdvCta_Con = @PdvCta_Con )
BEGIN
    UPDATE PdvCta
        SET PdvCta_NomCta = @PdvCta_NomCta
    WHERE
        PdvCta_Con = @PdvCta_Con;
    SELECT
        PdvCta.PdvCta_Con AS id,
        PdvCta.PdvCta_Hor AS hora,
        CONVERT ( VARCHAR, PdvCta.PdvCta_Fec, 25 ) AS fecha,
        PdvCta.PdvCta_Pos AS pos,
        PdvCta.PdvCta_Cta AS cuenta,
        PdvCta.PdvCta_Per AS num_personas,
        PdvCta.PdvCta_Not AS num_notas,
        PdvCta.PdvCta_Abr AS empleado_abridor_num,
        NULL AS empleado_abridor,
        PdvCta.PdvCta_Cla AS tipo_cuenta,
        PdvCta.PdvCta_Cli AS cliente,
        PdvCta.PdvCta_Sub AS sub,
        PdvCta.PdvCta_Iva AS iva,
        PdvCta.PdvCta_Cre AS cre,
        PdvCta.PdvCta_Cam AS cam,
        PdvCta.PdvCta_Caj AS caja,
        PdvCta.PdvCta_Fol AS folio,
        PdvCta.PdvCta_Loc AS locacion,
        PdvCta.PdvCta_Hrc AS hrc,
        PdvCta.PdvCta_Sta AS sta,
        PdvCta.PdvCta_Env AS env,
        LTRIM(RTRIM(PdvCta.PdvCta_NomCta)) AS nombre_cuenta,
        PdvCta.PdvCta_NumImp AS numero_impreso,
        PdvCta.PdvCta_TipVxt AS tip_vxt,
        PdvCta.PdvCta_StaAbi AS estado_abierto,
        CAST ( PdvCta.PdvCta_Pro AS VARCHAR ) AS pro,
        PdvCta.PdvCta_91 AS pago1,
        PdvCta.PdvCta_92 AS pago2,
        PdvCta.PdvCta_93 AS pago3,
        PdvCta.PdvCta_94 AS pago4,
        PdvCta.PdvCta_95 AS pago5,
        PdvCta.PdvCta_96 AS pago6,
        PdvCta.PdvCta_97 AS pago7,
        PdvCta.PdvCta_98 AS pago8,
        PdvCta.PdvCta_99 AS pago9,
        PdvCta.PdvCta_FolTxt AS folio_txt,
        PdvCta.PdvCta_Dia AS dia,
        PdvCta.PdvCta_Tip AS tipo,
        PdvCta.PdvCta_Hom AS hom,
        PdvCta.PdvCta_Fwd AS fwd,
        PdvCta.PdvCta_Nota AS nota,
        PdvCta.PdvCta_StaEsEfe AS sta_es_efe,
        PdvCta.PdvCta_NumPro AS num_pro,
        PdvCta.PdvCta_SubCalc AS sub_cal,
        PdvCta.PdvCta_IvaCalc AS iva_cal,
        PdvCta.PdvCta_StaWeb AS sta_web
    FROM
        dbo.PdvCta
    WHERE
        PdvCta_Con = @PdvCta_Con;
END"

                Using clnConnection As New SqlClient.SqlConnection(Vars.mStrBDPdvConn)
                    Using cmdCommand As New SqlClient.SqlCommand(strQuery, clnConnection)
                        cmdCommand.CommandType = CommandType.Text
                        cmdCommand.CommandType = CommandType.Text
                        cmdCommand.CommandText = strQuery

                        With cmdCommand.Parameters
                            .Add("@PdvCta_Con", SqlDbType.Int).Value = mintPdvCta_Con_
                            .Add("@PdvCta_NomCta", SqlDbType.Char).Value = mstrPdvCta_NomCta_
                        End With

                        ' As in UpdCuentaEstado, an unknown key skips both statements and Fill
                        ' leaves dtCuenta with no columns or rows.
                        Using adpAdapter As New Data.SqlClient.SqlDataAdapter(cmdCommand)
                            adpAdapter.Fill(dtCuenta)
                        End Using
                    End Using
                End Using
            Catch ex As Exception

                ' The error is logged and swallowed, so the caller sees an empty table, the same
                ' as for an unknown key.
                WriteBackendLog(Vars.mStrGUID & " - - " & Vars.mip & " -- " & Vars.mmethod & " -- " & Vars.mstruri & " -- ERROR RowToObject ", 3, ex)
            End Try

            Return dtCuenta

        End Function

    End Class

End Class
