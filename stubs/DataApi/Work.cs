// Data API stand-in: files, export, import, e-mail, ARES register, filings and background tasks
// with their worker-hub reports.
using System.Security.Cryptography;
using System.Security.Cryptography.X509Certificates;
using System.Text;
using Microsoft.AspNetCore.SignalR;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using PridaTra;

namespace DataApi;

/// <summary>The worker hub: a client joins its user's group; the server only sends workerMessage.</summary>
public class WorkerHub : Hub
{
    public override async Task OnConnectedAsync()
    {
        var ctx = Context.GetHttpContext();
        string auth = ctx.Request.Headers.Authorization;
        var token = auth?.StartsWith("Bearer ") == true ? auth[7..] : ctx.Request.Query["access_token"].ToString();
        var user = Api.UserOfToken(token) ?? throw new HubException("The access token is missing or has expired");
        await Groups.AddToGroupAsync(Context.ConnectionId, user.UserId.ToString());
        Console.WriteLine($"hub: {user.Login} connected");
        await base.OnConnectedAsync();
    }
}

public static partial class Api
{
    public static ApiUser UserOfToken(string token)
    {
        var t = ReadToken(token ?? "");
        return t == null ? null : FindUser(t.Value.Email);
    }

    /// <summary>Special filters of some paths, on top of the generic ones.</summary>
    static IEnumerable<JObject> Special(string path, IEnumerable<JObject> rows, ParamsHelper p, Caller c)
    {
        switch (path)
        {
            case "apiworkerrequest" when p.GetBoolean("ActiveRequests") is bool active:
                rows = rows.Where(r => (Str(r, "Completed") == "-2") == active);
                return active ? rows : rows.OrderByDescending(r => int.Parse(Str(r, "Id")));
            case "apicompany" when p.QueryName == "UnSelected":
                return rows.Where(r => Str(r, "Id") != c.User.CompanyId.ToString());
            case "podaniblazor":
                var ids = p.GetString("PodaniString")?.Split('|');
                return ids == null ? rows : rows.Where(r => ids.Contains(Str(r, "Id")));
            case "entitylog":
                return rows;
        }
        return rows;
    }

    // ---------------------------------------------------------------- files

    static readonly string[] NotExported = ["RowVersion", "ValidationFieldsString", "WarningString", "IsNew", "GrID", "CoDet", "FilterStringLength", "FileContent", "BlazorEntityName"];

    /// <summary>The rows a query names, without paging: for exports.</summary>
    static List<JObject> ExportRows(string entity, ParamsHelper p, Caller c)
    {
        var path = (entity ?? "").ToLowerInvariant();
        var take = p.Take;
        p.Take = 0;
        var rows = Query(path, Table(path), p, c).ToList();
        p.Take = take;
        return rows;
    }

    /// <summary>The record type a query class is for: BlazorEntityName, or "XQuery" → XBlazor.</summary>
    static string EntityOf(ParamsHelper p)
    {
        var e = p.GetString("BlazorEntityName");
        if (e != null) return e;
        var q = (p.QueryName ?? "").Replace("Query", "").ToLowerInvariant();
        return Types.Values.FirstOrDefault(t => t.Name.ToLowerInvariant() == q + "blazor" || t.Name.ToLowerInvariant() == q)?.Name ?? q;
    }

    static JObject Blob(string name, byte[] content, Caller c, BlobFile.BlobType type, string result)
    {
        var bf = new BlobFile
        {
            Id = NextId(), FileName = name, FileContent = content, Size = content.Length, Created = DateTimeOffset.Now,
            UserName = c.User.UserName, UserId = (short)c.User.UserId, TypeOfBlob = type, TypeOfBlobName = ListSummary("BlobTypes", ((int)type).ToString()), EntityId = c.User.UserId, RowVersion = NewRowVersion(),
        };
        bf.AddTaskResult(1, result);
        var jo = JObject.FromObject(bf, Json);
        Table("blobfile").Add(jo);
        return jo;
    }

    /// <summary>The type a file made for the user is kept under (MyReportsScreen lists these): one of filings, or any other.</summary>
    static BlobFile.BlobType OutputType(string entity) =>
        (entity ?? "").StartsWith("Podani", StringComparison.OrdinalIgnoreCase) ? BlobFile.BlobType.Podani : BlobFile.BlobType.BasicFile;

