/*
 * Checks the worker side of the screen. WorkerHubCache is tested on its own for repeated and
 * tracked messages, and a finished request is checked for its colour. The version label is also
 * checked, along with the header's request badge, completion dialog, bell notices and active
 * requests list while queued worker tasks run on the data API server. The request tests wait for
 * the screen to be idle and its hub connected, then wait with timeouts for the server's messages
 * to reach the rendered components.
 */
using System.Reflection;
using BraviVan.Components;
using BraviVan.Login;
using BraviVan.Models;
using PridaTra;
using Microsoft.AspNetCore.Components;
using Bunit.Rendering;

namespace BraviVan.Tests;

public class WorkerTests
{
    /// <summary>
    /// Builds a hub message for a request id, stamped the given number of minutes in the past and
    /// carrying the user's request count.
    /// </summary>
    static ApiWorkerRequest Message(string id, int minutesAgo, int count) =>
        new() { Id = id, Timestamp = DateTimeOffset.Now.AddMinutes(-minutesAgo), UserRequestCount = count };

    /// <summary>
    /// Two messages for request 7 are processed in turn. With the first 5 minutes old, a second 3
    /// minutes old is newer, so it is returned and sets the count to 1. A second 10 minutes old is
    /// older, so it comes back null and the count stays 2. In the 90/95 row the older second
    /// message is dropped the same way, while the first is still taken although it is 90 minutes
    /// old.
    /// </summary>
    [Theory]
    [InlineData(5, 3, true)]
    [InlineData(5, 10, false)]
    [InlineData(90, 95, false)]
    public void OnlyTheNewestMessageSetsTheCountAndAStaleOneOfTheSameRequestIsDropped(int firstMinutesAgo, int secondMinutesAgo, bool secondTaken)
    {
        var cache = new WorkerHubCache(0);
        Assert.NotNull(cache.ProcessMessage(Message("7", firstMinutesAgo, 2)));
        var second = cache.ProcessMessage(Message("7", secondMinutesAgo, 1));
        Assert.Equal(secondTaken, second != null);
        Assert.Equal(secondTaken ? 1 : 2, cache.UserRequestsCount);
    }

    /// <summary>
    /// Only a message added with waitForIt and asked about from its own screen "top" is reported,
    /// and it hands back its dialog name. A second ask returns false in every row, and the count
    /// comes from the message either way.
    /// </summary>
    [Theory]
    [InlineData(true, "top", true)]
    [InlineData(true, "other", false)]
    [InlineData(false, "top", false)]
    public void ARequestWaitedForIsReportedOnceToTheScreenThatQueuedIt(bool waitForIt, string screen, bool reported)
    {
        var cache = new WorkerHubCache(0);
        cache.AddMessage(Message("9", 0, 1), "top", "dialog", waitForIt);
        Assert.Equal(reported, cache.IsTrackedRequest("9", screen, out var dialog));
        Assert.Equal(reported ? "dialog" : null, dialog);
        Assert.False(cache.IsTrackedRequest("9", "top", out _));
        Assert.Equal(1, cache.UserRequestsCount);
    }

    /// <summary>
    /// Each completion status maps to one colour, with None shown as white.
    /// </summary>
    [Theory]
    [InlineData(ApiWorkerRequest.StatusEnum.OK, "#00b33c")]
    [InlineData(ApiWorkerRequest.StatusEnum.Err, "#e62e00")]
    [InlineData(ApiWorkerRequest.StatusEnum.Warning, "yellow")]
    [InlineData(ApiWorkerRequest.StatusEnum.None, "white")]
    public void AFinishedRequestIsColouredByItsResult(ApiWorkerRequest.StatusEnum completed, string colour)
    {
        Assert.Equal(colour, new ApiWorkerRequest { Completed = completed }.CompletedColor);
    }
}

[Collection(DataApiCollection.Name)]
public class VersionLabelTests : BunitContext
{
    [Theory]
    [InlineData(false, "2.005.17", "black")]
    [InlineData(true, "Nová verze", "crimson")]
    public async Task TheVersionLabelShowsTheVersionOrFlagsANewOne(bool clientIsNew, string text, string colour)
    {
        var screen = await DataApiServer.Screen(this);
        screen.Token.CurrentUser.ClientIsNew = clientIsNew;
        // AppVersion is static and shared between tests, so it is cleared before each render.
        MyScreenData.AppVersion = null;
        var label = Render<MyVersionInfo>(p => p
            .AddCascadingValue("Screen", screen)
            .Add(v => v.AssemblyName, new AssemblyName("Ucetnictvi, Version=2.5.17.0")));
        Assert.Contains(text, label.Find("span").TextContent);
        Assert.Equal("color:" + colour + ";", label.Find("span").GetAttribute("style"));
    }
}

