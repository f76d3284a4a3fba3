// Stands in for the Rappi delivery platform API: the client-credentials sign-in and the
// restaurants-integrations public API v2 (stores, menus, webhooks, orders) that the Rappi menus
// tool and the back end's Rappi code call. State lives in memory for as long as it runs.
//
// Start: dotnet run --project stubs/rappi -- --port N [--client ID:SECRET ...] [--token-ttl SECONDS]
// The code finds it through its settings: rappiDomains.domainURL = http://127.0.0.1:N and
// rappiAuthDomains.authURL = http://127.0.0.1:N/oauth/token.
//
// Routes (API ones need the header "x-authorization: bearer <token>"):
//   POST   /oauth/token                        form or JSON: grant_type=client_credentials, client_id, client_secret, audience
//   GET    {api}/stores-pa                      the client's stores
//   POST   {api}/menu                           body {storeId, items}: keeps it as the store's menu
//   GET    {api}/menu/rappi/{storeId}           the store's menu
//   GET    {api}/webhook                        [{event, stores:[{store_id, url, state}]}]
//   POST   {api}/webhook                        {event, data:[{stores, url}]} -> {event, secret, stores}
//   PUT    {api}/webhook/{event}/change-url     {stores, url} -> {event, stores}
//   PUT    {api}/webhook/{event}/reset-secret   -> {event, secret, stores}
//   PUT    {api}/webhook/{event}/change-status  {stores:{enable:[], disable:[]}} -> {event, stores}
//   DELETE {api}/webhook/{event}/remove-stores  {stores} -> {message}
//   GET    {api}/orders[?storeId=]              orders not yet taken or rejected
//   PUT    {api}/orders/{orderId}/take/{cookingTime}
//   PUT    {api}/orders/{orderId}/reject        {reason}
//   POST   {api}/orders/{orderId}/ready-for-pickup
// where {api} is /api/v2/restaurants-integrations-public-api. Two routes drive it as Rappi's side
// would: POST /stub/orders takes an order as Rappi sends it ({order_detail:{order_id}, store:{internal_id}})
// and delivers it to the store's NEW_ORDER webhook, signed with the webhook's secret
// ("Rappi-Signature: t=<unix ms>,sign=<hex HMAC-SHA256 of "t.body">"); GET /stub/orders lists
// every order with its state.
using System.Net;
using System.Security.Cryptography;
using System.Text;
using System.Text.Json;
using System.Text.Json.Nodes;

namespace RappiStub;

/// <summary>
/// Keeps clients, tokens, menus, webhooks and orders in static dictionaries, read and changed under
/// the Gate lock while requests are served on pool threads. Serve reads the body and Route
/// dispatches on method and path; API routes first turn the bearer token into a client through
/// Authorize. Posting a menu or registering a webhook adds store ids to that client, and those ids
/// then scope its orders. Orders go from SENT to TAKEN or REJECTED, and from TAKEN to
/// READY_FOR_PICKUP. DeliverOrder records the order and picks an enabled NEW_ORDER hook under the
/// lock, then signs and posts outside it.
/// </summary>
class Client
{
    public string Id, Secret;
    public HashSet<string> Stores = new();
}

class Hook
{
    public string Secret;
    public Dictionary<string, (string url, string state)> Stores = new();
}

class Order
{
    public string Id, StoreId, State = "SENT", RejectReason;
    public int CookingTime;
    public JsonNode Data;
}

static class Program
{
    const string Api = "/api/v2/restaurants-integrations-public-api";
    static readonly string[] Events = { "NEW_ORDER", "ORDER_EVENT_CANCEL", "ORDER_OTHER_EVENT", "MENU_APPROVED", "MENU_REJECTED", "PING", "STORE_CONNECTIVITY" };