    static byte[] Csv(List<JObject> rows)
    {
        var cols = rows.SelectMany(r => r.Properties()).Where(x => x.Value is JValue && !NotExported.Contains(x.Name)).Select(x => x.Name).Distinct().ToList();
        var sb = new StringBuilder();
        sb.AppendLine(string.Join(";", cols));
        foreach (var r in rows)
            sb.AppendLine(string.Join(";", cols.Select(k => { var v = Str(r, k) ?? ""; return v.Contains(';') || v.Contains('"') || v.Contains('\n') ? "\"" + v.Replace("\"", "\"\"") + "\"" : v; })));
        return [.. Encoding.UTF8.GetPreamble(), .. Encoding.UTF8.GetBytes(sb.ToString())];
    }

    /// <summary>The same columns as Csv, as an Excel sheet.</summary>
    static byte[] Xlsx(List<JObject> rows, IEnumerable<string> header = null)
    {
        var cols = header?.ToList() ?? rows.SelectMany(r => r.Properties()).Where(x => x.Value is JValue && !NotExported.Contains(x.Name)).Select(x => x.Name).Distinct().ToList();
        var sheet = rows.Select(r => cols.ToDictionary(k => k, k => (Field(r, k) as JValue)?.Value)).ToList();
        if (sheet.Count == 0) sheet.Add(cols.ToDictionary(k => k, k => (object)null));
        using var ms = new MemoryStream();
        MiniExcelLibs.MiniExcel.SaveAs(ms, sheet, excelType: MiniExcelLibs.ExcelType.XLSX);
        return ms.ToArray();
    }

    /// <summary>Grid export: an Excel sheet of the grid's own query (QueryName moved to QueryNamespace).</summary>
    static JObject GridExport(ParamsHelper p, Caller c)
    {
        var entity = p.GetString("BlazorEntityName");
        p.QueryName = p.QueryNamespace;
        var rows = ExportRows(entity, p, c);
        var jo = Blob($"{entity}.xlsx", Xlsx(rows), c, OutputType(entity), $"Exportováno řádků: {rows.Count}");
        jo["ExportedRowCount"] = rows.Count;
        return jo;
    }

    /// <summary>
    /// Print or export: a worker task when the query names one (WorkerTaskId), otherwise a file of
    /// the chosen type built from the query's rows.
    /// </summary>
    static JObject PrintOrExport(ParamsHelper p, Caller c)
    {
        if (p.GetInt("WorkerTaskId") is int task)
            return RunTask(task, p, c, null);
        var entity = EntityOf(p);
        var rows = ExportRows(entity, p, c);
        var type = Enum.TryParse<ParamsHelper.FileTypeEnum>(p.GetString("FileType"), out var ft) && ft != ParamsHelper.FileTypeEnum.none ? ft : p.FileType;
        var title = $"{entity} ({rows.Count})";
        var (ext, content) = type switch
        {
            ParamsHelper.FileTypeEnum.pdf => ("pdf", Pdf(title, rows.Select(r => $"{Str(r, "Id")}  {Str(r, "Summary")}"))),
            ParamsHelper.FileTypeEnum.xlsx or ParamsHelper.FileTypeEnum.xls => ("xlsx", Xlsx(rows)),
            ParamsHelper.FileTypeEnum.json => ("json", Encoding.UTF8.GetBytes(new JArray(rows).ToString())),
            ParamsHelper.FileTypeEnum.html => ("html", Encoding.UTF8.GetBytes($"<html><body><h3>{title}</h3><ul>{string.Concat(rows.Select(r => $"<li>{System.Net.WebUtility.HtmlEncode(Str(r, "Summary"))}</li>"))}</ul></body></html>")),
            ParamsHelper.FileTypeEnum.xml => ("xml", Encoding.UTF8.GetBytes(new System.Xml.Linq.XElement("Rows", rows.Select(r => new System.Xml.Linq.XElement("Row", new System.Xml.Linq.XAttribute("Id", Str(r, "Id") ?? ""), Str(r, "Summary")))).ToString())),
            _ => ("csv", Csv(rows)),
        };
        return Blob($"{entity}.{ext}", content, c, OutputType(entity), $"Vytvořeno: {title}");
    }

