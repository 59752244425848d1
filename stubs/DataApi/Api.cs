// Data API stand-in: transport, sign-in check, records kept per path, queries, save and delete.
using System.ComponentModel.DataAnnotations;
using System.Reflection;
using System.Text;
using Microsoft.AspNetCore.SignalR;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using PridaTra;

namespace DataApi;

/// <summary>An answer with one of the codes 551-558 that DataSource reads, as a ServerError body.</summary>
public class ApiError(int code, string message, string propertyName = null, string entityName = null) : Exception(message)
{
    public int Code => code;
    public ServerError Body => new() { Code = code, ErrorMessage = Message, PropertyName = propertyName, EntityName = entityName };
}

/// <summary>The signed-in caller of one request: the token's claims and the user found for its e-mail.</summary>
public record Caller(string Oid, string Name, string Email, ApiUser User, string LocalId);

public static partial class Api
{
    static string DataDir;
    public static string OutboxDir;
    static IHubContext<WorkerHub> Hub;
    static readonly object Lock = new();
    /// <summary>Records per lower-case path, as JSON objects as the client reads them.</summary>
    static readonly Dictionary<string, List<JObject>> Rows = [];
    static List<ApiUser> Users = [];
    /// <summary>Plain lists answered through apidata: namespace (or "Enums.{ActionName}") to rows.</summary>
    static Dictionary<string, List<JObject>> Lists = [];
    /// <summary>One-time tickets (hub and Microsoft-account link) to the oid they were given to.</summary>
    static readonly Dictionary<string, string> Tickets = [];
    static int LastId = 1000;

    /// <summary>Record types of PridaTra and WelreDex by lower-case name.</summary>
    static readonly Dictionary<string, Type> Types = new[] { typeof(ApiData).Assembly, typeof(WelreDex.AdresaBlazor).Assembly }
        .SelectMany(a => a.GetTypes()).Where(t => typeof(ApiDataBase).IsAssignableFrom(t) && !t.IsAbstract)
        .GroupBy(t => t.Name.ToLowerInvariant()).ToDictionary(g => g.Key, g => g.First());

    public static void Init(string root, IHubContext<WorkerHub> hub)
    {
        Hub = hub;
        DataDir = Path.Combine(root, "data");
        OutboxDir = Path.Combine(root, "outbox");
        Users = JsonConvert.DeserializeObject<List<ApiUser>>(File.ReadAllText(Path.Combine(DataDir, "users.json")));
        Lists = JsonConvert.DeserializeObject<Dictionary<string, List<JObject>>>(File.ReadAllText(Path.Combine(DataDir, "lists.json")));
        foreach (var f in Directory.GetFiles(DataDir, "*.json"))
        {
            var path = Path.GetFileNameWithoutExtension(f).ToLowerInvariant();
            if (path is "users" or "lists" or "register") continue;
            var list = Table(path);
            foreach (JObject jo in JArray.Parse(File.ReadAllText(f)))
            {
                if (!Types.ContainsKey(path) || jo["Id"] == null)
                    jo["Id"] ??= NextId();
                jo["RowVersion"] ??= NewRowVersion();
                list.Add(Types.ContainsKey(path) ? Shape(path, jo) : jo);
                if (long.TryParse((string)jo["Id"], out long n) && n > LastId && n < 1_000_000) LastId = (int)n;
            }
        }
    }

    static List<JObject> Table(string path)
    {
        path = path.ToLowerInvariant();
        if (!Rows.TryGetValue(path, out var list)) Rows[path] = list = [];
        return list;
    }
    static string NextId() => (++LastId).ToString();
    static string NewRowVersion() => Guid.NewGuid().ToString("N")[..12];
    static JsonSerializer Json => JsonSerializer.CreateDefault();
    /// <summary>Reads a record through its .NET type, so computed values such as Summary are filled in.</summary>
    static JObject Shape(string path, JObject jo) => JObject.FromObject(jo.ToObject(Types[path]), Json);
    static JToken Field(JObject jo, string name) => jo.GetValue(name, StringComparison.OrdinalIgnoreCase);
    static string Str(JObject jo, string name) => Field(jo, name) is JValue v && v.Value != null ? Convert.ToString(v.Value, System.Globalization.CultureInfo.InvariantCulture) : null;

