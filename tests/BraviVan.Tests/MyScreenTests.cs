/*
 * Renders the MyScreen page shell, signed in or out, and checks what it does around its content.
 * That covers reporting the browser width, hosting the message box, handling Escape and menu keys,
 * the Microsoft account link and unlink round trip, a logout pushed by the server, and where an
 * unauthenticated visit lands. Shown renders the page with a signed-in state and captures the
 * screen data handed to OnInit, which the tests then drive. The class is in the data API
 * collection because it calls the running server and changes static settings that other tests
 * read.
 */
using BraviVan.API;
using BraviVan.Components;
using BraviVan.Models;
using PridaTra;
using Bunit.TestDoubles;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Authorization;
using Microsoft.Extensions.DependencyInjection;
using System.Reflection;
using System.Security.Claims;
using Microsoft.AspNetCore.Components.Web;
using WelreDex;
using static BraviVan.Components.MyMessagebox;

namespace BraviVan.Tests;

[Collection(DataApiCollection.Name)]
public class MyScreenTests : BunitContext
{
    /// <summary>
    /// A principal with only oid and emails claims. The non-empty authentication type makes the
    /// identity count as authenticated.
    /// </summary>
    static Task<AuthenticationState> SignedIn() => Task.FromResult(new AuthenticationState(new ClaimsPrincipal(
        new ClaimsIdentity([new Claim("oid", "test-oid"), new Claim("emails", "tester@example.test")], "test"))));

    /// <summary>A signed-in page showing the content, once its screen is built.</summary>
    async Task<(IRenderedComponent<MyScreen> cut, MyScreenData screen)> Shown(RenderFragment content)
    {
        MyScreenData screen = null;
        var cut = Render<MyScreen>(p => p
            .AddCascadingValue(SignedIn())
            .Add(s => s.OnInit, (MyScreenData s) => screen = s)
            .Add(s => s.Content, s => content));
        // OnInit fires only once the page has built its screen, so Until retries until the
        // captured value is set.
        await DataApiServer.Until(() => Assert.NotNull(screen));
        return (cut, screen);
    }

    [Fact]
    public async Task ASignedInPageGetsItsScreenWithTheBrowserWidthAndAnswersTheMessageBox()
    {
        // The returned screen is not kept, because MyScreen builds its own screen and hands it
        // over through OnInit.
        await DataApiServer.Screen(this);
        // Every attach call returns 1280, the width the screen must then report as BrowserWidth.
        JSInterop.Setup<int>("bravivan.screen.attach", _ => true).SetResult(1280);
        var (cut, screen) = await Shown(b => b.AddMarkupContent(0, "<p id=\"content\">list</p>"));

        cut.WaitForAssertion(() => Assert.Equal(1280, screen?.BrowserWidth), TimeSpan.FromSeconds(5));
        Assert.NotNull(cut.Find("#content"));
        var answer = screen.ShowMessageBoxWithResult("Smazat", "Smazat adresu?", MessageBoxButtons.yesno);
        cut.WaitForAssertion(() => Assert.Contains("Smazat adresu?", cut.Markup));
        // For a yes/no box the first footer button answers yes.
        cut.FindAll(".modal-footer button")[0].Click();
        Assert.Equal(MessageBoxResults.yes, await answer.WaitAsync(TimeSpan.FromSeconds(5)));
    }

    [Fact]
    public async Task WhileAMessageBoxIsOpenEscapeDoesNotAskItsQuestionAgain()
    {
        await DataApiServer.Screen(this);
        JSInterop.Setup<int>("bravivan.screen.attach", _ => true).SetResult(1280);
        var (cut, screen) = await Shown(b => { b.OpenComponent<TestAdresaEdit>(0); b.CloseComponent(); });
        // Creates the record on the server so the edit form has something real to open, and it is
        // deleted again at the end.
        var item = await cut.InvokeAsync(() => screen.SubmitChanges(new AdresaBlazor { Nazev = "Escape", Mesto = "Brno", Slozka = "1" }));
        await cut.InvokeAsync(() => { _ = screen.OpenEdit(item, nameof(TestAdresaEdit)); });
        cut.WaitForElement("button[title^=Uložit]");
        // The city input is found through its label's for attribute. That id may sit on the input
        // itself or on a wrapper around it, hence the two selectors.
        var id = cut.FindAll("label").First(l => l.TextContent == "Město").GetAttribute("for");
        var city = cut.Find($"[id='{id}'] input, input[id='{id}']");
        city.Input("Kolín");
        // Typing a new city and leaving the field makes the record changed, which is why Escape
        // then asks the save question.
        city.FocusOut();

        var escape = new KeyboardEventArgs { Key = "Escape" };
        await cut.InvokeAsync(() => cut.Instance.ScreenKeyDown(escape));
        cut.WaitForAssertion(() => Assert.Contains("Uložit změny?", cut.Markup));
        // A second Escape arrives while the question is still open. The delay gives any repeated
        // box time to render before the count.
        await cut.InvokeAsync(() => cut.Instance.ScreenKeyDown(escape));
        await Task.Delay(500);
        // Splitting on the question text and skipping the first piece counts how often the
        // question appears, which must be exactly once.
        Assert.Single(cut.Markup.Split("Uložit změny?").Skip(1));
        // Answering Ne closes the edit without saving, and the record is then deleted so it does
        // not stay on the server for other tests.
        cut.FindAll(".modal-footer button").Single(b => b.TextContent == "Ne").Click();
        await cut.InvokeAsync(() => screen.DeleteEntity(item));
    }

