// Stand-in for the local JALBERIO product update service (a Windows service that is not in the repo), which
// 024 (ApiBase, /api/...) and 070 (UpdateNotificationService, /api/v1/...) call. It listens on loopback at the
// port of its setting JalberioProductUpdateServicePortNumber (default 9003), keeps subscriptions, proxies and
// connection options in memory, and serves the updates listed in the JSON file it is given:
//   [ { "baseProductName": "...", "baseProductDisplayName": "...", "availableUpdates": [ { "updateVersion": "2.0", ... } ],
//       optional: "isSchedulerFailed": true, "failureErrorCode": "...", "notifications": [ { "action": "...", "productKey": "..." } ] } ]
// A product's available updates are those of the file newer than its subscribed (or asked) version.
// Start: mono ProductUpdateService.exe updates.json
using System;
using System.Collections.Generic;
using System.Collections.Specialized;
using System.Configuration;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;

namespace ProductUpdateService
{
    public class ProductUpdateServer : IDisposable
    {
        private readonly string updatesFile;
        private readonly HttpListener listener = new HttpListener();
        private readonly Dictionary<string, string> subscriptions = new Dictionary<string, string>(StringComparer.OrdinalIgnoreCase);
        private JToken proxies = new JObject();
        private JToken connectionOptions = new JArray();
        private int active;

        public ProductUpdateServer(string updatesFile, int port)
        {
            this.updatesFile = updatesFile;
            listener.Prefixes.Add($"http://127.0.0.1:{port}/");
            listener.Prefixes.Add($"http://localhost:{port}/");
        }

        public static void Main(string[] args)
        {
            if (args.Length != 1)
            {
                Console.Error.WriteLine("usage: ProductUpdateService.exe <updates.json>");
                Environment.Exit(1);
            }
            var port = int.Parse(ConfigurationManager.AppSettings["JalberioProductUpdateServicePortNumber"] ?? "9003");
            using (var server = new ProductUpdateServer(args[0], port))
            {
                server.Start();
                Console.WriteLine($"Serving {args[0]} on http://localhost:{port}/api/ (Ctrl+C stops)");
                Thread.Sleep(Timeout.Infinite);
            }
        }

        public void Start()
        {
            listener.Start();
            new Thread(() =>
            {
                while (listener.IsListening)
                {
                    try
                    {
                        var context = listener.GetContext();
                        ThreadPool.QueueUserWorkItem(_ => Serve(context));
                    }
                    catch (Exception)
                    {
                    }
                }
            }) { IsBackground = true }.Start();
        }

        /// <summary>Stops taking requests, lets those under way finish, then closes.</summary>
        public void Dispose()
        {
            if (!listener.IsListening) return;
            listener.Stop();
            lock (listener)
                while (active > 0)
                    Monitor.Wait(listener);
            listener.Close();
        }

        private void Serve(HttpListenerContext context)
        {
            lock (listener) active++;
            try
            {
                Answer(context);
            }
            finally
            {
                lock (listener)
                {
                    active--;
                    Monitor.PulseAll(listener);
                }
            }
        }

        private void Answer(HttpListenerContext context)
        {
            int status;
            JToken result = null;
            try
            {
                var path = context.Request.Url.AbsolutePath.Trim('/').ToLowerInvariant().Split('/').ToList();
                if (path.Count > 0 && path[0] == "api") path.RemoveAt(0);
                if (path.Count > 0 && path[0] == "v1") path.RemoveAt(0);
                var body = string.Empty;
                if (context.Request.HasEntityBody)
                    using (var reader = new StreamReader(context.Request.InputStream, Encoding.UTF8))
                        body = reader.ReadToEnd();
                lock (subscriptions)
                    status = Handle(context.Request.HttpMethod, path, body, context.Request.QueryString, ref result);
            }
            catch (Exception e)
            {
                status = 500;
                result = new JObject { ["message"] = e.Message };
            }
            try
            {
                context.Response.StatusCode = status;
                context.Response.ContentType = "application/json";
                context.Response.KeepAlive = false;
                var bytes = Encoding.UTF8.GetBytes(result == null ? string.Empty : result.ToString(Formatting.None));
                context.Response.OutputStream.Write(bytes, 0, bytes.Length);
                context.Response.Close();
            }
            catch (Exception)
            {
                // The client went away or the server was stopped.
            }
        }