    /// <summary>A one-page PDF with the given lines of text (Helvetica, no outside library).</summary>
    static byte[] Pdf(string title, IEnumerable<string> lines)
    {
        static string Esc(string s) => new string((s ?? "").Select(ch => ch < 128 ? ch : '?').ToArray()).Replace("\\", "\\\\").Replace("(", "\\(").Replace(")", "\\)");
        var text = new StringBuilder($"BT /F1 14 Tf 50 800 Td ({Esc(title)}) Tj /F1 10 Tf");
        foreach (var l in lines.Take(60)) text.Append($" 0 -13 Td ({Esc(l)}) Tj");
        text.Append(" ET");
        var objs = new[]
        {
            "<< /Type /Catalog /Pages 2 0 R >>", "<< /Type /Pages /Kids [3 0 R] /Count 1 >>",
            "<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Contents 4 0 R /Resources << /Font << /F1 5 0 R >> >> >>",
            $"<< /Length {text.Length} >>\nstream\n{text}\nendstream", "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica >>",
        };
        var pdf = new StringBuilder("%PDF-1.4\n");
        var offsets = new List<int>();
        for (int i = 0; i < objs.Length; i++) { offsets.Add(pdf.Length); pdf.Append($"{i + 1} 0 obj\n{objs[i]}\nendobj\n"); }
        var xref = pdf.Length;
        pdf.Append($"xref\n0 {objs.Length + 1}\n0000000000 65535 f \n");
        foreach (var o in offsets) pdf.Append($"{o:D10} 00000 n \n");
        pdf.Append($"trailer\n<< /Size {objs.Length + 1} /Root 1 0 R >>\nstartxref\n{xref}\n%%EOF\n");
        return Encoding.ASCII.GetBytes(pdf.ToString());
    }

    static JArray BlobGet(string path, ParamsHelper p, Caller c)
    {
        if (p.QueryNamespace == ParamsHelper.SampleImportFiles)
        {
            var entity = EntityOf(p);
            var cols = Types.TryGetValue(entity.ToLowerInvariant(), out var t)
                ? t.GetProperties().Where(x => x.CanWrite && !NotExported.Contains(x.Name) && x.Name is not ("Id" or "Summary")).Select(x => x.Name) : [];
            return [p.FileType == ParamsHelper.FileTypeEnum.xlsx
                ? Blob($"{entity}_vzor.xlsx", Xlsx([], cols), c, BlobFile.BlobType.importData, "Vzor")
                : Blob($"{entity}_vzor.csv", Encoding.UTF8.GetBytes(string.Join(";", cols) + "\n"), c, BlobFile.BlobType.importData, "Vzor")];
        }
        var rows = Table(path).AsEnumerable();
        if (p.QueryName != "One")
        {
            // BlobFileQuery: EntityId 0 and BlobType 0 mean "any"; AddedTypesString adds types.
            if (p.GetLong("EntityId") is long eid && eid != 0) rows = rows.Where(r => Str(r, "EntityId") == eid.ToString());
            var types = BlobFileQuery.GetBlobTypes(p.GetString("AddedTypesString")).Select(x => ((int)x).ToString()).ToList();
            if (p.GetInt("BlobType") is int bt && bt != 0) types.Add(bt.ToString());
            if (types.Count > 0) rows = rows.Where(r => types.Contains(Str(r, "TypeOfBlob")));
            if (p.QueryName == "UserReports") rows = rows.Where(r => Str(r, "UserId") == c.User.UserId.ToString());
            var pars = UserParams(p);
            foreach (var k in new[] { "EntityId", "BlobType", "AddedTypesString", "DownloadOne" }) pars.Remove(k);
        }
        return Page(Query(path, rows.ToList(), p, c), p);
    }

    /// <summary>
    /// A blob POST: an e-mail when it carries EmailString, a filing (task 1011) or an import when
    /// its ParamString says so, otherwise a file kept with its content.
    /// </summary>
    static JToken PostBlob(JObject body, Caller c)
    {
        var bf = body.ToObject<BlobFile>();
        if (!string.IsNullOrEmpty(bf.EmailString))
            return SendEmail(bf, c);
        var pars = string.IsNullOrEmpty(bf.ParamString) ? null : ParamsHelper.ReadQueryParams(bf.ParamString);
        // ImportQuery names task 1013, the data import: it is done here at once.
        if (bf.TypeOfBlob == BlobFile.BlobType.importData && pars != null && (pars.GetInt("WorkerTaskId") ?? 1013) == 1013)
            return Import(bf, pars, c);
        if (pars?.GetInt("WorkerTaskId") is int task)
            return RunTask(task, pars, c, bf);
        if (bf.IsCertificate) Certificate(bf);
        bf.Size = bf.FileContent?.Length ?? 0;
        bf.Created ??= DateTimeOffset.Now;
        bf.UserName ??= c.User.UserName;
        bf.UserId ??= (short)c.User.UserId;
        bf.TypeOfBlobName = ListSummary("BlobTypes", ((int)bf.TypeOfBlob).ToString()) ?? bf.TypeOfBlobName;
        return Save("blobfile", JObject.FromObject(bf, Json), c);
    }

