' Two string options whose DefaultValue attributes declare "0" as their default.
Imports System.ComponentModel

Public Class QueryPlus
    <DefaultValue("0")>
    Public Property cat As String

    <DefaultValue("0")>
    Public Property noNull As String
End Class
