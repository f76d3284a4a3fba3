''' <summary>
''' Shared by the form handlers: baseAddress comes from the scheme combo, basePort from the port
''' box.
''' </summary>
Module Vars
    Public baseAddress As String
    Public basePort As Integer
End Module
