/*
 * Tests sign-in, token handling and the user's own settings by rendering the app's components in a
 * bUnit context against the data API that DataApiServer starts in this process. Most tests take a
 * signed-in screen from DataApiServer.Screen, change the shared token or DataSource.API, render or
 * call something, then poll with DataApiServer.Until for a navigation, markup or stored data. The
 * token, DataSource.API and the user info file are static and shared, so tests that change them
 * put them back in finally blocks, often by calling Screen again to sign the shared token back in.
 * Type, Edit and Pick drive dialogs by label caption, save button and combobox entry.
 */
using BraviVan.Login;
using Bunit.TestDoubles;
using Bunit.Rendering;
using BraviVan.API;
using BraviVan.Components;
using BraviVan.Models;
using Microsoft.AspNetCore.Components;
using PridaTra;
using static PridaTra.GlobalFunctions;
using Microsoft.AspNetCore.Components.Authorization;
using Microsoft.Extensions.DependencyInjection;
using Microsoft.Identity.Client;
using System.Security.Claims;

namespace BraviVan.Tests;

[Collection(DataApiCollection.Name)]
public class AccountTests : BunitContext
{
    /// <summary>
    /// Signs in one fixed user, with the login the first test expects in CurrentUser.Login, for one
    /// hour; the logout test calls it directly.
    /// </summary>
    readonly AuthService SignIn = new(new PublicClientApplication("Anna Nováková", "anna.novakova@example.test", "test-oid", TimeSpan.FromHours(1)), "B2C_1_signin", ["api"]);

    /// <summary>
    /// Kept so a test can set the authorized user and claims after construction, as the expired
    /// sign-in test does.
    /// </summary>
    readonly BunitAuthorizationContext Auth;

    public AccountTests()
    {
        Auth = this.AddAuthorization();
        // Registered as its concrete type, so tests resolve MyAuthenticationStateProvider itself,
        // as the logout test does.
        Services.AddSingleton(new MyAuthenticationStateProvider());
        Services.AddSingleton(SignIn);
    }

    [Theory]
    [InlineData("adresy%3Fid%3D5", "http://localhost/adresy?id=5")]
    [InlineData("https%3A%2F%2Fjinde.example.test%2Fadresy", "http://localhost/")]
    public async Task ASignedOutPageSignsInLogsInToTheApiAndReturnsToItsPageOnThisSiteOnly(string returnPage, string landed)
    {
        var screen = await DataApiServer.Screen(this);
        // With no token and no user, ConnectApi must sign in and log in to the API itself instead
        // of reusing the screen's login.
        screen.Token.AccessToken = null;
        screen.Token.CurrentUser = null;
        try
        {
            var nav = Services.GetRequiredService<BunitNavigationManager>();
            var connect = Render<ConnectApi>(p => p.Add(c => c.ReturnPage, returnPage));

            // The sign-in completes without a render to wait for, so the test polls for the first
            // navigation.
            await DataApiServer.Until(() => Assert.NotEmpty(nav.History));
            Assert.Equal(landed, nav.Uri);
            Assert.Equal("anna.novakova@example.test", screen.Token.CurrentUser.Login);
            // Success clears the stored connection state, so a later connect is not taken for a
            // repeated redirect.
            Assert.Contains(JSInterop.Invocations["localStorageHandler.removeItem"], i => ConnectApi.ConnectionStateName.Equals(i.Arguments[0]));
        }
        finally
        {
            // Deleted so later tests do not find this test's signed-in user.
            MyAuthenticationStateProvider.UserInfoFile.Delete();
        }
    }