    // ---------------------------------------------------------------- transport

    public static async Task Handle(HttpContext ctx)
    {
        string path = ((string)ctx.Request.RouteValues["path"] ?? "").Trim('/');
        object result;
        int status = 200;
        try
        {
            var caller = Authorize(ctx);
            switch (ctx.Request.Method)
            {
                case "GET":
                    var q = ctx.Request.QueryString.Value;
                    if (string.IsNullOrEmpty(q)) throw new ApiError(551, "Parameter string is missing");
                    var p = ParamsHelper.ReadQueryParams(Uri.UnescapeDataString(q));
                    lock (Lock) result = Get(path.ToLowerInvariant(), p, caller);
                    break;
                case "POST":
                    using (var r = new StreamReader(ctx.Request.Body, Encoding.UTF8))
                    {
                        var body = JObject.Parse(await r.ReadToEndAsync());
                        lock (Lock) result = Post(path.ToLowerInvariant(), body, caller);
                    }
                    break;
                case "DELETE":
                    var cut = path.LastIndexOf('/');
                    if (cut < 0) throw new ApiError(551, "DELETE needs {Type}/{Id}");
                    lock (Lock) Delete(path[..cut].ToLowerInvariant(), path[(cut + 1)..], caller);
                    result = true;
                    break;
                default:
                    throw new ApiError(551, "Method not supported: " + ctx.Request.Method);
            }
        }
        catch (ApiError e)
        {
            status = e.Code;
            result = e.Body;
        }
        catch (Exception e)
        {
            status = 551;
            result = new ServerError { Code = 551, ErrorMessage = e.Message, StackTrace = e.StackTrace };
        }
        ctx.Response.StatusCode = status;
        ctx.Response.ContentType = "application/json; charset=utf-8";
        await ctx.Response.WriteAsync(JsonConvert.SerializeObject(result));
    }

    // ---------------------------------------------------------------- sign-in

    /// <summary>
    /// Decodes the sign-in stand-in's unsigned JWT: base64url(header).base64url(payload). with the
    /// payload {name, emails, oid, exp}. Returns null for a missing, malformed or expired token.
    /// </summary>
    public static (string Oid, string Name, string Email)? ReadToken(string token)
    {
        try
        {
            var part = token.Split('.')[1].Replace('-', '+').Replace('_', '/');
            part = part.PadRight(part.Length + (4 - part.Length % 4) % 4, '=');
            var payload = JObject.Parse(Encoding.UTF8.GetString(Convert.FromBase64String(part)));
            if ((long?)payload["exp"] is not long exp || DateTimeOffset.FromUnixTimeSeconds(exp) <= DateTimeOffset.UtcNow) return null;
            var emails = payload["emails"];
            var email = emails is JArray a ? (string)a.FirstOrDefault() : (string)emails;
            return ((string)payload["oid"], (string)payload["name"], email);
        }
        catch (Exception)
        {
            return null;
        }
    }

    static ApiUser FindUser(string email) => Users.FirstOrDefault(u => string.Equals(u.Login, email, StringComparison.OrdinalIgnoreCase));

    static string BearerToken(HttpContext ctx)
    {
        string auth = ctx.Request.Headers.Authorization;
        if (auth != null && auth.StartsWith("Bearer ", StringComparison.OrdinalIgnoreCase)) return auth[7..].Trim();
        return ctx.Request.Query["access_token"];
    }

