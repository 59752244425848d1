/*
 * Wraps calls to a REST API, sending a bearer token taken from the screen's session and turning
 * JSON responses into typed model lists, with errors surfaced in the UI. Instance methods get a
 * UserToken through GetAccessToken, which starts navigation to the connect page when there is no
 * token, and then hand it to the static executors GetDataAsyncExe and PostDataAsyncExe. Those
 * build the URI from API.UriData plus a lowercase type name or an explicit path. Every request
 * goes through SendRequest, which adds identity headers and maps custom status codes 551–558 to
 * exceptions or dialogs. TranslateReport packs the localizer's collected dictionaries into an
 * ApiData record as JSON.
 */
using Append.Blazor.Printing;
using Microsoft.AspNetCore.Components.Authorization;
using Microsoft.AspNetCore.Components.Forms;
using Microsoft.Extensions.Primitives;
using Microsoft.Identity.Client;
using Newtonsoft.Json;
using Newtonsoft.Json.Linq;
using PridaTra;
using static BraviVan.Components.MyMessagebox;
using BraviVan.Login;
using BraviVan.Models;
using System.Net.Http.Headers;
using System.Security.Claims;
using System.Text;
using System.Text.Encodings.Web;
using System.Web;
using static System.Net.WebRequestMethods;


namespace BraviVan.API
{
    public class DataSource
    {
        /// <summary>
        /// Static configuration shared by every instance and by the static methods. It must be set
        /// before any request, since UriData and ClientApp are read from it while requests are
        /// built and sent.
        /// </summary>
        public static ApiConfiguration API { set; get; }


        MyScreenData ScreenData { get; set; }
        public DataSource(MyScreenData screenData)
        {
            ScreenData = screenData;
        }
        /// <summary>
        /// Static, so it is shared across all DataSource instances. It is set while the 554 or 558
        /// dialog is shown, and SendRequest polls it before handling any new failure.
        /// </summary>
        private static bool ErrorShown = false; // Only show first error

        /// <summary>
        /// Delegates to GetDataAsyncRaw. MyNotFoundException is rethrown so callers can tell a
        /// missing record apart. Any other exception is shown through ScreenData and an empty array
        /// is returned, so callers never get null here.
        /// </summary>
        public async Task<IEnumerable<T>> GetDataAsync<T>(ParamsHelper pa) where T : ApiDataBase
        {
            try
            {
                return  await GetDataAsyncRaw<T>(pa);


            }
            catch (Exception ex)
            {
                if (ex is MyNotFoundException)
                {
                    throw ex;
                }

                ScreenData.ShowError(ex);




            }

            return Array.Empty<T>();

        }

        /// <summary>
        /// Has no handling of its own, so exceptions reach the caller. With no token it returns an
        /// empty list, and GetAccessToken has then already started navigation to the connect page.
        /// </summary>
        public async Task<IEnumerable<T>> GetDataAsyncRaw<T>(ParamsHelper pa) where T : ApiDataBase
        {

            UserToken at = await GetAccessToken();


            if (at != null)
            {

                return await GetDataAsyncExe<T>(pa, at, ScreenData);

            }

            return new List<T>();



        }

   

 

        /// <summary>
        /// Get user request count
        /// </summary>
        public async Task<int> GetUserRequestCount()
        {
            // If there is no token, GetDataAsyncExe returns an empty list, FirstOrDefault gives
            // null and "No data from api" is thrown, shown and turned into 0. A 0 result can
            // therefore mean either failure or a true count of zero.
            try
            {
                UserToken at = await GetAccessToken();
                var p = ParamsHelper.CreateQueryParams(default(MyQueryParams));
                p.QueryNamespace = "UserRequestCount";
                // Without IsCompleted, GetDataAsyncExe returns an empty list and sends nothing.
                p.IsCompleted = true;
                var ret = await GetDataAsyncExe<ApiData>(p, at, ScreenData);
                return (ret.FirstOrDefault() ?? throw new Exception("No data from api")).Res;


            }
            catch (Exception ex)
            {
                ScreenData.ShowError(ex);
            }

            return 0;
        }




        /// <summary>
        /// Returns null when there is no token, no item matches, or an error occurred; an error has
        /// already been shown through ScreenData.
        /// </summary>
        public async Task<T> GetOneAsync<T>(string Id) where T : ApiDataBase
        {

            try
            {
                UserToken at = await GetAccessToken();
                if (at == null)
                {
                    return null;
                }
                return (await GetDataAsyncExe<T>(ParamsHelper.CreateOne(Id), at, ScreenData)).FirstOrDefault();




            }
            catch (Exception ex)
            {
                ScreenData.ShowError(ex);




            }

            return default(T);

        }

