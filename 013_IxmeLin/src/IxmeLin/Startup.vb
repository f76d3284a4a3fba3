Imports System.Security.Claims
Imports System.Web
Imports System
Imports System.IdentityModel.Tokens.Jwt
Imports Microsoft.IdentityModel.Tokens
Imports Microsoft.Owin
Imports Microsoft.Owin.Security
Imports Microsoft.Owin.Security.Jwt
Imports Owin
Imports Microsoft.Owin.Cors

Namespace IxmeLin
Public Class Startup

    ''' <summary>
    ''' Loggers and the JWT parameters are prepared first, because the bearer options below read
    ''' mStrIssuerURL, mStrAudience and mStrSecretKey when they are built.
    ''' </summary>
    Public Sub Configuration(ByVal app As IAppBuilder)

        WebApi_VarsSubsFunc.PrepWebLoggers()

        WebApi_VarsSubsFunc.mBolOwinWebApi = False
        WebApi_VarsSubsFunc.mBolLoggersReg = True

        ' Startup aborts unless ReadJWTParameters(1) returns True, so the middleware is never
        ' registered in that case.
        If Not (ReadJWTParameters(1) = True) Then
            Throw New Exception("An exception has occurred. JWT_Parameters.json Error!!")
        End If

        app.UseCors(CorsOptions.AllowAll)
        ' In passive mode, tokens are validated only when this authentication type is requested.
        ' Issuer and signing key are checked, but audience is not, so ValidAudience has no effect.
        ' The key is the UTF-8 bytes of mStrSecretKey.
        app.UseJwtBearerAuthentication(
                     New JwtBearerAuthenticationOptions() With {
                         .AuthenticationMode = AuthenticationMode.Passive,
                         .TokenValidationParameters = New TokenValidationParameters With {
                            .ValidateIssuer = True,
                            .ValidateAudience = False,
                            .ValidateIssuerSigningKey = True,
                            .ValidIssuer = mStrIssuerURL,
                            .ValidAudience = mStrAudience,
                            .IssuerSigningKey = New SymmetricSecurityKey(System.Text.Encoding.UTF8.GetBytes(mStrSecretKey)),
                            .ValidateLifetime = True,
                            .LifetimeValidator = AddressOf Me.LifetimeValidator
                         }
                     })

    End Sub

    ''' <summary>
    ''' This replaces the default lifetime check. It ignores notBefore, applies no clock skew, and
    ''' rejects tokens without expiry. For example, expires at 10:00 UTC with now at 10:00:01
    ''' returns False.
    ''' </summary>
    Public Function LifetimeValidator(notBefore As DateTime?, expires As DateTime?, securityToken As SecurityToken, validationParameters As TokenValidationParameters) As Boolean

        If (expires.HasValue) Then
            If (DateTime.UtcNow < expires) Then
                Return True
            End If
        End If

        Return False
    End Function

End Class

End Namespace