    static readonly object Gate = new();
    static readonly Dictionary<string, Client> Clients = new();
    static bool FixedClients;
    static readonly Dictionary<string, (string client, DateTime until)> Tokens = new();
    static int TokenTtl = 86400;
    static readonly Dictionary<string, JsonNode> Menus = new();
    // (client id, event) -> webhook
    static readonly Dictionary<(string, string), Hook> Hooks = new();
    static readonly Dictionary<string, Order> Orders = new();
    static readonly HttpClient Http = new() { Timeout = TimeSpan.FromSeconds(60) };

    static int Main(string[] args)
    {
        int port = 0;
        for (int i = 0; i < args.Length - 1; i++)
        {
            if (args[i] == "--port") port = int.Parse(args[i + 1]);
            if (args[i] == "--token-ttl") TokenTtl = int.Parse(args[i + 1]);
            if (args[i] == "--client")
            {
                var p = args[i + 1].Split(':', 2);
                Clients[p[0]] = new Client { Id = p[0], Secret = p.Length > 1 ? p[1] : "" };
                FixedClients = true;
            }
        }
        if (port == 0) { Console.Error.WriteLine("usage: rappi --port N [--client ID:SECRET] [--token-ttl S]"); return 2; }

        var listener = new HttpListener();
        listener.Prefixes.Add($"http://127.0.0.1:{port}/");
        listener.Start();
        Console.WriteLine($"rappi stand-in listening on http://127.0.0.1:{port}/");
        while (true)
        {
            var ctx = listener.GetContext();
            _ = Task.Run(() => Serve(ctx));
        }
    }

    static async Task Serve(HttpListenerContext ctx)
    {
        var req = ctx.Request;
        string body;
        using (var r = new StreamReader(req.InputStream, Encoding.UTF8)) body = await r.ReadToEndAsync();
        int status; JsonNode answer;
        try
        {
            (status, answer) = await Route(req.HttpMethod, req.Url.AbsolutePath.TrimEnd('/'), req, body);
        }
        catch (JsonException) { (status, answer) = (400, Msg("Invalid JSON body")); }
        catch (Exception ex) { (status, answer) = (500, Msg(ex.Message)); }
        Console.WriteLine($"{req.HttpMethod} {req.Url.PathAndQuery} -> {status}");
        var bytes = Encoding.UTF8.GetBytes(answer?.ToJsonString() ?? "{}");
        ctx.Response.StatusCode = status;
        ctx.Response.ContentType = "application/json; charset=utf-8";
        ctx.Response.ContentLength64 = bytes.Length;
        await ctx.Response.OutputStream.WriteAsync(bytes);
        ctx.Response.Close();
    }

    static JsonObject Msg(string m) => new() { ["message"] = m };

    static async Task<(int, JsonNode)> Route(string method, string path, HttpListenerRequest req, string body)
    {
        if (path.EndsWith("/oauth/token") && method == "POST") return Token(req, body);
        if (path == "/stub/orders" && method == "GET")
            lock (Gate) return (200, new JsonArray(Orders.Values.Select(OrderJson).ToArray()));
        if (path == "/stub/orders" && method == "POST") return await DeliverOrder(body);
        if (!path.StartsWith(Api)) return (404, Msg("Not found"));

        var client = Authorize(req);
        if (client == null) return (401, Msg("Unauthorized"));
        var parts = path.Substring(Api.Length).Trim('/').Split('/');

        lock (Gate)
        {
            switch (parts[0])
            {
                case "stores-pa" when method == "GET":
                    return (200, new JsonArray(client.Stores.OrderBy(s => s).Select(s => (JsonNode)new JsonObject
                    {
                        ["integrationId"] = s, ["rappiId"] = s,
                    }).ToArray()));
                case "menu" when method == "POST" && parts.Length == 1:
                    {
                        var menu = JsonNode.Parse(body);
                        var storeId = (menu["storeId"] ?? menu["storeid"])?.ToString();
                        if (string.IsNullOrEmpty(storeId) || menu["items"] is not JsonArray)
                            return (400, Msg("storeId and items are required"));
                        Menus[storeId] = menu;
                        client.Stores.Add(storeId);
                        return (200, Msg($"Menu for store {storeId} received with {((JsonArray)menu["items"]).Count} items"));
                    }
                case "menu" when method == "GET" && parts.Length == 3 && parts[1] == "rappi":
                    return Menus.TryGetValue(parts[2], out var m)
                        ? (200, m.DeepClone())
                        : (404, Msg($"No menu for store {parts[2]}"));
                case "webhook":
                    return Webhook(client, method, parts, body);
                case "orders":
                    return Orders_(client, method, parts, req, body);
            }
        }
        return (404, Msg("Not found"));
    }