        /// <summary>
        /// The first string is sent as Id and each later string as a flag set to true. For ("42",
        /// "Lines", "Notes") the query gets Id=42, Lines=true, Notes=true. An empty array makes
        /// parameters[0] throw, and that exception is shown and default returned.
        /// </summary>
        public async Task<T> GetOneWithPrametersAsync<T>(params string[] parameters) where T : ApiDataBase
        {

            try
            {
                if (parameters == null)
                {
                    throw new ArgumentNullException(nameof(parameters));
                }
                UserToken at = await GetAccessToken();
                if (at == null)
                {
                    return null;
                }

                ParamsHelper QueryParam = ParamsHelper.CreateQueryParams("One");
                QueryParam.AddValue("Id", parameters[0]);
                QueryParam.IsCompleted = true;
                // Index 0 is skipped here because it was already added as Id.
                var count = 0;
                foreach (string p in parameters)
                {
                    if (count > 0)
                    {
                        QueryParam.AddValue(p, true);
                    }
                    count++;
                }


                return (await GetDataAsyncExe<T>(QueryParam, at, ScreenData)).FirstOrDefault();




            }
            catch (Exception ex)
            {
                ScreenData.ShowError(ex);




            }

            return default(T);

        }


        /// <summary>
        /// The URI is UriData, path, "/" and Id joined directly, with no separator added between
        /// UriData and path. It returns true only when SendRequest did not throw, and false when
        /// there is no token or an error was shown.
        /// </summary>
        public async Task<bool> DeleteDataAsync(string Id, string path)
        {

            try
            {
                UserToken at = await GetAccessToken();
                if (at == null)
                {
                    return false;
                }
                var req = new HttpRequestMessage
                {
                    Method = new HttpMethod("DELETE"),
                    RequestUri = new Uri(API.UriData + path + "/" + Id)
                };


                await SendRequest(req, at, ScreenData);

                return true;
            }
            catch (Exception ex)
            {
                ScreenData.ShowError(ex);

                return false;

            }

        }

        /// <summary>
        /// Unlike its siblings this has no try/catch, so validation, not-found and other exceptions
        /// from SendRequest reach the caller.
        /// </summary>
        public async Task<T> PostDataAsync<T>(object value)
        {
           
                UserToken at = await GetAccessToken();
                if (at == null)
                {
                    return default(T);
                }



                return await PostDataAsyncExe<T>(value, at, ScreenData);


        

        }




        /// <summary>
        /// Returns default without sending when the value or token is missing. Otherwise the
        /// endpoint is the value's class name in lower case, so an OrderLine object posts to
        /// UriData + "orderline".
        /// </summary>
        public static async Task<T> PostDataAsyncExe<T>(object value,UserToken at, MyScreenData screen = null)
        {


            if (value == null)
            {
             
                return default(T);
            }

            if (at == null)
            {
                return default(T);
            }

            if (at.AccessToken == null)
            {
                return default(T);
            }


            // The runtime type is used rather than T, so a derived object posts to its own
            // endpoint.
            var path = value.GetType().Name.ToLower();

        

            var req = new HttpRequestMessage
            {
                Method = HttpMethod.Post,
                RequestUri = new Uri(API.UriData + path),
                Content = new StringContent(JsonConvert.SerializeObject(value), Encoding.UTF8, "application/json"),
            };

 
            var x = await SendRequest(req, at, screen);

            var rett = await x.Content.ReadAsStringAsync();


            // A body that deserializes to null, such as "null", becomes an exception rather than a
            // default result.
            var ret = JsonConvert.DeserializeObject<T>(rett) ?? throw new Exception("No data from server");

            // Warnings come from the entity and WarningString is cleared before it is returned, so
            // the caller receives the entity without them. They are shown under the name of T, not
            // under BlazorEntityName as in GetDataAsyncExe.
            if (ret is EntityChange i && screen != null)
            {
                Dictionary<string, string[]> warx = i.GetWarrnings();
                i.WarningString = null;

                await screen.ShowValidationMessage(typeof(T).Name, warx);
            }

            return ret;

        }