    [Fact]
    public async Task AUserTheApiDoesNotKnowIsToldAccessIsNotAllowed()
    {
        // Registered after the constructor's AuthService; the service provider resolves the last
        // registration, so ConnectApi signs in this user, whom the API does not know.
        Services.AddSingleton(new AuthService(new PublicClientApplication("Cizí", "cizi@example.test", "test-oid", TimeSpan.FromHours(1)), "B2C_1_signin", ["api"]));
        var screen = await DataApiServer.Screen(this);
        screen.Token.AccessToken = null;
        screen.Token.CurrentUser = null;
        try
        {
            var connect = Render<ConnectApi>(p => p.Add(c => c.ReturnPage, "adresy"));
            connect.WaitForAssertion(() => Assert.Contains("Access to application 'BraviVan' is not allowed", connect.Markup), TimeSpan.FromSeconds(15));
            // A refused user stays on the connect page: nothing is navigated.
            Assert.Empty(Services.GetRequiredService<BunitNavigationManager>().History);
        }
        finally
        {
            MyAuthenticationStateProvider.UserInfoFile.Delete();
            // Screen runs again to sign the shared token back in as the known user, since this
            // test cleared it.
            await DataApiServer.Screen(this);
        }
    }

    [Fact]
    public async Task ARequestWithoutATokenGoesToConnectWithItsPage()
    {
        var screen = await DataApiServer.Screen(this);
        // PageUri is the page the redirect is to return to.
        screen.PageUri = "adresy/5";
        screen.Token.AccessToken = null;
        try
        {
            await screen.LoadDataAsync<CurrentUser>(ParamsHelper.CreateQueryParams(), false, false);
            var nav = Services.GetRequiredService<BunitNavigationManager>();
            await DataApiServer.Until(() => Assert.StartsWith("http://localhost/connect/", nav.Uri));
            // The rest of the address after connect/ is the encoded page; decoded, it is exactly
            // "adresy/5".
            Assert.Equal("adresy/5", System.Web.HttpUtility.UrlDecode(nav.Uri["http://localhost/connect/".Length..]));
        }
        finally
        {
            await DataApiServer.Screen(this);
        }
    }

    [Fact]
    public async Task AnExpiredSignInGoesToConnectOnlyWithThePageTheUserIsOn()
    {
        var screen = await DataApiServer.Screen(this);
        Auth.SetAuthorized("Anna Nováková");
        Auth.SetClaims(new Claim("oid", "test-oid"), new Claim("emails", "tester@example.test"));
        var nav = Services.GetRequiredService<BunitNavigationManager>();
        // Set for this test only and reset to null in the finally block.
        DataSource.API.CheckSeconds = "1";
        try
        {
            // History starts on connect/log, as if the user had arrived at the connect page for
            // log.
            nav.NavigateTo("connect/log");
            var connect = Render<ConnectApi>(p => p.Add(c => c.ReturnPage, "log"));
            await DataApiServer.Until(() => Assert.Equal("http://localhost/log", nav.Uri));
            // The connect page shows only its own layout: it has no screen of its own.
            Assert.Empty(connect.FindAll("a[href=logout]"));
            // The connect page is removed so only MyScreen is rendered when the sign-in expires.
            await DisposeComponentsAsync();
            Render<MyScreen>(p => p.Add(s => s.Content, s => b => b.AddMarkupContent(0, "<p>log</p>")));
            // Removing the user info and setting ValidTo to now makes the signed-in token expired
            // while MyScreen is shown.
            MyAuthenticationStateProvider.UserInfoFile.Delete();
            screen.Token.ValidTo = DateTimeOffset.Now;

            await DataApiServer.Until(() => Assert.StartsWith("http://localhost/connect/", nav.Uri));
            // Each connect navigation carries only "log", so a return page never itself holds a
            // connect/ address.
            Assert.All(nav.History.Select(h => h.Uri).Where(u => u.StartsWith("connect/")), u => Assert.Equal("log", System.Web.HttpUtility.UrlDecode(u["connect/".Length..])));
        }
        finally
        {
            DataSource.API.CheckSeconds = null;
            await DisposeComponentsAsync();
            await DataApiServer.Screen(this);
        }
    }

