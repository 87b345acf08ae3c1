// Stand-in for the remote server that 002 (talvedex) talks to, which is not to be had.
// HTTP on 127.0.0.1:8099; requests are POST application/x-www-form-urlencoded (NAME[] repeated per row);
// answers {"ERROR_MESSAGE":"…","IS_SUCCESS":"TRUE"|"FALSE","TOTAL_RECORD":n,"DATA":[…]} (n = rows in DATA).
// Records: data.json beside it (ACCOUNT, RECORDS per import URL, GENERATE = rows made at start from a template
// whose first field, the id, counts up from its value and "{n}" in texts becomes that id). What changes (wallet,
// uploads, transactions) is kept in memory; POST /Test/reset starts again from data.json.
//   /System/nonce/get            one-use nonce in DATA[0].NONCE; any request sending PARAM_NONCE must use one
//   /Category|Record/<kind>/get  imports: PARAM_ACCOUNT_USERNAME/PASSWORD checked, PARAM_ORDER_FIELD/_TYPE order,
//                                PARAM_SKIP/PARAM_LIMIT paging; the other filters are ignored
//   /Category/<kind>/sync        uploads (cashbreakdown, product, sales, return, shift):
//                                rows stored under UPLOADS.<kind>; FALSE when the NAME[] arrays differ in length
//   /Record/transaction/save     credentials checked; wallet debited by PARAM_REC_TRANSACTION_PRICE_PAID, refused
//                                when short; on success the [**::…::**] tag block comes before the JSON
//   /Test/state                  {"WALLET":…,"UPLOADS":{kind:[rows]},"TRANSACTIONS":[…]}
//   /Test/reset                  back to data.json
//   any other address            the text "Unknown address <path>", which is not JSON
using System.Globalization;
using System.Net;
using System.Security.Cryptography;
using System.Text;
using System.Text.Encodings.Web;
using System.Text.Json;
using System.Text.Json.Nodes;
using System.Text.RegularExpressions;

var dir = File.Exists("data.json") ? "." : AppContext.BaseDirectory;
string seedFile = Path.Combine(dir, "data.json");
var opts = new JsonSerializerOptions { Encoder = JavaScriptEncoder.UnsafeRelaxedJsonEscaping };
var inv = CultureInfo.InvariantCulture;
var nonces = new HashSet<string>();
JsonObject db = null;

void Load()
{
    db = JsonNode.Parse(File.ReadAllText(seedFile)).AsObject();
    foreach (var (url, g) in db["GENERATE"]?.AsObject() ?? new JsonObject())
    {
        var row = g["ROW"].AsObject(); var idKey = row.First().Key; var text = row.ToJsonString();
        for (long n = (long)row[idKey], end = n + (int)g["COUNT"]; n < end; n++)
        {
            var r = JsonNode.Parse(text.Replace("{n}", n.ToString(inv))).AsObject();
            r[idKey] = n;
            db["RECORDS"][url].AsArray().Add(r);
        }
    }
    db.Remove("GENERATE");
    db["UPLOADS"] = new JsonObject();
    db["TRANSACTIONS"] = new JsonArray();
}

string Reply(bool ok, string error, JsonArray data = null) => new JsonObject
{
    ["ERROR_MESSAGE"] = error, ["IS_SUCCESS"] = ok ? "TRUE" : "FALSE", ["TOTAL_RECORD"] = (data ??= new JsonArray()).Count, ["DATA"] = data
}.ToJsonString(opts);

int Cmp(JsonNode a, JsonNode b) =>
    decimal.TryParse(a?.ToJsonString(), NumberStyles.Float, inv, out var p) && decimal.TryParse(b?.ToJsonString(), NumberStyles.Float, inv, out var q)
        ? p.CompareTo(q) : string.CompareOrdinal(a?.ToString(), b?.ToString());