    /// <summary>
    /// 556 without a valid token or for an e-mail that has no user here; 554 without LocalId or
    /// ClientApp; 558 when the UserId header names another user than the token's (not for apiuser).
    /// </summary>
    static Caller Authorize(HttpContext ctx)
    {
        var t = ReadToken(BearerToken(ctx) ?? "") ?? throw new ApiError(556, "The access token is missing or has expired");
        var user = FindUser(t.Email) ?? throw new ApiError(556, $"The user {t.Email} has no access to this application");
        string localId = ctx.Request.Headers["LocalId"], clientApp = ctx.Request.Headers["ClientApp"], userId = ctx.Request.Headers["UserId"];
        if (string.IsNullOrEmpty(localId) || string.IsNullOrEmpty(clientApp))
            throw new ApiError(554, "The client is not known (LocalId or ClientApp missing)");
        // The user lookup (apiuser) answers the token's user, as the client refreshes it after a 558.
        if (!string.IsNullOrEmpty(userId) && userId != user.UserId.ToString() && !"apiuser".Equals(((string)ctx.Request.RouteValues["path"] ?? "").Trim('/'), StringComparison.OrdinalIgnoreCase))
            throw new ApiError(558, "The signed-in user has changed");
        lock (Lock) user.B2CUser = t.Oid;
        return new Caller(t.Oid, t.Name, t.Email, user, localId);
    }

    public static bool HubTicketValid(HttpContext ctx)
    {
        var t = ReadToken(BearerToken(ctx) ?? "");
        string ticket = ctx.Request.Headers["watoken"];
        if (t == null) return false;
        if (string.IsNullOrEmpty(ticket)) return true; // only browsers that drop the header; the token still decides
        lock (Lock) return Tickets.TryGetValue(ticket, out var oid) && oid == t.Value.Oid;
    }

    /// <summary>The "no-reply" Microsoft-account link page: links the user's MSAccount, or unlinks a linked one.</summary>
    public static IResult MsLogin(string watoken)
    {
        lock (Lock)
        {
            if (watoken == null || !Tickets.Remove(watoken, out var oid))
                return Results.Content("<html><body><h3>The link has expired.</h3></body></html>", "text/html", Encoding.UTF8, 400);
            var user = Users.FirstOrDefault(u => u.B2CUser == oid);
            if (user.MSAccount != null)
            {
                user.MSAccount = null;
                return Results.Content($"<html><body><h3>Mailbox {user.Login} is no longer linked.</h3>You can close this page.</body></html>", "text/html", Encoding.UTF8);
            }
            user.MSAccount = user.Login;
            return Results.Content($"<html><body><h3>Mailbox {user.Login} is linked for sending e-mail.</h3>You can close this page.</body></html>", "text/html", Encoding.UTF8);
        }
    }

    /// <summary>The user as the API answers it: with this device and the live counters.</summary>
    static ApiUser ApiUserOf(Caller c)
    {
        var u = JObject.FromObject(c.User).ToObject<ApiUser>();
        u.B2CUser = c.Oid;
        u.LocalId = c.LocalId;
        u.UserRequestCount = PendingCount(c.User.UserId);
        u.NotificationCount = Table("apinotification").Count(n => Str(n, "UserId") == c.User.UserId.ToString() && Str(n, "Read") != "True");
        return u;
    }

    // ---------------------------------------------------------------- GET

    static readonly BindingFlags Hidden = BindingFlags.NonPublic | BindingFlags.Instance;
    /// <summary>The caller's own parameters (ParamsHelper keeps them in a protected dictionary).</summary>
    static Dictionary<string, string> UserParams(ParamsHelper p) =>
        (Dictionary<string, string>)typeof(ParamsHelper).GetProperty("ParamsDic", Hidden).GetValue(p);

    static JArray Get(string path, ParamsHelper p, Caller c)
    {
        switch (path)
        {
            case "apiuser":
                return [JObject.FromObject(ApiUserOf(c))];
            case "apidata":
                return ApiDataGet(p, c);
            case "entitysetting" when p.QueryName == "EntitySetting":
                return EntitySettings(p.GetString("EntityNames") ?? p.GetString("EntityName"));
            case "blobfile" when p.QueryName == "GridExport":
                return [GridExport(p, c)];
            case "blobfile" when p.QueryNamespace == ParamsHelper.PrintOrExport:
                return [PrintOrExport(p, c)];
            case "aresblazor":
                return Page(AresSearch(p), p);
            case "blobfile":
                return BlobGet(path, p, c);
            case "currentuser":
            case "currentuseremail":
                return [OwnRow(path, c)];
        }
        return Page(Query(path, Table(path), p, c), p);
    }