    [Fact]
    public async Task ASecondSignInForTheSamePageIsARedirectLoop()
    {
        // Local storage answers with a stored connection state naming adresy, the same page this
        // connect is for.
        JSInterop.Mode = JSRuntimeMode.Loose;
        JSInterop.Setup<string>("localStorageHandler.getItem", ConnectApi.ConnectionStateName).SetResult("nastaveni;adresy");
        var connect = Render<ConnectApi>(p => p.Add(c => c.ReturnPage, "adresy"));

        connect.WaitForAssertion(() => Assert.Contains("Multiple redirects detected", connect.Markup), TimeSpan.FromSeconds(5));
        // The stored state is reset by writing a null value.
        Assert.Contains(JSInterop.Invocations["localStorageHandler.setItem"], i => i.Arguments[1] == null);
    }

    [Theory]
    [InlineData(1, "token")]
    [InlineData(-1, null)]
    public void AnAccessTokenReadsAsNoneOnceItHasExpired(int minutes, string read)
    {
        // With minutes = 1 the token is still valid and reads back; with -1 ValidTo is past and
        // AccessToken reads null.
        var token = new UserToken { AccessToken = "token", ValidTo = DateTimeOffset.Now.AddMinutes(minutes) };
        Assert.Equal(read, token.AccessToken);
    }

    [Theory]
    [InlineData("test-oid", true)]
    [InlineData("other-oid", false)]
    public async Task TheTokenIsKeptForTheSameUserAndDroppedForAnother(string oid, bool kept)
    {
        var screen = await DataApiServer.Screen(this);
        var token = screen.Token;
        // Both cases carry an emails claim unlike the one Screen used, so only the oid decides:
        // "test-oid" returns the shared token, "other-oid" does not.
        var other = new AuthenticationState(new ClaimsPrincipal(new ClaimsIdentity([new Claim("oid", oid), new Claim("emails", "x@example.test")], "test")));
        Assert.Equal(kept, ValidTokens.GetToken(other) == token);
        // Puts the shared token back signed in for later tests.
        await DataApiServer.Screen(this);
    }

    /// <summary>
    /// Finds the label with this caption, follows its for attribute to the field, then raises input
    /// and focusout on the field's input, as a user typing and leaving the field does.
    /// </summary>
    static async Task Type(IRenderedComponent<ContainerFragment> cut, string caption, string text)
    {
        var id = cut.FindAll("label").First(l => l.TextContent == caption).GetAttribute("for");
        await cut.InvokeAsync(() => cut.Find($"[id='{id}'] input").Input(text));
        await cut.InvokeAsync(() => cut.Find($"[id='{id}'] input").FocusOut());
    }

    /// <summary>
    /// Renders the dialog component T inside the screen's cascade and opens it for value; the
    /// returned task is discarded, and the dialog counts as open once its Uložit button renders.
    /// </summary>
    async Task<IRenderedComponent<ContainerFragment>> Edit<T>(MyScreenData screen, object value) where T : IComponent
    {
        var dialog = DataApiServer.InScreen(this, screen, typeof(T));
        await dialog.InvokeAsync(() => { _ = screen.OpenEdit(value, typeof(T).Name); });
        dialog.WaitForElement("button[title^=Uložit]");
        return dialog;
    }

    [Fact]
    public async Task TheUsersOwnSettingsSaveAndShowAgainAfterTheReload()
    {
        var screen = await DataApiServer.Screen(this);
        var me = (await screen.LoadDataAsync<CurrentUser>(ParamsHelper.CreateQueryParams())).Single();
        var dialog = await Edit<EditCurrentUser>(screen, me);
        await Type(dialog, "Telefon", "+420 777 123 456");
        // The save button turns enabled only after the change is taken, so the test waits for that
        // before clicking.
        dialog.WaitForElement("button[title^=Uložit]:not([disabled])", TimeSpan.FromSeconds(5));
        await dialog.InvokeAsync(() => dialog.Find("button[title^=Uložit]:not([disabled])").Click());

        var nav = Services.GetRequiredService<BunitNavigationManager>();
        // Saving the user's settings forces a full reload: the one navigation has ForceLoad set.
        await DataApiServer.Until(() => Assert.True(nav.History.Single().Options.ForceLoad));
        // Reading the user back from the API shows the saved number.
        Assert.Equal("+420 777 123 456", (await screen.LoadDataAsync<CurrentUser>(ParamsHelper.CreateQueryParams())).Single().PhoneNumber);
    }