        /// <summary>
        /// Throws only for a null pa. It returns an empty list without a request when the token is
        /// missing or pa is not marked complete. pa.Path, when set, replaces the lowercase type
        /// name as the endpoint.
        /// </summary>
        public static async Task<IEnumerable<T>> GetDataAsyncExe<T>(ParamsHelper pa, UserToken at, MyScreenData screen = null) where T : ApiDataBase
        {

            if (pa == null)
            {
                throw new Exception("Parameters missing");
            }

            List<T> ret = new List<T>();

            if (at == null)
            {
                return ret;
            }

            if (at.AccessToken == null)
            {
                return ret;
            }

            if (!pa.IsCompleted)
            {
                return ret;
            }

            var path = typeof(T).Name.ToLower();

            if (pa.Path != null)
            {
                path = pa.Path;
            }

            var req = new HttpRequestMessage
            {
                Method = HttpMethod.Get,
                RequestUri = new Uri(API.UriData + path + "/" + pa.CreateParamString())
            };

            var x = await SendRequest(req,at,screen);

            var json = await x.Content.ReadAsStringAsync();
            ret = JsonConvert.DeserializeObject<List<T>>(json);

            // The server embeds warnings as list items whose Id contains "*Warning*", and the text
            // is the third underscore-separated part. For Id "x_*Warning*_Stock low", Split gives
            // ["x", "*Warning*", "Stock low"], and only that part up to any further underscore is
            // shown.
            var warnings = ret.Where(e => e.Id.Contains("*Warning*")).ToList();
            if (warnings.Count > 0)
            {
                // Show warnings
                var wtext = new StringBuilder();
                foreach (var w in warnings)
                {
                    var ww = w.Id.Split('_');
                    wtext.AppendLine(ww[2]);
                    // The loop runs over the separate warnings list, so removing items from ret
                    // does not disturb it.
                    ret.Remove(w);
                }

                // Without a screen the warning items are still removed, but nothing is shown.
                screen?.ShowMessageBox("Warning", wtext.ToString());


            }


            // The check compares the direct base type's name, so only types deriving straight from
            // EntityChange qualify, and only when exactly one item came back. Old messages for
            // each validation field are cleared before the new warnings are shown.
            if (typeof(T).BaseType.Name == "EntityChange" && screen != null && ret.Count == 1)
            {
                // The cast goes through object because T is only constrained to ApiDataBase.
                EntityChange i = (EntityChange)(object)ret.FirstOrDefault();
  
                foreach (var fld in i.GetValidationFields())
                { screen.RemoveValidationMessages(i.BlazorEntityName, fld); }

                Dictionary<string, string[]> warx = i.GetWarrnings();
                i.WarningString = null;


               

                await screen.ShowValidationMessage(i.BlazorEntityName, warx);
            }

            // For ApiData, each item keeps its own raw JSON in ObjectString. The index walks the
            // array in step with ret, skipping the warning entries that were removed above.
            if (typeof(T).Name == "ApiData")
            {
                var j = JArray.Parse(json);
                var ind = 0;
                foreach (T t in ret)
                {
                    if (t is ApiData dat)
                    {
                        // An item without an Id yields null, so the comparison is false and it is
                        // treated as a normal item.
                        while (((string)j[ind]["Id"])?.Contains("*Warning*") == true)
                        {
                            ind++;
                        }
                        dat.ObjectString = j[ind].ToString();
                        ind++;
                    }



                }


            }

            return ret;
            

        }


