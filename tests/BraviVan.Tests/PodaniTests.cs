/*
 * Drives filings (PodaniBlazor) through the data API server and its rendered dialogs. One test
 * creates a filing from the create dialog, finds it by polling, opens it, moves it on with an
 * action and downloads its XML. Other cases check which footer buttons a stored filing shows, how
 * a correction stacks over its filing, and which kind a new filing gets. The Filing and Until
 * helpers turn the server's asynchronous work into bounded waits that give up after about ten
 * seconds.
 */
using BraviVan.Components;
using BraviVan.Models;
using PridaTra;
using Microsoft.AspNetCore.Components;
using static PridaTra.GlobalFunctions;

namespace BraviVan.Tests;

/// <summary>
/// Tests in the same xUnit collection never run in parallel, so this class and the other classes
/// sharing the data API collection take turns on the same server.
/// </summary>
[Collection(DataApiCollection.Name)]
public class PodaniTests : BunitContext
{
    /// <summary>
    /// Re-queries all filings up to 100 times, 100 ms apart, and returns the first one the
    /// predicate accepts, so a filing written by a background request is picked up once it lands.
    /// After about ten seconds with no match it throws TimeoutException instead of returning null.
    /// </summary>
    static async Task<PodaniBlazor> Filing(MyScreenData screen, Func<PodaniBlazor, bool> ready)
    {
        for (int i = 0; i < 100; i++)
        {
            var found = (await screen.LoadDataAsync<PodaniBlazor>(new PodaniQuery(), false)).FirstOrDefault(ready);
            if (found != null)
                return found;
            await Task.Delay(100);
        }
        throw new TimeoutException();
    }

    /// <summary>
    /// Polls the condition the same way and then asserts it once more, so a condition that is still
    /// false after the last wait fails the test instead of passing silently.
    /// </summary>
    static async Task Until(Func<bool> done)
    {
        for (int i = 0; i < 100 && !done(); i++)
            await Task.Delay(100);
        Assert.True(done());
    }

    [Fact]
    public async Task AFilingIsCreatedOpenedFromItsFinishedRequestMovedByAnActionAndItsXmlDownloaded()
    {
        var screen = await DataApiServer.Screen(this);
        await DataApiServer.Idle(screen);
        await DataApiServer.HubConnected(screen);
        // The ids present before creation let Filing tell the new filing apart from older ones in
        // the shared data.
        var known = (await screen.LoadDataAsync<PodaniBlazor>(new PodaniQuery(), false)).Select(p => p.Id).ToList();
        // the header's request badge and the completed-request dialog, which holds the filing dialogs
        var dialogs = DataApiServer.InScreen(this, screen, typeof(MyHubClientNotification), typeof(MyRequestCompletedDialog));
        // Creation input for a DPH filing; its header period "11/2026" is checked below as the new
        // filing's DatumString.
        var creator = new PodaniCreator(TypPodaniEnum.DPH) { Header = new PodaniCreatorItem { Summary = "11/2026", Value = "dan" } };
        await dialogs.InvokeAsync(() => { _ = screen.OpenDialog("CreatePodaniDialog", [creator]); });
        dialogs.WaitForElement("button[title=Vytvořit]");
        await dialogs.InvokeAsync(() => dialogs.Find("button[title=Vytvořit]").Click());

        var filing = await Filing(screen, p => !known.Contains(p.Id));
        Assert.Equal(((int)TypPodaniEnum.DPH, "11/2026"), (filing.Typ, filing.DatumString));
        // the completion of this filing's request
        dialogs.WaitForAssertion(() => Assert.Contains($"Podání {filing.Id} vytvořeno", dialogs.Find(".modal").TextContent));
        await dialogs.InvokeAsync(() => dialogs.Find("button[title='Otevřít podání']").Click());
        // the XML is handed to the script after the last render
        await Until(() => JSInterop.Invocations["xmldispl.init"].Any(i => ((string)i.Arguments[1]).Contains("11/2026")));

        // With the filing opened, Vytvořit is clicked again, and the filing is polled until its
        // Stav is 1, which shows the action moved it.
        dialogs.WaitForElement("button[title=Vytvořit]");
        await dialogs.InvokeAsync(() => dialogs.Find("button[title=Vytvořit]").Click());
        Assert.Equal(1, (await Filing(screen, p => p.Id == filing.Id && p.Stav == 1)).Stav);

        // Stáhnout XML sits in the Další dropdown, so the menu is opened first and the item is
        // clicked only once it has rendered. The download is matched by its file name,
        // Podani_{id}.xml.
        await dialogs.InvokeAsync(() => dialogs.Find("button[title=Další]").Click());
        dialogs.WaitForAssertion(() => Assert.Contains(dialogs.FindAll(".dropdown-item"), i => i.TextContent == "Stáhnout XML"));
        await dialogs.InvokeAsync(() => dialogs.FindAll(".dropdown-item").First(i => i.TextContent == "Stáhnout XML").Click());
        await Until(() => JSInterop.Invocations["downloadFileFromStream"].Any(i => "Podani_" + filing.Id + ".xml" == (string)i.Arguments[0]));
    }

