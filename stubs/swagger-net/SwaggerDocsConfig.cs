// Stands in for Swagger.Net: EnableSwagger and the settings of the generated document.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Net.Http;
using System.Reflection;
using System.Web.Http;
using System.Web.Http.Controllers;
using System.Web.Http.Description;
using System.Xml.Linq;

namespace Swagger.Net.Application
{
    public static class HttpConfigurationExtensions
    {
        /// <summary>Serves the document at swagger/docs/{apiVersion}.</summary>
        public static SwaggerEnabledConfiguration EnableSwagger(this HttpConfiguration httpConfig, Action<SwaggerDocsConfig> configure)
        {
            var docs = new SwaggerDocsConfig();
            if (configure != null) configure(docs);
            httpConfig.Routes.MapHttpRoute("swagger_docs", "swagger/docs/{apiVersion}", null, null, new SwaggerDocsHandler(httpConfig, docs));
            return new SwaggerEnabledConfiguration(httpConfig, docs);
        }
    }

    public class SwaggerEnabledConfiguration
    {
        private readonly HttpConfiguration _config;
        private readonly SwaggerDocsConfig _docs;

        internal SwaggerEnabledConfiguration(HttpConfiguration config, SwaggerDocsConfig docs)
        {
            _config = config;
            _docs = docs;
        }

        /// <summary>Serves the page at swagger/ui/index.</summary>
        public void EnableSwaggerUi(Action<SwaggerUiConfig> configure)
        {
            var ui = new SwaggerUiConfig();
            if (configure != null) configure(ui);
            _config.Routes.MapHttpRoute("swagger_ui", "swagger/ui/{*assetPath}", null, null, new SwaggerUiHandler(_config, _docs, ui));
        }
    }

    /// <summary>
    /// This stub has far fewer options than the library's SwaggerDocsConfig. It lacks
    /// DocumentFilter, SchemaFilter, ResolveConflictingActions and DescribeAllEnumsAsStrings, among
    /// others.
    /// </summary>
    public class SwaggerDocsConfig
    {
        internal readonly Info Info = new Info { version = "v1", title = "API" };
        internal readonly IDictionary<string, SecurityScheme> SecurityDefinitions = new Dictionary<string, SecurityScheme>();
        internal readonly List<IOperationFilter> OperationFilters = new List<IOperationFilter>();
        internal readonly Dictionary<string, XElement> XmlMembers = new Dictionary<string, XElement>();
        internal Func<HttpRequestMessage, string> RootUrlResolver = DefaultRootUrl;
        internal Func<ApiDescription, string> GroupBy = d => d.ActionDescriptor.ControllerDescriptor.ControllerName;
        internal bool Indented;
        internal string AllowOrigin;

        public void RootUrl(Func<HttpRequestMessage, string> rootUrlResolver) { RootUrlResolver = rootUrlResolver; }

        public InfoBuilder SingleApiVersion(string version, string title)
        {
            Info.version = version;
            Info.title = title;
            return new InfoBuilder(Info);
        }

        /// <summary>
        /// Here the XML comments reach only operations, through ApplyXmlComments. The library also
        /// registers a schema filter so that the same file describes model types and their
        /// properties.
        /// </summary>
        public void IncludeXmlComments(string xmlCommentsPath)
        {
            foreach (XElement member in XDocument.Load(xmlCommentsPath).Descendants("member"))
                XmlMembers[(string)member.Attribute("name")] = member;
        }

        public void PrettyPrint() { Indented = true; }

        public void OperationFilter<TFilter>() where TFilter : IOperationFilter, new() { OperationFilters.Add(new TFilter()); }

        public OAuth2SchemeBuilder OAuth2(string name)
        {
            var scheme = new SecurityScheme { type = "oauth2", scopes = new Dictionary<string, string>() };
            SecurityDefinitions[name] = scheme;
            return new OAuth2SchemeBuilder(scheme);
        }

        public void AccessControlAllowOrigin(string origin) { AllowOrigin = origin; }

        public void GroupActionsBy(Func<ApiDescription, string> keySelector) { GroupBy = keySelector; }

        /// <summary>
        /// Builds the root from the request URI alone. The library's default resolver prefers the
        /// X-Forwarded-Proto, X-Forwarded-Host and X-Forwarded-Port headers when they are present.
        /// </summary>
        internal static string DefaultRootUrl(HttpRequestMessage request)
        {
            return request.RequestUri.GetLeftPart(UriPartial.Authority) + request.GetConfiguration().VirtualPathRoot.TrimEnd('/');
        }

        /// <summary>Summary, remarks and parameter texts of the action's XML documentation.</summary>
        internal void ApplyXmlComments(Operation operation, ApiDescription desc)
        {
            var reflected = desc.ActionDescriptor as ReflectedHttpActionDescriptor;
            if (XmlMembers.Count == 0 || reflected == null) return;
            MethodInfo method = reflected.MethodInfo;
            string name = "M:" + method.DeclaringType.FullName.Replace('+', '.') + "." + method.Name;
            ParameterInfo[] args = method.GetParameters();
            XElement member;
            if (!XmlMembers.TryGetValue(args.Length == 0 ? name : name + "(" + string.Join(",", args.Select(a => a.ParameterType.FullName)) + ")", out member))
                member = XmlMembers.Where(m => m.Key.StartsWith(name + "(") || m.Key == name).Select(m => m.Value).FirstOrDefault();
            if (member == null) return;
            operation.summary = Text(member.Element("summary"));
            operation.description = Text(member.Element("remarks"));
            foreach (Parameter p in operation.parameters)
            {
                XElement param = member.Elements("param").FirstOrDefault(e => string.Equals((string)e.Attribute("name"), p.name, StringComparison.OrdinalIgnoreCase));
                if (param != null) p.description = Text(param);
            }
        }

        private static string Text(XElement e)
        {
            return e == null ? null : string.Join(" ", e.Value.Split(new[] { ' ', '\r', '\n', '\t' }, StringSplitOptions.RemoveEmptyEntries));
        }
    }

    public class InfoBuilder
    {
        private readonly Info _info;

        internal InfoBuilder(Info info) { _info = info; }

        public InfoBuilder Description(string description) { _info.description = description; return this; }

        public InfoBuilder TermsOfService(string termsOfService) { _info.termsOfService = termsOfService; return this; }

        public InfoBuilder Contact(Action<ContactBuilder> contact)
        {
            _info.contact = new Contact();
            contact(new ContactBuilder(_info.contact));
            return this;
        }
    }

    public class ContactBuilder
    {
        private readonly Contact _contact;

        internal ContactBuilder(Contact contact) { _contact = contact; }

        public ContactBuilder Name(string name) { _contact.name = name; return this; }

        public ContactBuilder Url(string url) { _contact.url = url; return this; }

        public ContactBuilder Email(string email) { _contact.email = email; return this; }
    }

    public class OAuth2SchemeBuilder
    {
        private readonly SecurityScheme _scheme;

        internal OAuth2SchemeBuilder(SecurityScheme scheme) { _scheme = scheme; }

        public OAuth2SchemeBuilder Flow(string flow) { _scheme.flow = flow; return this; }

        public OAuth2SchemeBuilder TokenUrl(string tokenUrl) { _scheme.tokenUrl = tokenUrl; return this; }
    }
}