        /// <summary>
        /// A new HttpClient is created and disposed for each call. On success the response is
        /// returned; every unsuccessful status ends in an exception, including 554 and 558 after
        /// their dialog.
        /// </summary>
        private static async Task<HttpResponseMessage> SendRequest(HttpRequestMessage httpRequestMessage, UserToken at, MyScreenData screen = null)
        {
            if (httpRequestMessage == null)
            {
                throw new Exception("HttpRequestMessage is missing");
            }

            if (at == null)
            {
                throw new Exception("AccessToken is missing");
            }

            if (at.AccessToken == null)
            {
                throw new Exception("AccessToken is missing");
            }

            HttpResponseMessage response = null;

            using (var client = new HttpClient())
            {
                client.DefaultRequestHeaders.Authorization = new AuthenticationHeaderValue("Bearer", at.AccessToken);
                client.DefaultRequestHeaders.Add("LocalId", at.LocalId);
                client.DefaultRequestHeaders.Add("ClientApp", API.ClientApp);
                client.DefaultRequestHeaders.Add("UserId", at.CurrentUser?.UserId.ToString());

                response = await client.SendAsync(httpRequestMessage);

                if (!response.IsSuccessStatusCode)
                {
                    // Wait while another error is being shown
                    while (ErrorShown)
                    {
                        // Polls every five seconds until the dialog owner clears the flag.
                        await Task.Delay(5000);
                    }

                    var errorText = new StringBuilder();
                    var content = await response.Content.ReadAsStringAsync();

                    // A body that is not ServerError JSON leaves error null, and the raw content
                    // is then used as the message.
                    ServerError error = null;
                    try
                    {
                        error = JsonConvert.DeserializeObject<ServerError>(content);
                    }
                    catch (Exception)
                    {
                    }

                    if (error?.ErrorMessage != null)
                    {
                        errorText.AppendLine(error.ErrorMessage);
                    }
                    else
                    {
                        errorText.AppendLine("Response: " + content);
                    }

                    // 556 becomes UnauthorizedAccessException; 551 and 553 become MyException with
                    // only the message; 557 becomes MyNotFoundException, which GetDataAsync
                    // rethrows. 555 and 552 become MyValidationException when a screen exists. Any
                    // other code falls through to the detailed MyException below.
                    int status = (int)response.StatusCode;

                    if (status == 556)
                    {
                        throw new UnauthorizedAccessException(errorText.ToString());
                    }

                    if (status == 553)
                    {
                        throw new MyException(errorText.ToString());
                    }

                    if (status == 551)
                    {
                        throw new MyException(errorText.ToString());
                    }

                    // For 554 and 558 with a screen present, the dialog runs first, and the
                    // failure is then thrown like the others.
                    if (status == 554)
                    {
                        if (screen == null)
                        {
                            throw new Exception(errorText.ToString());
                        }

                        if (!ErrorShown)
                        {
                            ErrorShown = true;
                            // After the dialog the user is logged out. ErrorShown stays set for
                            // five more seconds, so other failing requests keep waiting in the
                            // loop above during that time.
                            await screen.ShowMessageBoxWithResult("Logout", screen.Locate("MyClientIdException", false, false), MessageBoxButtons.ok, false);
                            screen.Logout();
                            await Task.Delay(5000);
                            ErrorShown = false;
                        }
                    }
                    else if (status == 558)
                    {
                        if (screen == null)
                        {
                            throw new Exception(errorText.ToString());
                        }

                        if (!ErrorShown)
                        {
                            ErrorShown = true;
                            await screen.ShowMessageBoxWithResult("Reload", screen.Locate("MyUserChangedException", false, false), MessageBoxButtons.ok, false);
                            // The current user is reloaded before navigating to the root page,
                            // with the same five-second hold on ErrorShown as in the logout case.
                            await screen.ApiDataSource.RefreshCurrentUser();
                            screen.Navigate("/", null, true);
                            await Task.Delay(5000);
                            ErrorShown = false;
                        }
                    }
                    else
                    {
                        if (status == 555 && screen != null)
                        {
                            // For 555, PropertyName carries a JSON dictionary from field name to
                            // messages, and it is passed on as the validation set.
                            var validation = JsonConvert.DeserializeObject<Dictionary<string, string[]>>(error.PropertyName);
                            throw new MyValidationException(error.EntityName, validation);
                        }

                        if (status == 557)
                        {
                            throw new MyNotFoundException(errorText.ToString());
                        }

                        if (status == 552 && screen != null)
                        {
                            var concurrency = new Dictionary<string, string[]>()
                            {
                                { "ConcurrencyException", new List<string>() { error?.ErrorMessage }.ToArray() }
                            };
                            // For 552, the server's message is put under the key
                            // "ConcurrencyException", and PropertyName travels along in
                            // EntityString.
                            throw new MyValidationException(error.EntityName, concurrency) { EntityString = error.PropertyName };
                        }

                        // Only the part before "?" is reported, so query parameters stay out of
                        // the error text. The status and stack lines are wrapped in a small-font
                        // HTML tag.
                        var uriParts = httpRequestMessage.RequestUri?.ToString()?.Split("?");
                        errorText.Append("<font size=\"1\">");
                        errorText.AppendLine("Status code: " + status.ToString());
                        errorText.AppendLine("Request uri: " + uriParts[0]);
                        errorText.AppendLine("Stack trace: " + error?.StackTrace);
                        errorText.Append("</font>");
                        throw new MyException(errorText.ToString());
                    }
                    throw new MyException(errorText.ToString());
                }
            }

            return response;
        }



        /// <summary>
        /// Set on the first navigation to the connect page and not cleared in this class, so later
        /// calls without a token return null without navigating again.
        /// </summary>
        bool NavigateToConnect { set; get; }
        public async Task<UserToken> GetAccessToken()
        {
            var at = await ScreenData.GetToken();

            if (at != null)
            {
                return at;
            }
            else if (!NavigateToConnect)
            {
                // To avoid process deadlock for second navigation before the first one has been completed
                NavigateToConnect = true;
                UrlEncoder encoder = UrlEncoder.Create();
                // The page URI is URL-encoded so the whole return address fits into the single
                // segment after "connect/".
                string returnUri = encoder.Encode(ScreenData.PageUri);
                ScreenData.Navigate("connect/" + returnUri, (object[])null);


            }
            return null;
        }