    static (int, JsonNode) Token(HttpListenerRequest req, string body)
    {
        Dictionary<string, string> f;
        if ((req.ContentType ?? "").Contains("json"))
            f = JsonNode.Parse(body).AsObject().ToDictionary(k => k.Key, k => k.Value?.ToString());
        else
            f = body.Split('&', StringSplitOptions.RemoveEmptyEntries).Select(p => p.Split('=', 2))
                .ToDictionary(p => WebUtility.UrlDecode(p[0]), p => p.Length > 1 ? WebUtility.UrlDecode(p[1]) : "");
        f.TryGetValue("grant_type", out var grant);
        f.TryGetValue("client_id", out var id);
        f.TryGetValue("client_secret", out var secret);
        f.TryGetValue("audience", out var audience);
        if (grant != "client_credentials")
            return (403, new JsonObject { ["error"] = "unsupported_grant_type", ["error_description"] = "Grant type not allowed" });
        lock (Gate)
        {
            // Without --client, a client is known from its first sign-in and keeps that secret.
            if (!Clients.TryGetValue(id ?? "", out var c) && !FixedClients && !string.IsNullOrEmpty(id) && !string.IsNullOrEmpty(secret))
                Clients[id] = c = new Client { Id = id, Secret = secret };
            if (c == null || c.Secret != secret)
                return (401, new JsonObject { ["error"] = "access_denied", ["error_description"] = "Unauthorized" });
            var token = Convert.ToBase64String(RandomNumberGenerator.GetBytes(32)).TrimEnd('=').Replace('+', '-').Replace('/', '_');
            Tokens[token] = (c.Id, DateTime.UtcNow.AddSeconds(TokenTtl));
            return (200, new JsonObject
            {
                ["access_token"] = token,
                ["expires_in"] = TokenTtl,
                ["scope"] = string.IsNullOrEmpty(audience) ? "" : "read:stores write:stores",
                ["token_type"] = "Bearer",
            });
        }
    }

    static Client Authorize(HttpListenerRequest req)
    {
        var h = req.Headers["x-authorization"] ?? "";
        if (!h.StartsWith("bearer ", StringComparison.OrdinalIgnoreCase)) return null;
        lock (Gate)
            return Tokens.TryGetValue(h.Substring(7).Trim(), out var t) && t.until > DateTime.UtcNow
                ? Clients[t.client] : null;
    }

    static JsonArray StoresJson(Hook h, IEnumerable<string> ids) =>
        new(ids.Where(h.Stores.ContainsKey).Select(s => (JsonNode)new JsonObject
        {
            ["store_id"] = s, ["url"] = h.Stores[s].url, ["state"] = h.Stores[s].state,
        }).ToArray());

    static List<string> Ids(JsonNode n) => n is JsonArray a ? a.Select(x => x?.ToString()).Where(x => !string.IsNullOrEmpty(x)).ToList() : new();

    static string NewSecret() => Convert.ToHexString(RandomNumberGenerator.GetBytes(24)).ToLowerInvariant();

