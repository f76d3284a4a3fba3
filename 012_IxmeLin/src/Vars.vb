''' <summary>
''' Shared by the form handlers: baseAddress comes from the scheme combo, basePort from the port
''' box. lstLog queues the messages that TmrLog moves onto the form's list.
''' </summary>
Module Vars
    Public baseAddress As String
    Public basePort As Integer
    Public lstLog As New List(Of String)
End Module
