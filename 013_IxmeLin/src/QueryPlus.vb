' DefaultValue only declares "0" as the default; it does not assign it.
Imports System
Imports System.ComponentModel

Public Class QueryPlus
    <DefaultValue("0")>
    Public Property cat As String

    <DefaultValue("0")>
    Public Property noNull As String
End Class
