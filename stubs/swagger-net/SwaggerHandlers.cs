// Stands in for Swagger.Net: the handlers behind swagger/docs/{apiVersion} and swagger/ui/index.
using System;
using System.Linq;
using System.Net;
using System.Net.Http;
using System.Text;
using System.Threading;
using System.Threading.Tasks;
using System.Web.Http;
using Newtonsoft.Json;

namespace Swagger.Net.Application
{
    internal class SwaggerDocsHandler : HttpMessageHandler
    {
        private readonly SwaggerGenerator _generator;
        private readonly SwaggerDocsConfig _docs;

        public SwaggerDocsHandler(HttpConfiguration config, SwaggerDocsConfig docs)
        {
            _generator = new SwaggerGenerator(config, docs);
            _docs = docs;
        }

        internal static string ToJson(SwaggerDocument doc, bool indented)
        {
            return JsonConvert.SerializeObject(doc, indented ? Formatting.Indented : Formatting.None,
                new JsonSerializerSettings { NullValueHandling = NullValueHandling.Ignore });
        }

        protected override Task<HttpResponseMessage> SendAsync(HttpRequestMessage request, CancellationToken cancellationToken)
        {
            string version = (string)request.GetRouteData().Values["apiVersion"];
            SwaggerDocument doc = _generator.GetSwagger(_docs.RootUrlResolver(request), version);
            HttpResponseMessage response;
            if (doc == null)
                response = request.CreateErrorResponse(HttpStatusCode.NotFound, "Unknown API version: " + version);
            else
                response = new HttpResponseMessage(HttpStatusCode.OK)
                {
                    Content = new StringContent(ToJson(doc, _docs.Indented), Encoding.UTF8, "application/json")
                };
            if (!string.IsNullOrEmpty(_docs.AllowOrigin))
                response.Headers.Add("Access-Control-Allow-Origin", _docs.AllowOrigin);
            return Task.FromResult(response);
        }
    }

    internal class SwaggerUiHandler : HttpMessageHandler
    {
        private readonly SwaggerGenerator _generator;
        private readonly SwaggerDocsConfig _docs;
        private readonly SwaggerUiConfig _ui;

        public SwaggerUiHandler(HttpConfiguration config, SwaggerDocsConfig docs, SwaggerUiConfig ui)
        {
            _generator = new SwaggerGenerator(config, docs);
            _docs = docs;
            _ui = ui;
        }

        protected override Task<HttpResponseMessage> SendAsync(HttpRequestMessage request, CancellationToken cancellationToken)
        {
            string asset = (string)request.GetRouteData().Values["assetPath"];
            // Only the index page is served in this stub, and every other asset path gets a 404;
            // Swagger.Net's UI handler instead serves the embedded swagger-ui files (scripts,
            // styles, images) under their asset paths.
            if (!string.Equals(asset, "index", StringComparison.OrdinalIgnoreCase))
                return Task.FromResult(request.CreateErrorResponse(HttpStatusCode.NotFound, "Not found: " + asset));
            string root = _docs.RootUrlResolver(request);
            SwaggerDocument doc = _generator.GetSwagger(root, _docs.Info.version);
            string html = _ui.Render(doc, root.TrimEnd('/') + "/swagger/docs/" + _docs.Info.version);
            return Task.FromResult(new HttpResponseMessage(HttpStatusCode.OK)
            {
                Content = new StringContent(html, Encoding.UTF8, "text/html")
            });
        }
    }
}
