' Holds process-wide state shared across the program: registry-backed settings loaded and saved
' through the Reg_Class instance RegOp, database credentials, data tables with their binding
' sources, and flags. It also provides two helpers: an EAN-13 check-digit calculator and a routine
' that trims the string columns of a DataTable.
Imports System.Windows

Public Module Vars
    Public mStrSqlBDWeb As String
    Public mStrSucursal As String
    Public mStrSqlBDPdv As String
    Public mStrSqlBDRfc As String
    Public RegOp As New Reg_Class, uid As String = "sa", pwd As String = "<password>"
    Public mStrRfcLic As String
    Public mStrRfcAño As String
    Public mStrTicket As String

    Public dtPlus As New DataTable()
    Public dtPagos As New DataTable()
    Public bsPlus As New Forms.BindingSource()
    Public bsPagos As New Forms.BindingSource()
    Public bolCnt As Boolean = False
    Public mQrCode As Boolean = False

    Public Function ChecksumEAN13(ByVal barcode As String) As Integer
        Dim weight As Integer
        Dim c As Char
        ChecksumEAN13 = 0
        weight = 3
        ' Weights digits from the rightmost, alternating 3, 1, 3, and skips characters that are
        ' not digits.
        For Each c In barcode.Reverse
            If c >= "0" And c <= "9" Then
                ChecksumEAN13 += Val(c) * weight
                If weight = 3 Then weight = 1 Else weight = 3
            End If
        Next
        ' The outer Mod 10 turns a sum already divisible by ten into 0 rather than 10. For
        ' example, the digits 400638133393 sum to 89, giving 1.
        ChecksumEAN13 = (10 - (ChecksumEAN13 Mod 10)) Mod 10
        Return ChecksumEAN13
    End Function
    ''' <summary>
    ''' Changes the rows of the passed table in place and returns that same instance. Only String
    ''' columns are touched, and DBNull values become empty strings.
    ''' </summary>
    Friend Function Trim_Datatable(ByVal dt As DataTable) As DataTable
        Dim dr As DataRow
        Dim cl As DataColumn
        For Each dr In dt.Rows
            For Each cl In dt.Columns
                If (cl.DataType Is System.Type.GetType("System.String")) Then
                    If (IsDBNull(dr(cl.ColumnName))) Then
                        dr(cl.ColumnName) = ""
                    Else
                        dr(cl.ColumnName) = dr(cl.ColumnName).trim()
                    End If
                End If
            Next
        Next
        Return dt
    End Function
End Module
