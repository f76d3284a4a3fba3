// Stands in for Swagger.Net: the Swagger 2.0 document model that filters read and change.
using System.Collections.Generic;
using Newtonsoft.Json;

namespace Swagger.Net
{
    /// <summary>
    /// Unlike the library's SwaggerDocument, it has no top-level consumes, produces, parameters,
    /// responses, security, tags or vendor extensions.
    /// </summary>
    public class SwaggerDocument
    {
        public readonly string swagger = "2.0";
        public Info info;
        public string host;
        public string basePath;
        public IList<string> schemes;
        public IDictionary<string, PathItem> paths;
        public IDictionary<string, Schema> definitions;
        public IDictionary<string, SecurityScheme> securityDefinitions;
    }

    public class Info
    {
        public string version;
        public string title;
        public string description;
        public string termsOfService;
        public Contact contact;
    }

    public class Contact
    {
        public string name;
        public string url;
        public string email;
    }

    public class PathItem
    {
        public Operation get;
        public Operation put;
        public Operation post;
        public Operation delete;
        public Operation options;
        public Operation head;
        public Operation patch;
    }

    public class Operation
    {
        public IList<string> tags;
        public string summary;
        public string description;
        public string operationId;
        public IList<string> consumes;
        public IList<string> produces;
        public IList<Parameter> parameters;
        public IDictionary<string, Response> responses;
        public bool? deprecated;
        public IList<IDictionary<string, IEnumerable<string>>> security;
    }

    public class Parameter
    {
        public string name;
        [JsonProperty("in")] public string @in;
        public string description;
        public bool? required;
        public Schema schema;
        public string type;
        public string format;
        public Schema items;
        public string collectionFormat;
        [JsonProperty("default")] public object @default;
    }

    public class Response
    {
        public string description;
        public Schema schema;
    }

    /// <summary>
    /// Carries far fewer members than the library's Schema, which also has required, description,
    /// example and readOnly, among others.
    /// </summary>
    public class Schema
    {
        [JsonProperty("$ref")] public string @ref;
        public string type;
        public string format;
        public Schema items;
        public IDictionary<string, Schema> properties;
        public Schema additionalProperties;
        [JsonProperty("enum")] public IList<object> @enum;
    }

    public class SecurityScheme
    {
        public string type;
        public string description;
        public string flow;
        public string authorizationUrl;
        public string tokenUrl;
        public IDictionary<string, string> scopes;
    }
}