    /// <summary>
    /// A certificate file is opened with its password: 555 on CertificatePassword when it does not
    /// open, otherwise its subject and expiry describe it and the password is not kept.
    /// </summary>
    static void Certificate(BlobFile bf)
    {
        try
        {
            using var cert = X509CertificateLoader.LoadPkcs12(bf.FileContent ?? [], bf.CertificatePassword);
            bf.FileDescription = $"{cert.GetNameInfo(X509NameType.SimpleName, false)}, platný do {cert.NotAfter:d.M.yyyy}";
        }
        catch (CryptographicException)
        {
            var errors = new Dictionary<string, string[]> { ["CertificatePassword"] = ["Certifikát nelze tímto heslem otevřít"] };
            throw new ApiError(555, "Validation failed", JsonConvert.SerializeObject(errors), nameof(BlobFile));
        }
        bf.CertificatePassword = null;
    }

    // ---------------------------------------------------------------- import

    static JObject ImportCheck(ParamsHelper p)
    {
        var entity = p.GetString("BlazorEntityName");
        return entity != null && Types.ContainsKey(entity.ToLowerInvariant())
            ? Row(Guid.NewGuid().ToString(), entity, 1)
            : Row(Guid.NewGuid().ToString(), $"Import of {entity} is not possible", 0);
    }

    /// <summary>Reads an .xlsx or a CSV (';' or ','), header row = property names, and saves each row as a record.</summary>
    static JObject Import(BlobFile bf, ParamsHelper pars, Caller c)
    {
        var entity = pars.GetString("BlazorEntityName") ?? EntityOf(pars);
        var path = entity.ToLowerInvariant();
        var result = new BlobFile { Id = NextId(), FileName = bf.FileName, TypeOfBlob = bf.TypeOfBlob, RowVersion = NewRowVersion() };
        List<JObject> rows;
        var content = bf.FileContent ?? [];
        if (content.Length > 1 && content[0] == 'P' && content[1] == 'K') // an .xlsx is a zip
            rows = MiniExcelLibs.MiniExcel.Query(new MemoryStream(content), useHeaderRow: true).Cast<IDictionary<string, object>>()
                .Select(d => new JObject(d.Where(x => x.Value != null && x.Key != "Id").Select(x => new JProperty(x.Key, Convert.ToString(x.Value, System.Globalization.CultureInfo.InvariantCulture))))).ToList();
        else
        {
            var lines = Encoding.UTF8.GetString(content).TrimStart('\uFEFF').Split('\n').Select(l => l.TrimEnd('\r')).Where(l => l.Length > 0).ToList();
            var sep = lines.FirstOrDefault()?.Contains(';') == true ? ';' : ',';
            var head = lines.FirstOrDefault()?.Split(sep) ?? [];
            rows = lines.Skip(1).Select(l => l.Split(sep)).Select(cells => new JObject(head.Zip(cells).Where(x => x.Second.Length > 0 && x.First != "Id")
                .Select(x => new JProperty(x.First, x.Second.Trim('"'))))).ToList();
        }
        rows.RemoveAll(r => !r.HasValues);
        if (rows.Count == 0) { result.AddTaskResult(0, "Soubor neobsahuje žádné řádky"); return JObject.FromObject(result, Json); }
        int ok = 0;
        for (int i = 1; i <= rows.Count; i++)
        {
            var row = rows[i - 1];
            row["Id"] = "new";
            try { Save(path, row, c); ok++; }
            catch (ApiError e) when (e.Code == 555)
            {
                var errors = JsonConvert.DeserializeObject<Dictionary<string, string[]>>(e.Body.PropertyName);
                result.AddTaskResult(0, $"Řádek {i}: " + string.Join("; ", errors.Select(x => $"{x.Key}: {string.Join(", ", x.Value)}")));
            }
            catch (Exception e) { result.AddTaskResult(0, $"Řádek {i}: {e.Message}"); }
        }
        result.AddTaskResult(1, $"Importováno řádků: {ok}");
        return JObject.FromObject(result, Json);
    }

    // ---------------------------------------------------------------- e-mail