    /// <summary>
    /// "One" by Id; otherwise the query's own filter values that name a field of the record, the
    /// search text against Summary, and the order the grid asks for.
    /// </summary>
    static IEnumerable<JObject> Query(string path, IEnumerable<JObject> rows, ParamsHelper p, Caller c)
    {
        var pars = UserParams(p);
        if (p.QueryName == "One")
            return rows.Where(r => Str(r, "Id") == p.GetString("Id"));
        foreach (var (key, value) in pars)
        {
            if (string.IsNullOrEmpty(value) || key is "Id" or "FileType" or "Language" or "Search" or "EIPN" or "ENPN") continue;
            var field = Alias(path, key);
            if (field == "FromDate" || field == "ToDate")
            {
                var d = p.GetDatetimeOffset(key);
                rows = rows.Where(r => DateOf(r) is not DateTimeOffset rd || (field == "FromDate" ? rd >= d : rd <= d)).ToList();
                continue;
            }
            if (value.Contains(';')) continue;
            rows = rows.Where(r => !r.ContainsKey(field) && Field(r, field) == null || Same(Field(r, field), value)).ToList();
        }
        rows = Special(path, rows, p, c);
        var text = p.ComboSummary ?? p.GetString("Search");
        if (!string.IsNullOrEmpty(text))
            rows = rows.Where(r => (Str(r, "Summary") ?? "").Contains(text, StringComparison.CurrentCultureIgnoreCase)
                                   || (Str(r, "Id") ?? "") == text);
        var order = p.GetString("-OrderByColumnName-");
        if (order != null)
        {
            Func<JObject, object> key = r => (Field(r, order) as JValue)?.Value;
            rows = p.GetBoolean("-OrderByColumnDesc-") == true ? rows.OrderByDescending(key) : rows.OrderBy(key);
        }
        return rows;
    }

    /// <summary>Query parameters whose record field has another name.</summary>
    static string Alias(string path, string key) => (path, key) switch
    {
        ("bireportblazor", "ReportId") => "Id",
        ("apiworkerrequest", "RequestId") => "Id",
        ("podaniblazor", "PodaniId") => "Id",
        ("podaniblazor", "TypPodani") => "Typ",
        ("blobfile", "BlobType") => "TypeOfBlob",
        _ => key
    };

    /// <summary>A parameter matches a record field when the field has it; unknown names don't filter.</summary>
    static bool Same(JToken t, string value)
    {
        if (t == null || t.Type == JTokenType.Null) return false;
        if (t.Type == JTokenType.Boolean && value is "0" or "1") return (bool)t == (value == "1");
        var s = t.Type == JTokenType.Boolean ? ((bool)t).ToString() : t.ToString();
        if (decimal.TryParse(s, System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, out var a)
            && decimal.TryParse(value, System.Globalization.NumberStyles.Any, System.Globalization.CultureInfo.InvariantCulture, out var b))
            return a == b;
        return string.Equals(s, value, StringComparison.OrdinalIgnoreCase);
    }

    static DateTimeOffset? DateOf(JObject r) =>
        r.Properties().Where(x => x.Name is "LogDate" or "RequestDate" or "Created" or "CreationDate" or "Datum")
            .Select(x => x.Value.Type == JTokenType.Date ? (DateTimeOffset?)x.Value.ToObject<DateTimeOffset>() : null).FirstOrDefault(x => x != null);

    /// <summary>Cumulative paging: the first Page*Take rows and one more when more exist.</summary>
    static JArray Page(IEnumerable<JObject> rows, ParamsHelper p)
    {
        if (p.Take > 0) rows = rows.Take(Math.Max(1, p.Page) * p.Take + 1);
        return new JArray(rows.Select(r => r.DeepClone()));
    }