[Collection(DataApiCollection.Name)]
public class RequestsTests : BunitContext
{
    [Fact]
    public async Task AQueuedTaskMovesTheBadgeAndItsCompletionOpensTheDialogWithItsMessages()
    {
        var (screen, header) = await Header();
        var task = new MyQueryParams();
        task.AddValue("WorkerTaskId", 1000);

        // For task 1000 the badge first shows 1 with no dialog yet. Within 15 seconds the
        // completion dialog opens with the task's message and the text Odeslání zprávy, and the
        // user's count is back to 0.
        await header.InvokeAsync(() => screen.ExecTask(task));
        header.WaitForAssertion(() => Assert.Equal("1", header.Find("span[style='font-weight:bolder;']").TextContent), TimeSpan.FromSeconds(5));
        Assert.Empty(header.FindAll(".modal"));
        header.WaitForAssertion(() => Assert.Contains("Úloha 1000 zpracována", header.Markup), TimeSpan.FromSeconds(15));
        Assert.Contains("Odeslání zprávy", header.Find(".modal").TextContent);
        Assert.Equal(0, screen.Token.WorkerCache.UserRequestsCount);
    }

    [Fact]
    public async Task AFinishedTasksNoticeShowsUnderTheBellAndOpensItsRequest()
    {
        var (screen, header) = await Header();
        var task = new MyQueryParams();
        task.AddValue("WorkerTaskId", 1004);
        await header.InvokeAsync(() => screen.ExecTask(task));
        header.WaitForAssertion(() => Assert.Contains("Úloha 1004 zpracována", header.Markup), TimeSpan.FromSeconds(15));
        // The completion dialog is hidden, then the current user is refreshed and the header
        // rerendered before the bell is opened. The notice reads DZDPN: before the task message,
        // and clicking its cell opens the request's dialog again.
        await header.InvokeAsync(() => screen.GetScreenDialog("MyRequestCompletedDialog").HideDialog());

        await screen.ApiDataSource.RefreshCurrentUser();
        header.Render();
        await header.InvokeAsync(() => header.Find("span.oi-bell").ParentElement.Click());
        header.WaitForAssertion(() => Assert.Contains("DZDPN: Úloha 1004 zpracována", header.Find(".dropdown-menu.show").TextContent), TimeSpan.FromSeconds(5));
        await header.InvokeAsync(() => header.FindAll(".dropdown-menu.show td").First(td => td.TextContent == "DZDPN: Úloha 1004 zpracována").Click());
        header.WaitForAssertion(() => Assert.Contains("Úloha 1004 zpracována", header.Find(".modal").TextContent), TimeSpan.FromSeconds(5));
    }

    [Fact]
    public async Task TheActiveRequestsListHoldsAQueuedTaskUntilItFinishes()
    {
        var (screen, header) = await Header();
        var list = Render<MyRequestsDialog>(p => p.AddCascadingValue("Screen", screen));
        // The list is opened with a true argument. Task 1013 shows in its rows as Import dat while
        // queued and must be gone within 15 seconds.
        await list.InvokeAsync(() => { _ = screen.OpenDialog("MyRequestsDialog", "Test", [true]); });
        list.WaitForElement("tbody");
        var task = new MyQueryParams();
        task.AddValue("WorkerTaskId", 1013);

        await list.InvokeAsync(() => screen.ExecTask(task));
        list.WaitForAssertion(() => Assert.Contains("Import dat", list.Find("tbody").TextContent), TimeSpan.FromSeconds(5));
        list.WaitForAssertion(() => Assert.DoesNotContain("Import dat", list.Find("tbody").TextContent), TimeSpan.FromSeconds(15));
    }

    /// <summary>
    /// Renders the notification badge, completion dialog and user notices in one container bound to
    /// a screen that is idle and has its hub connected, so that worker messages reach them.
    /// </summary>
    async Task<(MyScreenData, IRenderedComponent<ContainerFragment>)> Header()
    {
        var screen = await DataApiServer.Screen(this);
        await DataApiServer.Idle(screen);
        await DataApiServer.HubConnected(screen);
        return (screen, DataApiServer.InScreen(this, screen, typeof(MyHubClientNotification), typeof(MyRequestCompletedDialog), typeof(MyUserNotifications)));
    }
}
