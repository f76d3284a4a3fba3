' Lets an action override the request content types Swagger.Net lists for it. The Consumes
' operation filter looks for a SwaggerConsumesAttribute on each described action and, when one is
' found, replaces the operation's consumes list with the attribute's types.
Imports Swagger.Net

Namespace IxmeLin

    <AttributeUsage(AttributeTargets.Method)>
    Public Class SwaggerConsumesAttribute
        Inherits System.Attribute

        Public ReadOnly Property ContentTypes() As IEnumerable(Of String)
            Get
                Return _ContentTypes
            End Get
        End Property
        Private _ContentTypes As IEnumerable(Of String)

        Public Sub New(ParamArray contentTypes As String())
            ' The ParamArray array is stored as given, so [SwaggerConsumes()] with no arguments
            ' yields an empty list.
            _ContentTypes = contentTypes
        End Sub

    End Class

    Public Class Consumes
        Implements IOperationFilter

#Region "Method Public"
        Public Sub Apply(operation As Swagger.Net.Operation, schemaRegistry As Swagger.Net.SchemaRegistry, apiDescription As System.Web.Http.Description.ApiDescription) Implements Swagger.Net.IOperationFilter.Apply
            Dim responseAttributes = apiDescription.GetControllerAndActionAttributes(Of SwaggerConsumesAttribute)()
            ' Nothing when the action lacks the attribute, leaving the generated list as built;
            ' with [SwaggerConsumes("application/json", "text/xml")] the list becomes those two
            ' types in that order.
            Dim customReturnType = responseAttributes.SingleOrDefault()

            If customReturnType IsNot Nothing Then
                operation.consumes.Clear()
                operation.consumes = customReturnType.ContentTypes.ToList()
            End If

        End Sub
#End Region

    End Class

End Namespace