    /// <summary>Writes the message (with its attachment) as an .eml file into outbox/ and answers it as sent.</summary>
    static JObject SendEmail(BlobFile bf, Caller c)
    {
        var mail = JsonConvert.DeserializeObject<ApiEmail>(bf.EmailString);
        Directory.CreateDirectory(OutboxDir);
        var boundary = "part_" + Guid.NewGuid().ToString("N");
        static string B64(string s) => "=?utf-8?B?" + Convert.ToBase64String(Encoding.UTF8.GetBytes(s ?? "")) + "?=";
        var sb = new StringBuilder();
        sb.Append($"From: {c.User.UserName} <{c.User.Login}>\r\nTo: {mail.EmailTo}\r\nSubject: {B64(mail.Subject)}\r\nDate: {DateTimeOffset.Now:R}\r\n");
        sb.Append($"MIME-Version: 1.0\r\nX-Send-By: {c.User.EmailMode}\r\nContent-Type: multipart/mixed; boundary=\"{boundary}\"\r\n\r\n");
        sb.Append($"--{boundary}\r\nContent-Type: text/html; charset=utf-8\r\nContent-Transfer-Encoding: base64\r\n\r\n");
        sb.Append(Convert.ToBase64String(Encoding.UTF8.GetBytes(mail.MessageText ?? ""), Base64FormattingOptions.InsertLineBreaks) + "\r\n");
        if (bf.FileContent?.Length > 0)
        {
            sb.Append($"--{boundary}\r\nContent-Type: application/octet-stream; name=\"{B64(bf.FileName)}\"\r\nContent-Transfer-Encoding: base64\r\n");
            sb.Append($"Content-Disposition: attachment; filename=\"{B64(bf.FileName)}\"\r\n\r\n");
            sb.Append(Convert.ToBase64String(bf.FileContent, Base64FormattingOptions.InsertLineBreaks) + "\r\n");
        }
        sb.Append($"--{boundary}--\r\n");
        var file = Path.Combine(OutboxDir, $"{DateTime.Now:yyyyMMdd-HHmmss}-{Guid.NewGuid().ToString("N")[..6]}.eml");
        File.WriteAllText(file, sb.ToString());
        bf.TaskResultString = null;
        bf.AddTaskResult(1, "Odesláno");
        if (bf.IsNew) bf.Id = NextId();
        return JObject.FromObject(bf, Json);
    }

    // ---------------------------------------------------------------- ARES

    /// <summary>Searches data/register.json by IČO prefix or name, or by address when Residence is set.</summary>
    static List<JObject> AresSearch(ParamsHelper p)
    {
        var text = (p.ComboSummary ?? "").Trim();
        var residence = p.GetBoolean("Residence") == true;
        var all = JArray.Parse(File.ReadAllText(Path.Combine(DataDir, "register.json"))).Cast<JObject>();
        var found = all.Where(r => text.Length == 0 || (residence
            ? AddressOf(r).Contains(text, StringComparison.CurrentCultureIgnoreCase)
            : (Str(r, "ICO") ?? "").StartsWith(text) || (Str(r, "Nazev") ?? "").Contains(text, StringComparison.CurrentCultureIgnoreCase)));
        return found.Select(r =>
        {
            var a = r.ToObject<AresBlazor>();
            a.Id = Str(r, "ICO") + "_" + (Str(r, "KodAdresnihoMista") ?? "");
            a.Summary = AddressOf(r);
            a.RowVersion = "1";
            if (residence) { a.Nazev = null; a.ICO = 0; a.DIC = null; }
            return JObject.FromObject(a, Json);
        }).ToList();
    }

    static string AddressOf(JObject r) =>
        $"{Str(r, "Ulice") ?? Str(r, "CastObce")} {Str(r, "CisloPopisne")}{(Str(r, "CisloOrientacni") is string o ? "/" + o : "")}, {Str(r, "PSC")} {Str(r, "Mesto")}";

    // ---------------------------------------------------------------- filings

    /// <summary>
    /// SubmissionSettings: the settings of a filing type (Summary = JSON PodaniSettings), its kinds
    /// (GetDruh), one kind by Id ("One", as a combo looks up its value), or the detail of a filing
    /// (GetCorrection).
    /// </summary>
    static List<JObject> SubmissionSettings(ParamsHelper p)
    {
        if (p.QueryName == "One")
            return List("SubmissionKinds").Where(r => Str(r, "Id") == p.GetString("Id")).ToList();
        var typ = p.GetInt("TypPodani") ?? 0;
        var settings = List("SubmissionSettings").FirstOrDefault(r => Str(r, "Id") == typ.ToString()) ?? List("SubmissionSettings").First();
        if (p.GetBoolean("GetDruh") == true)
            return List("SubmissionKinds").Where(r => Str(r, "Inf") == null || Str(r, "Inf") == typ.ToString()).ToList();
        if (p.GetBoolean("GetCorrection") == true)
        {
            var cert = Table("blobfile").Any(b => Str(b, "TypeOfBlob") == ((int)BlobFile.BlobType.podaniCert).ToString());
            var pdf = Table("blobfile").LastOrDefault(b => Str(b, "EntityId") == p.GetString("PodaniId") && Str(b, "TypeOfBlob") == ((int)BlobFile.BlobType.report).ToString());
            return [Row(p.GetString("PodaniId") ?? "0", Str(settings, "Correction"), cert ? 10 : 0, Str(pdf ?? [], "Id"), cert ? "certificate" : "no")];
        }
        var s = settings.ToObject<PodaniSettings>();
        return [Row(Str(settings, "Id"), JsonConvert.SerializeObject(s), 1)];
    }

