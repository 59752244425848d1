/*
 * Per-screen state and event hub for a Blazor UI. It tracks one page's grids, dialogs,
 * multi-selection, validation messages and keyboard focus, and turns calls from components into
 * events (message boxes, progress bar, render, navbar, validation) that the page layout handles.
 * Data is loaded through LoadDataAsync and saved through SubmitAllChanges via ApiDataSource, and
 * results are pushed back into every registered grid with the same plain type name, which is also
 * the key for permissions and selections. Helpers that open a dialog poll its IsOpen flag until it
 * closes, so they need the dialog components to have registered through AddDialog. Constructing an
 * instance starts three unawaited tasks: creating the worker hub client, the session heartbeat and
 * the script version check.
 */
using Append.Blazor.Printing;
using PridaTra;
using BraviVan.API;
using BraviVan.Components;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Authorization;
using Microsoft.AspNetCore.Components.Web;
using Microsoft.JSInterop;
using Newtonsoft.Json;
using System.Diagnostics;
using System.Reflection;
using System.Runtime.InteropServices;
using System.Text;

namespace BraviVan.Models
{
    /// <summary>
    /// One instance serves one screen. Components reach shared state through it and subscribe to
    /// its events instead of calling each other, so a method that only raises an event has no
    /// visible effect unless the layout has subscribed.
    /// </summary>
    public class MyScreenData
    {
        /// <summary>
        /// Wraps the JS runtime together with this instance. Browser calls made here (focus,
        /// visibility checks, opening URLs, and local storage through Login via its JSRuntime) go
        /// through it.
        /// </summary>
        public JSHelper Jsh { get; set; } = default!;
        readonly NavigationManager Nav;
        private AuthenticationState AuthState { get; set; } = default!;
        /// <summary>
        /// Looked up again from the authentication state on every read, so it reflects whatever
        /// token Login currently holds for this user.
        /// </summary>
        public Login.UserToken Token => Login.ValidTokens.GetToken(AuthState);
        public string PageUri { get; set; } = default!;
        public string ScreenTitle { get; set; } = default!;
        public int PocetZmen;
        /// <summary>
        /// TopElement, BottomElement and LeftElement are fresh GUID strings for each instance, so
        /// element ids built from them differ between screens. TopElement is the anchor passed to
        /// the worker cache in ShowAddedRequest.
        /// </summary>
        public string TopElement { get; set; } = Guid.NewGuid().ToString();
        public string BottomElement { get; set; } = Guid.NewGuid().ToString();
        public string LeftElement { get; set; } = Guid.NewGuid().ToString();
        /// <summary>
        /// Maps a caller-chosen designation to a DOM element id. RegisterToFocus fills it and
        /// FocusElementByDesignation reads it.
        /// </summary>
        private Dictionary<string, string> ElementsToFocus { get; set; } = [];
        /// <summary>
        /// Order matters here. AuthState and Nav are checked first, and Jsh and ApiDataSource are
        /// created before the three async void calls, which need them. Those calls run until their
        /// first await and then continue after the constructor returns, so ApiWorkerClient keeps
        /// its default until WorkerHubClient.Create completes.
        /// </summary>
        public MyScreenData(NavigationManager nav, IJSRuntime runtime, AuthenticationState authState)
        {
            AuthState = authState ?? throw new ArgumentNullException(nameof(authState));
            Nav = nav ?? throw new ArgumentNullException(nameof(nav));
            Jsh = new JSHelper(runtime, this);
            ApiDataSource = new DataSource(this);
            SetWorkerClient();
            CheckAPIAccess();
            CheckApp();
        }
        /// <summary>
        /// Compares the client script version with "10". On a mismatch it asks for a hard reload
        /// with a key combination that suits the browser: Firefox gets only Ctrl+F5 and any other
        /// named browser only Shift+F5. With no browser name both are shown, giving the localized
        /// InstallMessage followed by ": Shift+F5 - Firefox: Ctrl+F5".
        /// </summary>
        private async void CheckApp()
        {
            if (await Jsh.GetScriptVersion() != "10")
            {
                string messf = "Ctrl+F5", mes = "Shift+F5";
                string? c = await Jsh.GetBrowserName();
                if (c != null)
                {
                    if (c.Contains("firefox", StringComparison.CurrentCultureIgnoreCase))
                        mes = "";
                    else
                        messf = "";
                }
                else
                    messf = " - Firefox: " + messf;
                ShowMessageBox("Reload", Locate("InstallMessage") + ": " + mes + messf);
            }
        }
        /// <summary>
        /// Async void, so the constructor does not wait for it; code that runs before Create
        /// completes sees ApiWorkerClient unset.
        /// </summary>
        private async void SetWorkerClient()
        {
            ApiWorkerClient = await WorkerHubClient.Create(this);
        }
        public static string AppVersion { get; set; } = default!;
        /// <summary>
        /// Only the first call with a non-null assembly name sets the version; later calls change
        /// nothing. The minor number is padded to three digits and cut to its last three, so
        /// version 2.5.17 gives "2.005.17" and a minor of 1234 gives "234".
        /// </summary>
        public static void SetAppVersion(string? AssemblyFullName)
        {
            if (AppVersion == null && AssemblyFullName != null)
            {
                AssemblyName an = new(AssemblyFullName);
                string lVer = "000" + Convert.ToString(an.Version.Minor);
                string lVer1 = lVer;
                int l = lVer1.Length;
                int p = l - 3;
                lVer = lVer1.Substring(p, l - p);
                AppVersion = Convert.ToString(an.Version.Major) + "." + lVer + "." + Convert.ToString(an.Version.Build);
            }
        }
        #region Keyes
        /// <summary>
        /// Guard for LoadPermissions, so calls that arrive during its 200 ms wait or during the
        /// query return at once instead of starting a second load.
        /// </summary>
        private bool PermissionsLoading;
        public event EventHandler<NavbarEventArgs>? OnNavbarContentChanged;
        /// <summary>
        /// Replaces any earlier help text for the same key; a name or text that IsNullString
        /// rejects is ignored. Pass render false when adding several keys, then call ScreenRender
        /// once.
        /// </summary>
        public void AddKeyHelp(string keyname, string keyhelp, bool render = true)
        {
            if (keyname.IsNullString())
                return;
            if (keyhelp.IsNullString())
                return;
            KeyHelp.Remove(keyname);
            KeyHelp.Add(keyname, keyhelp);
            if (render) ScreenRender();
        }
        /// <summary>
        /// Renders only when an entry was actually removed.
        /// </summary>
        public void RemoveKeyHelp(string keyname)
        {
            if (keyname.IsNullString())
                return;
            if (KeyHelp.ContainsKey(keyname))
            {
                KeyHelp.Remove(keyname);
                ScreenRender();
            }
        }
        /// <summary>
        /// Key name mapped to help text, for whatever handles OnScreenRender to display.
        /// </summary>
        public Dictionary<string, string> KeyHelp { get; set; } = [];
        #endregion
        /// <summary>
        /// Thresholds in pixels: below 600 is mobile, 600 to 959 is tablet, and 960 and above is
        /// desktop. For example, a width of 768 gives tablet.
        /// </summary>
        public static ScreenSizeEnum GetScreenSize(long width)
        {
            ScreenSizeEnum ret;
            if (width < 600)
                ret = ScreenSizeEnum.mobile;
            else
                if (width < 960)
                ret = ScreenSizeEnum.tablet;
            else
                ret = ScreenSizeEnum.desktop;
            return ret;
        }
        /// <summary>
        /// Set from outside this class; the size flags below are derived from it on every read.
        /// </summary>
        public long BrowserWidth { get; set; }
        public ScreenSizeEnum ScreenSize => GetScreenSize(BrowserWidth);
        /// <summary>
        /// VWD is true only on desktop and HWT on tablet and mobile; VWT is true on desktop and
        /// tablet and HWM only on mobile. Each pair is an exact negation.
        /// </summary>
        public bool VWD => !HWT;
        public bool HWT => ScreenSize != ScreenSizeEnum.desktop;
        public bool VWT => !HWM;
        public bool HWM => ScreenSize == ScreenSizeEnum.mobile;
        /// <summary>
        /// Entries are matched by Id. The change event fires with the given content's dialog id
        /// even when no entry with that Id was present.
        /// </summary>
        public void DeleteNavbarContent(MyNavbarsLefts? content)
        {
            if (content == null)
                return;
            var existing = NavbarContent.Where(e => e.Id == content.Id).FirstOrDefault();
            if (existing != null)
                NavbarContent.Remove(existing);
            OnNavbarContentChanged?.Invoke(this, new NavbarEventArgs(content.MyDialogId));
        }
        /// <summary>
        /// Upsert by Id: an existing entry with the same Id is removed, the new one is appended at
        /// the end of the list, and listeners for that dialog id are notified.
        /// </summary>
        public void SetNavbarContent(MyNavbarsLefts? content)
        {
            if (content == null)
                return;
            var existing = NavbarContent.Where(e => e.Id == content.Id).FirstOrDefault();
            if (existing != null)
                NavbarContent.Remove(existing);
            NavbarContent.Add(content);
            OnNavbarContentChanged?.Invoke(this, new NavbarEventArgs(content.MyDialogId));
        }
        /// <summary>
        /// True when at least one entry for the dialog carries bottom navbar items or component
        /// buttons. A null dialogId matches entries whose MyDialogId is null.
        /// </summary>
        public bool HasNavbarContent(string? dialogId)
        {
            return GetNavbarContent(dialogId).Where(e => e.BottomNavbarLefts != null || e.ComponentButtons != null).Any();
        }
        /// <summary>
        /// Returns a snapshot list, so callers can enumerate it while NavbarContent changes.
        /// </summary>
        public IEnumerable<MyNavbarsLefts> GetNavbarContent(string? dialogId)
        {
            return NavbarContent.Where(e => e.MyDialogId == dialogId).ToList();
        }
        /// <summary>
        /// Raises OnScreenRender; the subscribers decide what to redraw.
        /// </summary>
        public void ScreenRender() => OnScreenRender?.Invoke(this, EventArgs.Empty);
        /// <summary>
        /// A cached setting is returned directly. Otherwise the type name is queued, a batched load
        /// is started and null is returned, so every Can... check reports false until the load
        /// finishes. Listeners should check again when OnPermissionLoaded fires.
        /// </summary>
        private EntitySetting? GetEntitySettings(string DataTypeName)
        {
            if (m_Permissions.TryGetValue(DataTypeName, out EntitySetting? setting))
                return setting;
            if (!m_RequestedPermissions.Contains(DataTypeName))
                m_RequestedPermissions.Add(DataTypeName);
            LoadPermissions();
            return null;
        }
        /// <summary>
        /// A type with no loaded setting is denied all five rights.
        /// </summary>
        public bool CanRead(string DataTypeName) => GetEntitySettings(DataTypeName)?.CanRead ?? false;
        public bool CanInsert(string DataTypeName) => GetEntitySettings(DataTypeName)?.CanInsert ?? false;
        public bool CanUpdate(string DataTypeName) => GetEntitySettings(DataTypeName)?.CanUpdate ?? false;
        public bool CanDelete(string DataTypeName) => GetEntitySettings(DataTypeName)?.CanDelete ?? false;
        public bool CanExport(string DataTypeName) => GetEntitySettings(DataTypeName)?.CanExport ?? false;
        /// <summary>
        /// The 200 ms wait lets grids and permission checks that arrive together be fetched in one
        /// query. Names missing from m_Permissions are gathered from registered grids first, then
        /// from explicit requests without repeats. They are passed through ListToArrayString with
        /// "|" into the EntityNames parameter of an EntitySetting query. The query shows no
        /// progress bar and uses the call that does not rethrow. Each grid then receives its
        /// setting and OnPermissionLoaded is raised.
        /// </summary>
        public async void LoadPermissions()
        {
            if (PermissionsLoading)
                return;
            PermissionsLoading = true;
            await Task.Delay(200);
            List<string> datatypes = m_Grids.Values.Where(e => !m_Permissions.ContainsKey(e.DataTypeName)).Select(e => e.DataTypeName).ToList();
            datatypes.AddRange(m_RequestedPermissions.Where(e => !datatypes.Contains(e) && !m_Permissions.ContainsKey(e)));
            if (datatypes.Count > 0)
            {
                ParamsHelper param = ParamsHelper.CreateQueryParams("EntitySetting");
                string names = GlobalFunctions.ListToArrayString(datatypes, "|");
                param.AddValue("EntityNames", names);
                // Only the first setting for each entity name is kept; a repeated name in the
                // result is skipped.
                foreach (var loaded in await LoadDataAsync<EntitySetting>(param, false, false))
                {
                    if (!m_Permissions.ContainsKey(loaded.EntityName))
                        m_Permissions.Add(loaded.EntityName, loaded);
                }
            }
            // Runs even when nothing was queried, so a grid whose setting was already cached still
            // gets it applied.
            foreach (var grid in m_Grids.Values)
            {
                if (m_Permissions.TryGetValue(grid.DataTypeName, out EntitySetting? gridSetting))
                    grid.SetPermissions(gridSetting);
            }
            OnPermissionLoaded?.Invoke(this, EventArgs.Empty);
            PermissionsLoading = false;
        }
        public int GridCount => m_Grids.Count;
        /// <summary>
        /// Registering a grid with a GridId already present replaces the earlier grid; permissions
        /// for its type are then requested.
        /// </summary>
        public void AddGrid(MyGrid? item)
        {
            if (item != null)
            {
                RemoveGrid(item);
                m_Grids.Add(item.GridId, item);
                LoadPermissions();
            }
        }
        public void RemoveGrid(MyGrid? item)
        {
            if (item != null)
                m_Grids.Remove(item.GridId);
        }
        /// <summary>
        /// A null id is never read-only, while a non-null id that matches no registered dialog
        /// makes GetDialog throw.
        /// </summary>
        public bool IsReadOnlyDialog(string? DialogId)
        {
            if (DialogId != null)
            {
                var dialog = GetDialog(DialogId);
                if (dialog != null && dialog.IsReadOnly)
                    return true;
            }
            return false;
        }
        /// <summary>
        /// Grids are matched by the plain type name of their data, with no namespace, so types that
        /// share a name share grids, selections and permissions.
        /// </summary>
        public IEnumerable<MyGrid> GetGridExe(string datatypeName)
        {
            if (datatypeName == null)
                throw new ArgumentNullException(nameof(datatypeName));
            return m_Grids.Where(e => e.Value.DataTypeName == datatypeName).Select(e => e.Value).ToList();
        }
        /// <summary>
        /// Returns the selected item of the first grid for T's type name that has one; the cast
        /// throws if that item is not a T.
        /// </summary>
        public T? GetSelectedItem<T>()
        {
            foreach (var grid in GetGridExe(typeof(T).Name))
            {
                if (grid.SelectedItem != null)
                    return (T)grid.SelectedItem;
            }
            return default;
        }
        /// <summary>
        /// The multi-selection set comes first. Only when it is empty does the single selected grid
        /// item fill in, so the fallback gives zero or one item.
        /// </summary>
        public IEnumerable<T> GetAllSelected<T>()
        {
            List<T> lst = GetSelected<T>().ToList();
            var selected = GetSelectedItem<T>();
            if (lst.Count == 0 && selected != null)
                lst.Add(selected);
            return lst;
        }
        /// <summary>
        /// Only the first matching grid is asked. With no grid registered for the type, the result
        /// is an empty list.
        /// </summary>
        public IEnumerable<T> GetAll<T>()
        {
            foreach (var grid in GetGridExe(typeof(T).Name))
                return grid.GetAll<T>();
            return new List<T>();
        }
        /// <summary>
        /// Refreshes in place: server values are copied into the given instance, and that same
        /// instance is returned, so components holding it see the new data. If the server no longer
        /// returns the item, the instance comes back unchanged while the grids drop it.
        /// </summary>
        public async Task<T?> RefreshEntity<T>(T? entity) where T : ApiDataBase
        {
            if (entity == null)
                return entity;
            var refreshed = await RefreshEntityById<T>(entity.Id);
            if (refreshed != null)
                SyncEntity(refreshed, entity);
            return entity;
        }
        /// <summary>
        /// Fetches one item by id and passes the result to every grid of T: a missing item is
        /// removed by its id, a found one goes to AddItems. A null id returns default without
        /// calling the server.
        /// </summary>
        public async Task<T?> RefreshEntityById<T>(string? id) where T : ApiDataBase
        {
            if (id == null)
                return default;
            T? item = await ApiDataSource.GetOneAsync<T>(id);
            foreach (var grid in GetGridExe(typeof(T).Name))
            {
                if (item == null)
                    grid.RemoveItems(new List<string> { id });
                else
                    grid.AddItems(new List<T> { item });
            }
            return item;
        }
        /// <summary>
        /// Returns the first hit among grids registered for the type name, or null when none holds
        /// the id.
        /// </summary>
        public object? GetItem(string datatypeName, string itemId)
        {
            foreach (var grid in GetGridExe(datatypeName))
            {
                var item = grid.GetItem(itemId);
                if (item != null)
                    return item;
            }
            return null;
        }
        public void RenderGrids()
        {
            foreach (var grid in m_Grids.Values)
                grid.Render();
        }
        /// <summary>
        /// Runs the grid export on the server. If the query fails its export validation, the errors
        /// are shown and nothing runs. Otherwise the params are rebuilt from their string form, the
        /// original query name moves to QueryNamespace and the query name becomes "GridExport". The
        /// returned blob goes through ShowTaskResults and ShowAddedRequest, and a download starts
        /// only when it has content. Any failure ends in ShowError.
        /// </summary>
        public async Task Export(ParamsHelper Params, string DataType)
        {
            try
            {
                if (string.IsNullOrEmpty(DataType))
                    throw new ArgumentNullException(nameof(DataType));
                ArgumentNullException.ThrowIfNull(Params, nameof(Params));
                bool hasErrors = false;
                bool runOnApi = true;
                if (Params is MyQueryParams qp)
                {
                    var errors = qp.ValidateForExport();
                    if (errors.Count != 0)
                    {
                        hasErrors = true;
                        ShowExportValidation(qp.QueryName, errors);
                    }
                    runOnApi = qp.ExportCanRunOnApi();
                }
                if (!hasErrors)
                {
                    ShowProgressbar("ProbihaExport");
                    var exportParams = ParamsHelper.ReadQueryParams(Params.CreateParamString());
                    exportParams.AddValue("BlazorEntityName", DataType);
                    exportParams.AddValue("ExportRunOnApi", runOnApi);
                    exportParams.QueryNamespace = exportParams.QueryName;
                    exportParams.QueryName = "GridExport";
                    // Loads without a second progress bar, since the export bar is already up, and
                    // with ThrowException set so that a server failure reaches the catch below. An
                    // empty result becomes a MyException.
                    var bf = (await LoadDataAsync<BlobFile>(exportParams, false, true)).FirstOrDefault() ?? throw new MyException("Nebyl nalezen žádný soubor");
                    HideProgressbar();
                    if (ShowTaskResults(bf) == ExecTaskResult.Error)
                        return;
                    ShowAddedRequest(bf, true);
                    if (bf.FileContent?.Length > 0)
                        await DownloadFileFromStream(bf);
                }
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }
        /// <summary>
        /// Adds a placeholder attachment row to BlobFile grids that show files of this entity and
        /// blob type. EntityId must convert to a long, or Convert.ToInt64 throws before any grid is
        /// touched.
        /// </summary>
        public void AddFile(BlobFile.BlobType TypeOfBlob, string EntityId, string? GrID = null)
        {
            List<BlobFile> files =
            [
                new BlobFile()
                {
                    TypeOfBlob = TypeOfBlob,
                    TypeOfBlobName = Locate(TypeOfBlob.ToString()),
                    EntityId = Convert.ToInt64(EntityId),
                    GrID = GrID
                }
            ];
            foreach (var grid in GetGridExe("BlobFile"))
            {
                if (grid.Params is BlobFileQuery)
                {
                    // A grid accepts the row when its EntityId parameter equals EntityId as a
                    // string and its allowed types contain TypeOfBlob. The allowed types are those
                    // in AddedTypesString plus the single BlobType parameter, whose integer value
                    // must be present for .Value to succeed.
                    var types = BlobFileQuery.GetBlobTypes(grid.Params.GetString("AddedTypesString")).ToList();
                    types.Add((BlobFile.BlobType)grid.Params.GetInt("BlobType")!.Value);
                    if (grid.Params.GetString("EntityId") == EntityId && types.Contains(TypeOfBlob))
                        grid.AddItems(files);
                }
            }
        }
        /// <summary>
        /// Only items implementing ILogItem open the log screen; other items are ignored. The title
        /// uses the first 30 characters of Summary, so the item must also be an ApiDataBase.
        /// </summary>
        public async Task ShowLogScreen(object? item)
        {
            try
            {
                if (item != null && item is ILogItem)
                {
                    var entity = item as ApiDataBase;
                    await GetScreenDialog("MyLogScreen").ShowDialog("Log - " + GlobalFunctions.StringLeft(entity!.Summary, 30), new object[] { (ILogItem)item }, EventCallback<object[]>.Empty);
                }
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }
        /// <summary>
        /// Translation lookup. The caption comes back unchanged when disable is set or no user is
        /// signed in, and a null caption gives null. Otherwise "/" and "@" are removed first, so
        /// "Save/As@" is looked up as "SaveAs". The lookup uses the print language when print is
        /// set and the UI language otherwise, with the page URI and screen title passed along.
        /// </summary>
        public string Locate(string caption, bool disable = false, bool print = false)
        {
            if (disable)
                return caption;
            if (Token.CurrentUser == null)
                return caption;
            if (caption == null)
                return null!;
            List<string> toRemove = ["/", "@"];
            foreach (var ch in toRemove)
                caption = caption.Replace(ch, "");
            if (print)
                return MyAppData.Instance.Localizator.GetTrans(caption, Token.CurrentUser.PrintLanguage, PageUri, ScreenTitle);
            return MyAppData.Instance.Localizator.GetTrans(caption, Token.CurrentUser.Language, PageUri, ScreenTitle);
        }
        public bool HasPermission(string perm) => Token.CurrentUser.HasPermission(perm);
        /// <summary>
        /// OpenDialogExe localizes the fixed title key; no parameters are passed to the dialog.
        /// </summary>
        public async Task OpenNews()
        {
            await OpenDialog("MyVersionHistoryScreen", "Novinky", null, false);
        }
        /// <summary>
        /// Created in the constructor with this instance; loads, posts and deletes here all go
        /// through it.
        /// </summary>
        public DataSource ApiDataSource { get; set; } = default!;
        /// <summary>
        /// The progress bar is hidden also when the load throws. ThrowException picks between the
        /// raw call and the call that does not throw.
        /// </summary>
        public async Task<IEnumerable<T>> LoadDataAsync<T>(ParamsHelper param, bool ShowProgressBar = true, bool ThrowException = true) where T : ApiDataBase
        {
            // param.LoadData() runs before the bar is shown and outside the try, so a failure
            // there leaves no bar to hide. Pass ShowProgressBar false when the caller already
            // shows one, as Export and DownloadFile do.
            if (param == null)
                throw new ArgumentNullException(nameof(param));
            param.LoadData();
            if (ShowProgressBar)
                ShowProgressbar("Nacitani");
            IEnumerable<T> result;
            try
            {
                if (ThrowException)
                    result = await ApiDataSource.GetDataAsyncRaw<T>(param);
                else
                    result = await ApiDataSource.GetDataAsync<T>(param);
            }
            finally
            {
                // Also when the load throws, so the bar does not outlive it.
                if (ShowProgressBar)
                    HideProgressbar();
            }
            return result;
        }
        /// <summary>
        /// The heartbeat goes on while this is set; MyScreen clears it when its page is left.
        /// </summary>
        public bool RunCheck { get; set; } = true;
        /// <summary>
        /// Session heartbeat loop. It starts only when CheckSeconds parses as an integer, waits 5
        /// seconds first, and then posts every CheckSeconds seconds until logout or until RunCheck
        /// is cleared.
        /// </summary>
        public async void CheckAPIAccess()
        {
            int chcksec;
            // A CheckSeconds value that is not an integer turns the heartbeat off entirely. With
            // "30", the first post goes out about 5 seconds after construction and then about
            // every 30 seconds, plus the time each post takes.
            if (int.TryParse(DataSource.API.CheckSeconds, out chcksec))
            {
                await Task.Delay(5000);
                while (RunCheck)
                {
                    try
                    {
                        // Page and screen title are joined with "|", so any "|" inside them is
                        // replaced by "*". A page "a|b" and a title "Orders" give "/a*b|Orders";
                        // missing values become "?" and "unknown".
                        string? page = PageUri?.Replace('|', '*') ?? "?";
                        string? screen = ScreenTitle?.Replace('|', '*') ?? "unknown";
                        string c = "/" + page + "|" + screen;
                        var d = new ApiData()
                        {
                            Id = Token.UserAzureId,
                            Res = 100,
                            ObjectString = c
                        };
                        // Report data from TranslateReport is added when it can be read; any
                        // exception while reading it is ignored, and the heartbeat is sent without
                        // it.
                        try
                        {
                            TranslateReport tr = new();
                            d.Summary = tr.Data.Summary;
                            d.Inf = tr.Data.Inf;
                            d.RowVersion = tr.Data.RowVersion;
                        }
                        catch (Exception) { }
                        var tm = await ApiDataSource.PostDataAsync<ApiData>(d);
                        // Res 1 in the reply clears the localizer's report data. If the reply's
                        // ObjectString also converts to a long, the loop stops and the user is
                        // logged out.
                        if (tm?.Res == 1)
                        {
                            MyAppData.Instance.Localizator.ClearReportData();
                            if (tm.ObjectString.ConvertToLong() != null)
                            {
                                RunCheck = false;
                                Logout();
                            }
                        }
                    }
                    catch (Exception ex)
                    {
                        // Any failure during a round ends the loop. The HTML-encoded error is
                        // shown, and logout happens only after the user confirms the box.
                        RunCheck = false;
                        await ShowMessageBoxWithResult("Error", System.Net.WebUtility.HtmlEncode(ex.Message), MyMessagebox.MessageBoxButtons.ok);
                        Logout();
                    }
                    // The wait also runs in the round that cleared RunCheck; the while test then
                    // ends the loop.
                    await Task.Delay(chcksec * 1000);
                }
            }
        }
        /// <summary>
        /// Type names asked for by Can... checks. Entries are not removed after loading;
        /// LoadPermissions skips those already in m_Permissions.
        /// </summary>
        private readonly List<string> m_RequestedPermissions = [];
        /// <summary>
        /// Permission cache keyed by entity name. Only LoadPermissions fills it, and nothing here
        /// clears it.
        /// </summary>
        private readonly Dictionary<string, EntitySetting> m_Permissions = [];
        /// <summary>
        /// Registered grids keyed by GridId.
        /// </summary>
        private readonly Dictionary<string, MyGrid> m_Grids = [];
        /// <summary>
        /// Multi-selection, keyed by type name, then by item id, holding the item itself.
        /// </summary>
        private Dictionary<string, Dictionary<string, object>> SelectedItems { get; set; } = [];
        private Dictionary<string, EventCallback> ScreenDialogActions { get; set; } = [];
        public MyComboFilters ComboFilters { get; private set; } = new();
        public List<MyNavbarsLefts> NavbarContent { get; } = [];
        /// <summary>
        /// Validation messages kept for open edit dialogs, one entry per entity and property.
        /// ShowValidationMessage adds and merges them; RemoveValidationMessages removes them.
        /// </summary>
        readonly List<MyValidationMessage> _ValidationMessages = [];
        /// <summary>
        /// For each entity name, the property names whose validation is marked as shown; maintained
        /// by SetValidationShown.
        /// </summary>
        public Dictionary<string, List<string>> ValidationConfirmed = [];
        /// <summary>
        /// True from ShowMessageBoxExe until MessageBoxResult is assigned.
        /// </summary>
        public bool MessageBoxIsOpen => ShowingMessage != null;
        public MyMenu ScreenMenu { get; private set; } = new();
        private bool m_LoginToMSAccount;
        private bool m_LogoutFromMSAccount;
        /// <summary>
        /// Text of the message box on screen, used to stack a further message into the same box.
        /// </summary>
        private string? ShowingMessage { get; set; }
        private MyMessagebox.MessageBoxResults _MessageBoxResult;
        /// <summary>
        /// Assigning any value, none included, clears ShowingMessage, so the next message opens a
        /// fresh box. ShowMessageBoxWithResult waits for a value other than none.
        /// </summary>
        public MyMessagebox.MessageBoxResults MessageBoxResult
        {
            get { return _MessageBoxResult; }
            set
            {
                _MessageBoxResult = value;
                ShowingMessage = null;
            }
        }
        /// <summary>
        /// Routes an exception to a display. Validation exceptions go to ShowValidationMessage, and
        /// a MyException shows its message unencoded, so HTML such as the lists from
        /// ShowTaskResults renders. Any other exception shows its encoded message with a small-font
        /// stack trace and, unless NotSave is set, is passed to the localizer's AddException with
        /// the page URI. Being async void, it returns at once; the box appears after the 10 ms
        /// pause that follows hiding the progress bar.
        /// </summary>
        public async void ShowError(Exception ex, bool NotSave = false)
        {
            HideProgressbar();
            await Task.Delay(10);
            if (ex is MyValidationException)
            {
                var mv = (MyValidationException)ex;
                await ShowValidationMessage(mv.EntityName, mv.ValidationErrors, mv.EntityString);
            }
            else if (ex is MyException)
                ShowMessageBoxExe(Locate("Chyba"), ex.Message, MyMessagebox.MessageBoxButtons.ok);
            else
            {
                string sb = System.Net.WebUtility.HtmlEncode(ex.Message) + Environment.NewLine + Environment.NewLine + "<font size=\"1\">" + System.Net.WebUtility.HtmlEncode(ex.StackTrace) + "</font>";
                ShowMessageBoxExe(Locate("Chyba"), sb, MyMessagebox.MessageBoxButtons.ok);
                if (!NotSave)
                    MyAppData.Instance.Localizator.AddException(PageUri, ex);
            }
        }
        /// <summary>
        /// An empty title becomes "Error" and an empty message a placeholder. If a box is already
        /// showing, the new text is appended below the old one after two line breaks instead of
        /// opening a second box. Newlines become &lt;br&gt; for the HTML box, and the result is
        /// reset to none before OnShowMessageBox fires.
        /// </summary>
        private void ShowMessageBoxExe(string Title, string Message, MyMessagebox.MessageBoxButtons Buttons, bool close = false)
        {
            HideProgressbar();
            if (string.IsNullOrEmpty(Title)) Title = "Error";
            if (string.IsNullOrEmpty(Message)) Message = "[message is missing]";
            if (ShowingMessage != null)
                Message = ShowingMessage + "<br><br>" + Message;
            MessageboxEventArgs me = new()
            {
                Buttons = Buttons,
                Message = Message.Replace(Environment.NewLine, "<br>"),
                Title = Title,
                ShowClose = close
            };
            MessageBoxResult = MyMessagebox.MessageBoxResults.none;
            OnShowMessageBox?.Invoke(this, me);
            ShowingMessage = Message;
        }
        /// <summary>
        /// Polls every 100 ms until MessageBoxResult is something other than none, so it returns
        /// only after something assigns a result. Callers waiting on one stacked box all receive
        /// the same result.
        /// </summary>
        public async Task<MyMessagebox.MessageBoxResults> ShowMessageBoxWithResult(string Title, string Message, MyMessagebox.MessageBoxButtons Buttons, bool close = false)
        {
            ShowMessageBoxExe(Title, Message, Buttons, close);
            while (MessageBoxResult == MyMessagebox.MessageBoxResults.none)
                await Task.Delay(100);
            return MessageBoxResult;
        }
        public void ShowMessageBox(string Title, string Message) => ShowMessageBoxExe(Title, Message, MyMessagebox.MessageBoxButtons.ok);
        public event EventHandler<MessageboxEventArgs>? OnShowMessageBox;
        public void ShowProgressbar(string caption)
        {
            ProgressbarEventArgs eventArgs = new()
            {
                Caption = caption
            };
            // Shows the bar with a caption key; HideProgressbar raises the matching hide event,
            // and calling it with no bar shown only raises that event.
            OnShowProgressbar?.Invoke(this, eventArgs);
        }
        public event EventHandler<ProgressbarEventArgs>? OnShowProgressbar;
        public void HideProgressbar() => OnHideProgressbar?.Invoke(this, new());
        public event EventHandler? OnHideProgressbar;
        /// <summary>
        /// OpenAdd and OpenAddAsync wrap a synchronous or asynchronous factory into an
        /// EventCallback bound to sender, as Blazor does for component callbacks. The factory is
        /// expected to fill MyQuickAddItem.NewItem.
        /// </summary>
        public async Task<MyEditDialog.CloseArgs> OpenAdd(object sender, Action<MyQuickAddItem> createNewTask, string DialogName, object[]? ParamsArray = null, string? DialogTitle = null)
        {
            var x = EventCallback.Factory.Create(sender, createNewTask);
            return await OpenAddExe(x, DialogName, ParamsArray, DialogTitle);
        }
        public async Task<MyEditDialog.CloseArgs> OpenAddAsync(object sender, Func<MyQuickAddItem, Task> createNewTask, string DialogName, object[]? ParamsArray = null, string? DialogTitle = null)
        {
            var x = EventCallback.Factory.Create(sender, createNewTask);
            return await OpenAddExe(x, DialogName, ParamsArray, DialogTitle);
        }
        /// <summary>
        /// The factory runs once with a fresh MyQuickAddItem, and its NewItem becomes the item to
        /// edit. The same callback is passed on to the dialog. With no delegate or no NewItem,
        /// OpenEditExe reports "Item to edit is missing" through ShowError and an empty CloseArgs
        /// is returned.
        /// </summary>
        private async Task<MyEditDialog.CloseArgs> OpenAddExe(EventCallback<MyQuickAddItem> newCallBack, string DialogName, object[]? ParamsArray = null, string? DialogTitle = null)
        {
            try
            {
                object? newItem = null;
                if (newCallBack.HasDelegate)
                {
                    MyQuickAddItem nwqi = new();
                    await newCallBack.InvokeAsync(nwqi);
                    newItem = nwqi.NewItem;
                }
                return await OpenEditExe(newItem, DialogName, DialogTitle, ParamsArray, false, newCallBack);
            }
            catch (Exception ex)
            {
                ShowError(ex);
                return new();
            }
        }
        public async Task<MyEditDialog.CloseArgs> OpenEdit(object selectedItem, string DialogName, string? DialogTitle = null, object[]? ParamsArray = null, bool ReadOnly = false)
        {
            return await OpenEditExe(selectedItem, DialogName, DialogTitle, ParamsArray, ReadOnly);
        }
        /// <summary>
        /// Opens the named edit dialog and polls every 10 ms until it closes. The title is
        /// DialogTitle or the localized type name: a new BlobFile keeps the plain caption, other
        /// new items get the localized "Add" and " - " in front, and existing items get ": " plus
        /// the first 50 characters of Summary. When the dialog closes asking for the next entity
        /// and the item was not new, the first grid of the item's type moves its selection
        /// (NextEntityUp gives the direction) and the dialog reopens on that item.
        /// </summary>
        private async Task<MyEditDialog.CloseArgs> OpenEditExe(object? selectedItem, string DialogName, string? DialogTitle = null, object[]? ParamsArray = null, bool ReadOnly = false, EventCallback<MyQuickAddItem> newCallBack = default)
        {
            try
            {
                if (selectedItem == null)
                    throw new Exception("Item to edit is missing");
                var at = GetEditDialog(DialogName);
                string cap = DialogTitle ?? Locate(selectedItem.GetType().Name);

                do
                {
                    var e = (ApiDataBase)selectedItem;
                    var isBlobFile = selectedItem.GetType().Name == "BlobFile";
                    bool wasnew = false;
                    if (e.IsNew)
                    {
                        wasnew = true;
                        if (isBlobFile)
                            DialogTitle = cap;
                        else
                            DialogTitle = Locate("Add") + " - " + cap;
                    }
                    else
                        DialogTitle = cap + ": " + GlobalFunctions.StringLeft(e.Summary, 50);
                    await at.ShowDialog(DialogTitle, selectedItem, ParamsArray, ReadOnly, newCallBack);
                    while (at.IsOpen)
                        await Task.Delay(10);
                    // The walk stops when no next entity was requested, after adding a new item,
                    // or when no grid or selection is there to move to.
                    if (!at.NextEntity) break;
                    if (wasnew) break;
                    var ts1 = GetGrids(selectedItem)!.FirstOrDefault();
                    if (ts1 == null) break;
                    await ts1.ChangeSelectedItem(at.NextEntityUp);
                    if (ts1.SelectedItem == null) break;
                    var x1 = (ApiDataBase)selectedItem;
                    var x2 = (ApiDataBase)ts1.SelectedItem;
                    // The selection did not move to another item, so the loop ends instead of
                    // reopening the same item.
                    if (x1.Id == x2.Id) break;
                    selectedItem = ts1.SelectedItem;
                } while (true);
                // Describes only the last pass of the loop, and hands back the dialog itself for
                // callers that need more.
                return new()
                {
                    ParamsArray = at.CloseParamArray,
                    Success = at.ChangesCommited,
                    HasBeenDeleted = at.HasBeenDeleted,
                    EditDialog = at
                };
            }
            catch (Exception ex)
            {
                ShowError(ex);
                return new();
            }
        }
        /// <summary>
        /// Wraps the single item into SubmitAllChanges and returns the server's version of it.
        /// </summary>
        public async Task<T?> SubmitChanges<T>(T EditedItem, string Caption = "Ukladani")
        {
            if (EditedItem == null)
                throw new ArgumentNullException(nameof(EditedItem));
            List<T> lst = [EditedItem];
            return (await SubmitAllChanges(lst, Caption)).FirstOrDefault();
        }
        /// <summary>
        /// Clears validation messages for T's type name, then posts the items one at a time in list
        /// order. Each server reply is copied onto the caller's item with SyncEntity and also
        /// collected into the returned list. After all posts, every grid of that type receives the
        /// edited items. A failing post ends the method with its exception, and items posted before
        /// it are not rolled back here. A null Caption shows no bar.
        /// </summary>
        public async Task<IEnumerable<T>> SubmitAllChanges<T>(List<T> EditedItems, string? Caption = "Ukladani")
        {
            ArgumentNullException.ThrowIfNull(EditedItems, nameof(EditedItems));
            if (EditedItems.Count == 0)
                throw new Exception("No items to add");
            if (Caption != null)
                ShowProgressbar(Caption);

            RemoveValidationMessages(typeof(T).Name);
            List<T> lst = [];
            foreach (var EditedItem in EditedItems)
            {
                var c = await ApiDataSource.PostDataAsync<T>(EditedItem);
                SyncEntity(c, EditedItem);
                lst.Add(c);
            }

            ApplyAllChanges(EditedItems);
            if (Caption != null)
                HideProgressbar();
            return lst;
        }
        /// <summary>
        /// Passes the items to every grid registered under T's type name. T is the static type, so
        /// a List&lt;object&gt; would reach grids registered as "Object".
        /// </summary>
        public void ApplyAllChanges<T>(List<T> EditedItems)
        {
            ArgumentNullException.ThrowIfNull(EditedItems, nameof(EditedItems));
            if (EditedItems.Count == 0)
                return;
            Type MyType = typeof(T);
            foreach (var gr in GetGridExe(MyType.Name))
            {
                gr.AddItems(EditedItems);
            }
        }
        /// <summary>
        /// Copies every public property that has a setter and no index parameters from Source to
        /// Target, skipping names in NotProperties. Properties are read from Source's runtime type,
        /// so Target must be of that type or derive from it, or reflection throws when setting a
        /// value. Values are assigned as they are, so reference-type properties end up pointing to
        /// the same objects.
        /// </summary>
        public static void SyncEntity<T>(T? Source, T? Target, List<string>? NotProperties = null)
        {
            if (Source == null) return;
            if (Target == null) return;
            Type t = Source.GetType();
            PropertyInfo[] propertySource = t.GetProperties();
            foreach (PropertyInfo satt in propertySource)
            {
                var pe = t.GetProperty(satt.Name, satt.PropertyType);
                if (!(pe is null))
                    if (pe.GetSetMethod() != null)
                        if (satt.GetIndexParameters().Length == 0)
                            if (pe.GetIndexParameters().Length == 0)
                            {
                                if (NotProperties?.Contains(satt.Name) == true)
                                    continue;
                                object? satvalue = pe.GetValue(Source, null);
                                pe.SetValue(Target, satvalue, null);
                            }
            }
        }
        /// <summary>
        /// With Confirmation, the item's Summary is shown in a yes/no box titled with the key
        /// "OdstranitPolozku", and any answer but yes returns false. Items that are not ApiDataBase
        /// skip the question.
        /// </summary>
        public async Task<bool> DeleteEntity(object? ItemToDelete, bool Confirmation = false)
        {
            if (ItemToDelete == null)
                throw new ArgumentNullException(nameof(ItemToDelete));
            var c = ItemToDelete as ApiDataBase;
            if (Confirmation && c != null)
            {
                var tmr = await ShowMessageBoxWithResult("OdstranitPolozku", c.Summary, MyMessagebox.MessageBoxButtons.yesno);
                if (tmr != MyMessagebox.MessageBoxResults.yes)
                    return false;
            }
            List<object> lt = [ItemToDelete];
            return await DeleteEntities(lt);
        }
        /// <summary>
        /// Deletes on the server one at a time, reading Id by reflection. An item whose Id is "new"
        /// makes no server call and counts as removed. The removed ids are taken out of every grid
        /// of the first item's type, so the list should be non-empty and of one type. Returns true
        /// only when every item was removed.
        /// </summary>
        public async Task<bool> DeleteEntities(List<object> ItemsToDelete)
        {
            if (ItemsToDelete == null)
                throw new ArgumentNullException(nameof(ItemsToDelete));
            ShowProgressbar("Odstranovani");
            List<string> lst = [];
            foreach (var et in ItemsToDelete)
            {
                Type ti = et.GetType();
                var id = ti.GetProperty("Id")!.GetValue(et)!.ToString();
                if (id != "new")
                {
                    var tmr = await ApiDataSource.DeleteDataAsync(id!, ti.Name);
                    if (tmr)
                        lst.Add(id!);
                }
                else
                    lst.Add(id);
            }
            foreach (var gr in GetGrids(ItemsToDelete.First())!)
                gr.RemoveItems(lst);
            HideProgressbar();
            if (lst.Count == ItemsToDelete.Count)
                return true;
            return false;
        }
        /// <summary>
        /// Finds the edit dialog by the runtime class name of the component passed and lets it
        /// decide. A lookup failure is shown and treated as no change.
        /// </summary>
        public bool ValueHasChanged(object? EditDialog, bool SuppressChangeEvent = false, object? NewOriginalValue = null)
        {
            try
            {
                var j = GetEditDialog(EditDialog);
                return j.ValueHasChanged(SuppressChangeEvent, NewOriginalValue);
            }
            catch (Exception ex)
            {
                ShowError(ex);
                return false;
            }
        }
        /// <summary>
        /// Edit dialogs are matched by Name against the class name of the object passed, so a
        /// component must register under its own class name.
        /// </summary>
        private MyEditDialog GetEditDialog(object? EditDialog)
        {
            if (EditDialog == null)
                throw new Exception("Edit dialog is missing");
            string nm = EditDialog.GetType().Name;
            return m_EditDialogs.Where(e => e.Name == nm).FirstOrDefault() ?? throw new Exception("Dialog not found: " + nm);
        }
        public async Task RefreshDialog(object EditDialog)
        {
            try
            {
                var at = GetEditDialog(EditDialog);
                await at.Refresh();
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }
        /// <summary>
        /// Deserializes the combo's selected-item JSON into T; null params or no selection give
        /// null.
        /// </summary>
        public static T? GCS<T>(ParamsHelper? param) where T : ApiDataBase
        {
            if (param == null)
                return null;
            if (param.ComboSelectedString == null)
                return null;
            return JsonConvert.DeserializeObject<T>(param.ComboSelectedString);
        }
        /// <summary>
        /// Raises OnLogOut; signing out is left to its handlers.
        /// </summary>
        public void Logout() => OnLogOut?.Invoke(this, new());
        public event EventHandler? OnLogOut;
        /// <summary>
        /// When there is no access token, one is obtained and the API is authorized. Failures are
        /// swallowed and return null, and so does a sign-in that has expired (the caller then
        /// goes to connect).
        /// </summary>
        public async Task<Login.UserToken?> GetToken()
        {
            var at = Login.ValidTokens.GetToken(AuthState);
            if (at?.AccessToken == null)
            {
                try
                {
                    if (await Login.ValidTokens.ObtainToken(AuthState, Jsh.JSRuntime) == null)
                        return null;
                    // Authorization runs only after a token was obtained, and the token is then
                    // read again from Login so the caller gets the stored one.
                    await Login.ValidTokens.APIAuthorization();
                    return Login.ValidTokens.GetToken(AuthState);

                }
                catch (Exception)
                { }
                return null;
            }
            return at;
        }
        /// <summary>
        /// Null for a null item; otherwise the grids registered under the item's runtime type name.
        /// </summary>
        public IEnumerable<MyGrid>? GetGrids(object? item)
        {
            if (item == null)
                return null;
            var lt = item.GetType().Name;
            return GetGridExe(lt);
        }
        /// <summary>
        /// Reads the public Id property by reflection and converts it to a string; an item with no
        /// Id property throws.
        /// </summary>
        public static string GetItemId(object? item)
        {
            if (item == null)
                throw new ArgumentNullException(nameof(item));
            return Convert.ToString(item.GetType().GetProperty("Id")!.GetValue(item))!;
        }
        #region Multi select
        /// <summary>
        /// Ids in the order they were added for one type name; empty when nothing is selected.
        /// </summary>
        public IEnumerable<string> GetSelectedIds(string dataTypeName)
        {
            List<string> lst = [];
            if (SelectedItems.TryGetValue(dataTypeName, out Dictionary<string, object>? value))
                foreach (var item in value)
                    lst.Add(item.Key);
            return lst;
        }
        /// <summary>
        /// Casts each stored item to T and returns a new list, so callers can change the result
        /// without touching the selection.
        /// </summary>
        public IEnumerable<T> GetSelected<T>()
        {
            var lt = typeof(T).Name;
            List<T> lst = [];
            if (SelectedItems.TryGetValue(lt, out Dictionary<string, object>? value))
            {
                foreach (var item in value)
                    lst.Add((T)item.Value);
                return new List<T>(lst);
            }
            return lst;
        }
        /// <summary>
        /// Replaces the whole selection for T's type name and redraws its grids. Null leaves the
        /// selection unchanged, and an empty list clears it. Two items with the same Id make
        /// Dictionary.Add throw before anything is replaced.
        /// </summary>
        public void SetSelected<T>(List<T>? toSelect)
        {
            if (toSelect == null) return;
            Dictionary<string, object> dc = [];
            foreach (var item in toSelect)
            {
                string id = GetItemId(item);
                dc.Add(id, item);
            }
            var key = typeof(T).Name;
            SelectedItems.Remove(key);
            SelectedItems.Add(key, dc);
            foreach (var item in GetGridExe(key))
                item.Render();
        }
        /// <summary>
        /// The grid may register after this call, so it retries every 500 ms and throws after 10
        /// tries, about 5 seconds. Because the method is async void, that exception does not reach
        /// the caller. Each grid found gets SelectFirst with the optional id.
        /// </summary>
        public async void SelectFirst<T>(string? id = null)
        {
            string dtn = typeof(T).Name;
            int tci = 0;
            var gl = GetGridExe(dtn);
            while (!gl.Any())
            {
                await Task.Delay(500);
                gl = GetGridExe(dtn);
                tci++;
                if (tci == 10)
                    throw new Exception("Grid was not found: " + dtn);
            }
            foreach (var item in gl)
                item.SelectFirst(id);
        }
        /// <summary>
        /// Drops the item from its type's multi-selection. Unless onlyMulti is set, it also
        /// unselects each grid whose single selected item has the same Id.
        /// </summary>
        public async void RemoveSelected(object? item, bool onlyMulti = false)
        {
            if (item == null)
                return;
            var dtn = item.GetType().Name;
            if (SelectedItems.TryGetValue(dtn, out Dictionary<string, object>? value))
            {
                Dictionary<string, object> di = value;
                string id = GetItemId(item);
                if (di.ContainsKey(id))
                    _ = SelectedItems[dtn].Remove(id);
            }
            if (onlyMulti)
                return;
            var gl = GetGridExe(dtn);
            foreach (var item2 in gl)
                if (item2.SelectedItem != null)
                    if (GetItemId(item) == GetItemId(item2.SelectedItem))
                        await item2.UnSelect();
        }
        /// <summary>
        /// Clears both kinds of selection for T: the multi-selection set and each grid's single
        /// selection.
        /// </summary>
        public async Task RemoveAllSelected<T>()
        {
            var dtn = typeof(T).Name;
            SelectedItems.Remove(dtn);
            var gl = GetGridExe(dtn);
            foreach (var item in gl)
                if (item.SelectedItem != null)
                    await item.UnSelect();
        }
        public event EventHandler<MultiSelectEventArgs>? OnMultiselectAdded;
        /// <summary>
        /// Creates the set for the type on first use. OnMultiselectAdded fires only for an id not
        /// yet present, so adding the same item twice raises it once.
        /// </summary>
        public void AddSelected(object? item)
        {
            if (item == null)
                return;
            var dtn = item.GetType().Name;
            if (!SelectedItems.ContainsKey(dtn))
                SelectedItems.Add(dtn, []);
            var di = SelectedItems[dtn];
            string id = GetItemId(item);
            if (!di.ContainsKey(id))
            {
                SelectedItems[dtn].Add(id, item);
                OnMultiselectAdded?.Invoke(this, new MultiSelectEventArgs() { Item = item });
            }
        }
        /// <summary>
        /// Matches by runtime type name and Id, so a different instance with the same Id counts as
        /// selected.
        /// </summary>
        public bool IsSelected(object? item)
        {
            if (item == null)
                return false;
            var dtn = item.GetType().Name;
            if (!SelectedItems.ContainsKey(dtn))
                return false;
            string id = GetItemId(item);
            return SelectedItems[dtn].ContainsKey(id);
        }
        public bool HasSelected(string dataTypeName)
        {
            if (dataTypeName == null)
                return false;
            if (!SelectedItems.ContainsKey(dataTypeName))
                return false;
            return SelectedItems[dataTypeName].Any();
        }
        #endregion
        public event EventHandler? OnScreenRender;
        public event EventHandler? OnDialogScroll;
        /// <summary>
        /// The dialog itself is passed as the event sender, not this instance.
        /// </summary>
        public void DialogScroll(MyDialog sender) => OnDialogScroll?.Invoke(sender, new EventArgs());
        public event EventHandler? OnPermissionLoaded;
        /// <summary>
        /// Dialog components register through AddDialog; lookups by name or dialog id only find
        /// registered ones.
        /// </summary>
        private readonly List<MyScreenDialog> m_ScreenDialogs = [];
        private readonly List<MyEditDialog> m_EditDialogs = [];
        /// <summary>
        /// No duplicate check is made: registering twice adds the dialog twice, and RemoveDialog
        /// takes out one occurrence.
        /// </summary>
        public void AddDialog(object? item)
        {
            if (item != null)
            {
                if (item is MyScreenDialog)
                    m_ScreenDialogs.Add((MyScreenDialog)item);
                if (item is MyEditDialog)
                    m_EditDialogs.Add((MyEditDialog)item);
            }
        }
        public void RemoveDialog(object? item)
        {
            if (item != null)
            {
                if (item is MyScreenDialog)
                    m_ScreenDialogs.Remove((MyScreenDialog)item);
                if (item is MyEditDialog)
                    m_EditDialogs.Remove((MyEditDialog)item);
            }
        }
        /// <summary>
        /// Edit dialogs come before screen dialogs, which decides what GetActiveDialog returns when
        /// more than one is active.
        /// </summary>
        private List<IMyDialog> Dialogs
        {
            get
            {
                List<IMyDialog> lst = [.. m_EditDialogs.Select(e => (IMyDialog)e).ToList()];
                lst.AddRange(m_ScreenDialogs.Select(e => (IMyDialog)e).ToList());
                return lst;
            }
        }
        /// <summary>
        /// Throws for an empty name and for a name no registered edit dialog has.
        /// </summary>
        private MyEditDialog GetEditDialog(string name)
        {
            if (name.IsNullString())
                throw new ArgumentNullException(nameof(name));
            var dlg = m_EditDialogs.Where(e => e.Name == name).FirstOrDefault();
            if (dlg == null)
                throw new Exception("Dialog name is invalid: " + name);
            return dlg;
        }
        public MyScreenDialog GetScreenDialog(string name)
        {
            if (name.IsNullString())
                throw new ArgumentNullException(nameof(name));
            var dlg = m_ScreenDialogs.Where(e => e.Name == name).FirstOrDefault();
            if (dlg == null)
                throw new Exception("Dialog name is invalid: " + name);
            return dlg;
        }
        /// <summary>
        /// Returns the internal list itself, not a snapshot.
        /// </summary>
        public IEnumerable<MyScreenDialog> GetScreenDialogs()
        {
            return m_ScreenDialogs;
        }
        public MyScreenDialog GetScreenDialogById(string? dialogId)
        {
            return m_ScreenDialogs.Where(e => e.Dialog?.MyDialogId == dialogId).FirstOrDefault() ?? throw new Exception("Dialog ID is invalid");
        }
        /// <summary>
        /// Screen dialogs are searched before edit dialogs. A null dialogId matches a dialog whose
        /// Dialog, or its MyDialogId, is null.
        /// </summary>
        public bool TryGetDialog(string? dialogId, out IMyDialog? d)
        {
            d = m_ScreenDialogs.Where(e => e.Dialog?.MyDialogId == dialogId).Select(e => (IMyDialog)e).FirstOrDefault();
            d ??= m_EditDialogs.Where(e => e.Dialog?.MyDialogId == dialogId).Select(e => (IMyDialog)e).FirstOrDefault();
            if (d == null)
                return false;
            return true;
        }
        /// <summary>
        /// Opening is applied at once, closing only after 500 ms; an unknown id is ignored.
        /// </summary>
        public async void SetComboDialog(string? dialogId, bool IsOpen)
        {
            if (!IsOpen)
                await Task.Delay(500);
            if (TryGetDialog(dialogId, out var x))
                x!.ComboIsOpen = IsOpen;
        }
        public IMyDialog GetDialog(string? dialogId)
        {
            if (TryGetDialog(dialogId, out var x))
                return x!;
            throw new Exception("Dialog ID is invalid");
        }
        public MyEditDialog GetEditableDialogById(string? dialogId)
        {
            return m_EditDialogs.Where(e => e.Dialog?.MyDialogId == dialogId).FirstOrDefault() ?? throw new Exception("Dialog ID is invalid");
        }
        /// <summary>
        /// Makes one dialog active and all others inactive. With no dialog given, the one with the
        /// largest ShowTimeTicks is chosen; when none has ticks, every dialog ends up inactive. A
        /// dialog whose Dialog is null is never made active. The active one gets z-index 1051 and
        /// the others 1050.
        /// </summary>
        public void SetActiveDialog(IMyDialog? dialog)
        {
            dialog ??= Dialogs.Where(e => e.ShowTimeTicks != null).OrderByDescending(e => e.ShowTimeTicks).FirstOrDefault();
            foreach (IMyDialog d in Dialogs)
            {
                var was = (d.IsActive, d.Zindex);
                bool shwsme = false;
                if (dialog != null && d.Dialog != null)
                    if (dialog.Dialog?.MyDialogId == d.Dialog?.MyDialogId)
                    {
                        d.IsActive = true;
                        d.Zindex = 1051;
                    }
                    else
                        shwsme = true;
                else
                    shwsme = true;
                if (shwsme)
                {
                    d.IsActive = false;
                    d.Zindex = 1050;
                }
                // The screen's render reaches no dialog drawn by a component without parameters (a
                // named dialog, one held by another dialog): each changed dialog renders itself.
                if (was != (d.IsActive, d.Zindex))
                    d.Render();
            }
            // Checks the result: when the dialog GetActiveDialog now returns has a different Name
            // from the chosen one, an error box shows both names.
            var em = GetActiveDialog();
            if (dialog?.Name != em?.Name)
                ShowMessageBox("Error", em?.Name + " X " + dialog?.Name);
            ScreenRender();
        }
        /// <summary>
        /// Same as OpenDialog, but the dialog receives a callback bound to sender that it can
        /// invoke with an object array.
        /// </summary>
        public async Task<MyScreenDialog> OpenDialogWithAction(object sender, Func<object[], Task> dialogTask, string DialogName, string DialogTitle, object[] ParamsArray)
        {
            var check = EventCallback.Factory.Create(sender, dialogTask);
            return await OpenDialogExe(check, DialogName, DialogTitle, ParamsArray);
        }
        public async Task<bool> OpenSubmission(int Id)
        {
            List<int> vals = [Id];
            return await OpenSubmissions(vals.ToArray());
        }
        /// <summary>
        /// Opens "PodaniDialog" with a PodaniCreator holding the ids. The dialog's first close
        /// argument is read as a bool, so the dialog must close with one.
        /// </summary>
        public async Task<bool> OpenSubmissions(int[] Ids)
        {
            PodaniCreator crtr = new()
            {
                ExistPodani = Ids
            };
            var k = await OpenDialog("PodaniDialog", [crtr]);
            return (bool)k.CloseArgs?[0]!;
        }
        /// <summary>
        /// Localizes the title unless DisableTitleLocate is set, and falls back to "Dialog" when it
        /// is empty. The dialog is then shown and polled every 300 ms until it closes, and returned
        /// so the caller can read Result and CloseArgs.
        /// </summary>
        private async Task<MyScreenDialog> OpenDialogExe(EventCallback<object[]> dialogAction, string DialogName, string DialogTitle, object[] ParamsArray, bool DisableTitleLocate = false)
        {
            var at = GetScreenDialog(DialogName);
            string? cap = DialogTitle;
            if (!DisableTitleLocate) cap = Locate(DialogTitle);
            if (cap.IsNullString())
                cap = "Dialog";
            await at.ShowDialog(cap, ParamsArray, dialogAction);
            while (at.IsOpen)
            {
                await Task.Delay(300);
            }
            return at;
        }
        /// <summary>
        /// No title is given, and a null title localizes to null, so dialogs opened this way are
        /// titled "Dialog".
        /// </summary>
        public async Task<MyScreenDialog> OpenDialog(string DialogName, params object[]? ParamArray) => await OpenDialogExe(default, DialogName, null, ParamArray);
        public async Task<MyScreenDialog> OpenDialog(string DialogName, string DialogTitle, object[]? ParamArray, bool DisableTitleLocate = false)
            => await OpenDialogExe(default, DialogName, DialogTitle, ParamArray, DisableTitleLocate);
        /// <summary>
        /// Finds the screen dialog by the runtime class name of the component passed. Result and
        /// CloseArgs are set before HideDialog, so they are in place when the waiting OpenDialogExe
        /// loop returns the dialog.
        /// </summary>
        public void CloseDialog(object? Dialog, MyScreenDialog.DiagResult Result = MyScreenDialog.DiagResult.none, params object[]? CloseArgs)
        {
            try
            {
                if (Dialog == null)
                    throw new Exception("Dialog to close is missing");
                var nm = Dialog.GetType().Name;
                MyScreenDialog at = GetScreenDialog(nm);
                at.Result = Result;
                at.CloseArgs = CloseArgs;
                at.HideDialog();
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }
        public bool HasActiveDialog()
        {
            return GetActiveDialog() != null;
        }
        public IEnumerable<MyValidationMessage> ValidationMessages => _ValidationMessages;
        /// <summary>
        /// Removes the entity's messages for one property, or for all its properties when PropName
        /// is null; a null entity name does nothing.
        /// </summary>
        public void RemoveValidationMessages(string EntityName, string? PropName = null)
        {
            if (EntityName != null)
            {
                var tv1 = _ValidationMessages.Where(e => e.PropertyName == PropName || PropName == null).Where(e => e.EntityName == EntityName).ToList();
                foreach (var tm in tv1)
                    _ValidationMessages.Remove(tm);
            }
        }
        public const string ValidationSummaryHeader = "ValidationSummary";
        /// <summary>
        /// Rebuilds one entity's confirmed list. With PropName null, every property that currently
        /// has messages is marked when Value is true and unmarked when it is false; otherwise only
        /// that property is. The entry is removed and added again, so afterwards it always exists,
        /// possibly empty.
        /// </summary>
        public void SetValidationShown(string EntityName, string PropName, bool Value)
        {
            if (EntityName != null)
            {
                List<string>? lst = [];
                if (ValidationConfirmed.TryGetValue(EntityName, out List<string>? value))
                {
                    lst = value;
                    ValidationConfirmed.Remove(EntityName);
                }
                List<string> propNames = _ValidationMessages.Where(e => e.EntityName == EntityName).GroupBy(e => e.PropertyName).Select(k => k.Key).ToList();
                if (PropName != null)
                    propNames = [PropName];
                foreach (var item in propNames)
                {
                    bool ext = lst.Where(e => e == item).Any();
                    if (Value)
                    {
                        if (!ext)
                            lst.Add(item);
                    }
                    else
                    {
                        if (ext)
                            lst.Remove(item);
                    }
                }
                ValidationConfirmed.Add(EntityName, lst);
            }
        }
        /// <summary>
        /// Sends an entity's stored messages through the full ShowValidationMessage flow again.
        /// </summary>
        public async void ShowValidationMessage(string? entityName)
        {
            if (entityName != null)
            {
                var item2 = _ValidationMessages.Where(e => e.EntityName == entityName).ToDictionary(x => x.PropertyName, x => x.Errors);
                await ShowValidationMessage(entityName, item2);
            }
        }
        /// <summary>
        /// Adds one error for a property of the edit dialog's entity, using "dialog" when no
        /// property is named. Waits up to 30 polls of 100 ms, about 3 seconds, for the dialog to
        /// open, and carries on after that anyway. A warning is marked by prefixing its text with
        /// "WRN|".
        /// </summary>
        public async void AddValidationError(object? EditDialog, string? PropertyName, string? Message, bool IsWarning = false)
        {
            try
            {
                if (Message.IsNullString())
                    throw new ArgumentNullException(nameof(Message));
                if (PropertyName.IsNullString())
                    PropertyName = "dialog";
                var ed = GetEditDialog(EditDialog);
                int i = 0;
                bool timeout = false;
                while (!ed.IsOpen && !timeout)
                {
                    await Task.Delay(100);
                    i++;
                    if (i == 30)
                        timeout = true;
                }
                if (IsWarning)
                    Message = "WRN|" + Message;
                var val = new Dictionary<string, string[]>()
                {
                    { PropertyName, new List<string>() { Message }.ToArray() }
                };
                await ShowValidationMessage(ed.EntityName, val);
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }
        /// <summary>
        /// Handles a set of property keys with their texts. Keys containing "**" and the key "fin"
        /// are shown one by one in their own boxes, each waiting for OK before it is removed. The
        /// "all" key then appears in a warning box. What remains goes into one error box when no
        /// open editable dialog shows this entity; otherwise it is merged into _ValidationMessages.
        /// Finally the confirmations are reset and OnShowValidationMessage receives the entity's
        /// whole stored message set.
        /// </summary>
        public async Task ShowValidationMessage(string entityName, Dictionary<string, string[]>? Messages, string? entityString = null)
        {
            if (entityName == null)
                throw new ArgumentNullException(nameof(entityName));
            if (Messages != null && Messages.Any())
            {
                foreach (var item in new List<string>(Messages.Keys))
                {
                    string text = "";
                    string? key = null;
                    // A key such as "**Saved**" gets a box titled with the localized "Saved";
                    // "fin" uses the key "Dokonceno" as its title.
                    if (item.Contains("**"))
                    {
                        text = item.Replace("**", "");
                        key = item;
                    }
                    else if (item == "fin")
                    {
                        text = "Dokonceno";
                        key = item;
                    }
                    else
                    {
                        key = null;
                        text = "";
                    }
                    if (key != null)
                    {
                        StringBuilder sb = new();
                        var err = BlazorFunctions.GetErrors(Messages[key]);
                        foreach (var item2 in err)
                            sb.AppendLine(System.Net.WebUtility.HtmlEncode(item2.Key));
                        await ShowMessageBoxWithResult(Locate(text), sb.ToString(), MyMessagebox.MessageBoxButtons.ok);
                        Messages.Remove(key);
                    }

                }
                // When only box keys were sent, the method ends here: no confirmations are reset
                // and no event is raised.
                if (!Messages.Any())
                    return;
                if (Messages.TryGetValue("all", out string[]? value))
                {
                    StringBuilder sb = new();
                    var err = BlazorFunctions.GetErrors(value);
                    foreach (var item2 in err)
                        sb.AppendLine(System.Net.WebUtility.HtmlEncode(item2.Key));
                    await ShowMessageBoxWithResult(Locate("Vystraha"), sb.ToString(), MyMessagebox.MessageBoxButtons.ok);
                    Messages.Remove("all");
                }
                if (Messages.Count == 0) return;
                // With no open editable dialog for the entity there is nowhere to show errors per
                // field, so they all go into one box and nothing is stored.
                if (!Dialogs.Where(e => e.IsEditable && e.IsOpen && e.EntityName == entityName).Any())
                {
                    StringBuilder sb = new();
                    sb.AppendLine(Locate("ChybaValidace") + " (" + Locate(entityName) + "):");
                    foreach (var valmes in Messages)
                    {
                        sb.AppendLine("Property: " + System.Net.WebUtility.HtmlEncode(Locate(valmes.Key)) + "<ul>");
                        foreach (var item in valmes.Value)
                            sb.AppendLine("<li>" + System.Net.WebUtility.HtmlEncode(item) + "</li>");
                        sb.AppendLine("</ul>");
                    }
                    await ShowMessageBoxWithResult(Locate("Chyba"), sb.ToString(), MyMessagebox.MessageBoxButtons.ok);
                }
                else
                    foreach (var valmes in Messages)
                    {
                        // Merging keeps earlier texts and appends only new ones: stored ["A"] and
                        // incoming ["A","B"] give ["A","B"].
                        var tres = _ValidationMessages.Where(e => e.EntityName == entityName).Where(e => e.PropertyName == valmes.Key).FirstOrDefault();
                        if (tres != null)
                        {
                            var lst = tres.Errors.ToList();
                            foreach (var err in valmes.Value)
                            {
                                if (!lst.Where(e => e == err).Any())
                                    lst.Add(err);
                            }
                            tres.Errors = lst.ToArray();
                        }
                        else
                            _ValidationMessages.Add(new MyValidationMessage()
                            {
                                EntityName = entityName,
                                PropertyName = valmes.Key,
                                Errors = valmes.Value
                            });
                    }
            }
            // A null Messages leaves nothing to reset here.
            foreach (var item in Messages?.Keys ?? Enumerable.Empty<string>())
            {
                SetValidationShown(entityName, item, false);
            }
            // The summary entry is added after the stored messages are collected, so it reads
            // "Show" when the entity has stored messages and "Clear" when none remain, as after
            // RemoveValidationMessages in SubmitAllChanges.
            var di = _ValidationMessages.Where(e => e.EntityName == entityName).ToDictionary(k => k.PropertyName, v => v.Errors);
            var tst = new string[] { "Clear" };
            if (di.Any())
                tst = ["Show"];
            di.Add(ValidationSummaryHeader, tst);
            ValidationMessageEventArgs vm = new()
            {
                EntityName = entityName,
                Messages = di,
                EntityString = entityString
            };
            OnShowValidationMessage?.Invoke(this, vm);
        }
        /// <summary>
        /// Replaces each error text with its localized form in place and lists the localized keys,
        /// comma-separated, in one error box. The validation event then fires for the query name;
        /// with null Messages, only the event fires.
        /// </summary>
        public void ShowExportValidation(string? QueryName, Dictionary<string, string[]>? Messages)
        {
            if (Messages != null)
            {
                foreach (var item in Messages)
                {
                    List<string> err = [];
                    foreach (var item2 in item.Value)
                    {
                        err.Add(Locate(item2));
                    }
                    Messages[item.Key] = err.ToArray();
                }

                string er = "";
                foreach (var item in Messages)
                {
                    if (er == "")
                        er = Locate(item.Key);
                    else
                        er = er + ", " + Locate(item.Key);
                }
                ShowMessageBox("Error", Locate("RequiredForExport") + ":" + Environment.NewLine + er);
            }
            ValidationMessageEventArgs vm = new()
            {
                EntityName = QueryName,
                Messages = Messages
            };
            OnShowValidationMessage?.Invoke(this, vm);
        }
        public event EventHandler<ValidationMessageEventArgs>? OnShowValidationMessage;
        /// <summary>
        /// Registered tab control ids. Duplicates are kept, and each removal takes out one
        /// occurrence.
        /// </summary>
        readonly List<string> _tabsControls = [];
        public void ChangeTabControl(string TabControl, bool add)
        {
            if (add)
                _tabsControls.Add(TabControl);
            else
                _tabsControls.Remove(TabControl);
        }
        public bool HasTabControls => _tabsControls.Any();
        readonly List<MyDetailBrowser> _detailBrowsers = [];
        /// <summary>
        /// Same bookkeeping for detail browsers; a null browser is ignored.
        /// </summary>
        public void ChangeDetailBrowsers(MyDetailBrowser? detailBrowser, bool add)
        {
            if (detailBrowser == null)
                return;
            if (add)
                _detailBrowsers.Add(detailBrowser);
            else
                _detailBrowsers.Remove(detailBrowser);
        }
        /// <summary>
        /// Considers detail browsers of the active dialog (or, with no active dialog, those with a
        /// null dialog id) that accept keys, and returns the first one the script reports as in
        /// view. Each check is one JS call.
        /// </summary>
        public async Task<MyDetailBrowser?> GetDetailBrowser()
        {
            var at = GetActiveDialog();
            List<MyDetailBrowser> dbs = _detailBrowsers.Where(e => e.MyDialogId == at?.Dialog?.MyDialogId && !e.KeysDisabled).ToList();
            List<string> viek = [];
            foreach (var item in dbs)
            {
                if (await Jsh.IsElementInView(item.Id))
                    viek.Add(item.Id);
            }
            return dbs.Where(e => viek.Contains(e.Id)).FirstOrDefault();
        }
        public bool KeyDownRun { get; set; }
        /// <summary>
        /// Clears KeyDownRun before raising OnKeydown, so the first handler that passes
        /// CheckDialogKeyDown claims this key press and later handlers find it taken.
        /// </summary>
        public void KeyDown(KeyboardEventArgs key)
        {
            KeyDownRun = false;
            OnKeydown?.Invoke(this, key);
        }
        public event EventHandler<KeyboardEventArgs>? OnKeydown;
        public void ElementKey(MyElementKeyEventArgs key) => OnElementKeydown?.Invoke(this, key);
        public event EventHandler<MyElementKeyEventArgs>? OnElementKeydown;
        public void ComboFilterClose() => OnComboFilterClose?.Invoke(this, new());
        public event EventHandler? OnComboFilterClose;
        /// <summary>
        /// When the script finds no next input after the element, focus goes to the save button of
        /// the edit dialog with that id, if one is registered.
        /// </summary>
        public async Task FocusNextInput(string elementId, string? dialogId)
        {
            bool tm = await Jsh.FocusNextInput(elementId);
            if (!tm)
            {
                var at = m_EditDialogs.Where(e => e.Dialog?.MyDialogId == dialogId).FirstOrDefault();
                if (at != null)
                    await at.FocusSaveButton();
            }
        }
        /// <summary>
        /// Decides whether grid gridId should take keyboard keys, among the dialog's grids that are
        /// in view; with gridId null it only asks whether any grid qualifies. If one grid is
        /// already marked, only that grid qualifies. If several are marked, all but the first are
        /// unmarked. If none is marked, the first grid with a selected item is chosen, otherwise
        /// the first grid (toSelect false) or the first grid with data (toSelect true), and it is
        /// marked when it is gridId.
        /// </summary>
        public async Task<bool> CheckGridKeyDown(string? myDialogId, string? gridId = null, bool toSelect = false)
        {
            var _gridInView = await GetGridsForKeys(myDialogId);
            var gsp = _gridInView.Where(e => e.Value.IsSelectedForKeys).ToList();
            if (gridId == null && gsp.Count > 0)
                return true;
            if (gsp.Count == 1)
            {
                if (gridId == gsp.First().Key)
                    return true;
            }
            else
            {
                if (gsp.Count > 1)
                {
                    foreach (var item in gsp)
                    {
                        item.Value.IsSelectedForKeys = false;
                    }
                    gsp.First().Value.IsSelectedForKeys = true;
                    if (gridId == gsp.First().Key)
                        return true;
                }
                else
                {
                    var var5 = _gridInView.Select(e => e.Value);
                    var ar5 = var5.Where(e => e.SelectedItem != null).ToList().FirstOrDefault();
                    if (toSelect == false)
                    {
                        ar5 ??= var5.Select(e => e).ToList().FirstOrDefault();
                        if (gridId == null)
                            return ar5 != null;
                        else
                            if (ar5?.GridId == gridId)
                        {
                            ar5.IsSelectedForKeys = true;
                            return true;
                        }
                    }
                    else
                    {
                        ar5 ??= var5.Where(e => e.DataCount() > 0).ToList().FirstOrDefault();
                        if (gridId == null)
                            return ar5 != null;
                        else
                            if (ar5?.GridId == gridId)
                        {
                            ar5.IsSelectedForKeys = true;
                            return true;
                        }
                    }
                }
            }
            return false;
        }
        /// <summary>
        /// Closes the first grid that has its drop-down open and reports whether there was one.
        /// </summary>
        public bool HideGridDropDown()
        {
            var var5 = m_Grids.Where(e => e.Value.ShowDropdown).Select(e => e.Value);
            var ar5 = var5.ToList().FirstOrDefault();
            if (ar5 != null)
            {
                ar5.HideDropDown();
                return true;
            }
            return false;
        }
        /// <summary>
        /// Grids of the dialog that accept keys and whose element, with the grid id as DOM id, the
        /// script reports as in view. One JS call is made per grid.
        /// </summary>
        public async Task<Dictionary<string, MyGrid>> GetGridsForKeys(string? myDialogId)
        {
            var grs = m_Grids.Where(e => e.Value.MyDialogId == myDialogId && !e.Value.KeysDisabled).ToDictionary(k => k.Key, k => k.Value);
            var vigr = new List<string>();
            foreach (var item in grs)
            {
                if (await Jsh.IsElementInView(item.Key))
                    vigr.Add(item.Key);
            }
            return grs.Where(e => vigr.Contains(e.Key)).ToDictionary(k => k.Key, k => k.Value);
        }
        /// <summary>
        /// Moves the keyboard mark to the previous (up) or next grid among visible grids of the
        /// active dialog. A detail browser in view is an extra stop between the last and the first
        /// grid. With three grids and a browser, down from the last grid selects the browser, and
        /// down again selects the first grid. Without a browser the moves wrap, so up from the
        /// first grid selects the last.
        /// </summary>
        public async Task ChangeSelectedGrid(bool up)
        {
            var itd = GetActiveDialog();
            var grs = await GetGridsForKeys(itd?.Dialog?.MyDialogId);
            var grids = grs.Where(e => e.Value.IsSelectedForKeys).Select(e => e.Value).ToList();
            var grid = grids.FirstOrDefault();
            var dbr = await GetDetailBrowser();
            List<string> keys = new(grs.Keys);
            // IndexOf gives -1 when no grid is marked, so down starts at the first grid, and up
            // starts at the browser if there is one or else at the last grid.
            int ngin = keys.IndexOf(grid?.GridId!);
            if (up)
            {
                if (dbr?.IsSelected == true)
                    ngin = grs.Count - 1;
                else
                {
                    if ((ngin - 1) < 0)
                    {
                        if (dbr == null)
                            ngin = grs.Count - 1;
                        else
                        {
                            ngin = -1;
                            dbr.IsSelected = true;
                        }
                    }
                    else
                        ngin--;
                }
            }
            else
            {
                if (dbr?.IsSelected == true)
                    ngin = 0;
                else
                {
                    if ((ngin + 1) >= grs.Count)
                    {
                        if (dbr == null)
                            ngin = grs.Count > 0 ? 0 : -1;
                        else
                        {
                            ngin = -1;
                            dbr.IsSelected = true;
                        }
                    }
                    else
                        ngin++;
                }
            }
            // Grids marked before are unmarked and redrawn before the new grid is marked.
            if (grids.Any())
                foreach (var item in grids)
                {
                    item.IsSelectedForKeys = false;
                    item.Render();
                }
            if (ngin > -1)
            {
                if (dbr != null)
                    dbr.IsSelected = false;
                var cv = keys.ElementAt(ngin);
                m_Grids[cv].IsSelectedForKeys = true;
                m_Grids[cv].Render();
            }
            dbr?.Render();
        }
        /// <summary>
        /// Lets one listener handle each key press. It returns false while a message box is open or
        /// after the press was claimed. Otherwise the caller's dialog id must equal the active
        /// dialog's id, or be null when no dialog is active, and the call then claims the press.
        /// </summary>
        public bool CheckDialogKeyDown(string myDialogId)
        {
            if (MessageBoxIsOpen) return false;
            if (!KeyDownRun)
            {
                var at = GetActiveDialog();
                if (at != null)
                {
                    if (myDialogId == null)
                        return false;
                    if (myDialogId != at.Dialog.MyDialogId)
                        return false;
                }
                else
                    if (myDialogId != null)
                    return false;
                KeyDownRun = true;
                return true;
            }
            return false;
        }
        /// <summary>
        /// True when a grid of the active dialog, or a grid with no dialog when none is active,
        /// carries the keyboard mark.
        /// </summary>
        public bool HasGridSelected()
        {
            var nc = GetActiveDialog();
            return m_Grids.Where(e => e.Value.MyDialogId == nc?.Dialog?.MyDialogId && e.Value.IsSelectedForKeys).Select(e => e.Key).Any();
        }
        #region Navigate     
        /// <summary>
        /// Navigates to "bireport/" plus the id, relative to the base URI.
        /// </summary>
        public void Navigate(string reportId)
        {
            if (reportId == null)
                throw new ArgumentNullException(nameof(reportId));
            Nav.NavigateTo("bireport/" + reportId);
        }
        /// <summary>
        /// With ParamArray, the parameters are stored in local storage under a new GUID and the
        /// page becomes "/page/&lt;guid&gt;"; the target page reads them back with GetScreenParams.
        /// An empty page clears all stored parameters first.
        /// </summary>
        public async void Navigate(string page, object[]? ParamArray, bool forse = false)
        {
            if (page == null)
                throw new ArgumentNullException(nameof(page));
            if (page == "")
                await ClearScreenParams();
            string? add = null;
            if (ParamArray != null)
                add = await SetScreenParams(ParamArray);
            if (add != null)
                page = "/" + page + "/" + add;
            Nav.NavigateTo(page, forse);
        }
        /// <summary>
        /// Builds an absolute address from the base URI, adding the trailing slash if it is
        /// missing, plus the page. In the same tab the base URI is stripped off again so navigation
        /// is relative; with newTab the full address is opened through the script. With a null
        /// page, the given target is used as it is.
        /// </summary>
        public async void Navigate(string page, bool newTab, string? target = null, bool forse = false)
        {
            if (page == "")
                await ClearScreenParams();
            if (page != null)
            {
                target = Nav.BaseUri;
                if (target[^1] != '/')
                    target += "/";
                target += page;
            }
            if (!newTab)
            {
                target = target.ToString().Replace(Nav.BaseUri, "");
                Nav.NavigateTo(target, forse);
            }
            else
                await Jsh.GoToUrl(target);
        }
        #endregion
        /// <summary>
        /// A value that IsNullString rejects removes the key; any other value is written to local
        /// storage.
        /// </summary>
        public async Task SaveParam(string name, string value)
        {
            if (value.IsNullString())
                await Login.ValidTokens.RemoveLocalStorageItem(Jsh.JSRuntime, name);
            else
                await Login.ValidTokens.SetLocalStorageItem(Jsh.JSRuntime, name, value);
        }
        public async Task<string?> GetStoredParam(string name)
        {
            return await Login.ValidTokens.GetLocalStorageItem(Jsh.JSRuntime, name);
        }
        private async Task ClearScreenParams()
        {
            await Login.ValidTokens.RemoveLocalStorageItem(Jsh.JSRuntime, "ScreenParams");
        }
        /// <summary>
        /// Reads the stored dictionary, adds the array under a new GUID and writes the whole
        /// dictionary back. Entries accumulate until navigation to the empty page clears them.
        /// Values pass through JSON, so they come back in the shapes Newtonsoft.Json produces for
        /// object, not as the original types.
        /// </summary>
        public async Task<string?> SetScreenParams(object[]? ParamArray)
        {
            if (ParamArray == null)
                throw new ArgumentNullException(nameof(ParamArray));
            var id = Guid.NewGuid().ToString();
            var spd = await GetScreenParamsDic();
            spd.Add(id, ParamArray);
            string item = JsonConvert.SerializeObject(spd);
            await Login.ValidTokens.SetLocalStorageItem(Jsh.JSRuntime, "ScreenParams", item);
            return id;
        }

        /// <summary>
        /// With no stored entry, an empty dictionary is returned.
        /// </summary>
        private async Task<Dictionary<string, object[]>> GetScreenParamsDic()
        {
            Dictionary<string, object[]> spd = [];
            string? spr = await Login.ValidTokens.GetLocalStorageItem(Jsh.JSRuntime, "ScreenParams");
            if (spr != null)
                spd = JsonConvert.DeserializeObject<Dictionary<string, object[]>>(spr)!;
            return spd;
        }
        /// <summary>
        /// An unknown id throws, for example after the stored parameters were cleared.
        /// </summary>
        public async Task<MyScreenParams> GetScreenParams(string Id)
        {
            if (Id.IsNullString())
                throw new ArgumentNullException(nameof(Id));
            var spd = await GetScreenParamsDic();
            if (spd.ContainsKey(Id))
                return new(spd[Id]);
            throw new Exception("Invalid parameters Id");
        }
        /// <summary>
        /// Loads one blob by id under its own caption; LoadDataAsync also shows and hides a bar.
        /// Errors are shown and give null.
        /// </summary>
        public async Task<BlobFile?> DownloadFileById(string Id, string Caption = "ProbihaStahovani")
        {
            try
            {
                ShowProgressbar(Caption);
                ParamsHelper param = ParamsHelper.CreateOne(Id);
                var rt = await LoadDataAsync<BlobFile>(param);
                HideProgressbar();
                return rt.FirstOrDefault();
            }
            catch (Exception ex)
            {
                ShowError(ex);
                return null;
            }
        }
        /// <summary>
        /// Runs a file-producing query and decides what happens to the file. The cast -1 PdfAction
        /// means no choice was made, and a PDF is then previewed. Otherwise Print prints, Preview
        /// previews, and any other value downloads; other file types are always downloaded. Task
        /// results are shown first and an Error result stops before any file action. The blob's
        /// task object string is kept in DataObjectFromTask.
        /// </summary>
        public async Task<ExecTaskResult> DownloadFile(ParamsHelper? query, GlobalFunctions.PdfAction pdfAction = (GlobalFunctions.PdfAction)(-1), string? Caption = "ProbihaStahovani")
        {
            try
            {
                if (query == null)
                    throw new ArgumentNullException(nameof(query));
                if (Caption != null)
                    ShowProgressbar(Caption);
                var t1 = await LoadDataAsync<BlobFile>(query, false, true);
                var bf = t1.FirstOrDefault() ?? throw new MyException("Nebyl nalezen žádný soubor");
                if (Caption != null)
                    HideProgressbar();
                DataObjectFromTask = bf.TaskObjectString;
                var etr = ShowTaskResults(bf);
                if (etr == ExecTaskResult.Error)
                    return ExecTaskResult.Error;
                ShowAddedRequest(bf, true);
                // An explicit CanSend false in the query is carried over onto the blob.
                if (query.GetBoolean("CanSend") == false)
                    bf.CanSend = false;
                if (bf.FileContent?.Length > 0)
                {
                    // The extension is lower-cased and compared with the enum name "pdf".
                    if (bf.FileNameExt?.ToLower() == ParamsHelper.FileTypeEnum.pdf.ToString())
                    {
                        if (pdfAction != (GlobalFunctions.PdfAction)(-1))
                        {
                            if (pdfAction == GlobalFunctions.PdfAction.Print)
                                await PrintFileAsync(bf);
                            else if (pdfAction == GlobalFunctions.PdfAction.Preview)
                                ShowPDF(bf);
                            else
                                await DownloadFileFromStream(bf);
                        }
                        else
                            ShowPDF(bf);
                    }
                    else
                        await DownloadFileFromStream(bf);
                }
                return etr;
            }
            catch (Exception ex)
            {
                ShowError(ex);
                return ExecTaskResult.Error;
            }
        }
        /// <summary>
        /// Outside the browser, the name first gets a random suffix. The content is streamed to the
        /// page's downloadFileFromStream function. On Android a completion box follows; on a host
        /// that is neither browser nor Android, OpenFilePath waits for the file in the Downloads
        /// folder and opens it.
        /// </summary>
        public async Task DownloadFileFromStream(BlobFile? file)
        {
            try
            {
                if (file == null)
                    throw new MyException("No file to download");
                if (!MyAppData.Instance.IsInBrowser)
                    SetUniqueFileName(ref file);
                using MemoryStream stream = new(file.FileContent);
                string nm = file.FileName;
                using var streamRef = new DotNetStreamReference(stream: stream);
                await Jsh.JSRuntime.InvokeVoidAsync("downloadFileFromStream", nm, streamRef);
                if (MyAppData.Instance.IsAndroid)
                    ShowMessageBox("Dokončeno", "Stahování dokončeno");
                if (!MyAppData.Instance.IsInBrowser && !MyAppData.Instance.IsAndroid)
                    await OpenFilePath(file);
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }
        /// <summary>
        /// Shows the PDF viewer dialog titled with the file name, which is not localized.
        /// </summary>
        public async void ShowPDF(BlobFile? file)
        {
            try
            {
                if (file == null)
                    throw new MyException("File is missing");
                await OpenDialog("MyPdfDialog", file.FileName, [file], true);
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }
        /// <summary>
        /// Forces IsExport and, when no options are given, starts from defaults that offer the file
        /// type and language choices; the PDF action is Preview.
        /// </summary>
        public async Task<ExecTaskResult> PrintOrExport(MyQueryParams? pa, bool ShowDialog, MyExportDialogOptions? options = null)
        {
            if (options == null)
                options = new() { IsExport = true, ShowFileType = true, ShowLanguage = true };
            options.IsExport = true;
            return await RunTaskExe(pa, options, ShowDialog, GlobalFunctions.PdfAction.Preview);
        }
        /// <summary>
        /// A FileType already set on the query is added to the offered types.
        /// </summary>
        public async Task<ExecTaskResult> PrintOrExport(MyQueryParams? pa, string? title = null, bool ShowDialog = false, GlobalFunctions.PdfAction pdf = GlobalFunctions.PdfAction.Preview)
        {
            if (pa == null)
                throw new ArgumentNullException(nameof(pa));
            MyExportDialogOptions Options = new() { Title = title, IsExport = true, ShowFileType = true, ShowLanguage = true };
            if (pa.FileType != ParamsHelper.FileTypeEnum.none)
                Options.AddFileType(pa.FileType);
            return await RunTaskExe(pa, Options, ShowDialog, pdf);
        }
        /// <summary>
        /// Async void wrapper for event handlers; PrintFileAsync handles its own errors.
        /// </summary>
        public async void PrintFile(BlobFile? blob) => await PrintFileAsync(blob);
        /// <summary>
        /// On Android the blob goes to the platform print path; elsewhere the content is
        /// base64-encoded and printed through Append.Blazor.Printing.
        /// </summary>
        public async Task PrintFileAsync(BlobFile? blob)
        {
            try
            {
                if (blob == null)
                    throw new Exception(nameof(blob));
                if (blob.FileContent?.Length == 0)
                    throw new Exception("Empty file");
                if (MyAppData.Instance.IsAndroid)
                {
                    MyAppData.Instance.AndroidOpenPrint(blob, this);
                    return;
                }
                string base64pdf = Convert.ToBase64String(blob.FileContent);
                await new PrintingService(Jsh.JSRuntime).Print(new PrintOptions(base64pdf) { Base64 = true });
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }
        /// <summary>
        /// Task object string from the last DownloadFile or Import; Import resets it to null first.
        /// </summary>
        public string? DataObjectFromTask { get; private set; }
        public RenderFragment TaskParamsHeader { get; set; } = default!;
        public string? TaskParamsName { get; set; }
        /// <summary>
        /// Runs a query as a task with only a title, no file type or language, and PdfAction.None.
        /// </summary>
        public async Task<ExecTaskResult> ExecTask(MyQueryParams? pa, bool showDialog = false, string? title = null)
            => await RunTaskExe(pa, new() { Title = title }, showDialog, GlobalFunctions.PdfAction.None);
        /// <summary>
        /// For exports, PDF is always added to the offered types and the language defaults to the
        /// user's print language. With showDialog, the export dialog returns file type and language
        /// as its first two close arguments, and any result other than ok returns None. Without the
        /// dialog, the values from the options are used directly.
        /// </summary>
        private async Task<ExecTaskResult> RunTaskExe(MyQueryParams? pa, MyExportDialogOptions options, bool showDialog, GlobalFunctions.PdfAction pdfAction)
        {
            try
            {
                if (options == null)
                    throw new ArgumentNullException(nameof(options));
                if (pa == null)
                    throw new ArgumentNullException(nameof(pa));
                if (options.IsExport)
                {
                    options.AddFileType(ParamsHelper.FileTypeEnum.pdf);
                    options.Language ??= Token.CurrentUser.PrintLanguage;
                }
                if (showDialog)
                {
                    TaskParamsName = pa.QueryName;
                    var diag = await OpenDialog("MyExportDialog", [options]);
                    if (diag.Result == MyScreenDialog.DiagResult.ok)
                    {
                        if (options.IsExport)
                        {
                            pa.AddValue("FileType", (string)diag.CloseArgs![0]);
                            pa.AddValue("Language", (string)diag.CloseArgs[1]);
                        }
                        return await POEExe(pa, options.IsExport, pdfAction);
                    }
                    else
                        return ExecTaskResult.None;
                }
                else
                {
                    if (options.IsExport)
                    {
                        pa.AddValue("FileType", options.FileType);
                        pa.AddValue("Language", options.Language);
                    }
                    return await POEExe(pa, options.IsExport, pdfAction);
                }
            }
            catch (Exception ex)
            {
                ShowError(ex);
                return ExecTaskResult.None;
            }
        }
        /// <summary>
        /// Export validation errors are shown and return None. Otherwise the params are rebuilt
        /// from their string form under the namespace "PrintOrExport", and a caption is shown for
        /// export or for processing. DownloadFile gets a null caption so it shows no bar of its
        /// own.
        /// </summary>
        private async Task<ExecTaskResult> POEExe(ParamsHelper? parms, bool isExport, GlobalFunctions.PdfAction pdfAction)
        {
            try
            {
                if (parms == null)
                    throw new ArgumentNullException(nameof(parms));
                if (parms is MyQueryParams pa)
                {
                    var ed = pa.ValidateForExport();
                    if (ed.Any())
                    {
                        ShowExportValidation(pa.QueryName, ed);
                        return ExecTaskResult.None;
                    }
                }
                var parms1 = ParamsHelper.ReadQueryParams(parms.CreateParamString());
                if (isExport)
                    ShowProgressbar("ProbihaVytvareni");
                else
                    ShowProgressbar("ProbihaZpracovani");
                parms1.QueryNamespace = "PrintOrExport";
                var tm = await DownloadFile(parms1, pdfAction, null);
                HideProgressbar();
                return tm;
            }
            catch (Exception ex)
            {
                ShowError(ex);
                return ExecTaskResult.Error;
            }
        }
        /// <summary>
        /// Turns the blob's task results into one HTML message: Res 0 counts as error, 1 as success
        /// and any other value as warning. Errors replace the success list, and warnings are
        /// appended under a localized heading. A blob with a queued request shows the text as in
        /// progress and returns Requested, even when it has errors. Otherwise success shows a
        /// completion box, while errors are thrown as MyException and shown by ShowError, giving
        /// Error. No results at all give Finshed without a box.
        /// </summary>
        public ExecTaskResult ShowTaskResults(BlobFile? bf)
        {
            try
            {
                if (bf == null)
                    throw new Exception("No data from api");
                StringBuilder errs = new();
                StringBuilder good = new();
                StringBuilder warn = new();
                foreach (var item in bf.GetTaskResults())
                {
                    if (item.Res == 0)
                        errs.Append("<li>" + System.Net.WebUtility.HtmlEncode(item.Inf) + "</li>");
                    else if (item.Res == 1)
                        good.Append("<li>" + System.Net.WebUtility.HtmlEncode(item.Inf) + "</li>");
                    else
                        warn.Append("<li>" + System.Net.WebUtility.HtmlEncode(item.Inf) + "</li>");
                }
                bool success = true;
                string res = "";
                if (errs.Length > 0)
                {
                    success = false;
                    res = "<ul>" + errs.ToString() + "</ul>";
                }
                else if (good.Length > 0)
                {
                    res = "<ul>" + good.ToString() + "</ul>";
                }
                if (warn.Length > 0)
                {
                    if (res != "") res += "<br>";
                    res = res + "<strong>" + Locate("Vystraha") + ":</strong><br>";
                    res = res + "<ul>" + warn.ToString() + "</ul>";
                }
                if (res != "")
                {
                    if (bf?.RequestAdded.IsNullString() == false)
                    {
                        ShowMessageBox("ProbihaZpracovani", res);
                        return ExecTaskResult.Requested;
                    }
                    else
                    {
                        if (success)
                        {
                            ShowMessageBox("Dokonceno", res);
                            return ExecTaskResult.Finshed;
                        }
                        else
                            throw new MyException(res);
                    }
                }
                return ExecTaskResult.Finshed;
            }
            catch (Exception ex)
            {
                ShowError(ex);
                return ExecTaskResult.Error;
            }
        }
        /// <summary>
        /// Returns the first active dialog, checking edit dialogs before screen dialogs.
        /// </summary>
        public IMyDialog? GetActiveDialog()
        {
            return Dialogs.Where(e => e.IsActive).FirstOrDefault();
        }
        /// <summary>
        /// A blob with a queued request holds it as JSON in RequestAdded. The request is registered
        /// in the user's worker cache with TopElement, the active dialog's id and WaitForIt, and
        /// OnRequestProcessed then fires. Without a request nothing happens.
        /// </summary>
        public void ShowAddedRequest(BlobFile? bf, bool WaitForIt)
        {
            try
            {
                if ((bf?.RequestAdded).IsNullString()) return;
                var tv1 = JsonConvert.DeserializeObject<ApiWorkerRequest>(bf!.RequestAdded!)!;
                Token.WorkerCache.AddMessage(tv1, TopElement, GetActiveDialog()?.Dialog?.MyDialogId, WaitForIt);
                WorkerRequestProcessed(tv1);
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }
        /// <summary>
        /// Outcome of task runs: None when cancelled or stopped before running, Requested when the
        /// server queued work, Error when the call or its results failed.
        /// </summary>
        public enum ExecTaskResult
        {
            None,
            Finshed,
            Requested,
            IsRunning,
            Error
        }
        /// <summary>
        /// The numeric order is mobile, then tablet, then desktop, so sizes can be compared as
        /// numbers.
        /// </summary>
        public enum ScreenSizeEnum
        {
            desktop = 2,
            tablet = 1,
            mobile = 0
        }
        public event EventHandler<ParamsChangedEventArgs>? OnImportParamsChanged;
        public void ImportParamsChanged(object sender, ParamsChangedEventArgs pa)
            => OnImportParamsChanged?.Invoke(sender, pa);
        public BlobFile? LastImportedFile { get; set; }
        /// <summary>
        /// Forces xlsx and fixed UpdateAction and ErrorAction values, then has the server check the
        /// entity through a copy of the query in the namespace "ImportDataEntityCheck". Res 0 stops
        /// with the server's Summary. Res 1 goes on to the import dialog, switching UpdateAction to
        /// "2" when RowVersion is "upd". Any other reply is an error.
        /// </summary>
        public async Task<ExecTaskResult> ImportData(ImportQuery pa, string? Title = null, bool OpenLastFile = true)
        {
            try
            {
                pa.FileType = ParamsHelper.FileTypeEnum.xlsx;
                pa.AddValue("UpdateAction", "1");
                pa.AddValue("ErrorAction", "3");
                var pb = MyQueryParams.CreateQueryFromParams(new ImportQuery(), pa)!;
                pb.QueryNamespace = "ImportDataEntityCheck";
                var validation = (await LoadDataAsync<ApiData>(pb, true)).FirstOrDefault();
                if (validation?.Res == 0)
                    throw new MyException(validation.Summary);
                else if (validation?.Res == 1)
                {
                    if (validation.RowVersion == "upd")
                        pa.AddValue("UpdateAction", "2");
                    return await Import(pa, "Import", Title, true, OpenLastFile);
                }
                else
                    throw new MyException("No data from entity check");
            }
            catch (Exception ex)
            {
                ShowError(ex);
                return ExecTaskResult.None;
            }
        }
        /// <summary>
        /// Reopens the import dialog until it succeeds or is cancelled. The dialog's first close
        /// parameter is the processed blob, whose task results are shown: an Error result reopens
        /// the dialog and any other result is returned. Cancel returns None. Either a file type or
        /// a file filter must be given.
        /// </summary>
        public async Task<ExecTaskResult> Import(MyQueryParams? pa, string Caption = "Import", string? Title = null, bool ShowDownloadSample = true, bool OpenLastFile = false, string? FileFilterString = null)
        {
            try
            {
                DataObjectFromTask = null;
                TaskParamsName = pa?.QueryName;
                if (pa == null)
                    throw new ArgumentNullException(nameof(pa));
                if (pa.FileType == ParamsHelper.FileTypeEnum.none)
                    if (GlobalFunctions.IsNothing(FileFilterString))
                        throw new Exception("File type was not set");
                BlobFile? BfToReturn;
                do
                {
                    var blb = new BlobFile() { TypeOfBlob = BlobFile.BlobType.importData, EntityId = Token.CurrentUser.UserId };
                    // With OpenLastFile, the dialog starts with the last imported file when it was
                    // of the same blob type.
                    if (OpenLastFile)
                        if (LastImportedFile?.TypeOfBlob == blb.TypeOfBlob)
                        {
                            // The last imported file is pre-filled (not an attachment added through
                            // the same dialog). FileContent is copied separately after SyncEntity.
                            GlobalFunctions.SyncEntity(LastImportedFile, blb);
                            blb.FileContent = LastImportedFile.FileContent;
                        }
                    var cr = await OpenEdit(blb, "MyImportDialog", Locate(Caption), [pa, ShowDownloadSample, Title, null, FileFilterString]);
                    if (!cr.Success) break;
                    BfToReturn = (BlobFile)cr.ParamsArray![0];
                    DataObjectFromTask = BfToReturn.TaskObjectString;
                    var act = ShowTaskResults(BfToReturn);
                    if (act == ExecTaskResult.Error) continue;
                    return act;
                } while (true);
                return ExecTaskResult.None;
            }
            catch (Exception ex)
            {
                ShowError(ex);
                return ExecTaskResult.None;
            }
        }
        public void RemoveFocusRegistration(string designation)
        {
            if (designation.IsNullString())
                throw new ArgumentNullException(nameof(designation));
            ElementsToFocus.Remove(designation);
        }
        /// <summary>
        /// Adds or overwrites the element id for a designation; empty inputs throw.
        /// </summary>
        public void RegisterToFocus(string designation, string id)
        {
            if (designation.IsNullString())
                throw new ArgumentNullException(nameof(designation));
            if (id.IsNullString())
                throw new ArgumentNullException(nameof(id));
            if (!ElementsToFocus.TryAdd(designation, id))
                ElementsToFocus[designation] = id;
        }
        /// <summary>
        /// Waits 500 ms, then focuses the element registered under the designation; an unknown
        /// designation does nothing.
        /// </summary>
        public async void FocusElementByDesignation(string Designation)
        {
            try
            {
                await Task.Delay(500);
                if (ElementsToFocus.TryGetValue(Designation, out string? value))
                    await Jsh.FocusElement(value);
            }
            catch (Exception ex)
            {
                ShowError(ex);
            }
        }
        /// <summary>
        /// Opens MyAresScreen with the search text and returns its first close argument, or null
        /// when it closed without one.
        /// </summary>
        public async Task<AresBlazor?> AresFindAdress(string? toSearch = null)
        {
            var pa = new object[] { toSearch };
            var rt = await OpenDialog("MyAresScreen", "PridatAdresuZARES", pa, false);
            if (rt?.CloseArgs?.Length > 0)
                return (AresBlazor)rt.CloseArgs[0]!;
            return null;
        }
        /// <summary>
        /// Opens the same screen with no search text and true as second parameter; the title key is
        /// localized in both methods.
        /// </summary>
        public async Task<AresBlazor?> AresFindResidence()
        {
            var pa = new object[] { null, true };
            var rt = await OpenDialog("MyAresScreen", "PridatAdresuZARES", pa);
            if (rt?.CloseArgs?.Length > 0)
                return (AresBlazor)rt.CloseArgs[0]!;
            return null;
        }
        #region WorkerHubClient
        public WorkerHubClient ApiWorkerClient { get; set; } = default!;
        public event EventHandler<RequestCompletedEventArgs>? OnRequestChanged;
        public event EventHandler<RequestCompletedEventArgs>? OnRequestProcessed;
        public event EventHandler<RequestCompletedEventArgs>? OnTrackedRequestCompleted;
        /// <summary>
        /// WorkerRequestProcessed and WorkerRequestChanged pass worker request notices on to
        /// subscribers and drop null requests.
        /// </summary>
        public void WorkerRequestProcessed(ApiWorkerRequest? request)
        {
            if (request == null)
                return;
            OnRequestProcessed?.Invoke(this, new RequestCompletedEventArgs() { Request = request });
        }
        public void WorkerRequestChanged(ApiWorkerRequest? request)
        {
            if (request == null)
                return;
            OnRequestChanged?.Invoke(this, new RequestCompletedEventArgs() { Request = request });
        }
        /// <summary>
        /// A completed request goes to the dialog that started it while that dialog is open.
        /// Otherwise, or when no dialog id is given, the screen-wide event fires instead.
        /// </summary>
        public void TrackedRequestCompleted(ApiWorkerRequest? request, string? MyDialogId)
        {
            if (request == null)
                return;
            bool called = false;
            if (MyDialogId != null)
                if (TryGetDialog(MyDialogId, out var d))
                    if (d!.IsOpen)
                    {
                        d.RequestCompleted(request);
                        called = true;
                    }
            if (!called)
                OnTrackedRequestCompleted?.Invoke(this, new RequestCompletedEventArgs() { Request = request });
        }
        #endregion
        /// <summary>
        /// OnMSLoginCompleted fires when the flag changes from true to false; setting the current
        /// value again does nothing.
        /// </summary>
        public bool LoginToMSAccount
        {
            get { return m_LoginToMSAccount; }
            set
            {
                if (value != LoginToMSAccount)
                {
                    m_LoginToMSAccount = value;
                    if (!value)
                        OnMSLoginCompleted?.Invoke(this, EventArgs.Empty);
                }
            }
        }
        /// <summary>
        /// Same rule as LoginToMSAccount, raising the same OnMSLoginCompleted event.
        /// </summary>
        public bool LogoutFromMSAccount
        {
            get { return m_LogoutFromMSAccount; }
            set
            {
                if (value != m_LogoutFromMSAccount)
                {
                    m_LogoutFromMSAccount = value;
                    if (!value)
                        OnMSLoginCompleted?.Invoke(this, EventArgs.Empty);
                }
            }
        }
        /// <summary>
        /// In Office 365 mode with no MS account, a login is requested and polled every 100 ms for
        /// about 60 seconds (600 polls) before it times out.
        /// </summary>
        public async Task CheckEmailLogin()
        {
            if (Token.CurrentUser.EmailMode == GlobalFunctions.SendByEnum.Office_365)
                if (Token.CurrentUser.MSAccount == null)
                {
                    // The flag and the render let the screen react; this loop only waits for
                    // MSAccount to be set and never sets it.
                    LoginToMSAccount = true;
                    ScreenRender();
                    int i = 1;
                    while (Token.CurrentUser.MSAccount == null)
                    {
                        i++;
                        await Task.Delay(100);
                        if (i > 600)
                            throw new MyException("Login timed out");
                    }
                }
        }
        public event EventHandler? OnMSLoginCompleted;
        /// <summary>
        /// With no attachment, an empty emailsend blob owned by the user is built. The email comes
        /// from the argument or, failing that, from the attachment's EmailString, and is serialized
        /// back into it. After the Office 365 login check the blob is posted through SubmitChanges.
        /// Any error, a login timeout included, is shown and gives false.
        /// </summary>
        public async Task<bool> SendEmail(ApiEmail? Email, BlobFile? attachment = null)
        {
            try
            {
                attachment ??= new()
                {
                    FileContent = [],
                    FileName = "Email",
                    EntityId = Token.CurrentUser.UserId,
                    TypeOfBlob = BlobFile.BlobType.emailsend
                };
                if (attachment.EmailString != null && Email == null)
                    Email = JsonConvert.DeserializeObject<ApiEmail>(attachment.EmailString)!;
                if (Email == null)
                    throw new MyException("Email is missing");
                attachment.EmailString = JsonConvert.SerializeObject(Email);
                await CheckEmailLogin();
                await SubmitChanges(attachment, "ProbihaOdesilani");
                return true;
            }
            catch (Exception ex)
            {
                ShowError(ex);
                return false;
            }
        }
        /// <summary>
        /// Counter changed by DepthUp and DepthDown. No bounds are checked, so callers must pair
        /// the two calls.
        /// </summary>
        private int m_NestingDepth;
        public int NestingDepth => m_NestingDepth;
        public void DepthDown()
            => m_NestingDepth--;
        public void DepthUp()
            => m_NestingDepth++;
        #region File
        /// <summary>
        /// Windows shell API; with PreserveSig false, a failing HRESULT is raised as an exception.
        /// </summary>
        [DllImport("shell32", CharSet = CharSet.Unicode, ExactSpelling = true, PreserveSig = false)]
        static extern string SHGetKnownFolderPath([MarshalAs(UnmanagedType.LPStruct)] Guid rfid, uint dwFlags, nint hToken = 0);
        /// <summary>
        /// Windows only: resolves the known folder with the given id, which OpenFilePath uses to
        /// find downloaded files.
        /// </summary>
        public static string GetDownloadsPath() =>
            SHGetKnownFolderPath(new("374DE290-123F-4565-9164-39C4925E467B"), 0);
        /// <summary>
        /// Removes every occurrence of the extension and then all dots from the name, and appends
        /// "_", a random number from 0 to 999 and the extension. With extension "pdf", "report.pdf"
        /// becomes for example "report_42.pdf".
        /// </summary>
        public static void SetUniqueFileName(ref BlobFile file)
        {
            Random rdm = new();
            string naz = file.FileName.Replace(file.FileNameExt, "").Replace(".", "") + "_" + rdm.Next(1000) + "." + file.FileNameExt;
            file.FileName = naz;
        }
        /// <summary>
        /// Polls every 500 ms for the file to appear in the Downloads folder and throws after 100
        /// tries, about 50 seconds. Outside the browser it then waits another 500 ms and opens the
        /// file with the shell's default program.
        /// </summary>
        public static async Task OpenFilePath(BlobFile? file)
        {
            if (file == null)
                return;
            string pth = Path.Combine(GetDownloadsPath(), file.FileName);
            int i = 0;
            while (!File.Exists(pth))
            {
                await Task.Delay(500);
                i++;
                if (i == 100)
                    throw new Exception("File not found");
            }
            if (!MyAppData.Instance.IsInBrowser)
            {
                await Task.Delay(500);
                Process.Start(new ProcessStartInfo { FileName = pth, UseShellExecute = true });
            }
        }
        #endregion
    }
}
