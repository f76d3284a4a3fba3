// Stands in for Swagger.Net: builds the Swagger 2.0 document from Web API's ApiExplorer.
using System;
using System.Collections.Generic;
using System.Linq;
using System.Reflection;
using System.Text.RegularExpressions;
using System.Web.Http;
using System.Web.Http.Controllers;
using System.Web.Http.Description;
using Swagger.Net.Annotations;
using Swagger.Net.Application;

namespace Swagger.Net
{
    internal class SwaggerGenerator
    {
        private readonly HttpConfiguration _config;
        private readonly SwaggerDocsConfig _docs;

        public SwaggerGenerator(HttpConfiguration config, SwaggerDocsConfig docs)
        {
            _config = config;
            _docs = docs;
        }

        public SwaggerDocument GetSwagger(string rootUrl, string apiVersion)
        {
            // Returns null for an unknown version, where the library throws an UnknownApiVersion
            // exception.
            if (!string.Equals(apiVersion, _docs.Info.version, StringComparison.OrdinalIgnoreCase))
                return null;
            var registry = new SchemaRegistry(_config.Formatters.JsonFormatter.SerializerSettings);
            IApiExplorer explorer = _config.Services.GetApiExplorer();
            var root = new Uri(rootUrl);

            var paths = new SortedDictionary<string, PathItem>();
            var groups = explorer.ApiDescriptions
                .GroupBy(d => _docs.GroupBy(d))
                .OrderBy(g => g.Key, StringComparer.OrdinalIgnoreCase);
            foreach (var group in groups)
                foreach (ApiDescription desc in group)
                {
                    string path = "/" + desc.RelativePathSansQueryString();
                    PathItem item;
                    if (!paths.TryGetValue(path, out item)) paths[path] = item = new PathItem();
                    string method = desc.HttpMethod.Method.ToLowerInvariant();
                    FieldInfo slot = typeof(PathItem).GetField(method);
                    // An action reached through more than one route keeps its first one.
                    if (slot == null || slot.GetValue(item) != null) continue;
                    slot.SetValue(item, CreateOperation(desc, group.Key, registry));
                }

            var doc = new SwaggerDocument
            {
                info = _docs.Info,
                host = root.Authority,
                basePath = root.AbsolutePath == "/" ? "/" : root.AbsolutePath.TrimEnd('/'),
                schemes = new List<string> { root.Scheme },
                paths = paths,
                definitions = registry.Definitions,
                securityDefinitions = _docs.SecurityDefinitions.Count > 0 ? _docs.SecurityDefinitions : null
            };
            foreach (var p in doc.paths.Where(p => p.Value.get == null && p.Value.put == null && p.Value.post == null && p.Value.delete == null
                && p.Value.options == null && p.Value.head == null && p.Value.patch == null).ToList())
                doc.paths.Remove(p.Key);
            // No document filters run before returning here, whereas the library passes the
            // document through each registered document filter first.
            return doc;
        }

        private Operation CreateOperation(ApiDescription desc, string group, SchemaRegistry registry)
        {
            string template = desc.Route.RouteTemplate ?? "";
            var op = new Operation
            {
                tags = new List<string> { group },
                operationId = desc.ActionDescriptor.ControllerDescriptor.ControllerName + "_" + desc.ActionDescriptor.ActionName,
                consumes = desc.SupportedRequestBodyFormatters.SelectMany(f => f.SupportedMediaTypes.Select(m => m.MediaType)).Distinct().ToList(),
                produces = desc.SupportedResponseFormatters.SelectMany(f => f.SupportedMediaTypes.Select(m => m.MediaType)).Distinct().ToList(),
                parameters = new List<Parameter>(),
                responses = new SortedDictionary<string, Response>(),
                deprecated = desc.ActionDescriptor.GetCustomAttributes<ObsoleteAttribute>().Any() ? true : (bool?)null
            };

            foreach (ApiParameterDescription pd in desc.ParameterDescriptions)
            {
                if (pd.Source == ApiParameterSource.FromBody)
                {
                    op.parameters.Add(new Parameter { name = pd.Name, @in = "body", required = true, description = pd.Documentation,
                        schema = registry.GetOrRegister(pd.ParameterDescriptor.ParameterType) });
                    continue;
                }
                if (pd.Source != ApiParameterSource.FromUri || pd.ParameterDescriptor == null) continue;
                bool inPath = Regex.IsMatch(template, @"\{\*?" + Regex.Escape(pd.Name) + @"[:?=}]", RegexOptions.IgnoreCase);
                Type type = pd.ParameterDescriptor.ParameterType;
                Schema simple = registry.SimpleSchema(type);
                if (simple == null && !inPath)
                {
                    // A complex type bound from the query string shows one parameter per property.
                    foreach (PropertyInfo prop in type.GetProperties(BindingFlags.Public | BindingFlags.Instance).Where(p => p.CanWrite))
                        op.parameters.Add(QueryParameter(pd.Name + "." + prop.Name, "query", false, registry.SimpleSchema(prop.PropertyType) ?? new Schema { type = "string" }, null));
                    continue;
                }
                op.parameters.Add(QueryParameter(pd.Name, inPath ? "path" : "query", inPath || !pd.ParameterDescriptor.IsOptional,
                    simple ?? new Schema { type = "string" }, pd.Documentation));
            }

            Type responseType = desc.ResponseDescription.ResponseType ?? desc.ResponseDescription.DeclaredType;
            if (responseType == null || responseType == typeof(void))
                op.responses["204"] = new Response { description = "No Content" };
            else
                op.responses["200"] = new Response { description = "OK", schema = registry.GetOrRegister(responseType) };
            foreach (var attr in desc.GetControllerAndActionAttributes<SwaggerResponseAttribute>().OrderBy(a => a.StatusCode))
                op.responses[attr.StatusCode.ToString()] = new Response
                {
                    description = attr.Description ?? ((System.Net.HttpStatusCode)attr.StatusCode).ToString(),
                    schema = attr.Type != null ? registry.GetOrRegister(attr.Type) : null
                };

            _docs.ApplyXmlComments(op, desc);
            foreach (IOperationFilter filter in _docs.OperationFilters)
                filter.Apply(op, registry, desc);
            return op;
        }

        private static Parameter QueryParameter(string name, string @in, bool required, Schema schema, string description)
        {
            return new Parameter { name = name, @in = @in, required = required, description = description, type = schema.type ?? "string",
                format = schema.format, items = schema.items, collectionFormat = schema.type == "array" ? "multi" : null };
        }
    }
}
