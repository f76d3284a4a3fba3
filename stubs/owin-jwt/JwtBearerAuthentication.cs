// Stands in for Microsoft.Owin.Security.Jwt: OWIN middleware that authenticates
// "Authorization: Bearer <jwt>" requests with System.IdentityModel.Tokens.Jwt.
using System;
using System.IdentityModel.Tokens.Jwt;
using System.Security.Claims;
using System.Threading.Tasks;
using Microsoft.IdentityModel.Tokens;
using Microsoft.Owin;
using Microsoft.Owin.Security;
using Microsoft.Owin.Security.Infrastructure;

namespace Microsoft.Owin.Security.Jwt
{
    public class JwtBearerAuthenticationOptions : AuthenticationOptions
    {
        public JwtBearerAuthenticationOptions() : base("Bearer") { }

        /// <summary>
        /// Of the real options, only TokenValidationParameters is kept here: allowed audiences,
        /// issuer key providers, a token handler and the provider events are absent.
        /// </summary>
        public TokenValidationParameters TokenValidationParameters { get; set; }
    }

    public class JwtBearerAuthenticationMiddleware : AuthenticationMiddleware<JwtBearerAuthenticationOptions>
    {
        public JwtBearerAuthenticationMiddleware(OwinMiddleware next, JwtBearerAuthenticationOptions options) : base(next, options)
        {
            if (options.TokenValidationParameters == null)
                throw new ArgumentNullException("TokenValidationParameters");
            // Identities carry the middleware's authentication type, as host filters ask for it by name.
            if (string.IsNullOrWhiteSpace(options.TokenValidationParameters.AuthenticationType))
                options.TokenValidationParameters.AuthenticationType = options.AuthenticationType;
        }

        protected override AuthenticationHandler<JwtBearerAuthenticationOptions> CreateHandler()
        {
            return new JwtBearerAuthenticationHandler();
        }
    }

    internal class JwtBearerAuthenticationHandler : AuthenticationHandler<JwtBearerAuthenticationOptions>
    {
        protected override Task<AuthenticationTicket> AuthenticateCoreAsync()
        {
            string header = Request.Headers.Get("Authorization");
            if (string.IsNullOrEmpty(header) || !header.StartsWith("Bearer ", StringComparison.OrdinalIgnoreCase))
                return Task.FromResult<AuthenticationTicket>(null);
            string token = header.Substring("Bearer ".Length).Trim();
            if (token.Length == 0)
                return Task.FromResult<AuthenticationTicket>(null);
            try
            {
                SecurityToken validated;
                ClaimsPrincipal principal = new JwtSecurityTokenHandler().ValidateToken(token, Options.TokenValidationParameters, out validated);
                var properties = new AuthenticationProperties();
                if (validated.ValidFrom != DateTime.MinValue) properties.IssuedUtc = validated.ValidFrom;
                if (validated.ValidTo != DateTime.MinValue) properties.ExpiresUtc = validated.ValidTo;
                return Task.FromResult(new AuthenticationTicket((ClaimsIdentity)principal.Identity, properties));
            }
            catch (Exception)
            {
                // An invalid, expired or foreign token authenticates no one.
                return Task.FromResult<AuthenticationTicket>(null);
            }
        }
    }
}

namespace Owin
{
    using Microsoft.Owin.Security.Jwt;

    public static class JwtBearerAuthenticationExtensions
    {
        public static IAppBuilder UseJwtBearerAuthentication(this IAppBuilder app, JwtBearerAuthenticationOptions options)
        {
            if (app == null) throw new ArgumentNullException("app");
            if (options == null) throw new ArgumentNullException("options");
            return app.Use(typeof(JwtBearerAuthenticationMiddleware), options);
        }
    }
}