    /// <summary>
    /// Zakladni shows neither part, SMTP_server shows the server fields, and Office_365 shows the
    /// Microsoft sign-in button.
    /// </summary>
    [Theory]
    [InlineData(SendByEnum.Zakladni, false, false)]
    [InlineData(SendByEnum.SMTP_server, true, false)]
    [InlineData(SendByEnum.Office_365, false, true)]
    public async Task TheMailModeShowsTheServerFieldsOrTheMicrosoftSignIn(SendByEnum mode, bool server, bool microsoft)
    {
        var screen = await DataApiServer.Screen(this);
        // SendByMenu holds the enum's integer value as a string.
        var dialog = await Edit<EditEmail>(screen, new CurrentUserEmail { Id = "1", SendByMenu = ((int)mode).ToString() });
        Assert.Equal(server, dialog.FindAll("label").Any(l => l.TextContent == screen.Locate("SMTPServer")));
        Assert.Equal(microsoft, dialog.FindAll("button").Any(b => b.TextContent.Contains(screen.Locate("Prihlasit"))));
    }

    [Fact]
    public async Task TheMailServerSettingsSaveAndShowAgain()
    {
        var screen = await DataApiServer.Screen(this);
        var mail = (await screen.LoadDataAsync<CurrentUserEmail>(ParamsHelper.CreateQueryParams())).Single();
        // The SMTP mode is saved first so the dialog shows the server field to type into.
        mail.SendByMenu = ((int)SendByEnum.SMTP_server).ToString();
        mail = await screen.SubmitChanges(mail);
        var dialog = await Edit<EditEmail>(screen, mail);
        await Type(dialog, screen.Locate("SMTPServer"), "smtp.example.test");
        dialog.WaitForElement("button[title^=Uložit]:not([disabled])", TimeSpan.FromSeconds(5));
        await dialog.InvokeAsync(() => dialog.Find("button[title^=Uložit]:not([disabled])").Click());

        // The dialog closing, with no .modal left, marks the save as finished.
        dialog.WaitForAssertion(() => Assert.Empty(dialog.FindAll(".modal")), TimeSpan.FromSeconds(5));
        Assert.Equal("smtp.example.test", (await screen.LoadDataAsync<CurrentUserEmail>(ParamsHelper.CreateQueryParams())).Single().SMTPServer);
    }

    [Fact]
    public async Task SwitchingTheCompanyReloadsWithTheOtherCompany()
    {
        var screen = await DataApiServer.Screen(this);
        // The company the shared user is in now, built from the token's CurrentUser.
        var current = new ApiCompany { Id = screen.Token.CurrentUser.CompanyId.ToString(), CompanyName = screen.Token.CurrentUser.CompanyName };
        var dialog = await Edit<EditApiCompany>(screen, current);
        dialog.WaitForAssertion(() => Assert.Contains("Zkušební firma v.o.s.", dialog.Markup), TimeSpan.FromSeconds(5));
        await dialog.InvokeAsync(() => dialog.FindAll("tr").First(r => r.TextContent.Contains("Zkušební firma")).Click());
        dialog.WaitForElement("button[title^=Uložit]:not([disabled])", TimeSpan.FromSeconds(5));
        await dialog.InvokeAsync(() => dialog.Find("button[title^=Uložit]:not([disabled])").Click());

        var nav = Services.GetRequiredService<BunitNavigationManager>();
        // Switching the company reloads the site root with ForceLoad, and the token's user is then
        // in the other company.
        await DataApiServer.Until(() => Assert.Equal(("http://localhost/", true), (nav.Uri, nav.History.Single().Options.ForceLoad)));
        Assert.Equal("Zkušební firma v.o.s.", screen.Token.CurrentUser.CompanyName);
        // Switches back, with NewId equal to the original Id, so later tests see the original
        // company.
        await screen.SubmitChanges(new ApiCompany { Id = current.Id, NewId = current.Id });
    }