    static (int, JsonNode) Webhook(Client c, string method, string[] parts, string body)
    {
        if (parts.Length == 1 && method == "GET")
            return (200, new JsonArray(Hooks.Where(kv => kv.Key.Item1 == c.Id && kv.Value.Stores.Count > 0)
                .OrderBy(kv => Array.IndexOf(Events, kv.Key.Item2))
                .Select(kv => (JsonNode)new JsonObject { ["event"] = kv.Key.Item2, ["stores"] = StoresJson(kv.Value, kv.Value.Stores.Keys) }).ToArray()));

        if (parts.Length == 1 && method == "POST")
        {
            var b = JsonNode.Parse(body);
            var ev = b["event"]?.ToString();
            if (!Events.Contains(ev)) return (400, Msg($"Invalid event: {ev}"));
            if (b["data"] is not JsonArray data || data.Count == 0) return (400, Msg("data is required"));
            var key = (c.Id, ev);
            if (!Hooks.TryGetValue(key, out var h)) Hooks[key] = h = new Hook { Secret = NewSecret() };
            var changed = new List<string>();
            foreach (var d in data)
            {
                var url = d["url"]?.ToString();
                if (!Uri.TryCreate(url, UriKind.Absolute, out _)) return (400, Msg($"Invalid url: {url}"));
                foreach (var s in Ids(d["stores"])) { h.Stores[s] = (url, "ENABLE"); c.Stores.Add(s); changed.Add(s); }
            }
            return (200, new JsonObject { ["event"] = ev, ["secret"] = h.Secret, ["stores"] = StoresJson(h, changed) });
        }

        if (parts.Length != 3) return (404, Msg("Not found"));
        var evName = parts[1];
        if (!Hooks.TryGetValue((c.Id, evName), out var hook) || hook.Stores.Count == 0)
            return (404, Msg($"No webhook for event {evName}"));

        switch (parts[2])
        {
            case "change-url" when method == "PUT":
                {
                    var b = JsonNode.Parse(body);
                    var url = b["url"]?.ToString();
                    if (!Uri.TryCreate(url, UriKind.Absolute, out _)) return (400, Msg($"Invalid url: {url}"));
                    var ids = Ids(b["stores"]);
                    var missing = ids.Where(s => !hook.Stores.ContainsKey(s)).ToList();
                    if (ids.Count == 0 || missing.Count > 0) return (400, Msg($"Stores without webhook {evName}: {string.Join(",", missing)}"));
                    foreach (var s in ids) hook.Stores[s] = (url, hook.Stores[s].state);
                    return (200, new JsonObject { ["event"] = evName, ["stores"] = StoresJson(hook, ids) });
                }
            case "reset-secret" when method == "PUT":
                hook.Secret = NewSecret();
                return (200, new JsonObject { ["event"] = evName, ["secret"] = hook.Secret, ["stores"] = StoresJson(hook, hook.Stores.Keys) });
            case "change-status" when method == "PUT":
                {
                    var st = JsonNode.Parse(body)["stores"];
                    var en = Ids(st?["enable"]); var dis = Ids(st?["disable"]);
                    var missing = en.Concat(dis).Where(s => !hook.Stores.ContainsKey(s)).ToList();
                    if (en.Count + dis.Count == 0 || missing.Count > 0) return (400, Msg($"Stores without webhook {evName}: {string.Join(",", missing)}"));
                    foreach (var s in en) hook.Stores[s] = (hook.Stores[s].url, "ENABLE");
                    foreach (var s in dis) hook.Stores[s] = (hook.Stores[s].url, "DISABLE");
                    return (200, new JsonObject { ["event"] = evName, ["stores"] = StoresJson(hook, en.Concat(dis)) });
                }
            case "remove-stores" when method == "DELETE":
                {
                    var ids = Ids(JsonNode.Parse(body)["stores"]);
                    var removed = ids.Where(s => hook.Stores.Remove(s)).ToList();
                    if (removed.Count == 0) return (400, Msg($"Stores without webhook {evName}: {string.Join(",", ids)}"));
                    return (200, Msg($"Stores {string.Join(",", removed)} removed from webhook {evName}"));
                }
        }
        return (404, Msg("Not found"));
    }

    static JsonNode OrderJson(Order o) => new JsonObject
    {
        ["order_id"] = o.Id, ["store_id"] = o.StoreId, ["state"] = o.State,
        ["cooking_time"] = o.CookingTime, ["reject_reason"] = o.RejectReason, ["order"] = o.Data?.DeepClone(),
    };

