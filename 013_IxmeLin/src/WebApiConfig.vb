' Configures Web API: it requires JWT parameters to load, accepts only Bearer host authentication,
' allows CORS from any origin, and maps attribute routes plus a convention route.
Imports System.Web.Http
Imports System.Web.Http.Cors
Imports System.Security.Principal
Imports System.Configuration
Imports System.Security.Claims
Imports System.Security.Cryptography

Public Module WebApiConfig
    Public Sub Register(ByVal config As HttpConfiguration)
        mBolOwinWebApi = False
        ' Startup aborts with an exception unless ReadJWTParameters(3) returns True.
        If Not (ReadJWTParameters(3) = True) Then
            Throw New Exception("An exception has occurred. JWT_Parameters.json Error!!")
        End If
        ' Host cookie or Windows authentication is dropped; only Bearer tokens set the principal.
        config.SuppressDefaultHostAuthentication()
        config.Filters.Add(New HostAuthenticationFilter("Bearer"))
        ' Web API configuration And services
        '---| cargar la configuracion de CORS (Cross Origin Resource Sharing)
        config.EnableCors(New EnableCorsAttribute("*", "*", "*"))
        ' Web API routes
        config.MapHttpAttributeRoutes()
        config.Routes.MapHttpRoute(
            name:="DefaultApi",
            routeTemplate:="{controller}/{id}",
            defaults:=New With {.id = RouteParameter.Optional}
        )
    End Sub

End Module
