// Stands in for Swagger.Net: EnableSwaggerUi's settings and the plain page that lists the document's operations.
using System.Collections.Generic;
using System.Linq;
using System.Text;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace Swagger.Net.Application
{
    public enum DefaultModelRender
    {
        Model,
        Example
    }

    public class SwaggerUiConfig
    {
        private int _modelsDepth = 1;
        private string _title;
        private string _clientId, _clientSecret, _realm, _appName, _scopeSeparator;
        private bool _oauth2;
        private DefaultModelRender _rendering = DefaultModelRender.Model;

        /// <summary>-1 leaves the models section out of the page.</summary>
        public void DefaultModelsExpandDepth(int depth) { _modelsDepth = depth; }

        public void DocumentTitle(string title) { _title = title; }

        /// <summary>The page links no outside validator, so there is nothing to switch off.</summary>
        public void DisableValidator() { }

        public void EnableOAuth2Support(string clientId, string clientSecret, string realm, string appName, string scopeSeparator, bool enabled)
        {
            _clientId = clientId;
            _clientSecret = clientSecret;
            _realm = realm;
            _appName = appName;
            _scopeSeparator = scopeSeparator;
            _oauth2 = enabled;
        }

        public void DefaultModelRendering(DefaultModelRender rendering) { _rendering = rendering; }

        private static string H(object s) { return System.Net.WebUtility.HtmlEncode(s == null ? "" : s.ToString()); }

        /// <summary>
        /// Builds a plain HTML page on the server that lists the operations and models, unlike
        /// Swagger.Net, which returns the swagger-ui JavaScript application that loads the document
        /// from the docs URL in the browser.
        /// </summary>
        internal string Render(SwaggerDocument doc, string docsUrl)
        {
            var sb = new StringBuilder();
            sb.Append("<!DOCTYPE html><html><head><meta charset=\"utf-8\"><title>").Append(H(string.IsNullOrEmpty(_title) ? doc.info.title : _title)).Append("</title>")
              .Append("<style>body{font-family:sans-serif;margin:2em}table{border-collapse:collapse}td,th{border:1px solid #ccc;padding:4px;vertical-align:top;text-align:left}.desc{white-space:pre-wrap}</style></head><body>");
            sb.Append("<h1>").Append(H(doc.info.title)).Append(" <small>").Append(H(doc.info.version)).Append("</small></h1>");
            sb.Append("<div class=\"desc\">").Append(H(doc.info.description)).Append("</div>");
            if (!string.IsNullOrEmpty(doc.info.termsOfService)) sb.Append("<p>Terms of service: ").Append(H(doc.info.termsOfService)).Append("</p>");
            if (doc.info.contact != null)
                sb.Append("<p>Contact: ").Append(H(doc.info.contact.name)).Append(" ").Append(H(doc.info.contact.url)).Append(" ").Append(H(doc.info.contact.email)).Append("</p>");
            sb.Append("<p><a href=\"").Append(H(docsUrl)).Append("\">").Append(H(docsUrl)).Append("</a></p>");

            SecurityScheme oauth = doc.securityDefinitions == null ? null : doc.securityDefinitions.Values.FirstOrDefault(s => s.type == "oauth2" && s.flow == "password");
            if (_oauth2 && oauth != null)
            {
                // Password grant against the token URL; the answer's token is shown for use in the Authorization header.
                sb.Append("<h2>").Append(H(_appName)).Append(" (").Append(H(_realm)).Append(")</h2><form id=\"login\">")
                  .Append("<input name=\"username\" placeholder=\"username\"> <input name=\"password\" type=\"password\" placeholder=\"password\"> <button>Authorize</button></form><pre id=\"token\"></pre>")
                  .Append("<script>document.getElementById('login').onsubmit=function(e){e.preventDefault();var f=new FormData(this),b=new URLSearchParams();")
                  .Append("b.append('grant_type','password');b.append('username',f.get('username'));b.append('password',f.get('password'));")
                  .Append("b.append('client_id',").Append(JsonConvert.ToString(_clientId)).Append(");b.append('client_secret',").Append(JsonConvert.ToString(_clientSecret)).Append(");")
                  .Append("fetch(").Append(JsonConvert.ToString(oauth.tokenUrl)).Append(",{method:'POST',body:b}).then(function(r){return r.text()}).then(function(t){document.getElementById('token').textContent=t})};</script>");
            }

            foreach (var tag in doc.paths.SelectMany(p => Operations(p.Value).Select(o => new { path = p.Key, method = o.Key, op = o.Value }))
                                         .GroupBy(x => x.op.tags != null && x.op.tags.Count > 0 ? x.op.tags[0] : ""))
            {
                sb.Append("<h2>").Append(H(tag.Key)).Append("</h2><table><tr><th>Method</th><th>Path</th><th>Summary</th><th>Parameters</th><th>Responses</th></tr>");
                foreach (var x in tag)
                {
                    sb.Append("<tr class=\"operation\"><td>").Append(H(x.method.ToUpperInvariant())).Append(x.op.security != null ? " &#128274;" : "")
                      .Append("</td><td>").Append(H(x.path)).Append("</td><td>").Append(H(x.op.summary)).Append("</td><td>");
                    if (x.op.parameters != null)
                        foreach (Parameter p in x.op.parameters)
                            sb.Append(H(p.name)).Append(" (").Append(H(p.@in)).Append(p.required == true ? ", required" : "").Append(")<br>");
                    sb.Append("</td><td>");
                    foreach (var r in x.op.responses) sb.Append(H(r.Key)).Append(" ").Append(H(r.Value.description)).Append("<br>");
                    sb.Append("</td></tr>");
                }
                sb.Append("</table>");
            }

            if (_modelsDepth >= 0 && doc.definitions != null && doc.definitions.Count > 0)
            {
                sb.Append("<h2>Models</h2>");
                foreach (var d in doc.definitions)
                {
                    sb.Append("<h3>").Append(H(d.Key)).Append("</h3><pre>");
                    if (_rendering == DefaultModelRender.Example)
                        sb.Append(H(Example(d.Value, doc, 0).ToString(Formatting.Indented)));
                    else if (d.Value.properties != null)
                        foreach (var p in d.Value.properties) sb.Append(H(p.Key)).Append(": ").Append(H(TypeName(p.Value))).Append("\n");
                    sb.Append("</pre>");
                }
            }
            return sb.Append("</body></html>").ToString();
        }

        private static IEnumerable<KeyValuePair<string, Operation>> Operations(PathItem item)
        {
            var all = new Dictionary<string, Operation> { { "get", item.get }, { "put", item.put }, { "post", item.post }, { "delete", item.delete },
                { "options", item.options }, { "head", item.head }, { "patch", item.patch } };
            return all.Where(o => o.Value != null);
        }

        private static string TypeName(Schema s)
        {
            if (s.@ref != null) return s.@ref.Substring(s.@ref.LastIndexOf('/') + 1);
            if (s.type == "array" && s.items != null) return TypeName(s.items) + "[]";
            return s.type + (s.format != null ? " (" + s.format + ")" : "");
        }

        private static JToken Example(Schema s, SwaggerDocument doc, int depth)
        {
            if (s.@ref != null)
            {
                Schema target;
                return depth < 2 && doc.definitions.TryGetValue(s.@ref.Substring(s.@ref.LastIndexOf('/') + 1), out target) ? Example(target, doc, depth + 1) : new JObject();
            }
            switch (s.type)
            {
                case "object":
                    var o = new JObject();
                    if (s.properties != null) foreach (var p in s.properties) o[p.Key] = Example(p.Value, doc, depth);
                    return o;
                case "array": return new JArray(s.items != null ? Example(s.items, doc, depth) : new JObject());
                case "integer": case "number": return 0;
                case "boolean": return false;
                default: return s.format == "date-time" ? "2000-01-01T00:00:00Z" : "string";
            }
        }
    }
}