    // ---------------------------------------------------------------- background tasks

    static int PendingCount(int userId) => Table("apiworkerrequest").Count(r => Str(r, "UserId") == userId.ToString() && Str(r, "Completed") == "-2");

    /// <summary>
    /// Queues a task: keeps an apiworkerrequest row, answers a BlobFile whose RequestAdded holds the
    /// request, and runs the task in the background, reporting each step over the hub.
    /// </summary>
    static JObject RunTask(int task, ParamsHelper p, Caller c, BlobFile posted)
    {
        var name = ListSummary("WorkerTaskTypes", task.ToString()) ?? $"Úloha {task}";
        var entityId = p.GetString(p.GetString("EIPN") ?? "EntityToRefresh") ?? p.GetString("PodaniId");
        var entityName = p.GetString(p.GetString("ENPN") ?? "EntityName") ?? p.GetString("PodaniName");
        var req = new ApiWorkerRequest
        {
            Id = NextId(), RequestDate = DateTimeOffset.Now, UserId = c.User.UserId, UserName = c.User.UserName, Company = c.User.CompanyId,
            CompanyName = c.User.CompanyName, WorkerTaskId = task, WorkerTaskName = name, Progress = "0%", Status = "Čeká", QueueName = "stand-in",
            EntityId = entityId, EntityName = entityName, RowVersion = "1",
        };
        Table("apiworkerrequest").Add(JObject.FromObject(req, Json));
        req.UserRequestCount = PendingCount(c.User.UserId);
        var user = c.User;
        _ = Task.Run(() => Work(task, req, p, posted, user));
        var bf = new BlobFile { Id = NextId(), FileName = name, RequestAdded = JsonConvert.SerializeObject(req), RowVersion = "1" };
        bf.AddTaskResult(1, $"Požadavek {req.Id} byl zařazen: {name}");
        return JObject.FromObject(bf, Json);
    }

    /// <summary>One step of a task: progress, a worker message row, and a report over the hub.</summary>
    static async Task Step(ApiWorkerRequest req, ApiUser u, int percent, string status, string message, ApiWorkerRequest.StatusEnum level = ApiWorkerRequest.StatusEnum.OK, string blobId = null)
    {
        await Task.Delay(1000);
        lock (Lock)
        {
            req.StartDate ??= DateTimeOffset.Now;
            req.Progress = $"{percent}%";
            req.Status = status;
            req.StatusLog = req.StatusLog == null ? status : req.StatusLog + "|" + status;
            var msg = JObject.FromObject(new ApiWorkerMessage
            {
                Id = NextId(), Level = level, CreationDate = DateTimeOffset.Now, Message = message, UserId = u.UserId, UserName = u.UserName,
                EntityId = long.TryParse(req.EntityId, out var e) ? e : null, BlobFileId = int.TryParse(blobId, out var b) ? b : null,
                Duration = (decimal)(DateTimeOffset.Now - req.StartDate.Value).TotalSeconds, RowVersion = "1",
            }, Json);
            msg["RequestId"] = req.Id;
            Table("apiworkermessage").Add(msg);
        }
        await Push(req, u);
    }

    static async Task Finish(ApiWorkerRequest req, ApiUser u)
    {
        lock (Lock)
        {
            var messages = Table("apiworkermessage").Where(m => Str(m, "RequestId") == req.Id).ToList();
            var levels = messages.Select(m => (int)m["Level"]).ToList();
            req.Completed = levels.Contains(0) ? ApiWorkerRequest.StatusEnum.Err : levels.Contains(-1) ? ApiWorkerRequest.StatusEnum.Warning : ApiWorkerRequest.StatusEnum.OK;
            req.CompleteDate = DateTimeOffset.Now;
            req.Duration = (decimal)(req.CompleteDate.Value - req.RequestDate.Value).TotalSeconds;
            req.DurationString = $"{req.Duration:0.0} s";
            req.Progress = "100%";
            req.IsProcessed = true;
            Table("apinotification").Add(JObject.FromObject(new ApiNotification
            {
                Id = int.Parse(NextId()), Message = $"{req.WorkerTaskName}: {Str(messages.LastOrDefault() ?? [], "Message") ?? req.Status}", RequestId = int.Parse(req.Id), Status = (short)req.Completed,
                RequestDate = req.RequestDate, WorkerTaskId = req.WorkerTaskId, WorkerTaskName = req.WorkerTaskName,
            }, Json).Also(n => { n["UserId"] = u.UserId.ToString(); n["Read"] = false; }));
        }
        await Push(req, u);
    }

