/*
 * Renders the notice-related components against the data API server: reminders, the notification
 * bell, the version history, the change log, stored reports and the embedded BI report page.
 * Dialogs are opened through Open, which renders the component with the screen cascaded and asks
 * the screen to open it by name. The tests then wait on markup or on recorded JS calls such as
 * GoToUrl and downloadFileFromStream.
 */
using BraviVan.Components;
using BraviVan.Models;
using Microsoft.JSInterop;
using PridaTra;
using WelreDex;

namespace BraviVan.Tests;

[Collection(DataApiCollection.Name)]
public class NoticesTests : BunitContext
{
    /// <summary>
    /// The task OpenDialog returns is discarded, because these tests only look at the open dialog
    /// and never wait for it to close.
    /// </summary>
    async Task<(MyScreenData, IRenderedComponent<T>)> Open<T>(string name, params object[] args) where T : Microsoft.AspNetCore.Components.IComponent
    {
        var screen = await DataApiServer.Screen(this);
        var dialog = Render<T>(p => p.AddCascadingValue("Screen", screen));
        await dialog.InvokeAsync(() => { _ = screen.OpenDialog(name, "Test", args); });
        return (screen, dialog);
    }

    /// <summary>
    /// The reminder kind and the optional version are passed as the dialog's arguments. Each kind
    /// must show its own heading.
    /// </summary>
    [Theory]
    [InlineData(MyReminderScreen.ReminderType.version, "1.000.3", "Co je nového")]
    [InlineData(MyReminderScreen.ReminderType.troubles, null, "Servisní oznámení")]
    public async Task AReminderShowsTheNoticeOfItsKind(MyReminderScreen.ReminderType kind, string version, string shown)
    {
        var (_, dialog) = await Open<MyReminderScreen>("MyReminderScreen", kind, version);
        dialog.WaitForAssertion(() => Assert.Contains(shown, dialog.Find("h4").TextContent), TimeSpan.FromSeconds(5));
    }

    [Fact]
    public async Task TheBellStaysAtAClickElsewhereUntilItsListIsOpenedAndClosed()
    {
        var screen = await DataApiServer.Screen(this);
        // A count of 2 is what the badge next to the bell must show.
        screen.Token.CurrentUser.NotificationCount = 2;
        var bell = Render<MyUserNotifications>(p => p.AddCascadingValue("Screen", screen));
        var outside = bell.FindComponent<OutsideHandleContainer>().Instance;

        // A click outside before the list has been opened leaves the bell and its count in place.
        await bell.InvokeAsync(() => outside.InvokeClickOutside());
        Assert.Equal("2", bell.Find("span.oi-bell + span").TextContent);
        await bell.InvokeAsync(() => bell.Find("span.oi-bell").ParentElement.Click());
        // Opening the bell loads its list, and the test waits until the loading text has gone from
        // the open dropdown.
        bell.WaitForAssertion(() => Assert.DoesNotContain(screen.Locate("Nacitani"), bell.Find(".dropdown-menu.show").TextContent), TimeSpan.FromSeconds(5));
        await bell.InvokeAsync(() => outside.InvokeClickOutside());
        // Once the list has been opened, a click outside removes the bell.
        Assert.Empty(bell.FindAll("span.oi-bell"));
    }

    [Fact]
    public async Task ABellWhoseListFailsToLoadShowsTheErrorAndStopsLoading()
    {
        var screen = await DataApiServer.Screen(this);
        screen.Token.CurrentUser.NotificationCount = 2;
        string shown = null;
        screen.OnShowMessageBox += (s, e) => { shown = e.Message; screen.MessageBoxResult = MyMessagebox.MessageBoxResults.ok; };
        var bell = Render<MyUserNotifications>(p => p.AddCascadingValue("Screen", screen));
        var uri = BraviVan.API.DataSource.API.UriData;
        // Points the API where loading fails, and restores the address in finally whatever
        // happens.
        BraviVan.API.DataSource.API.UriData = "http://127.0.0.1:1/api/";
        try
        {
            await bell.InvokeAsync(() => bell.Find("span.oi-bell").ParentElement.Click());
            await DataApiServer.Until(() => Assert.NotNull(shown));
        }
        finally
        {
            BraviVan.API.DataSource.API.UriData = uri;
        }
        // Even after the failure the open list must stop showing the loading text.
        bell.WaitForAssertion(() => Assert.DoesNotContain(screen.Locate("Nacitani"), bell.Find(".dropdown-menu.show").TextContent), TimeSpan.FromSeconds(5));
    }