    static JArray EntitySettings(string names)
    {
        var rows = Table("entitysetting");
        var all = new JArray();
        foreach (var name in (names ?? "").Split('|', StringSplitOptions.RemoveEmptyEntries))
        {
            var row = rows.FirstOrDefault(r => Str(r, "EntityName") == name) ?? ((JObject)rows.First(r => Str(r, "EntityName") == "*").DeepClone()).Also(r => r["Id"] = NextId());
            row["EntityName"] = name;
            all.Add(row);
        }
        return all;
    }

    /// <summary>The caller's own settings row (Id = UserId), made from the user when missing.</summary>
    static JObject OwnRow(string path, Caller c)
    {
        var id = c.User.UserId.ToString();
        var row = Table(path).FirstOrDefault(r => Str(r, "Id") == id);
        if (row == null)
        {
            var u = c.User;
            row = path == "currentuser"
                ? JObject.FromObject(new CurrentUser { Id = id, Email = u.Login, FirstName = u.UserName.Split(' ')[0], LastName = u.UserName.Split(' ', 2).Last(), Language = u.Language, PrintLanguage = u.PrintLanguage, UIColor = u.UIColor, FolderMenu = u.Menu.ToString(), WorkerUser = u.WorkerUser, RowVersion = NewRowVersion() })
                : JObject.FromObject(new CurrentUserEmail { Id = id, UserName = u.UserName, SendByMenu = ((int)u.EmailMode).ToString(), UserEmail = u.Login, RowVersion = NewRowVersion() });
            Table(path).Add(row);
        }
        return row;
    }

    // ---------------------------------------------------------------- apidata

    static JArray ApiDataGet(ParamsHelper p, Caller c)
    {
        var uid = c.User.UserId;
        switch (p.QueryNamespace)
        {
            case "UserRequestCount":
                return [Row(Guid.NewGuid().ToString(), null, PendingCount(uid))];
            case "MSLogin":
            case "IOWorkerHubAuthorize":
                var ticket = Guid.NewGuid().ToString("N");
                Tickets[ticket] = c.Oid;
                return [Row(ticket, ticket)];
            case "Users":
                return Page(Query("users", Users.Select(u => Row(u.UserId.ToString(), u.UserName)), p, c), p);
            case "Companies":
                return Page(Query("companies", Table("apicompany").Select(r => Row(Str(r, "Id"), Str(r, "CompanyName"))), p, c), p);
            case "UserNotifications":
                var mine = Table("apinotification").Where(n => Str(n, "UserId") == uid.ToString()).ToList();
                foreach (var n in mine) n["Read"] = true;
                return Page(mine.OrderByDescending(n => Str(n, "Id")).Select(n => Row(Str(n, "Id"), n.ToObject<ApiNotification>() is var an ? JsonConvert.SerializeObject(an) : null)), p);
            case "ImportDataEntityCheck":
                return [ImportCheck(p)];
            case "SubmissionSettings":
                return Page(SubmissionSettings(p), p);
            case "Enums":
                return Page(Query("enums", List("Enums." + p.ActionName), p, c), p);
            // The release notes of the version asked for, from the version history.
            case "Reminder" when p.QueryName == "Versions":
                return Page(Table("apiverzeaplikace").Where(r => Str(r, "Version") == p.GetString("Version")).Select(r => Row(Str(r, "Id"),
                    $"<h4>Co je nového ve verzi {Str(r, "Version")}</h4><h5>{System.Net.WebUtility.HtmlEncode(Str(r, "Title"))}</h5>{Str(r, "Description")}")), p);
            case "Reminder":
                return Page(Query("reminder", List("Reminder." + p.QueryName), p, c), p);
            case "BlobTypes" when p.GetString("AddedTypesString") is string added:
                return Page(Query("blobtypes", List("BlobTypes").Where(r => added.Split('|').Contains(Str(r, "Id"))), p, c), p);
            case null:
                return [];
            default:
                return Page(Query(p.QueryNamespace.ToLowerInvariant(), List(p.QueryNamespace), p, c), p);
        }
    }

    static List<JObject> List(string name) =>
        Lists.FirstOrDefault(l => string.Equals(l.Key, name, StringComparison.OrdinalIgnoreCase)).Value ?? [];

