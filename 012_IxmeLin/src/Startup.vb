Imports System.Web.Http
Imports System.Web.Http.Owin
Imports System.Web.Http.Filters
Imports Owin
Imports Microsoft.IdentityModel.Tokens
Imports System.Text
Imports Microsoft.Owin.Security.Jwt
Imports Microsoft.Owin.Security
Imports Microsoft.Owin.Cors
Imports IxmeLin.WebApi_VarsSubsFunc

Public Class Startup

    Public Sub Configuration(ByVal appBuilder As IAppBuilder)

        mBolOwin = True

        Dim config As New HttpConfiguration()

        '---VALIDA PARAMETROS DEL UN ARCHIVO JWT
        If Not (WebApi_VarsSubsFunc.ReadJWTParameters() = True) Then

            ' Throwing here makes WebApp.Start fail, so the form logs this message and nothing
            ' listens.
            Throw New Exception("An exception has occurred. JWT_Parameters.json Error!!")

        End If

        ' WebApiConfig drops the host identity: controllers only see identities the "Bearer"
        ' filter asks the JWT middleware for.
        WebApiConfig.Register(config)
        SwaggerConfig.Register(config)

        '---IP DEL CLIENTE PARA GetIpAddress Y CUERPO RELEIBLE (FUERA DE IIS NO HAY HttpContext)
        AppBuilderUseExtensions.Use(appBuilder, Function(ctx As Microsoft.Owin.IOwinContext, nxt As Func(Of Task))
                                                    Runtime.Remoting.Messaging.CallContext.LogicalSetData("RemoteIpAddress", ctx.Request.RemoteIpAddress)
                                                    Dim body As New IO.MemoryStream() : ctx.Request.Body.CopyTo(body) : body.Position = 0 : ctx.Request.Body = body
                                                    Return nxt()
                                                End Function)

        '---PARA HABILITAR POST DESDE CLASES ASP.NET WEBFORMS
        appBuilder.UseCors(CorsOptions.AllowAll)

        ' Passive mode authenticates only when requested by the filter above. Issuer, audience and
        ' secret must already be loaded by ReadJWTParameters, since their values are captured
        ' here.
        appBuilder.UseJwtBearerAuthentication(New JwtBearerAuthenticationOptions With {
              .AuthenticationMode = AuthenticationMode.Passive,
              .TokenValidationParameters = New TokenValidationParameters() With {
                .ValidateIssuer = True,
                .ValidateAudience = True,
                .ValidateIssuerSigningKey = True,
                .ValidIssuer = mStrIssuerURL,
                .ValidAudience = mStrAudience,
                .ValidAudiences = {"https://localhost/api/v2"},
                .IssuerSigningKey = New SymmetricSecurityKey(Encoding.UTF8.GetBytes(mStrSecretKey)),
                .ValidateLifetime = True,
                .LifetimeValidator = AddressOf LifetimeValidator
              }})


        appBuilder.UseWebApi(config)

    End Sub

    ''' <summary>
    ''' Replaces the default lifetime check. notBefore is ignored, there is no clock skew, and
    ''' tokens without expiry fail. Example: exp 10:00:00 UTC is rejected at 10:00:00.
    ''' </summary>
    Public Function LifetimeValidator(notBefore As DateTime?, expires As DateTime?, securityToken As SecurityToken, validationParameters As TokenValidationParameters) As Boolean

        '---VALIDA QUE EL TOKEN CON ESTA VIGENTE (TENGA UNA FECHA DE EXPIRACION QUE NO SE HAYA CUMPLIDO)
        '---Y ENTONCES RETORNARA VERDADERO, SI NO RETORNARA FALSO.
        If expires.HasValue Then

            If DateTime.UtcNow < expires Then

                '---RETORNA TRUE SI EL TOKEN ES VIGENTE
                Return True

            End If

        End If

        '---RETORNA FALSE SI EL TOKEN YA EXPIRO
        Return False

    End Function

End Class