        private int Handle(string method, List<string> path, string body, NameValueCollection query, ref JToken result)
        {
            var route = string.Join("/", path);
            switch (method + " " + route)
            {
                case "POST updates/subscribe":
                case "PUT updates/unsubscribe":
                    var subscription = JObject.Parse(body);
                    var name = (string)subscription["baseProductName"] ?? (string)subscription["BaseProductName"];
                    var version = (string)subscription["baseProductVersion"] ?? (string)subscription["BaseProductVersion"];
                    if (string.IsNullOrEmpty(name) || string.IsNullOrEmpty(version)) return 400;
                    if (route.EndsWith("unsubscribe")) return subscriptions.Remove(name) ? 200 : 404;
                    subscriptions[name] = version;
                    return 200;
                case "GET updates":
                    result = new JArray(SubscribedProducts());
                    return 200;
                case "GET updates/isschedulerfailed":
                    result = SubscribedProducts().Any(p => (bool)p["isSchedulerFailed"]);
                    return 200;
                case "GET updates/schedulerfailedproducts":
                    result = new JArray(SubscribedProducts().Where(p => (bool)p["isSchedulerFailed"]));
                    return 200;
                case "POST updates/getproductupdatesonline":
                    // The file is read on every request, so asking for an online fetch only answers; with a
                    // system id it returns the subscribed products that carry licence notifications.
                    if (query["systemId"] != null)
                        result = new JArray(SubscribedProducts().Where(p => p["notifications"] is JArray n && n.Count > 0));
                    return 200;
                case "POST updates/activeurl":
                    result = ActiveUrl(query["baseProductName"], query["baseProductVersion"]);
                    return result == null ? 404 : 200;
                case "GET proxies":
                    result = proxies;
                    return 200;
                case "PUT proxies":
                    proxies = JToken.Parse(body);
                    result = proxies;
                    return 200;
                case "PUT connectionoptions":
                    connectionOptions = JToken.Parse(body);
                    result = connectionOptions;
                    return 200;
            }
            if (method == "GET" && path.Count == 3 && path[0] == "updates")
            {
                if (!subscriptions.ContainsKey(path[1])) return 404;
                result = ProductUpdates(path[1], path[2]);
                return result == null ? 404 : 200;
            }
            return 404;
        }

        /// <summary>The download link that the updates file lists for the product's update of that version.</summary>
        private JObject ActiveUrl(string name, string version)
        {
            var update = JArray.Parse(File.ReadAllText(updatesFile)).OfType<JObject>()
                .Where(p => string.Equals((string)p["baseProductName"], name, StringComparison.OrdinalIgnoreCase))
                .SelectMany(p => ((JArray)p["availableUpdates"] ?? new JArray()).OfType<JObject>())
                .FirstOrDefault(u => (string)u["updateVersion"] == version);
            return update?["downloadUrl"] == null ? null : new JObject
            {
                ["baseProductName"] = name,
                ["baseProductVersion"] = version,
                ["downloadUrl"] = update["downloadUrl"],
                ["expirationTime"] = update["expirationTime"] ?? 0,
                ["downloadUrlFileSize"] = update["downloadSize"] ?? 0
            };
        }

        private List<JObject> SubscribedProducts()
        {
            return subscriptions.Select(s => ProductUpdates(s.Key, s.Value)).Where(p => p != null).ToList();
        }

        /// <summary>The product of the updates file with only its updates newer than the given version.</summary>
        private JObject ProductUpdates(string name, string version)
        {
            var products = JArray.Parse(File.ReadAllText(updatesFile));
            var product = products.OfType<JObject>().FirstOrDefault(p =>
                string.Equals((string)p["baseProductName"], name, StringComparison.OrdinalIgnoreCase));
            if (product == null) return null;
            var current = Version.Parse(version);
            var entry = (JObject)product.DeepClone();
            entry["baseProductVersion"] = version;
            entry["isSchedulerFailed"] = (bool?)product["isSchedulerFailed"] ?? false;
            entry["availableUpdates"] = new JArray(((JArray)product["availableUpdates"] ?? new JArray())
                .Where(u => Version.TryParse((string)u["updateVersion"], out var v) && v > current));
            return entry;
        }
    }
}
