' Swagger.Net filters shape the generated API document. The Produces and Consumes operation
' filters replace an operation's media types with those listed on an action attribute.
' ShowInSwaggerAttributeFilter keeps only paths whose controller or action carries
' ShowInSwaggerAttribute. ChangeBasepathFilter sets basePath to "/myapi" and strips that prefix
' from path keys.
Imports System.Collections.Generic
Imports System.Linq
Imports System.Web.Http.Description
Imports Swagger.Net

''' <summary>
''' Lists the response content types that Produces writes into the operation.
''' </summary>
<AttributeUsage(AttributeTargets.Method)>
Public Class SwaggerProducesAttribute
    Inherits Attribute
    Public Sub New(ParamArray contentTypes As String())
        _ContentTypes = contentTypes
    End Sub

    Private _ContentTypes As IEnumerable(Of String)

    Public ReadOnly Property ContentTypes As IEnumerable(Of String)
        Get
            Return _ContentTypes
        End Get
    End Property
End Class

Public Class Produces
    Implements IOperationFilter

    Public Sub Apply(ByVal operation As Operation, ByVal schemaRegistry As SchemaRegistry, ByVal apiDescription As ApiDescription) Implements IOperationFilter.Apply

        ' SingleOrDefault throws if more than one matching attribute is found on the controller
        ' and action together.
        Dim producesAttr As SwaggerProducesAttribute = apiDescription _
            .GetControllerAndActionAttributes(Of SwaggerProducesAttribute)() _
            .SingleOrDefault()

        If producesAttr Is Nothing Then
            Return
        End If
        ' The attribute's list replaces the operation's types rather than adding to them;
        ' operations without the attribute keep their defaults.
        operation.produces.Clear()
        operation.produces = producesAttr.ContentTypes.ToList()
    End Sub
End Class

Public Class Consumes
    Implements IOperationFilter

    Public Sub Apply(ByVal operation As Operation, ByVal schemaRegistry As SchemaRegistry, ByVal apiDescription As ApiDescription) Implements IOperationFilter.Apply

        ' Same lookup as Produces, but for request content types.
        Dim consumesAttr As SwaggerConsumesAttribute = apiDescription _
            .GetControllerAndActionAttributes(Of SwaggerConsumesAttribute)() _
            .SingleOrDefault()

        If consumesAttr Is Nothing Then
            Return
        End If
        operation.consumes.Clear()
        operation.consumes = consumesAttr.ContentTypes.ToList()
    End Sub
End Class


<AttributeUsage(AttributeTargets.Method)>
Public Class SwaggerConsumesAttribute
    Inherits Attribute


    Public Sub New(ParamArray contentTypes As String())
        _ContentTypes = contentTypes
    End Sub

    Private _ContentTypes As IEnumerable(Of String)

    Public ReadOnly Property ContentTypes As IEnumerable(Of String)
        Get
            Return _ContentTypes
        End Get
    End Property
End Class

''' <summary>
''' Marker only; ShowInSwaggerAttributeFilter selects by its presence.
''' </summary>
Public Class ShowInSwaggerAttribute
    Inherits Attribute

End Class

Public Class ShowInSwaggerAttributeFilter
    Implements IDocumentFilter

    Public Sub Apply(ByVal swaggerDoc As SwaggerDocument, ByVal schemaRegistry As SchemaRegistry, ByVal apiExplorer As IApiExplorer) Implements IDocumentFilter.Apply

        Dim showInSwaggerApiDescriptions = apiExplorer.ApiDescriptions.Where(Function(a) a.GetControllerAndActionAttributes(Of ShowInSwaggerAttribute)().Any())

        ' Let's make a copy so we can work with them
        Dim modifiedPathDict = New Dictionary(Of String, PathItem)(swaggerDoc.paths)
        ' Cleared so that only the paths added back below remain in the document.
        swaggerDoc.paths.Clear()

        For Each apiDescription As ApiDescription In showInSwaggerApiDescriptions
            Dim path = "/" + apiDescription.RelativePathSansQueryString()
            ' Several actions, such as GET and POST, can share one path; ContainsKey stops a
            ' second Add of the same key.
            If modifiedPathDict.Any(Function(p) p.Key = path) AndAlso Not swaggerDoc.paths.ContainsKey(path) Then
                Dim pathItem = modifiedPathDict.FirstOrDefault(Function(p) p.Key = path)
                swaggerDoc.paths.Add(pathItem)
            End If
        Next

    End Sub
End Class

Public Class ChangeBasepathFilter
    Implements IDocumentFilter
    Public Sub Apply(ByVal swaggerDoc As SwaggerDocument, ByVal schemaRegistry As SchemaRegistry, ByVal apiExplorer As IApiExplorer) Implements IDocumentFilter.Apply
        swaggerDoc.basePath = "/myapi"
        ' ToList takes a snapshot, because changing the dictionary while enumerating it directly
        ' would throw.
        Dim paths = swaggerDoc.paths.ToList
        For Each path As KeyValuePair(Of String, Swagger.Net.PathItem) In paths
            swaggerDoc.paths.Remove(path.Key)
            ' "/myapi/orders" becomes "/orders"; keys without the prefix are removed and re-added
            ' unchanged.
            swaggerDoc.paths.Add(path.Key.Replace(swaggerDoc.basePath, String.Empty), path.Value)
        Next
    End Sub
End Class