    static async Task Push(ApiWorkerRequest req, ApiUser u)
    {
        string json;
        lock (Lock)
        {
            req.Timestamp = DateTimeOffset.Now;
            var list = Table("apiworkerrequest");
            var i = list.FindIndex(r => Str(r, "Id") == req.Id);
            list[i] = JObject.FromObject(req, Json);
            req.UserRequestCount = PendingCount(u.UserId);
            json = JsonConvert.SerializeObject(req);
        }
        await Hub.Clients.Group(u.UserId.ToString()).SendAsync("workerMessage",
            new WorkerMessage { UserId = u.UserId.ToString(), MessageType = "ApiWorkerRequest", Message = json });
    }

    static T Also<T>(this T x, Action<T> a) { a(x); return x; }

    static async Task Work(int task, ApiWorkerRequest req, ParamsHelper p, BlobFile posted, ApiUser u)
    {
        try
        {
            // The client connects to the hub only once it has seen the request, so work starts a little later.
            await Task.Delay(1500);
            await Push(req, u);
            switch (task)
            {
                case 1011: await NewFiling(req, posted, p, u); break;
                case 1006: await FilingAction(req, p, u); break;
                default:
                    await Step(req, u, 30, "Příprava", $"Úloha {task} spuštěna");
                    await Step(req, u, 70, "Zpracování", $"Úloha {task} zpracována");
                    break;
            }
        }
        catch (Exception e)
        {
            await Step(req, u, 100, "Chyba", e.Message, ApiWorkerRequest.StatusEnum.Err);
        }
        await Finish(req, u);
    }

    /// <summary>Task 1011: a PodaniBlazor row and its items from the posted PodaniCreator JSON, with its XML.</summary>
    static async Task NewFiling(ApiWorkerRequest req, BlobFile posted, ParamsHelper p, ApiUser u)
    {
        var creator = JObject.Parse(Encoding.UTF8.GetString(posted?.FileContent ?? Encoding.UTF8.GetBytes("{}")).TrimStart('\uFEFF'));
        await Step(req, u, 20, "Načtení", "Data podání načtena");
        var typ = (int?)creator["TypPodani"] ?? 0;
        var settings = List("SubmissionSettings").FirstOrDefault(r => Str(r, "Id") == typ.ToString());
        var items = creator["Items"] as JArray ?? [];
        string id;
        lock (Lock)
        {
            id = NextId();
            var header = creator["Header"] as JObject ?? [];
            var f = new PodaniBlazor
            {
                Id = id, Typ = typ, TypOznaceni = ((GlobalFunctions.TypPodaniEnum)typ).ToString(), TypNazev = Str(settings ?? [], "Nazev"),
                Cil = (int?)settings?["Cil"], CilNazev = Str(settings ?? [], "CilNazev"), DruhEnumId = int.TryParse(p.GetString("EnumId"), out var d) ? d : null,
                DruhNazev = ListSummary("SubmissionKinds", p.GetString("EnumId")),
                DatumString = Str(header, "Summary") ?? $"{DateTime.Now:M/yyyy}", MaPolozky = items.Count > 0, Stav = 0, StavOznaceni = StavName(0),
                UzivatelNazev = u.UserName, DatumVytvoreni = DateTime.Now, EmailString = p.GetString("Email"), Testovaci = p.GetString("Testovaci") == "1",
                PuvodniPodani = (int?)(creator["PodaniKOprave"] as JObject)?["Id"], DetailNazev = p.GetString("Poznamka"), RowVersion = NewRowVersion(),
                uiVytvorit = true, uiOdeslat = true, uiDotazNaPodani = true, uiUlozitJako = true, uiUpravit = true, uiZmenaStavu = true,
            };
            f.XmlString = FilingXml(f, creator);
            Table("podaniblazor").Insert(0, JObject.FromObject(f, Json));
            int n = 0;
            foreach (JObject it in items)
                Table("podanipolozkablazor").Add(JObject.FromObject(new PodaniPolozkaBlazor
                {
                    Id = NextId(), Podani = int.Parse(id), TypPodani = typ, Nazev = Str(it, "Summary") ?? Str(it, "ValueDef"), Zamestnanec = Str(it, "Value"),
                    ZamestnanecId = (long?)it["ParValue"], StavPodani = 0, StavPodaniNazev = StavName(0), DatumVytvoreni = DateTime.Now, RowVersion = "1", TypPolozky = (short?)(long?)it["TypValue"],
                }, Json).Also(_ => n++));
            req.EntityId = id;
            req.EntityName = "PodaniBlazor";
        }
        await Step(req, u, 70, "Vytvoření", $"Podání {id} vytvořeno, položek: {items.Count}");
        await Step(req, u, 90, "XML", "XML podání sestaveno");
    }