    [Fact]
    public async Task LogoutSignsOutAndEndsAtConnect()
    {
        JSInterop.Mode = JSRuntimeMode.Loose;
        // Signs in and logs in first, so Logout has a signed-in user to sign out.
        Services.GetRequiredService<MyAuthenticationStateProvider>().Login(await SignIn.SignInInteractively(System.Threading.CancellationToken.None));
        var logout = Render<Logout>();

        var nav = Services.GetRequiredService<BunitNavigationManager>();
        await DataApiServer.Until(() => Assert.Equal("http://localhost/connect", nav.Uri));
        // Logging out leaves no user info stored.
        Assert.Null(MyAuthenticationStateProvider.UserInfoFile.Read());
        // The next connect is a fresh sign-in, not a second redirect for the same page.
        Assert.Contains(JSInterop.Invocations["localStorageHandler.removeItem"], i => ConnectApi.ConnectionStateName.Equals(i.Arguments[0]));
    }

    [Fact]
    public async Task AnAnswerThatTheClientIsUnknownEndsTheSignIn()
    {
        var screen = await DataApiServer.Screen(this);
        bool loggedOut = false;
        screen.OnLogOut += (s, e) => loggedOut = true;
        screen.OnShowMessageBox += (s, e) => screen.MessageBoxResult = MyMessagebox.MessageBoxResults.ok;
        var app = DataSource.API.ClientApp;
        // With an empty ClientApp the API answers that the client is unknown; the handler above
        // answers each message box with ok.
        DataSource.API.ClientApp = "";
        try
        {
            await screen.LoadDataAsync<CurrentUser>(ParamsHelper.CreateQueryParams(), false, false);
            // After the dialog the call still fails: a delete the API refused is not reported done.
            Assert.False(await screen.ApiDataSource.DeleteDataAsync("1", "adresablazor"));
        }
        finally
        {
            DataSource.API.ClientApp = app;
        }
        // Checked after ClientApp is put back: that answer must have logged the user out.
        Assert.True(loggedOut);
    }

