Imports System.Reflection
Imports System.IO
Imports System.Web.Http
Imports WebActivatorEx
Imports Swagger.Net.Application
Imports Newtonsoft.Json.Serialization
Imports System.Web.Http.Description
Imports Swagger.Net
Imports System.Collections.ObjectModel
Imports System.Web.Http.Controllers
Imports System.Web.Http.Filters
Imports System.Collections.Generic
Imports System.Runtime.Serialization

Public Class SwaggerConfig

    Public Shared Function GetBuildDate() As String
        ' Obtener la versión del ensamblado
        Dim buildVersion As String = GetType(SwaggerConfig).Assembly.GetName().Version.ToString()

        ' Variable para almacenar la fecha de modificación
        Dim buildDate As String

        ' Any failure in here only blanks the date. The version is still returned.
        Try
            ' Obtener la ruta al archivo .dll
            Dim strDllOrigin As String = GetType(SwaggerConfig).Assembly.GetName().FullName.ToString()
            Dim dllPath As String = Reflection.Assembly.GetExecutingAssembly().Location
            ' The build number needs at least five digits, or the Substring calls below throw and
            ' the build date ends up empty. Example: build 24123 gives "24" from positions 0-1 and
            ' "123" from positions 2-4.
            Dim dllVersion As String = GetType(SwaggerConfig).Assembly.GetName().Version.Build.ToString

            ' Obtener el año, sumando el contenido de los dígitos 0, 1 con 20  (2000 + xx)
            Dim dllCodeBuildYear As Integer = dllVersion.Substring(2, 3)
            Dim dllCodeBuildMonth As Integer = dllVersion.Substring(0, 2)
            Dim dllCodeBuildDate As Date = "1/1/" & dllCodeBuildMonth

            ' Obtener la fecha de edición del archivo .dll

            Dim strFileTime As String
            Dim dtFileTime As Date
            Dim dtFileTimeConv As Date
            Dim dtResultDate As Date
            Dim strResultDate As String

            strFileTime = File.GetLastWriteTime(dllPath).ToLongTimeString()
            File.GetLastWriteTime(dllPath).ToShortDateString()

            dtFileTime = DateTime.Parse(strFileTime)
            ' Parse returns an unspecified kind, so ToUniversalTime treats the value as server
            ' local time.
            dtFileTimeConv = dtFileTime.ToUniversalTime
            dtResultDate = dtFileTimeConv.ToLocalTime

            dllCodeBuildDate.AddDays(dllCodeBuildYear - 1)
            Dim dtLastWriteDate As Date = File.GetLastWriteTime(dllPath).ToShortDateString()
            Dim dtCreationDate As Date = File.GetCreationTime(dllPath).ToShortDateString()

            ' The date comes from the UTC last-write date, and the time of day from the
            ' round-tripped time string converted to UTC. The sum is then shown in Pacific time on
            ' a 12-hour clock with AM/PM. If that time zone id is missing on the host, the lookup
            ' throws and the date falls back to empty.
            strResultDate = TimeZoneInfo.ConvertTimeFromUtc(
                                File.GetLastWriteTimeUtc(dllPath).Date + New TimeSpan(0, dtFileTimeConv.Hour, dtFileTimeConv.Minute, dtFileTimeConv.Second, dtFileTimeConv.Millisecond),
                                TimeZoneInfo.FindSystemTimeZoneById("Pacific Standard Time")
                            ).ToString("yyyy/MM/dd hh:mm:ss tt")

            ' Devolver la fecha en el formato
            buildDate = strResultDate

        Catch ex As Exception
            ' The text still ends with "Build Date: " followed by nothing.
            buildDate = String.Empty
        End Try

        ' Devolver la versión y la fecha de modificación juntas
        Return vbCrLf & vbCrLf &
               "API Version: " & buildVersion & ", Build Date: " & buildDate

    End Function

    Public Class AssignOAuth2SecurityRequirements
        Implements IOperationFilter

        Public Sub Apply(ByVal operation As Operation, ByVal schemaRegistry As SchemaRegistry, ByVal apiDescription As ApiDescription) Implements IOperationFilter.Apply
            'Now we need to add the OAuth2 Security Definitions for each API

            Dim authAttributes As IEnumerable(Of System.Web.Http.AuthorizeAttribute)

            ' Get all Contoller and Method level AuthorizeAttribute to determine what type of permissions we need to Apply
            ' More than one should not be configured here. 

            Dim filters As Collection(Of FilterInfo) = apiDescription.ActionDescriptor.GetFilterPipeline()
            ' The filter pipeline holds global, controller and action filters. So a globally
            ' registered AuthorizeAttribute also marks every operation as secured.
            authAttributes = filters.[Select](Function(filterInfo) filterInfo.Instance).OfType(Of System.Web.Http.AuthorizeAttribute)()

            ' An attribute without Roles adds an empty scope, so the requirement still shows.
            ' Roles are split on commas without trimming: "Admin, Cajero" gives "Admin" and "
            ' Cajero". Distinct removes repeated roles across attributes.
            If authAttributes.Any() Then
                ' Spit the Roles by Comma and select them all based on SelectMany
                Dim MethodRoles As IEnumerable(Of String) = authAttributes.SelectMany(Function(attr) If(String.IsNullOrEmpty(attr.Roles), New String() {""}, attr.Roles.Split(","c))).Distinct()

                ' Depending on the API type, assign the correct Role(s).
                If operation.security Is Nothing Then
                    ' The list may be null until the first filter adds a requirement, so it is
                    ' created on demand.
                    operation.security = New List(Of IDictionary(Of String, IEnumerable(Of String)))()
                End If

                ' The key must match the scheme name given to c.OAuth2 in Register, or the UI
                ' won't link the operation to the login.
                operation.security.Add(New Dictionary(Of String, IEnumerable(Of String)) From {
                    {"oauth2", MethodRoles}
                    })
            End If
        End Sub

    End Class

    ''' <summary>
    ''' Añade el encabezado Authorization que se debe enviar con cualquier llamada a la api
    ''' </summary>
    Public Class AuthorizationHeaderParameterOperationFilter
        Implements IOperationFilter

        Public Sub Apply(ByVal operation As Operation, ByVal schemaRegistry As SchemaRegistry, ByVal apiDescription As ApiDescription) Implements IOperationFilter.Apply
            If operation.parameters Is Nothing Then
                operation.parameters = New List(Of Parameter)()
            End If

            Dim authorizationParameterForSwagger As Parameter
            authorizationParameterForSwagger = New Parameter With {
                .name = "Authorization",
                .[in] = "header",
                .description = "JWT Token",
                .required = False,
                .type = "string",
                .[default] = "Bearer "
            }

            'Add Token Header Value only for paths which needs Authorization.
            'Since IxmeLin Web Api uses Attribute AuthorizeAttribute based Authorization, check the same here

            Dim actionAttributes = apiDescription.ActionDescriptor.GetCustomAttributes(Of AuthorizeAttribute)()
            ' Only attributes placed directly on the action or controller count here. Global
            ' filters are not seen, unlike the pipeline check above.
            Dim controllerAttributes = apiDescription.ActionDescriptor.ControllerDescriptor.GetCustomAttributes(Of AuthorizeAttribute)()

            If actionAttributes.Any() OrElse controllerAttributes.Any() Then
                ' The header is added only to protected operations, and always as required.
                authorizationParameterForSwagger.required = True
                operation.parameters.Add(authorizationParameterForSwagger)
            End If

        End Sub
    End Class

    Public Class OptionalParameterOperationFilter
        Implements IOperationFilter

        Public Sub Apply(ByVal operation As Operation, ByVal schemaRegistry As SchemaRegistry, ByVal apiDescription As ApiDescription) Implements IOperationFilter.Apply
            If operation.parameters IsNot Nothing Then
                For Each param As Parameter In operation.parameters
                    Dim swaggerParam = operation.parameters.FirstOrDefault(
                        Function(x) String.Equals(x.name, param.name, StringComparison.InvariantCultureIgnoreCase))

                    If swaggerParam IsNot Nothing Then
                        swaggerParam.required = param.required
                    End If
                Next
            End If
        End Sub
    End Class

    ''' <summary>
    ''' Los modelos definidos en el cuerpo se pueden establecer en cualquier propiedad. 
    ''' Cambiar los nombres para que se muestren de modo uniforme (camelCase).
    ''' </summary>
    Public Class ComplexTypeOperationFilter
        Implements IOperationFilter
        Public Sub Apply(ByVal operation As Operation, ByVal schemaRegistry As SchemaRegistry, ByVal apiDescription As ApiDescription) Implements IOperationFilter.Apply
            If operation.parameters IsNot Nothing Then
                For Each param As HttpParameterDescriptor In apiDescription.ActionDescriptor.GetParameters()
                    ' The match is a case-insensitive "contains", and the first hit wins. A
                    ' property "Id" also matches a parameter named "ClientId".
                    For Each prop As PropertyInfo In param.ParameterType.GetProperties()
                        Dim swaggerProp = operation.parameters.FirstOrDefault(
                            Function(x) x.name.ToLowerInvariant().Contains(prop.Name.ToLowerInvariant()))
                        If swaggerProp IsNot Nothing Then
                            ' A removed parameter is still renamed below, but it is no longer in
                            ' the list, so only kept parameters show the new name.
                            If String.IsNullOrEmpty(GetNameFromAttribute(prop)) Then
                                'Borrar la propiedad si no es de json
                                operation.parameters.Remove(swaggerProp)
                            End If
                            'Cambiar el nombre de la propiedad para que coincida con la especificada en el modelo json(Este caso)
                            swaggerProp.name = GetNameFromAttribute(prop)
                        End If
                    Next
                Next
            End If
        End Sub

        ''' <summary>
        ''' Only the first DataMemberAttribute counts. One without an explicit Name returns Nothing,
        ''' which the caller treats like a missing attribute, so that parameter is removed.
        ''' </summary>
        Private Shared Function GetNameFromAttribute(ByVal [property] As PropertyInfo) As String
            Dim att = [property].GetCustomAttributes(GetType(DataMemberAttribute), True)
            If att.Length > 0 Then
                Dim jsonProperty As DataMemberAttribute = TryCast(att(0), DataMemberAttribute)

                If jsonProperty IsNot Nothing Then
                    Return jsonProperty.Name
                End If
            End If

            'Si no tiene el atributo json no puede estar en el modelo
            Return String.Empty
        End Function

    End Class

    ''' <summary>
    ''' As an Async Sub, the caller resumes at the first Await that does not finish at once. The
    ''' Swagger setup below may finish after startup continues.
    ''' </summary>
    Public Shared Async Sub Register(config As HttpConfiguration)

        Try

            ' Database and JWT failures are only logged, and the documentation is registered
            ' anyway.
            If Not Await Create_db(False) Then
                WriteActivityLog("SwaggerConfig.Register Create_db Error: " & mStrErrMsg, 2, Nothing)
            End If

            If Not ReadJWTParameters(2) Then
                WriteActivityLog("SwaggerConfig.Register ReadJWTParameters Error", 2, Nothing)
            End If

            ' Conctruir ruta base api: Ej. http:\\servidor-prod\Serv_Auxiliar
            Try
                ' Example: virtual path "/Serv_Auxiliar" with the default URL gives
                ' "/Serv_Auxiliar/api/authenticate". A path ending in "/" would give "//api",
                ' which Replace folds back. At the site root the URL stays as is.
                ' Self-hosted (mBolOwin) there is no IIS application path; touching HttpRuntime there
                ' would also swap the configuration system for System.Web's, which outside IIS reads
                ' only an entry program's file (none in a test runner's domain).
                If Not mBolOwin Then mStrBasePath = Web.HttpRuntime.AppDomainAppVirtualPath
                Dim tokenUrl As String = If(String.IsNullOrEmpty(mStrSwaggerTokenUrl), "/api/authenticate", mStrSwaggerTokenUrl)
                If Not String.IsNullOrEmpty(mStrBasePath) AndAlso mStrBasePath <> "/" Then
                    ' This overwrites the shared setting with the prefixed value, so Register must
                    ' run only once or the prefix is added twice.
                    mStrSwaggerTokenUrl = (mStrBasePath & tokenUrl).Replace("//", "/")
                Else
                    mStrSwaggerTokenUrl = tokenUrl
                End If
                WriteActivityLog("SwaggerConfig.Register - BasePath: " & mStrBasePath & ", Final TokenUrl: " & mStrSwaggerTokenUrl, 1, Nothing)

            Catch E2 As Exception
                WriteActivityLog("mStrBasePath - " & E2.Message, 2, Nothing)
            End Try

            ' reglas para token
            If String.IsNullOrEmpty(mStrSwaggerApiVersion) Then mStrSwaggerApiVersion = "v1"
            If String.IsNullOrEmpty(mStrSwaggerTitle) Then mStrSwaggerTitle = "IxmeLin"

            Dim thisAssembly = GetType(SwaggerConfig).Assembly

            ' Acciones si se requiere autotizacion
            If mBolSwagAuth Then
                ' The handler is added only when Swagger access control is enabled, and before the
                ' Swagger routes are set up.
                config.MessageHandlers.Add(New SwaggerAccessMessageHandler2())
            End If

            config _
                                .EnableSwagger(Sub(c)

                                                   ' Generated URLs use the host the client requested,
                                                   ' not the server's own name.
                                                   c.RootUrl(Function(req) HttpRequestMessageExtensions.ComputeHostAsSeenByOriginalClient(req))

                                                   ' The build text starts with two line breaks, so it
                                                   ' appears below the configured description.
                                                   c.SingleApiVersion(mStrSwaggerApiVersion, mStrSwaggerTitle) _
                                                    .Description(mStrSwaggerDescription + GetBuildDate()) _
                                                    .TermsOfService(mStrSwaggerTermsOfServiceUrl) _
                                                   .Contact(Sub(cc) cc.Name(mStrSwaggerContactName) _
                                                                      .Url(mStrSwaggerContactURL) _
                                                                      .Email(mStrSwaggerContactEmail))
                                                   ' Read the XML file using full path
                                                   Dim xmlPath As String = String.Format("{0}\bin\" + thisAssembly.GetName().Name + ".XML",
                                                                         AppDomain.CurrentDomain.BaseDirectory)
                                                   ' Without the XML file, documentation is still
                                                   ' produced, but without summaries. It is looked for
                                                   ' in the bin folder under the assembly name.
                                                   If File.Exists(xmlPath) Then
                                                       c.IncludeXmlComments(xmlPath)
                                                       WriteActivityLog("SwaggerConfig.Register - XML loaded: " & xmlPath, 1, Nothing)
                                                   Else
                                                       WriteActivityLog("SwaggerConfig.Register - WARNING: XML not found at " & xmlPath, 2, Nothing)
                                                   End If


                                                   ' Usar json pretty printer, es mucho más usable
                                                   c.PrettyPrint()
                                                   c.OperationFilter(Of OptionalParameterOperationFilter)()

                                                   WriteActivityLog("SwaggerConfig.Register - Basic config completed", 1, Nothing)

                                                   'Para OAuth2
                                                   c.OAuth2("oauth2").Flow("password").TokenUrl(mStrSwaggerTokenUrl)

                                                   c.OperationFilter(Of AssignOAuth2SecurityRequirements)()

                                                   ' Esta configuración muestra ejemplos de request y response en los métodos
                                                   c.OperationFilter(Of Consumes)()
                                                   c.OperationFilter(Of Produces)()

                                                   c.AccessControlAllowOrigin("*")

                                                   ' Custom strategy to choose correct Swagger Document based on Controller [SwaggerControllerName] Attribute
                                                   c.GroupActionsBy(Function(apiDesc As ApiDescription)
                                                                        Dim controllerName As String

                                                                        ' Get the SwaggerControllerName Attribute
                                                                        Dim attributes As IEnumerable(Of SwaggerControllerNameAttribute) = apiDesc.GetControllerAndActionAttributes(Of SwaggerControllerNameAttribute)()

                                                                        ' Overwrite the ControllerName if the SwaggerControllerName property in the Controller or Action is set.
                                                                        If attributes.Any() Then
                                                                            ' When several attributes are found, only the first
                                                                            ' one names the group.
                                                                            controllerName = attributes.First().ControllerName
                                                                        Else
                                                                            controllerName = apiDesc.ActionDescriptor.ControllerDescriptor.ControllerName
                                                                        End If

                                                                        ' Spit it back
                                                                        Return controllerName
                                                                    End Function)

                                               End Sub) _
                                .EnableSwaggerUi(Sub(c)
                                                     ' The store's swagModel: -1 hides the models section in the UI, 1 shows it.
                                                     c.DefaultModelsExpandDepth(mIntSwagModel)
                                                     c.DocumentTitle(mStrSwaggerDocumentTitle)
                                                     c.DisableValidator()
                                                     c.EnableOAuth2Support("PdvApi", "clientSecret", "Swagger UI", "Swagger UI", " ", True)
                                                     c.DefaultModelRendering(DefaultModelRender.Model)
                                                 End Sub)

        Catch ex As Exception
            ' The exception is logged and not rethrown, so application startup continues.
            WriteActivityLog("SwaggerConfig.Register CRITICAL ERROR: " & ex.Message, 2, ex)
        End Try


    End Sub

End Class