    static string FilingXml(PodaniBlazor f, JObject creator) =>
        new System.Xml.Linq.XElement("Podani",
            new System.Xml.Linq.XAttribute("Typ", f.TypOznaceni), new System.Xml.Linq.XAttribute("Id", f.Id),
            new System.Xml.Linq.XAttribute("Testovaci", f.Testovaci == true ? "1" : "0"),
            new System.Xml.Linq.XElement("Hlavicka", (creator["Header"] as JObject ?? []).Properties().Where(x => x.Value.Type != JTokenType.Null)
                .Select(x => new System.Xml.Linq.XElement(x.Name, x.Value.ToString()))),
            new System.Xml.Linq.XElement("Polozky", (creator["Items"] as JArray ?? []).OfType<JObject>().Select(it =>
                new System.Xml.Linq.XElement("Polozka", it.Properties().Where(x => x.Value.Type != JTokenType.Null)
                    .Select(x => new System.Xml.Linq.XAttribute(x.Name, x.Value.ToString())))))).ToString();

    static string StavName(int stav) => ListSummary("Enums.Stav", stav.ToString()) ?? stav.ToString();

    /// <summary>Task 1006: moves the filing's state by the action asked (AkcePodaniEnum); nothing leaves this machine.</summary>
    static async Task FilingAction(ApiWorkerRequest req, ParamsHelper p, ApiUser u)
    {
        var id = p.GetString("PodaniId");
        var akce = (GlobalFunctions.AkcePodaniEnum)(p.GetInt("Akce") ?? 0);
        await Step(req, u, 30, akce.ToString(), $"Podání {id}: {akce}");
        int stav;
        lock (Lock)
        {
            var row = Table("podaniblazor").FirstOrDefault(r => Str(r, "Id") == id) ?? throw new Exception($"Podání {id} nebylo nalezeno");
            var f = row.ToObject<PodaniBlazor>();
            f.Stav = (short)(akce switch
            {
                GlobalFunctions.AkcePodaniEnum.Vytvorit => 1,
                GlobalFunctions.AkcePodaniEnum.Odeslat => 4,
                GlobalFunctions.AkcePodaniEnum.ZmenitStav => p.GetInt("NovyStavPodani") ?? f.Stav,
                _ => f.Stav == 4 ? 5 : f.Stav,
            });
            if (akce == GlobalFunctions.AkcePodaniEnum.Odeslat) f.PodepsanoCertifikatem = u.UserName;
            f.StavOznaceni = StavName(f.Stav);
            f.RowVersion = NewRowVersion();
            stav = f.Stav;
            var list = Table("podaniblazor");
            list[list.IndexOf(row)] = JObject.FromObject(f, Json);
            foreach (var it in Table("podanipolozkablazor").Where(r => Str(r, "Podani") == id)) { it["StavPodani"] = stav; it["StavPodaniNazev"] = f.StavOznaceni; }
            Table("entitylog").Insert(0, new JObject
            {
                ["Id"] = NextId(), ["UserId"] = u.UserId.ToString(), ["UserName"] = u.UserName, ["EntityName"] = "Podani", ["EntityId"] = id, ["PodaniId"] = id,
                ["LogDate"] = DateTimeOffset.Now, ["StndEvent"] = 2, ["StndEventName"] = akce.ToString(), ["LogMessage"] = $"Stav: {f.StavOznaceni}",
                ["ChangedColumns"] = $"Stav: {stav}", ["Summary"] = akce.ToString(), ["RowVersion"] = "1",
            });
            req.EntityState = stav;
        }
        await Step(req, u, 90, "Stav", $"Nový stav podání {id}: {StavName(stav)}");
    }
}