    [Fact]
    public async Task ACertificateFileIsStoredAndListedAndGetsASetting()
    {
        var screen = await DataApiServer.Screen(this);
        var cut = DataApiServer.InScreen(this, screen, typeof(EditCertificates), typeof(MyImportDialog), typeof(CertificateSettingsList), typeof(EditCertificateSetting));
        await cut.InvokeAsync(() => { _ = screen.OpenDialog("EditCertificates", "Certifikáty", []); });
        // The first dialog picks the certificate type from its combobox before a file is chosen.
        await Pick(cut, "button[title=" + screen.Locate("Add") + "]", "Certifikát pro podání");
        // A self-signed 2048-bit RSA certificate is made at run time and uploaded as a
        // password-protected PFX, so no certificate file is needed.
        using var key = System.Security.Cryptography.RSA.Create(2048);
        using var cert = new System.Security.Cryptography.X509Certificates.CertificateRequest("CN=Podpis", key, System.Security.Cryptography.HashAlgorithmName.SHA256, System.Security.Cryptography.RSASignaturePadding.Pkcs1)
            .CreateSelfSigned(DateTimeOffset.Now, DateTimeOffset.Now.AddYears(1));
        cut.FindComponent<Microsoft.AspNetCore.Components.Forms.InputFile>().UploadFiles(InputFileContent.CreateFromBinary(cert.Export(System.Security.Cryptography.X509Certificates.X509ContentType.Pfx, "heslo"), "podpis.p12"));
        cut.WaitForAssertion(() => Assert.Contains("podpis.p12", cut.Markup), TimeSpan.FromSeconds(5));
        // The password typed here is the one the PFX was exported with.
        await cut.InvokeAsync(() => cut.Find("input[type=password]").Input("heslo"));
        await cut.InvokeAsync(() => cut.Find("input[type=password]").FocusOut());
        cut.WaitForElement("button[title^=Uložit]:not([disabled])", TimeSpan.FromSeconds(5));
        await cut.InvokeAsync(() => cut.Find("button[title^=Uložit]:not([disabled])").Click());
        cut.WaitForAssertion(() => Assert.Contains(cut.FindAll("td"), td => td.TextContent == "podpis.p12"), TimeSpan.FromSeconds(5));

        // Selecting the stored file's row enables the settings button, which opens the dialog
        // where a setting is added.
        await cut.InvokeAsync(() => cut.FindAll("tr").First(r => r.TextContent.Contains("podpis.p12")).Click());
        await cut.InvokeAsync(() => cut.Find("button[title=" + screen.Locate("Nastaveni") + "]:not([disabled])").Click());
        await Pick(cut, "button[title=" + screen.Locate("Add") + "]", "Podpis podání");
        cut.WaitForElement("button[title^=Uložit]:not([disabled])", TimeSpan.FromSeconds(5));
        await cut.InvokeAsync(() => cut.Find("button[title^=Uložit]:not([disabled])").Click());
        // Settings are read for the podaniCert certificate type only.
        var settings = new MyQueryParams();
        settings.AddValue("CertificateType", (int)BlobFile.BlobType.podaniCert);
        bool stored = false;
        // Polls up to 50 times, 100 ms apart, so about five seconds, for a setting with
        // ParameterId Podani; the delay runs after each failed check.
        for (int i = 0; i < 50 && !stored; i++, await Task.Delay(100))
            stored = (await screen.LoadDataAsync<CertificateSetting>(settings, false)).Any(s => s.ParameterId == "Podani");
        Assert.True(stored);
    }

    /// <summary>Clicks the button that opens an edit dialog, then picks the entry of its combobox.</summary>
    static async Task Pick(IRenderedComponent<ContainerFragment> cut, string opener, string entry)
    {
        // Of several matching openers, the last one found is clicked.
        cut.WaitForElement(opener);
        await cut.InvokeAsync(() => cut.FindAll(opener).Last().Click());
        cut.WaitForElement("button[data-combobox]");
        await cut.InvokeAsync(() => cut.Find("button[data-combobox]").FocusIn());
        await cut.InvokeAsync(() => cut.Find("button[data-combobox]").Click());
        // The entry is clicked only once the dropdown is open and lists it.
        cut.WaitForAssertion(() => Assert.Contains(cut.FindAll(".dropdown-menu.show .dropdown-item"), i => i.TextContent.Contains(entry)), TimeSpan.FromSeconds(5));
        await cut.InvokeAsync(() => cut.FindAll(".dropdown-menu.show .dropdown-item").First(i => i.TextContent.Contains(entry)).Click());
    }

    [Fact]
    public async Task AnAnswerThatTheUserHasChangedReloadsWithTheSignedInUser()
    {
        var screen = await DataApiServer.Screen(this);
        screen.OnShowMessageBox += (s, e) => screen.MessageBoxResult = MyMessagebox.MessageBoxResults.ok;
        // A UserId unlike the one the API logged in makes the API answer that the user has
        // changed.
        screen.Token.CurrentUser.UserId = 2;

        await screen.LoadDataAsync<CurrentUser>(ParamsHelper.CreateQueryParams(), false, false);
        // After the dialog the user is logged in again, so the token's user has UserId 1, and the
        // site root is reloaded with ForceLoad.
        Assert.Equal(1, screen.Token.CurrentUser.UserId);
        var nav = Services.GetRequiredService<BunitNavigationManager>();
        Assert.Equal(("http://localhost/", true), (nav.Uri, nav.History.Single().Options.ForceLoad));
    }
}