string Handle(string path, List<(string k, string v)> form)
{
    string F(string k) => form.LastOrDefault(x => x.k == k).v;
    var acct = db["ACCOUNT"];
    bool credOk = F("PARAM_ACCOUNT_USERNAME") == (string)acct["USERNAME"] && F("PARAM_ACCOUNT_PASSWORD") == (string)acct["PASSWORD"];
    const string badCred = "Invalid account username or password";
    if (path == "/Test/state")
        return new JsonObject { ["WALLET"] = acct["WALLET"].DeepClone(), ["UPLOADS"] = db["UPLOADS"].DeepClone(), ["TRANSACTIONS"] = db["TRANSACTIONS"].DeepClone() }.ToJsonString(opts);
    if (path == "/Test/reset") { Load(); nonces.Clear(); return Reply(true, ""); }
    if (path == "/System/nonce/get")
    {
        var n = Guid.NewGuid().ToString("N"); nonces.Add(n);
        return Reply(true, "", new JsonArray(new JsonObject { ["NONCE"] = n }));
    }
    if (F("PARAM_NONCE") is string nonce && !nonces.Remove(nonce)) return Reply(false, "Invalid or used nonce");

    if (db["RECORDS"][path] is JsonArray rows)
    {
        if (!credOk) return Reply(false, badCred);
        var field = F("PARAM_ORDER_FIELD") ?? "";
        var sorted = rows.OrderBy(r => r[field], Comparer<JsonNode>.Create(Cmp)).ToList();
        if (string.Equals(F("PARAM_ORDER_TYPE"), "DESC", StringComparison.OrdinalIgnoreCase)) sorted.Reverse();
        int skip = double.TryParse(F("PARAM_SKIP"), NumberStyles.Float, inv, out var s) ? (int)s : 0;
        int limit = double.TryParse(F("PARAM_LIMIT"), NumberStyles.Float, inv, out var l) ? (int)l : int.MaxValue;
        return Reply(true, "", new JsonArray(sorted.Skip(skip).Take(limit).Select(r => r.DeepClone()).ToArray()));
    }

    var m = Regex.Match(path, "^/Category/(cashbreakdown|product|sales|return|shift)/sync$");
    if (m.Success)
    {
        var arrays = form.Where(x => x.k.EndsWith("[]")).GroupBy(x => x.k[..^2]).ToList();
        if (arrays.Select(a => a.Count()).Distinct().Count() > 1) return Reply(false, "Arrays of unequal length");
        var count = arrays.Count == 0 ? 0 : arrays[0].Count();
        for (int i = 0; i < count; i++)
            (db["UPLOADS"][m.Groups[1].Value] ??= new JsonArray()).AsArray().Add(new JsonObject(arrays.Select(a => KeyValuePair.Create(a.Key, (JsonNode)JsonValue.Create(a.ElementAt(i).v)))));
        return Reply(true, "", new JsonArray(new JsonObject { ["COUNT"] = count }));
    }

    if (path == "/Record/transaction/save")
    {
        if (!credOk) return Reply(false, badCred);
        if (!decimal.TryParse(F("PARAM_REC_TRANSACTION_PRICE_PAID"), NumberStyles.Float, inv, out var price) || price < 0)
            return Reply(false, "Invalid price paid");
        var wallet = (decimal)acct["WALLET"];
        if (price > wallet) return Reply(false, "Insufficient wallet balance");
        acct["WALLET"] = wallet -= price;
        var req = F("PARAM_REC_TRANSACTION_JSON_REQ") ?? "";
        var hash = Convert.ToHexString(SHA256.HashData(Encoding.UTF8.GetBytes(req)));
        var tx = db["TRANSACTIONS"].AsArray();
        var t = new JsonObject
        {
            ["CODE_INTERNAL"] = "TX" + (tx.Count + 1).ToString("D6"), ["CODE_PHOENIX"] = "PHX" + hash[..12], ["CODE_BILLER"] = "BIL" + hash[^12..],
            ["PRICE_TOTAL"] = price, ["PRICE_DEBIT"] = price, ["WALLET_POINT"] = wallet
        };
        var tag = string.Concat(t.Select(kv => kv.Key + ":" + kv.Value.ToJsonString().Trim('"') + ";"));
        var data = new JsonArray(t.DeepClone());
        t["JSON_REQ"] = req; t["VERSION"] = F("PARAM_REC_TRANSACTION_VERSION");
        tx.Add(t);
        return "[**::" + tag + "::**]" + Reply(true, "", data);
    }
    return "Unknown address " + path;
}

Load();
var listener = new HttpListener();
listener.Prefixes.Add("http://127.0.0.1:8099/");
listener.Start();
Console.WriteLine("SyncServer listening on 127.0.0.1:8099");
while (true)
{
    var ctx = listener.GetContext();
    string res; int code = 200;
    try
    {
        var body = new StreamReader(ctx.Request.InputStream, Encoding.UTF8).ReadToEnd();
        var form = body.Split('&', StringSplitOptions.RemoveEmptyEntries)
            .Select(p => p.Split('=', 2)).Select(p => (WebUtility.UrlDecode(p[0]), p.Length > 1 ? WebUtility.UrlDecode(p[1]) : "")).ToList();
        res = Handle(ctx.Request.Url.AbsolutePath, form);
    }
    catch (Exception e) { code = 500; res = Reply(false, e.Message); }
    Console.WriteLine($"{DateTime.Now:HH:mm:ss} {ctx.Request.Url.AbsolutePath} -> {code}");
    try
    {
        var bytes = Encoding.UTF8.GetBytes(res);
        ctx.Response.StatusCode = code;
        ctx.Response.ContentType = "application/json; charset=utf-8";
        ctx.Response.OutputStream.Write(bytes);
        ctx.Response.Close();
    }
    catch (Exception e) { Console.WriteLine("reply not sent: " + e.Message); } // the client went away
}
