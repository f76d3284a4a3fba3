' A message handler that passes a request down the pipeline only when its X-ApiKey header matches
' the configured key. Every other request gets 403 Forbidden and never reaches a controller.
Imports System.Net
Imports System.Net.Http
Imports System.Threading
Imports System.Threading.Tasks

Imports System.Web.Http

Namespace Security

    Public Class AuthorizationHandler
        Inherits DelegatingHandler

        ' The key of the service's settings: API_KEY of Cfg\JWT_Parameters.json.
        Public Shared ReadOnly Property APIKeyConfigured As String
            Get
                Return mStrApiKey
            End Get
        End Property

        Protected Overrides Async Function SendAsync(ByVal request As HttpRequestMessage, ByVal cancellationToken As Threading.CancellationToken) As Task(Of HttpResponseMessage)

            Dim Headers As IEnumerable(Of String) = Nothing

            If request.Headers.TryGetValues("X-ApiKey", Headers) Then

                ' When the header is sent several times, only its first value is checked.
                Dim ApiKey As String = Headers.First

                ' An empty header value is rejected before the comparison. String.Equals is
                ' ordinal and case-sensitive, so "abc" and "ABC" do not match.
                If Not String.IsNullOrEmpty(ApiKey) AndAlso APIKeyConfigured.Equals(ApiKey) Then
                    Return Await MyBase.SendAsync(request, cancellationToken)
                End If
            End If

            ' A missing header, an empty value and a wrong key all end here with the same
            ' response.
            Return request.CreateResponse(HttpStatusCode.Forbidden, "API key is invalid.")
        End Function


    End Class

End Namespace
