' Trims the generated Swagger document down to the paths of actions marked with
' ShowInSwaggerAttribute, dropping every other path. The document filter snapshots the existing
' paths, empties the document, then re-adds each marked action's path from that snapshot.
Imports System.Collections.ObjectModel
Imports System.Web.Http.Description
Imports Swagger.Net

Namespace IxmeLin

    ''' <summary>
    ''' Marker with no members, tested only for presence on a controller or action.
    ''' </summary>
    Public Class ShowInSwaggerAttribute
        Inherits Attribute
    End Class

    Public Class ShowInSwaggerAttributeFilter
        Implements IDocumentFilter

#Region "Method Public"
        Public Sub Apply(swaggerDoc As Swagger.Net.SwaggerDocument, schemaRegistry As Swagger.Net.SchemaRegistry, apiExplorer As System.Web.Http.Description.IApiExplorer) Implements Swagger.Net.IDocumentFilter.Apply
            Dim descriptions As Collection(Of ApiDescription) = apiExplorer.ApiDescriptions
            Dim selectedApiDescriptions = descriptions.Where(Function(d) ApiDescriptionExtensions.GetControllerAndActionAttributes(Of ShowInSwaggerAttribute)(d).Any())
            ' The copy must be taken before Clear, because the kept entries are read back from it.
            Dim selectedPaths As Dictionary(Of String, PathItem) = New Dictionary(Of String, PathItem)(swaggerDoc.paths)
            swaggerDoc.paths.Clear()

            For Each apiDescription As ApiDescription In selectedApiDescriptions
                ' Path keys begin with a slash and carry no query string, so api/items/{id}?x={x}
                ' is looked up as /api/items/{id}.
                Dim relativePath As String = "/" & ApiDescriptionExtensions.RelativePathSansQueryString(apiDescription)
                ' Matching is exact and case-sensitive; the ContainsKey test stops Add from
                ' throwing when GET and POST on one route both select the same path.
                If selectedPaths.Any(Function(p) String.Equals(p.Key, relativePath)) AndAlso Not swaggerDoc.paths.ContainsKey(relativePath) Then
                    swaggerDoc.paths.Add(selectedPaths.FirstOrDefault(Function(p) String.Equals(p.Key, relativePath)))
                End If
            Next
        End Sub
#End Region

    End Class

End Namespace