    [Fact]
    public async Task TheVersionHistoryListsTheReleasesMarksTheNewOneKnownAndOpensALink()
    {
        var screen = await DataApiServer.Screen(this);
        // The client is marked as new so the test can check that opening the history clears the
        // flag.
        screen.Token.CurrentUser.ClientIsNew = true;
        var dialog = Render<MyVersionHistoryScreen>(p => p.AddCascadingValue("Screen", screen));
        await dialog.InvokeAsync(() => { _ = screen.OpenNews(); });

        dialog.WaitForAssertion(() => Assert.Contains("Export a import seznamů", dialog.Markup), TimeSpan.FromSeconds(5));
        Assert.False(screen.Token.CurrentUser.ClientIsNew);
        // The entry with id ApiVerzeAplikace_2 is drawn with a 4px left border, and clicking it
        // opens its link through GoToUrl.
        Assert.Contains("border-left-width:4px", dialog.Find("#ApiVerzeAplikace_2").GetAttribute("style"));
        await dialog.InvokeAsync(() => dialog.Find("#ApiVerzeAplikace_2").Click());
        await DataApiServer.Until(() => Assert.Equal("http://127.0.0.1:5090/", JSInterop.Invocations["bravivan.jsHelper.GoToUrl"].Single().Arguments[0]));
    }

    [Fact]
    public async Task ASavedRecordsChangeLogListsItsChangesInTheDialogAndOnTheLogPage()
    {
        this.AddAuthorization().SetAuthorized("Anna").SetClaims(new("oid", "test-oid"), new("emails", "anna.novakova@example.test"));
        var screen = await DataApiServer.Screen(this);
        var address = await screen.SubmitChanges(new AdresaBlazor { Nazev = "Pekárna Klas", JmenoUlice = "Lidická", CisloOri = "12", Mesto = "Brno", Slozka = "1" });
        address.Mesto = "Jihlava";
        // Saving the record and then saving a changed city gives its log one Insert and one
        // Update.
        address = await screen.SubmitChanges(address);
        var dialog = Render<MyLogScreen>(p => p.AddCascadingValue("Screen", screen));
        await dialog.InvokeAsync(() => screen.ShowLogScreen(address));

        dialog.WaitForAssertion(() => Assert.Equal(2, dialog.FindAll("tbody tr").Count(r => r.TextContent.Contains("Insert") || r.TextContent.Contains("Update"))), TimeSpan.FromSeconds(5));
        await dialog.InvokeAsync(() => dialog.FindAll("tbody tr").First(r => r.TextContent.Contains("Update")).Click());
        // Opening the Update row lists the changed field with its old and new value.
        dialog.WaitForAssertion(() => Assert.Contains("Mesto: Brno → Jihlava", dialog.Markup));

        // The log page is rendered without a cascaded screen and under the authorization set
        // above, and it must list the same change.
        var page = Render<MyLogComponent>();
        page.WaitForAssertion(() => Assert.Contains("Mesto: Brno → Jihlava", page.Markup));
    }

    [Fact]
    public async Task MyReportsListTheUsersStoredOutputsAndDownloadOne()
    {
        var screen = await DataApiServer.Screen(this);
        // Stored as a user export, the kind of file the reports dialog lists.
        await screen.SubmitChanges(new BlobFile { FileName = "prehled.csv", FileContent = [59, 10], EntityId = 1, TypeOfBlob = BlobFile.BlobType.userExport });
        var dialog = Render<MyReportsScreen>(p => p.AddCascadingValue("Screen", screen));
        await dialog.InvokeAsync(() => { _ = screen.OpenDialog("MyReportsScreen", "Test", []); });

        dialog.WaitForAssertion(() => Assert.Contains("prehled.csv", dialog.Markup), TimeSpan.FromSeconds(5));
        await dialog.InvokeAsync(() => dialog.FindAll("td div.flex-fill").First(d => d.TextContent == "prehled.csv").Click());
        // The download call's first argument is the file name, and Single requires exactly one
        // download.
        await DataApiServer.Until(() => Assert.Equal("prehled.csv", JSInterop.Invocations["downloadFileFromStream"].Single().Arguments[0]));
    }

    [Fact]
    public async Task TheBiReportPageEmbedsTheReportTheApiNames()
    {
        this.AddAuthorization().SetAuthorized("Anna").SetClaims(new("oid", "test-oid"), new("emails", "anna.novakova@example.test"));
        await DataApiServer.Screen(this);
        var page = Render<MyBIReport>(p => p.Add(r => r.Id, "1"));

        // The report page embeds through a script call whose arguments are the token, the report
        // URL and the id of the container element.
        await DataApiServer.Until(() => Assert.NotEmpty(JSInterop.Invocations["reportBI.embedPowerBIReport"]));
        var embed = JSInterop.Invocations["reportBI.embedPowerBIReport"].Single().Arguments;
        Assert.Equal(("local-report-token", "http://127.0.0.1:5090/bi/report1"), (embed[0], embed[1]));
        // The container id passed to the script must match an element the page actually rendered.
        Assert.NotNull(page.Find($"div[id='{embed[2]}']"));
    }
}
