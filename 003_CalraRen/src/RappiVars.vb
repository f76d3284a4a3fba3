' Shared global state for Rappi API calls: credentials, endpoint URLs, the current token with its
' JSON and expiry, the last error, and two domain tables with binding sources and lookup indexes.
Imports System.Windows.Forms

Public Module RappiVars

    Public mAudience As String
    Public mClientId As String
    Public mClientSecret As String
    Public mRappiApiAuthURL As String
    Public mRappiApiURL As String
    Public mRappiAccessToken As String
    Public mRappiAccessTokenJSON As String
    Public mRappiAccessTokenExpirationDate As String
    Public mStrResponseMessageError As String
    Public dtRappiDomains As New DataTable
    Public bsRappiDomains As New BindingSource
    ''' <summary>
    ''' Not created here, so it is Nothing until assigned and must be built before any lookup.
    ''' </summary>
    Public idxRappiDomains As Dictionary(Of String, DataRow)

    Public dtRappiAuthDomains As New DataTable
    Public bsRappiAuthDomains As New BindingSource
    Public idxRappiAuthDomains As Dictionary(Of String, DataRow)

End Module