    /// <summary>
    /// ArrowDown and Enter alone must not open the single link. After m, ArrowDown selects the link
    /// and Enter opens it exactly once.
    /// </summary>
    [Theory]
    [InlineData("ArrowDown Enter", 0)]
    [InlineData("m ArrowDown Enter", 1)]
    public async Task TheArrowsAndEnterOpenAMenuLinkOnlyOnceMHasStartedTheMenu(string keys, int opened)
    {
        await DataApiServer.Screen(this);
        int got = 0;
        var (cut, _) = await Shown(b =>
        {
            b.OpenComponent<MyMenuItem>(0);
            b.AddComponentParameter(1, "Links", (RenderFragment)(l =>
            {
                l.OpenComponent<MyLink>(0);
                l.AddComponentParameter(1, "Content", "Log");
                // Counts the link's clicks, which the assertion compares with the expected number
                // of openings.
                l.AddComponentParameter(2, "OnClick", EventCallback.Factory.Create<MouseEventArgs>(this, () => got++));
                l.CloseComponent();
            }));
            b.CloseComponent();
        });
        foreach (var key in keys.Split(' '))
            await cut.InvokeAsync(() => cut.Instance.MenuKey(key));

        await Task.Delay(100);
        Assert.Equal(opened, got);
    }

    [Fact]
    public async Task AMicrosoftSignInTheScreenOpensIsCompletedOnceTheAccountHasChanged()
    {
        await DataApiServer.Screen(this);
        var (_, screen) = await Shown(b => b.AddMarkupContent(0, "<p>e-mail</p>"));
        int completed = 0;
        screen.OnMSLoginCompleted += (s, e) => completed++;
        using var http = new System.Net.Http.HttpClient();

        // The first round links the account and the second unlinks it, each opening one more
        // GoToUrl call.
        foreach (var (request, opened, account) in new[] { ("link", 1, "anna.novakova@example.test"), ("unlink", 2, null) })
        {
            if (request == "link") screen.LoginToMSAccount = true; else screen.LogoutFromMSAccount = true;
            await DataApiServer.Until(() => Assert.Equal(opened, JSInterop.Invocations["bravivan.jsHelper.GoToUrl"].Count));
            // The page the tab opens links (or unlinks) the mailbox.
            (await http.GetAsync((string)JSInterop.Invocations["bravivan.jsHelper.GoToUrl"].Last().Arguments[0])).EnsureSuccessStatusCode();
            await DataApiServer.Until(() => Assert.Equal(opened, completed));
            // After each round both request flags are cleared, and the account is set after
            // linking and null after unlinking.
            Assert.Equal((false, false, account), (screen.LoginToMSAccount, screen.LogoutFromMSAccount, screen.Token.CurrentUser.MSAccount));
        }
    }

    [Fact]
    public async Task AForcedLogoutReachesTheUserOnThePageHeMovedTo()
    {
        await DataApiServer.Screen(this);
        var nav = Services.GetRequiredService<BunitNavigationManager>();
        // Reflection reaches the server's private static user list so the test can set one user's
        // LogOut flag directly.
        var user = ((List<ApiUser>)typeof(DataApi.Api).GetField("Users", BindingFlags.NonPublic | BindingFlags.Static).GetValue(null))
            .Single(u => u.Login == "anna.novakova@example.test");
        // Set to one second so the check leading to the logout comes quickly. It and the user's
        // flag are reset in finally because both are shared server state.
        DataSource.API.CheckSeconds = "1";
        try
        {
            await Shown(b => b.AddMarkupContent(0, "<p>list</p>"));
            // The first page is disposed before navigating, so the logout can only reach the user
            // through the page rendered at log.
            await DisposeComponentsAsync();
            nav.NavigateTo("log");
            await Shown(b => b.AddMarkupContent(0, "<p>log</p>"));
            // The server's one-time answer that ends the sign-in, sent while the user is on log.
            user.LogOut = 1;

            // The forced logout must take the user to the logout route.
            await DataApiServer.Until(() => Assert.Equal("http://localhost/logout", nav.Uri));
        }
        finally
        {
            DataSource.API.CheckSeconds = null;
            user.LogOut = 0;
            await DisposeComponentsAsync();
        }
    }

    [Theory]
    [InlineData(true, "http://localhost/log")]
    [InlineData(false, "http://localhost/connect/log")]
    public void ASignedOutPageShowsItsNotAuthorizedContentOrGoesToConnectAndBack(bool hasNotAuthorized, string landed)
    {
        // Loose mode lets JS calls this test did not set up return defaults instead of failing.
        JSInterop.Mode = JSRuntimeMode.Loose;
        var nav = Services.GetRequiredService<BunitNavigationManager>();
        nav.NavigateTo("log");
        var cut = Render<MyScreen>(p =>
        {
            p.AddCascadingValue(Task.FromResult(new AuthenticationState(new ClaimsPrincipal(new ClaimsIdentity()))));
            if (hasNotAuthorized)
                p.Add(s => s.NotAuthorized, b => b.AddMarkupContent(0, "<p>sign in first</p>"));
        });

        // With NotAuthorized content the page stays on log and shows it. Without that content it
        // redirects to connect followed by the current path.
        Assert.Equal(landed, nav.Uri);
        Assert.Equal(hasNotAuthorized, cut.Markup.Contains("sign in first"));
    }
}
