' Lets an action override the response content types Swagger.Net lists for it. The Produces
' operation filter reads a SwaggerProducesAttribute from each described action and, when present,
' swaps the operation's produces list for the attribute's types.
Imports Swagger.Net

Namespace IxmeLin

    <AttributeUsage(AttributeTargets.Method)>
    Public Class SwaggerProducesAttribute
        Inherits System.Attribute

        Public ReadOnly Property ContentTypes() As IEnumerable(Of String)
            Get
                Return _ContentTypes
            End Get
        End Property
        Private _ContentTypes As IEnumerable(Of String)

        Public Sub New(ParamArray contentTypes As String())
            ' Kept exactly as passed; an attribute written with no arguments produces an empty
            ' list.
            _ContentTypes = contentTypes
        End Sub

    End Class

    Public Class Produces
        Implements IOperationFilter

#Region "Method Public"
        Public Sub Apply(operation As Swagger.Net.Operation, schemaRegistry As Swagger.Net.SchemaRegistry, apiDescription As System.Web.Http.Description.ApiDescription) Implements Swagger.Net.IOperationFilter.Apply
            Dim responseAttributes = apiDescription.GetControllerAndActionAttributes(Of SwaggerProducesAttribute)()
            ' When no attribute is found the default list is left alone;
            ' [SwaggerProduces("text/csv")] reduces the list to just text/csv.
            Dim customReturnType = responseAttributes.SingleOrDefault()

            If customReturnType IsNot Nothing Then
                operation.produces.Clear()
                operation.produces = customReturnType.ContentTypes.ToList()
            End If

        End Sub
#End Region

    End Class

End Namespace