        /// <summary>
        /// Asks the "MSLogin" query for a token in Summary and builds the login address from
        /// UriData. For UriData "X/api/", the result is "X/mslogin?watoken=abc". Replace changes
        /// every "/api/" occurrence, and null is returned after a shown error.
        /// </summary>
        public async Task<string> GetMSLoginUri()
        {

            try
            {
                UserToken at = await GetAccessToken();
                var p = ParamsHelper.CreateQueryParams(default(MyQueryParams));
                p.IsCompleted = true;
                p.QueryNamespace = "MSLogin";
                var x = await GetDataAsyncExe<ApiData>(p, at, ScreenData);

                var rr = (x.FirstOrDefault());
                if (rr == null || rr.Summary == null)
                {
                    throw new Exception("No data from api");
                }


                return API.UriData.Replace("/api/", "/mslogin" + "?" + $"watoken={rr?.Summary}");



            }
            catch (Exception ex)
            {
                ScreenData.ShowError(ex);




            }

            return null;




        }


        /// <summary>
        /// No screen is passed to GetDataAsyncExe, so warnings and validation messages are not
        /// shown, and a 554 or 558 response throws instead of opening a dialog. The result is
        /// stored on ScreenData.Token.CurrentUser and read back from there.
        /// </summary>
        public async Task<ApiUser> RefreshCurrentUser()
        {
            UserToken at = await GetAccessToken();
            if (at == null)
            {
                return null;
            }

            var p = ParamsHelper.CreateQueryParams("Refresh");
            p.LoadData();

            UserToken token = ScreenData.Token;
            var x = await GetDataAsyncExe<ApiUser>(p, at);
            token.CurrentUser =  x.FirstOrDefault();



            return ScreenData.Token.CurrentUser;
        }
        /// <summary>
        /// Static, with no screen, so every API failure reaches the caller as an exception. Both
        /// AccessToken and LocalId are required because SendRequest sends them as headers.
        /// </summary>
        public static async Task<ApiUser> LoginToAPI(UserToken Token)
        {
            if (Token?.AccessToken == null)
            {
                throw new Exception("Access token is missing");
            }
            if (Token?.LocalId == null)
            {
                throw new Exception("LocalId is missing");
            }

            var p = ParamsHelper.CreateQueryParams("Insert");
            p.LoadData();

            return (await GetDataAsyncExe<ApiUser>(p, Token)).FirstOrDefault();



        }



    }

    /// <summary>
    /// Builds its payload once, at construction, from the shared localizer. Res is fixed at 100;
    /// Summary holds the collected errors, Inf the search dictionary and RowVersion the title
    /// dictionary, each as JSON.
    /// </summary>
    public class TranslateReport
    {
        public ApiData Data { set; get; }

        public TranslateReport()
        {
            Data = new ApiData() { Res = 100, Summary = GetExcs(MyAppData.Instance.Localizator.ScreenErrorDic), Inf= GetDic(MyAppData.Instance.Localizator.ScreenSearchDic), RowVersion = Newtonsoft.Json.JsonConvert.SerializeObject(MyAppData.Instance.Localizator.ScreenTitleDic) };
        }

        /// <summary>
        /// Turns each list into an array before serializing; keys are copied unchanged.
        /// </summary>
        static string GetDic(Dictionary<string, List<string>> SourceDic)
        {
            Dictionary<string, string[]> dList1 = new Dictionary<string, string[]>();
            foreach (var keyVal in SourceDic)
            {
                dList1.Add(keyVal.Key, keyVal.Value.ToArray());

            }


            return Newtonsoft.Json.JsonConvert.SerializeObject(dList1);
        }
        static string GetExcs(Dictionary<string, List<Exception>> SourceDic)
        {
            Dictionary<string, string[]> dList1 = new Dictionary<string, string[]>();
            foreach (var keyVal in SourceDic)
            {
                List<string> mylist = new List<string>();
                foreach (var ex in keyVal.Value)
                {
                    // Each exception becomes "message|stack|ticks". Pipes inside the message and
                    // stack are replaced with '*', so splitting on '|' always yields three fields.
                    // A null message gives an empty first field, and the ticks record when the
                    // report was built, not when the exception happened.
                    mylist.Add(ex.Message?.Replace('|', '*') + "|" + ex.StackTrace?.Replace('|', '*') + "|" + DateTime.UtcNow.Ticks.ToString());
                }

                dList1.Add(keyVal.Key, mylist.ToArray());

            }


            return Newtonsoft.Json.JsonConvert.SerializeObject(dList1);
        }
    }


}