    /// <summary>The Summary (name) of the list's row with this Id; null when no row has it.</summary>
    static string ListSummary(string name, string id) => Str(List(name).FirstOrDefault(r => Str(r, "Id") == id) ?? [], "Summary");

    static JObject Row(string id, string summary, int res = 0, string inf = null, string rowVersion = null) =>
        JObject.FromObject(new ApiData { Id = id, Summary = summary, Res = res, Inf = inf, RowVersion = rowVersion });

    // ---------------------------------------------------------------- POST / DELETE

    static JToken Post(string path, JObject body, Caller c)
    {
        switch (path)
        {
            case "apidata":
                return Heartbeat(body, c);
            case "blobfile":
                return PostBlob(body, c);
            case "apicompany":
                return SwitchCompany(body, c);
            // An action on the user (MyVersionHistoryScreen: the new version was seen), not a record to save.
            case "currentuser" when (int?)body["Action"] == (int)CurrentUser.ActionEnum.ClientIsKnown:
                c.User.ClientIsNew = false;
                return body;
        }
        // A certificate setting is named from the list of settings its ParameterId comes from.
        if (path == "certificatesetting")
            body["ParameterName"] = ListSummary("Enums.CertSetting", Str(body, "ParameterId"));
        var saved = Save(path, body, c);
        if (path == "currentuser") ApplyUserSettings(saved, c);
        if (path == "currentuseremail") c.User.EmailMode = (GlobalFunctions.SendByEnum)(int.TryParse(Str(saved, "SendByMenu"), out var m) ? m : 1);
        return saved;
    }

    /// <summary>
    /// Validates by the record type's own attributes (555 with property → messages), checks the
    /// RowVersion against the kept record (552 with the kept record), gives a new record its Id,
    /// gives every saved record a new RowVersion, and writes the change log.
    /// </summary>
    static JObject Save(string path, JObject body, Caller c)
    {
        Types.TryGetValue(path, out var type);
        var obj = type == null ? null : body.ToObject(type);
        var entity = (obj as EntityChange)?.BlazorEntityName ?? type?.Name ?? path;
        if (obj != null)
        {
            var results = new List<ValidationResult>();
            if (!Validator.TryValidateObject(obj, new ValidationContext(obj), results, true))
            {
                var errors = results.SelectMany(r => (r.MemberNames.Any() ? r.MemberNames : [""]).Select(m => (m, r.ErrorMessage)))
                    .GroupBy(x => x.m).ToDictionary(g => g.Key, g => g.Select(x => x.ErrorMessage).ToArray());
                throw new ApiError(555, "Validation failed", JsonConvert.SerializeObject(errors), entity);
            }
        }
        var list = Table(path);
        var id = Str(body, "Id");
        var kept = string.IsNullOrEmpty(id) || id == "new" ? null : list.FirstOrDefault(r => Str(r, "Id") == id);
        if (kept != null && Str(kept, "RowVersion") != Str(body, "RowVersion"))
            throw new ApiError(552, "The record was changed by another user", kept.ToString(Formatting.None), entity);
        var saved = obj != null ? JObject.FromObject(obj, Json) : (JObject)body.DeepClone();
        if (kept == null)
        {
            saved["Id"] = string.IsNullOrEmpty(id) || id == "new" ? NextId() : id;
            if (obj is ApiDataBase b && b.Id != (string)saved["Id"]) { b.Id = (string)saved["Id"]; saved = JObject.FromObject(obj, Json); }
        }
        saved["RowVersion"] = NewRowVersion();
        if (saved.ContainsKey("WarningString")) saved["WarningString"] = null;
        if (kept != null) list[list.IndexOf(kept)] = saved; else list.Add(saved);
        Log(obj as ILogItem ?? (ILogItem)null, saved, kept, kept == null ? 1 : 2, c, entity);
        return saved;
    }

