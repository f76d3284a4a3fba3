''' <summary>
''' Three property-only classes hold connection settings: a server value, licencia, and API URL and
''' credentials, then parallel Stats and Dash sets that add an API key. None sets defaults, so each
''' property stays Nothing until assigned.
''' </summary>
Public Class CfgJSONData
    Public Property pdvsqlserver As String
    Public Property licencia As String

    Public Property APISvrUrl As String
    Public Property APIUsername As String
    Public Property APIPassword As String
End Class

Public Class CfgJSONStats
    Public Property APIStatsSvrUrl As String
    Public Property APIStatsUsername As String
    Public Property APIStatsPassword As String
    Public Property APIStatsApiKey As String
    ''' <summary>
    ''' This is a String, not a Boolean, so whatever reads it must interpret the text.
    ''' </summary>
    Public Property APIStatsUseApiKey As String
End Class

Public Class CfgJSONDash
    Public Property APIDashSvrUrl As String
    Public Property APIDashUsername As String
    Public Property APIDashPassword As String
    Public Property APIDashApiKey As String
    Public Property APIDashUseApiKey As String
End Class
