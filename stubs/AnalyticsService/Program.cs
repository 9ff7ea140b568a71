// Stand-in for the analytics web service (counterparty check) that 001 GALRIRIX.GARTARO.Analytics
// calls: a small HTTP server on 127.0.0.1 answering its REST and /api/ calls from the companies,
// user, SRO and request records of a data file (analytics-data.json beside the exe).
using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Text;
using System.Threading;
using System.Web.Script.Serialization;

namespace AnalyticsService
{
    public class AnalyticsServer : IDisposable
    {
        public const string DefaultPrefix = "http://127.0.0.1:8765/";

        private readonly HttpListener listener = new HttpListener();
        private readonly JavaScriptSerializer json = new JavaScriptSerializer();
        private readonly Dictionary<string, object> data;
        private readonly Thread thread;

        public static void Main(string[] args)
        {
            string prefix = args.Length > 0 ? args[0] : DefaultPrefix;
            string file = args.Length > 1 ? args[1] : Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "analytics-data.json");
            using (new AnalyticsServer(prefix, file))
            {
                Console.WriteLine("Analytics stand-in listening on {0}; Enter stops it.", prefix);
                Console.ReadLine();
            }
        }

        public AnalyticsServer(string prefix, string dataFile)
        {
            data = json.Deserialize<Dictionary<string, object>>(File.ReadAllText(dataFile, Encoding.UTF8));
            listener.Prefixes.Add(prefix);
            listener.Start();
            thread = new Thread(Serve) { IsBackground = true };
            thread.Start();
        }

        public void Dispose()
        {
            listener.Close();
        }

        private void Serve()
        {
            while (listener.IsListening)
            {
                HttpListenerContext context;
                try { context = listener.GetContext(); }
                catch (Exception) { return; }
                try
                {
                    object answer = Answer(context.Request);
                    Write(context.Response, answer == null ? 404 : 200, answer == null ? "{\"status\":false}" : json.Serialize(answer));
                }
                catch (Exception ex)
                {
                    Write(context.Response, 500, json.Serialize(new { status = false, message = ex.Message }));
                }
            }
        }

        private static void Write(HttpListenerResponse response, int status, string body)
        {
            byte[] bytes = Encoding.UTF8.GetBytes(body);
            response.StatusCode = status;
            response.ContentType = "application/json; charset=utf-8";
            response.ContentLength64 = bytes.Length;
            response.OutputStream.Write(bytes, 0, bytes.Length);
            response.Close();
        }

        private IEnumerable<Dictionary<string, object>> Records(string name)
        {
            return ((ArrayList)data[name]).Cast<Dictionary<string, object>>();
        }

        private static string Field(Dictionary<string, object> record, string name)
        {
            object value;
            return record.TryGetValue(name, out value) && value != null ? value.ToString() : string.Empty;
        }

        private static bool Matches(Dictionary<string, object> record, string field, string wanted)
        {
            return string.IsNullOrEmpty(wanted) || Field(record, field).IndexOf(wanted, StringComparison.OrdinalIgnoreCase) >= 0;
        }

        private object Answer(HttpListenerRequest request)
        {
            string path = request.Url.AbsolutePath.TrimEnd('/').ToLowerInvariant();
            var q = request.QueryString;
            var user = (Dictionary<string, object>)data["user"];
            if (request.HttpMethod == "HEAD" || path == "") return new { status = true };
            if (path.StartsWith("/rest/") && string.IsNullOrEmpty(q["auth_token"])) return new { status = false, message = "auth_token" };
            switch (path)
            {
                case "/rest/me":
                    return new { status = true, data = user };
                case "/rest/company":
                    return new { status = true, data = SearchCompanies(q) };
                case "/sro":
                    var sro = Records("sro").ToList();
                    return new { status = true, data = new { limit = sro.Count, offset = 0, total = sro.Count, items = sro } };
                case "/company":
                    var companies = Records("companies").Where(c => Matches(c, "inn", q["inn"]) && Matches(c, "ogrn", q["ogrn"])).ToList();
                    return new { status = true, data = new { limit = companies.Count, offset = 0, total = companies.Count, items = companies } };
                case "/api/userlogged":
                case "/api/useremail":
                    return new { status = true, data = new { email = Field(user, "email") } };
                case "/api/userid":
                    return new { status = true, data = new { id = Field(user, "id") } };
                case "/api/searchrequest":
                    var found = Records("companies").Where(c => Matches(c, "inn", q["inn"]) && Matches(c, "ogrn", q["ogrn"]) && Matches(c, "okpo", q["okpo"])
                        && Matches(c, "fio", q["fio"]) && Matches(c, "title", q["title"]) && Matches(c, "address", q["address"]));
                    return new { status = "ok", result = found.Select(c => new { ogrn = Field(c, "ogrn"), inn = Field(c, "inn"), title = Field(c, "title"), fio = Field(c, "fio"), address = Field(c, "address") }).ToList() };
                case "/api/getrequest":
                case "/api/getcode":
                case "/api/getone":
                    string email = Encoding.Default.GetString(Convert.FromBase64String(q["code"] ?? ""));
                    var requests = Records("requests").Where(r => Field(r, "email") == email && Matches(r, "access", q["access"])
                        && (path != "/api/getone" || Field(r, "code") == q["data"]));
                    return new { id = Field(user, "id"), requests = requests.ToList() };
                case "/api":
                    var result = Records("requests").FirstOrDefault(r => Field(r, "code") == q["data"]);
                    return result == null ? (object)new { status = false, data = new { message = "", code = 404 } }
                        : new { status = true, data = new { message = Field(result, "message"), code = 0 } };
            }
            if (path.StartsWith("/rest/company/"))
            {
                string id = path.Substring("/rest/company/".Length);
                var company = Records("companies").FirstOrDefault(c => Field(c, "id") == id);
                return company == null ? (object)new { status = false } : new { status = true, data = new { id = id, item = company } };
            }
            return null;
        }

        private object SearchCompanies(System.Collections.Specialized.NameValueCollection q)
        {
            string query = q["query"] ?? string.Empty;
            var found = Records("companies").Where(c => query == string.Empty
                    || new[] { "title", "stitle", "inn", "ogrn", "fio" }.Any(f => Matches(c, f, query)))
                .Where(c => Matches(c, "region", q["options[region]"]) && Matches(c, "city", q["options[city]"]) && Matches(c, "street", q["options[street]"])
                    && Matches(c, "ogrn", q["options[ogrn]"]) && Matches(c, "inn", q["options[inn]"]) && Matches(c, "okpo", q["options[okpo]"])
                    && Matches(c, "bank_bik", q["options[bik]"]) && Matches(c, "kpp", q["options[kpp]"]))
                .ToList();
            int limit, offset;
            if (!int.TryParse(q["limit"], out limit)) limit = 20;
            int.TryParse(q["offset"], out offset);
            var items = found.Skip(offset).Take(limit).Select(c => new
            {
                id = Field(c, "id"), ogrn = Field(c, "ogrn"), inn = Field(c, "inn"), okpo = Field(c, "okpo"), stitle = Field(c, "stitle"),
                title = Field(c, "title"), fio = Field(c, "fio"), address = Field(c, "address"), addressf = Field(c, "addressf"),
                date_reg = Field(c, "date_reg"), region = Field(c, "region")
            }).ToList();
            return new { query = query, items = items, limit = limit, offset = offset, total = found.Count, @params = new { title = query, address = "", region = q["options[region]"] ?? "", city = q["options[city]"] ?? "" } };
        }
    }
}