    static void Delete(string path, string id, Caller c)
    {
        var list = Table(path);
        var kept = list.FirstOrDefault(r => Str(r, "Id") == id) ?? throw new ApiError(557, $"{path}/{id} was not found");
        list.Remove(kept);
        Types.TryGetValue(path, out var type);
        var obj = type == null ? null : kept.ToObject(type);
        Log(obj as ILogItem, kept, null, 3, c, type?.Name ?? path);
        if (path == "podaniblazor")
            Table("podanipolozkablazor").RemoveAll(r => Str(r, "Podani") == id);
    }

    /// <summary>A change-log row (entitylog) for a saved or deleted record that keeps a log.</summary>
    static void Log(ILogItem item, JObject now, JObject before, int ev, Caller c, string entity)
    {
        if (item == null) return;
        var changed = before == null ? now.Properties().Where(x => x.Value.Type != JTokenType.Null) : now.Properties().Where(x => !JToken.DeepEquals(x.Value, before[x.Name]));
        var cols = ev == 3 ? "" : string.Join("; ", changed.Where(x => x.Name is not ("RowVersion" or "Summary" or "IsNew" or "ValidationFieldsString" or "WarningString"))
            .Select(x => before == null ? $"{x.Name}: {x.Value}" : $"{x.Name}: {before[x.Name]} → {x.Value}"));
        var name = ev switch { 1 => "Insert", 2 => "Update", _ => "Delete" };
        Table("entitylog").Insert(0, new JObject
        {
            ["Id"] = NextId(), ["UserId"] = c.User.UserId.ToString(), ["UserName"] = c.User.UserName,
            ["EntityName"] = item.EntityName, ["EntityId"] = item.EntityId ?? Str(now, "Id"), ["PodaniId"] = entity == "PodaniBlazor" ? Str(now, "Id") : null,
            ["LogDate"] = DateTimeOffset.Now, ["StndEvent"] = ev, ["StndEventName"] = name,
            ["LogMessage"] = item.LogMessage ?? $"{entity} {Str(now, "Summary")}", ["ChangedColumns"] = cols, ["Summary"] = $"{name} {item.LogMessage ?? Str(now, "Summary")}", ["RowVersion"] = "1",
        });
    }

    /// <summary>
    /// The heartbeat: Res 1 tells the client its report was taken. A LogOut set on the user
    /// (users.json) is answered once as the number that ends the sign-in.
    /// </summary>
    static JObject Heartbeat(JObject body, Caller c)
    {
        Console.WriteLine($"heartbeat {c.User.Login}: {Str(body, "ObjectString")}");
        var logout = c.User.LogOut;
        c.User.LogOut = 0;
        var r = Row(Str(body, "Id"), null, 1);
        if (logout != 0) r["ObjectString"] = logout.ToString();
        return r;
    }

    static void ApplyUserSettings(JObject s, Caller c)
    {
        var u = c.User;
        u.Language = Str(s, "Language") ?? u.Language;
        u.PrintLanguage = Str(s, "PrintLanguage") ?? u.PrintLanguage;
        u.UIColor = Str(s, "UIColor") ?? u.UIColor;
        if (int.TryParse(Str(s, "FolderMenu"), out var menu)) u.Menu = menu;
        if (int.TryParse(Str(s, "AccountingPeriod"), out var ap)) u.AccountingPeriod = ap;
        if (Str(s, "FirstName") is string first && Str(s, "LastName") is string last) u.UserName = first + " " + last;
        u.WorkerUser = Field(s, "WorkerUser")?.Type == JTokenType.Boolean ? (bool)Field(s, "WorkerUser") : u.WorkerUser;
        u.ClientIsNew = false;
    }

    /// <summary>Company switch: the row carries the chosen company in NewId.</summary>
    static JObject SwitchCompany(JObject body, Caller c)
    {
        var target = Table("apicompany").FirstOrDefault(r => Str(r, "Id") == (Str(body, "NewId") ?? Str(body, "Id")))
            ?? throw new ApiError(557, "The company was not found");
        c.User.CompanyId = int.Parse(Str(target, "Id"));
        c.User.CompanyName = Str(target, "CompanyName");
        return target;
    }
}