    /// <summary>
    /// Each row gives a stored filing's flags and the footer button titles expected in order. The
    /// ELDP row, with Cil 2, lists ePortál where the first DPH row, with Cil 1 and the same
    /// uiSaveAs, lists EPO. Only the last row lists Tisk, because only there is a report blob
    /// stored.
    /// </summary>
    [Theory]
    [InlineData(TypPodaniEnum.DPH, true, true, true, false, "Obnovit|Oprava|Vytvořit|EPO|Dotázat|Odeslat|Další")]
    [InlineData(TypPodaniEnum.ELDP, false, true, false, false, "Obnovit|Oprava|ePortál|Další")]
    [InlineData(TypPodaniEnum.DPH, false, false, false, true, "Obnovit|Oprava|Tisk|Další")]
    public async Task TheActionsOfAFilingFollowItsFlagsTargetAndPrintout(TypPodaniEnum typ, bool uiActions, bool uiSaveAs, bool uiSend, bool printout, string buttons)
    {
        var screen = await DataApiServer.Screen(this);
        // Cil is 1 for DPH and 2 for any other kind, and uiZmenaStavu is set in every row.
        var filing = await screen.SubmitChanges(new PodaniBlazor
        {
            Typ = (int)typ, Cil = typ == TypPodaniEnum.DPH ? 1 : 2, DatumString = "12/2026", Stav = 0, XmlString = "<Podani/>",
            uiVytvorit = uiActions, uiDotazNaPodani = uiActions, uiOdeslat = uiSend, uiUlozitJako = uiSaveAs, uiZmenaStavu = true,
        });
        if (printout)
            await screen.SubmitChanges(new BlobFile { FileName = "podani.pdf", FileContent = [37, 80, 68, 70], EntityId = long.Parse(filing.Id), TypeOfBlob = BlobFile.BlobType.report });
        var dialogs = Render<PodaniDialog>(p => p.AddCascadingValue("Screen", screen));
        await dialogs.InvokeAsync(() => { _ = screen.OpenSubmission(int.Parse(filing.Id)); });

        // Only buttons with a title are joined, in document order, so the expected string also
        // fixes their order.
        dialogs.WaitForAssertion(() => Assert.Equal(buttons, string.Join("|", dialogs.FindAll(".modal-footer button[title]").Select(b => b.GetAttribute("title")))), TimeSpan.FromSeconds(5));
    }

    [Fact]
    public async Task ACorrectionOpensAboveItsFiling()
    {
        var screen = await DataApiServer.Screen(this);
        var filing = await screen.SubmitChanges(new PodaniBlazor { Typ = (int)TypPodaniEnum.DPH, Cil = 1, DatumString = "12/2026", Stav = 0, XmlString = "<Podani/>" });
        var dialogs = Render<PodaniDialog>(p => p.AddCascadingValue("Screen", screen));
        await dialogs.InvokeAsync(() => { _ = screen.OpenSubmission(int.Parse(filing.Id)); });
        dialogs.WaitForElement("button[title=Oprava]");
        // Sorting on a key that is false for the modal holding Oprava puts the filing's dialog
        // first. Each style is then cut from "z-index" on, so the filing must sit at 1050 and the
        // correction at 1051.
        await dialogs.InvokeAsync(() => dialogs.Find("button[title=Oprava]").Click());

        // the filing's dialog holds the Oprava button, the correction's the other shown one
        dialogs.WaitForAssertion(() => Assert.Equal(["z-index:1050;", "z-index:1051;"], dialogs.FindAll(".modal[style*='display:block']")
            .OrderBy(m => m.QuerySelector("button[title=Oprava]") == null)
            .Select(m => m.GetAttribute("style")[m.GetAttribute("style").IndexOf("z-index")..])), TimeSpan.FromSeconds(5));
    }

    /// <summary>
    /// A header with no EnumId expects kind 1, while a header with EnumId 3 expects DruhEnumId 3 on
    /// the new filing.
    /// </summary>
    [Theory]
    [InlineData(null, 1)]
    [InlineData(3, 3)]
    public async Task ANewFilingTakesTheKindOfItsHeaderOrTheDefaultOfItsSettings(int? headerKind, int kind)
    {
        var screen = await DataApiServer.Screen(this);
        var known = (await screen.LoadDataAsync<PodaniBlazor>(new PodaniQuery(), false)).Select(p => p.Id).ToList();
        var dialogs = Render<PodaniDialog>(p => p.AddCascadingValue("Screen", screen));
        var creator = new PodaniCreator(TypPodaniEnum.DPH) { Header = new PodaniCreatorItem { EnumId = headerKind, Summary = "10/2026" } };
        await dialogs.InvokeAsync(() => { _ = screen.OpenDialog("CreatePodaniDialog", [creator]); });
        dialogs.WaitForElement("button[title=Vytvořit]");
        await dialogs.InvokeAsync(() => dialogs.Find("button[title=Vytvořit]").Click());

        Assert.Equal(kind, (await Filing(screen, p => !known.Contains(p.Id))).DruhEnumId);
    }
}
