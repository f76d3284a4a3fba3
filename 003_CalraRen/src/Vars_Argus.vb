''' <summary>
''' State of the Argus-till report path: the day's order queue (transactions and checks), its
''' PLU and employee indexes and the void-reason table, as the Argus reports read them.
''' </summary>
Public Module Vars_Argus

    Public strBKFile As String
    Public bolNoDebug As Boolean = False

    Public dtOrderTransactions As New DataTable
    Public dtOrderRecs As New DataTable
    Public dtPOSBMca As New DataTable
    Public idxPlus As New Dictionary(Of String, DataRow)
    Public idxEmps As New Dictionary(Of String, DataRow)
    Public idxTax As New Dictionary(Of String, DataRow)

    ''' <summary>
    ''' Loads the Argus order queue of the given day (MMddyyyy) into dtOrderTransactions and
    ''' dtOrderRecs. The Argus till's queue files are not part of this back end, so the tables are
    ''' laid out with the columns the reports read and False is returned with mDllMsg set when no
    ''' queue can be read.
    ''' </summary>
    Public Function LoadOrderQue(ByVal intSuc As Integer, ByVal strPath As String, ByVal bolTransactions As Boolean, ByVal bolHistory As Boolean, ByVal strDate As String, ByVal bolRecs As Boolean, ByVal bolCatalogs As Boolean) As Boolean
        dtOrderTransactions = New DataTable
        For Each c As String In {"Order", "Location", "Time", "Date", "PLU", "Void", "VoidSvr", "TypeVoid", "St", "PrimaryServer", "CurrentServer", "RecPointer", "RecPointerExt", "LastTransPointer", "TaxCode"}
            dtOrderTransactions.Columns.Add(c, GetType(String))
        Next
        For Each c As String In {"Quantity", "Amount", "Tax", "Tip"}
            dtOrderTransactions.Columns.Add(c, GetType(Decimal))
        Next
        dtOrderRecs = New DataTable
        For Each c As String In {"Order", "Location", "Time", "Date", "St", "Tendered", "PrimaryServer", "CurrentServer", "RecPointer", "RecPointerExt", "LastTransPointer"}
            dtOrderRecs.Columns.Add(c, GetType(String))
        Next
        For Each c As String In {"Guests", "Checks", "Charges", "Tax", "Change", "Tip"}
            dtOrderRecs.Columns.Add(c, GetType(Decimal))
        Next
        dtPOSBMca = New DataTable
        dtPOSBMca.Columns.Add("Cve", GetType(String))
        dtPOSBMca.Columns.Add("Des", GetType(String))
        idxPlus = New Dictionary(Of String, DataRow)
        idxEmps = New Dictionary(Of String, DataRow)
        idxTax = New Dictionary(Of String, DataRow)

        Dim strQueue As String = If(String.IsNullOrEmpty(strPath), mPathDocsPdv & "Argus\", strPath) & strDate
        If Not IO.Directory.Exists(strQueue) Then
            mDllMsg = "Argus: no existe la cola de ordenes " & strQueue
            Return False
        End If
        mDllMsg = "Argus: formato de cola de ordenes no soportado " & strQueue
        Return False
    End Function

End Module