    static (int, JsonNode) Orders_(Client c, string method, string[] parts, HttpListenerRequest req, string body)
    {
        if (parts.Length == 1 && method == "GET")
        {
            var store = req.QueryString["storeId"];
            return (200, new JsonArray(Orders.Values
                .Where(o => o.State == "SENT" && c.Stores.Contains(o.StoreId) && (store == null || o.StoreId == store))
                .Select(o => o.Data.DeepClone()).ToArray()));
        }
        if (parts.Length < 3) return (404, Msg("Not found"));
        // An order the stand-in has not delivered (one posted straight to the web service) is
        // taken as Rappi holding it for this client.
        if (!Orders.TryGetValue(parts[1], out var order))
            Orders[parts[1]] = order = new Order { Id = parts[1] };
        else if (order.StoreId != null && !c.Stores.Contains(order.StoreId))
            return (403, Msg($"Order {parts[1]} belongs to another integration"));

        switch (parts[2])
        {
            case "take" when method == "PUT" && parts.Length == 4:
                if (order.State != "SENT") return (409, Msg($"Order {order.Id} is {order.State}"));
                if (!int.TryParse(parts[3], out var ct) || ct < 0) return (400, Msg("Invalid cooking time"));
                order.State = "TAKEN"; order.CookingTime = ct;
                return (200, OrderJson(order));
            case "reject" when method == "PUT":
                if (order.State != "SENT") return (409, Msg($"Order {order.Id} is {order.State}"));
                order.State = "REJECTED";
                order.RejectReason = string.IsNullOrWhiteSpace(body) ? null : JsonNode.Parse(body)["reason"]?.ToString();
                return (200, OrderJson(order));
            case "ready-for-pickup" when method == "POST":
                if (order.State != "TAKEN") return (409, Msg($"Order {order.Id} is {order.State}"));
                order.State = "READY_FOR_PICKUP";
                return (200, OrderJson(order));
        }
        return (404, Msg("Not found"));
    }

    static async Task<(int, JsonNode)> DeliverOrder(string body)
    {
        var data = JsonNode.Parse(body);
        var id = data["order_detail"]?["order_id"]?.ToString();
        var store = data["store"]?["internal_id"]?.ToString();
        if (string.IsNullOrEmpty(id) || string.IsNullOrEmpty(store))
            return (400, Msg("order_detail.order_id and store.internal_id are required"));
        string url = null, secret = null;
        lock (Gate)
        {
            Orders[id] = new Order { Id = id, StoreId = store, Data = data };
            foreach (var kv in Hooks.Where(kv => kv.Key.Item2 == "NEW_ORDER"))
                if (kv.Value.Stores.TryGetValue(store, out var s) && s.state == "ENABLE") { url = s.url; secret = kv.Value.Secret; }
        }
        if (url == null) return (200, new JsonObject { ["order_id"] = id, ["delivered"] = false, ["message"] = $"No enabled NEW_ORDER webhook for store {store}" });

        var t = DateTimeOffset.UtcNow.ToUnixTimeMilliseconds().ToString();
        var sign = Convert.ToHexString(HMACSHA256.HashData(Encoding.UTF8.GetBytes(secret), Encoding.UTF8.GetBytes(t + "." + body))).ToLowerInvariant();
        using var msg = new HttpRequestMessage(HttpMethod.Post, url) { Content = new StringContent(body, Encoding.UTF8, "application/json") };
        msg.Headers.TryAddWithoutValidation("Rappi-Signature", $"t={t},sign={sign}");
        try
        {
            using var resp = await Http.SendAsync(msg);
            return (200, new JsonObject
            {
                ["order_id"] = id, ["delivered"] = true, ["webhook_url"] = url,
                ["webhook_status"] = (int)resp.StatusCode, ["webhook_response"] = await resp.Content.ReadAsStringAsync(),
            });
        }
        catch (Exception ex)
        {
            return (502, new JsonObject { ["order_id"] = id, ["delivered"] = false, ["message"] = ex.Message });
        }
    }
}
