// Stands in for Swagger.Net: the filter interfaces and the ApiDescription helpers.
using System.Collections.Generic;
using System.Linq;
using System.Web.Http.Description;

namespace Swagger.Net
{
    public interface IOperationFilter
    {
        void Apply(Operation operation, SchemaRegistry schemaRegistry, ApiDescription apiDescription);
    }

    /// <summary>
    /// Nothing in this stub ever runs an IDocumentFilter, unlike Swagger.Net, which applies each
    /// registered document filter to the finished document.
    /// </summary>
    public interface IDocumentFilter
    {
        void Apply(SwaggerDocument swaggerDoc, SchemaRegistry schemaRegistry, IApiExplorer apiExplorer);
    }

    public static class ApiDescriptionExtensions
    {
        /// <summary>Controller attributes first, then the action's.</summary>
        public static IEnumerable<T> GetControllerAndActionAttributes<T>(this ApiDescription apiDescription) where T : class
        {
            return apiDescription.ActionDescriptor.ControllerDescriptor.GetCustomAttributes<T>()
                .Concat(apiDescription.ActionDescriptor.GetCustomAttributes<T>());
        }

        public static string RelativePathSansQueryString(this ApiDescription apiDescription)
        {
            return apiDescription.RelativePath.Split('?')[0];
        }
    }
}

namespace Swagger.Net.Annotations
{
    using System;
    using System.Net;

    [AttributeUsage(AttributeTargets.Class | AttributeTargets.Method, AllowMultiple = true)]
    public class SwaggerResponseAttribute : Attribute
    {
        public SwaggerResponseAttribute(HttpStatusCode statusCode, string description = null, Type type = null)
        {
            StatusCode = (int)statusCode;
            Description = description;
            Type = type;
        }

        public int StatusCode { get; private set; }
        public string Description { get; set; }
        public Type Type { get; set; }
    }
}
