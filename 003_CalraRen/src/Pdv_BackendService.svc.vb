' Provides three async lookups and writes against the point-of-sale database, each opening its own
' connection from mStrBDPdvConn. Every method catches its own exceptions, logs them through
' WriteBackendLog with the shared request fields (mStrGUID, mIp, mMethod, mStrUri), and returns a
' default value instead of rethrowing. Callers therefore tell failure apart only by those
' defaults.
Imports System.Data.SqlClient
Imports System.Web
Imports Newtonsoft.Json
Partial Public Class BackendPdv
#Region "Catalogs"

#Region "PdvPos"

    ''' <summary>
    ''' Returns 1 when no row matches or the query fails; otherwise it returns whatever
    ''' ReadIntegerOrZero produces for the first column.
    ''' </summary>
    Public Async Function GetTipoByPosAsync(pos As String) As Task(Of Integer)

        Dim tipo As Integer = 1
        Dim strQuery As String
        strQuery = "SELECT PdvPos_Tpo FROM PdvPos WHERE PdvPos_Cve = @pos"

        Try
            Using sqlConex As New SqlConnection(mStrBDPdvConn)
                Using sqlComm As New SqlCommand(strQuery, sqlConex)
                    ' A null pos is sent as an empty string, so the parameter always carries a
                    ' value.
                    sqlComm.Parameters.AddWithValue("@pos", If(pos, String.Empty))
                    sqlConex.Open()
                    Using reader = Await sqlComm.ExecuteReaderAsync()
                        If reader.HasRows Then
                            ' If several rows share the key, each one overwrites tipo, so the last
                            ' row read wins.
                            While reader.Read
                                tipo = reader.ReadIntegerOrZero(0, 0)
                            End While
                        End If
                    End Using

                End Using
            End Using
        Catch ex As Exception
            ' The error is swallowed; tipo keeps the default 1 unless a row was already read
            ' before the failure.
            WriteBackendLog(mStrGUID & " - - " & mIp & " -- " & mMethod & " -- " & mStrUri & " -- ERROR GetTipoByPos, pos: " & pos, 3, ex)
        End Try

        Return tipo
    End Function
    ''' <summary>
    ''' Returns a new folio from the stored procedure. status is True only when the scalar was read
    ''' and converted without an exception; on failure status is False and folio stays 0.
    ''' </summary>
    Public Async Function GetCuentaAutomaticaNumberAsync() As Task(Of AutomaticAccountResponse)
        Dim Response As New AutomaticAccountResponse
        Dim Status As Boolean
        Dim folio As Integer
        Dim strQuery As String
        strQuery = "EXEC dbo.sp_FolioCta"
        Try
            Using sqlConex As New SqlConnection(mStrBDPdvConn)
                Using sqlComm As New SqlCommand(strQuery, sqlConex)
                    sqlComm.CommandType = CommandType.Text
                    sqlConex.Open()
                    Dim datos = Await sqlComm.ExecuteScalarAsync
                    ' Implicit conversion from Object: Nothing becomes 0, while DBNull or a
                    ' non-numeric value throws and lands in the Catch.
                    folio = datos
                    sqlConex.Close()
                    Status = True
                End Using
            End Using
        Catch ex As Exception
            WriteBackendLog(mStrGUID & " - - " & mIp & " -- " & mMethod & " -- " & mStrUri & " -- ERROR GetCuentaAutomaticaNumberAsync ", 3, ex)
            Status = False
        End Try
        Response.status = Status
        Response.folio = folio
        Return Response
    End Function
    ''' <summary>
    ''' Returns 1 when an existing PdvImpTab row was updated, 2 when one was inserted, and 0 on
    ''' error or when no PdvCta row matches, since the batch then selects nothing.
    ''' </summary>
    Public Async Function UPSERTCuentaImpTabAsync(accountId As String, emp As String, pos As String, num_imp As Integer) As Task(Of Integer)

        Dim retVal As Integer = 0
        Dim strQuery As String
        strQuery = "
IF EXISTS ( SELECT PdvCta_Con FROM PdvCta WHERE PdvCta_Con = @PdvImpTab_Ptr )
 BEGIN
    IF EXISTS ( SELECT PdvImpTab_Ptr FROM PdvImpTab WHERE PdvImpTab_Ptr = @PdvImpTab_Ptr )
     BEGIN
        UPDATE PdvImpTab
            SET PdvImpTab_Pos = @PdvImpTab_Pos,
            PdvImpTab_Emp = @PdvImpTab_Emp,
            PdvImpTab_Sta = @PdvImpTab_Sta
        WHERE
            PdvImpTab_Ptr = @PdvImpTab_Ptr;
        SELECT 1;
     END
    ELSE
     BEGIN
        INSERT INTO PdvImpTab ( PdvImpTab_Ptr, PdvImpTab_Pos, PdvImpTab_Emp, PdvImpTab_Sta, PdvImpTab_Not )
        VALUES
            ( @PdvImpTab_Ptr, @PdvImpTab_Pos, @PdvImpTab_Emp, @PdvImpTab_Sta, @PdvImpTab_Not );
        SELECT 2;
     END
 END"

        Try
            Using sqlConex As New SqlConnection(mStrBDPdvConn)
                Using sqlComm As New SqlCommand

                    With sqlComm
                        .Connection = sqlConex
                        .CommandType = CommandType.Text
                        .CommandText = strQuery
                        ' The string accountId is converted to Int when the command runs; a
                        ' non-numeric id throws and yields 0.
                        .Parameters.Add("@PdvImpTab_Ptr", SqlDbType.Int).Value = accountId
                        .Parameters.Add("@PdvImpTab_Pos", SqlDbType.Char).Value = pos
                        .Parameters.Add("@PdvImpTab_Emp", SqlDbType.Char).Value = emp
                        .Parameters.Add("@PdvImpTab_Sta", SqlDbType.Char).Value = "0"
                        ' PdvImpTab_Not is written only by the INSERT branch; an update leaves it
                        ' unchanged.
                        .Parameters.Add("@PdvImpTab_Not", SqlDbType.Char).Value = "0"
                    End With

                    sqlConex.Open()
                    ' A missing account makes ExecuteScalar return Nothing, which converts to 0.
                    retVal = Await sqlComm.ExecuteScalarAsync
                    sqlConex.Close()
                End Using
            End Using

        Catch ex As Exception
            retVal = 0
            WriteBackendLog(mStrGUID & " - - " & mIp & " -- " & mMethod & " -- " & mStrUri & " -- ERROR GetCuentaTabAsync ", 3, ex)
        End Try

        Return retVal
    End Function
#End Region
#End Region
End Class
