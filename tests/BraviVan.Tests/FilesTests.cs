/*
 * Exercises the file components against the shared data API server: the attachment grid and its
 * detail, the image editor, the e-mail dialog, the PDF dialog, viewer and page, and the file
 * picker. Each test first stores its files through screen.SubmitChanges so the components have
 * something to load. Clicks go through the renderer's InvokeAsync. Results are read back from the
 * markup, from bUnit's recorded JS interop calls, from a reload through LoadDataAsync, or from the
 * server's outbox folder. Tests that point the static API address elsewhere put it back in a
 * finally block, so later tests reach the server again.
 */
using BraviVan.Components;
using BraviVan.Models;
using Microsoft.JSInterop;
using PridaTra;
using System.IO;
using static BraviVan.Components.MyMessagebox;
using BraviVan.Models;

namespace BraviVan.Tests;

/// <summary>
/// Joining the data API collection keeps these tests from running in parallel with others that use
/// the same server and the same static API settings.
/// </summary>
[Collection(DataApiCollection.Name)]
public class FilesTests : BunitContext
{
    /// <summary>
    /// Returns the bytes of the latest downloadFileFromStream call. Its second argument is the
    /// DotNetStreamReference the component passed. The casts only hold while that stream is a
    /// MemoryStream, and ToArray copies the whole buffer whatever its position.
    /// </summary>
    static byte[] Downloaded(BunitJSInterop js) =>
        ((System.IO.MemoryStream)((DotNetStreamReference)js.Invocations["downloadFileFromStream"].Last().Arguments[1]).Stream).ToArray();

    [Fact]
    public async Task AFileAttachedToARecordDownloadsByteForByteAndCanBeDeleted()
    {
        var screen = await DataApiServer.Screen(this);
        // Every message box is answered yes, so any question the grid asks on the way, including
        // around the delete, is accepted without UI.
        screen.OnShowMessageBox += (s, e) => screen.MessageBoxResult = MessageBoxResults.yes;
        // Includes values at both ends of the byte range, so a round trip that changed any byte
        // fails the byte-for-byte comparison.
        byte[] content = [0, 1, 2, 250, 255, 37];
        await screen.SubmitChanges(new BlobFile { FileName = "priloha.bin", FileContent = content, EntityId = 4711, TypeOfBlob = BlobFile.BlobType.documentAttachment });

        var grid = Render<MyFileGrid>(p => p
            .AddCascadingValue("Screen", screen)
            .Add(g => g.TypeOfBlob, BlobFile.BlobType.documentAttachment)
            .Add(g => g.EntityId, 4711L));
        // The grid loads its rows asynchronously, so the test waits up to ten seconds for the file
        // name before clicking anything.
        grid.WaitForAssertion(() => Assert.Contains("priloha.bin", grid.Markup), TimeSpan.FromSeconds(10));
        // Clicking the row's cell opens the file's detail, and the Stáhnout button only exists
        // once that detail has rendered.
        await grid.InvokeAsync(() => grid.Find("td div.flex-fill").Click());
        grid.WaitForElement("button[title=Stáhnout]");
        await grid.InvokeAsync(() => grid.Find("button[title=Stáhnout]").Click());
        // Until retries the assertion, because the download call is recorded only after the click
        // handler has fetched the content.
        await DataApiServer.Until(() => Assert.Equal(content, Downloaded(JSInterop)));

        await grid.InvokeAsync(() => grid.Find("button[title=Odstranit]").Click());
        grid.WaitForAssertion(() => Assert.DoesNotContain("priloha.bin", grid.Markup), TimeSpan.FromSeconds(10));
        // Checks the server as well as the markup: a query for EntityId 4711 must now return no
        // files.
        Assert.Empty(await screen.LoadDataAsync<BlobFile>(new BlobFileQuery { EntityId = 4711 }));
    }

    [Fact]
    public async Task AFileThatCannotBeFetchedShowsTheErrorAndKeepsTheDetail()
    {
        var screen = await DataApiServer.Screen(this);
        string shown = null;
        // ??= keeps only the first message if more boxes follow, and answering ok means the screen
        // is not left waiting for a result.
        screen.OnShowMessageBox += (s, e) => { shown ??= e.Message; screen.MessageBoxResult = MessageBoxResults.ok; };
        // The detail gets a file with an Id but no content set, so pressing Stáhnout has to fetch
        // it through the API.
        var detail = Render<MyFileGridDetail>(p => p.AddCascadingValue("Screen", screen).Add(d => d.Value, new BlobFile { Id = "1", FileName = "priloha.bin" }));
        var uri = BraviVan.API.DataSource.API.UriData;
        // Points the static API address where the fetch fails. The saved value is restored in
        // finally even if the wait for the message times out.
        BraviVan.API.DataSource.API.UriData = "http://127.0.0.1:1/api/";
        try
        {
            await detail.InvokeAsync(() => detail.Find("button[title=Stáhnout]").Click());
            await DataApiServer.Until(() => Assert.NotNull(shown));
        }
        finally
        {
            BraviVan.API.DataSource.API.UriData = uri;
        }
        // After the error the detail still shows its file name.
        Assert.Contains("priloha.bin", detail.Markup);
    }

    [Fact]
    public async Task AFileGridOfTheFirstBlobTypeFollowsItsRecord()
    {
        var screen = await DataApiServer.Screen(this);
        // Neither these files nor the grid set TypeOfBlob, so all of them use the enum's default
        // value.
        await screen.SubmitChanges(new BlobFile { FileName = "prvni.bin", FileContent = [1], EntityId = 4713 });
        await screen.SubmitChanges(new BlobFile { FileName = "druhy.bin", FileContent = [2], EntityId = 4714 });
        var grid = Render<MyFileGrid>(p => p.AddCascadingValue("Screen", screen).Add(g => g.EntityId, 4713L));
        grid.WaitForAssertion(() => Assert.Contains("prvni.bin", grid.Markup), TimeSpan.FromSeconds(10));
        // Re-rendering with another EntityId must make the grid query again, because the second
        // file only appears after a new load.
        grid.Render(p => p.Add(g => g.EntityId, 4714L));
        grid.WaitForAssertion(() => Assert.Contains("druhy.bin", grid.Markup), TimeSpan.FromSeconds(10));
    }

    [Fact]
    public async Task AStoredImageIsReplacedByAnUploadedFile()
    {
        var screen = await DataApiServer.Screen(this);
        var stored = await screen.SubmitChanges(new BlobFile { FileName = "logo.png", FileContent = [1, 2, 3], EntityId = 1, TypeOfBlob = BlobFile.BlobType.logoCompany });
        var edit = Render<EditImage>(p => p.AddCascadingValue("Screen", screen));
        Task closed = null;
        // OpenEdit is started on the renderer's dispatcher. It returns a task that completes when
        // the edit closes, and that task is awaited after saving.
        await edit.InvokeAsync(() => { closed = screen.OpenEdit(stored, "EditImage"); });

        edit.WaitForAssertion(() => edit.FindComponent<Microsoft.AspNetCore.Components.Forms.InputFile>());
        // Simulates the user choosing a new file in the editor's InputFile.
        edit.FindComponent<Microsoft.AspNetCore.Components.Forms.InputFile>().UploadFiles(InputFileContent.CreateFromBinary([9, 8, 7, 6], "logo2.png"));
        edit.WaitForAssertion(() => Assert.Contains("logo2.png", edit.Markup));
        // Waits up to five seconds for a button whose title starts with Uložit to become enabled,
        // and clicks only that enabled one.
        edit.WaitForElement("button[title^=Uložit]:not([disabled])", TimeSpan.FromSeconds(5));
        await edit.InvokeAsync(() => edit.Find("button[title^=Uložit]:not([disabled])").Click());
        await closed.WaitAsync(TimeSpan.FromSeconds(10));

        // Reloads the record by its Id from the server, so the assertions check the stored name
        // and bytes rather than the component's copy.
        var back = (await screen.LoadDataAsync<BlobFile>(ParamsHelper.CreateOne(stored.Id))).Single();
        Assert.Equal("logo2.png", back.FileName);
        Assert.Equal([9, 8, 7, 6], back.FileContent);
    }

    [Fact]
    public async Task AnEMailWithAPickedContactTheTypedBodyAndTheAttachmentLandsInTheOutbox()
    {
        var screen = await DataApiServer.Screen(this);
        // Counts the outbox files beforehand, zero if the folder does not exist yet, so the later
        // check needs exactly one new mail and ignores mails left by other tests.
        var before = Directory.Exists(DataApiServer.Outbox) ? Directory.GetFiles(DataApiServer.Outbox).Length : 0;
        var dialog = Render<MySendEmailDialog>(p => p.AddCascadingValue("Screen", screen));
        // Given an Id and marked not new, as a stored file would be. The mail must carry this
        // content in base64.
        var file = new BlobFile { Id = "77", FileName = "faktura.pdf", FileContent = [37, 80, 68, 70], IsNew = false };
        Task closed = null;
        // The file is passed as the dialog's argument, and the returned task completes once the
        // dialog closes after sending.
        await dialog.InvokeAsync(() => { closed = screen.OpenDialog("MySendEmailDialog", "Odeslat", [file]); });

        dialog.WaitForElement("button[title=Přidat]");
        // Opens the contact list and then presses the plus icon on the seeded contact's row to add
        // it as a recipient.
        await dialog.InvokeAsync(() => dialog.Find("button[title=Přidat]").Click());
        dialog.WaitForAssertion(() => Assert.Contains("jan.dvorak@example.test", dialog.Markup), TimeSpan.FromSeconds(10));
        await dialog.InvokeAsync(() => dialog.FindAll("tr").First(r => r.TextContent.Contains("jan.dvorak")).QuerySelector("span.oi-plus").Click());
        // The picked address reaches the input through the SetInputValue script call, whose second
        // argument is the value. Until retries until that call has been recorded.
        await DataApiServer.Until(() => Assert.Contains(JSInterop.Invocations["bravivan.jsHelper.SetInputValue"], i => "jan.dvorak@example.test".Equals(i.Arguments[1])));
        var editor = dialog.FindComponent<MyTextEditor>();
        // The editor's script does not run under bUnit, so the body is set by calling the method
        // that script would call.
        await editor.InvokeAsync(() => editor.Instance.PellEditorValueChanged("<p>Dobrý den, posílám fakturu.</p>"));
        await dialog.InvokeAsync(() => dialog.Find("button[title=Poslat]").Click());

        await closed.WaitAsync(TimeSpan.FromSeconds(10));
        // Reads the newest file in the outbox, ordered by last write time.
        var mail = File.ReadAllText(Directory.GetFiles(DataApiServer.Outbox).OrderBy(f => File.GetLastWriteTimeUtc(f)).Last());
        Assert.Equal(before + 1, Directory.GetFiles(DataApiServer.Outbox).Length);
        Assert.Contains("To: jan.dvorak@example.test", mail);
        // The body is expected base64-encoded from UTF-8. CRLFs are removed first because MIME
        // base64 bodies are wrapped into lines, which would split the expected string.
        Assert.Contains(Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes("<p>Dobrý den, posílám fakturu.</p>")), mail.Replace("\r\n", ""));
        Assert.Contains(Convert.ToBase64String(file.FileContent), mail);
    }

    [Fact]
    public async Task AStoredPdfShowsInTheViewerPrintsAndOpensOnItsOwnPageInANewTab()
    {
        this.AddAuthorization().SetAuthorized("Anna").SetClaims(new("oid", "test-oid"), new("emails", "anna.novakova@example.test"));
        // Every call to the attach script returns 1200.
        JSInterop.Setup<int>("bravivan.screen.attach", _ => true).SetResult(1200);
        var screen = await DataApiServer.Screen(this);
        // Reports PDF support and a 1200-pixel width, the same settings the viewer rules test uses
        // for its inline iframe case.
        JSInterop.Setup<bool>("bravivan.jsHelper.GetPdfSupport").SetResult(true);
        screen.BrowserWidth = 1200;
        byte[] pdf = [37, 80, 68, 70, 45, 49, 46, 52];
        var stored = await screen.SubmitChanges(new BlobFile { FileName = "vypis.pdf", FileContent = pdf, EntityId = 1, TypeOfBlob = BlobFile.BlobType.report });
        // The iframe source expected wherever the file is shown: a data URI carrying the PDF bytes
        // in base64.
        var inline = "data:application/pdf;base64," + Convert.ToBase64String(pdf);
        var dialog = Render<MyPdfDialog>(p => p.AddCascadingValue("Screen", screen));
        // as a list row hands it over: without its content, which the dialog fetches
        await dialog.InvokeAsync(() => screen.ShowPDF(new BlobFile { Id = stored.Id, FileName = "vypis.pdf", FileContent = [], IsNew = false }));

        dialog.WaitForAssertion(() => Assert.Equal(inline, dialog.Find("iframe").GetAttribute("src")), TimeSpan.FromSeconds(10));
        await dialog.InvokeAsync(() => dialog.Find("button[title=Tisk]").Click());
        await DataApiServer.Until(() => Assert.Single(JSInterop.Invocations["print"]));
        var print = (Append.Blazor.Printing.PrintOptions)JSInterop.Invocations["print"].Single().Arguments[0];
        // Printing must pass the same base64 content and flag it as base64.
        Assert.Equal((Convert.ToBase64String(pdf), true), (print.Printable, print.Base64));
        await dialog.InvokeAsync(() => dialog.Find("button[title='Nové okno']").Click());
        // The new-tab button navigates through GoToUrl to a URL ending in /pdf/ followed by the
        // stored Id.
        await DataApiServer.Until(() => Assert.EndsWith("/pdf/" + stored.Id, (string)JSInterop.Invocations["bravivan.jsHelper.GoToUrl"].Single().Arguments[0]));

        // The page gets only the Id, so it must load the content itself to produce the same data
        // URI.
        var page = Render<MyPdfPageComponent>(p => p.Add(c => c.Id, stored.Id));
        page.WaitForAssertion(() => Assert.Equal(inline, page.Find("iframe").GetAttribute("src")));

    }

    [Fact]
    public async Task ThePreviewFromAFileDetailStacksNoLowerThanTheDetail()
    {
        var screen = await DataApiServer.Screen(this);
        JSInterop.Setup<bool>("bravivan.jsHelper.GetPdfSupport").SetResult(true);
        screen.BrowserWidth = 1200;
        await screen.SubmitChanges(new BlobFile { FileName = "nahled.pdf", FileContent = [37, 80, 68, 70], EntityId = 4712, TypeOfBlob = BlobFile.BlobType.documentAttachment });
        var grid = Render<MyFileGrid>(p => p.AddCascadingValue("Screen", screen)
            .Add(g => g.TypeOfBlob, BlobFile.BlobType.documentAttachment).Add(g => g.EntityId, 4712L));
        var pdf = Render<MyPdfDialog>(p => p.AddCascadingValue("Screen", screen));
        grid.WaitForAssertion(() => Assert.Contains("nahled.pdf", grid.Markup), TimeSpan.FromSeconds(10));
        await grid.InvokeAsync(() => grid.Find("td div.flex-fill").Click());
        grid.WaitForElement("button[title=Náhled]");
        await grid.InvokeAsync(() => grid.Find("button[title=Náhled]").Click());
        pdf.WaitForElement("iframe", TimeSpan.FromSeconds(10));
        // the PDF box comes after the detail in the page, so an equal z-index puts it on top; without one the detail gets Bootstrap 5's 1055
        int Z(AngleSharp.Dom.IElement modal) => int.Parse(System.Text.RegularExpressions.Regex.Match(modal.GetAttribute("style") ?? "", @"z-index:(\d+)").Groups[1].Value);
        // Z parses the inline z-index of a modal. A modal without one yields an empty group, and
        // int.Parse then throws.
        Assert.True(Z(pdf.Find(".modal")) >= Z(grid.Find(".modal")));
    }
}

[Collection(DataApiCollection.Name)]
public class FileRulesTests : BunitContext
{
    /// <summary>
    /// Each row pairs the name of the file being replaced and the picker mode with the accept list
    /// the input must carry. Import mode adds .zip to the certificate types.
    /// </summary>
    [Theory]
    [InlineData("logo.png", MyFileBox.FileBoxMode.grid, ".jpeg,.jpg,.png,.bmp")]
    [InlineData("podpis.p12", MyFileBox.FileBoxMode.grid, ".p12,.pfx,.pkcs12")]
    [InlineData("podpis.p12", MyFileBox.FileBoxMode.import, ".p12,.pfx,.pkcs12,.zip")]
    public async Task TheFilePickerOffersTheTypesOfTheFileItReplaces(string name, MyFileBox.FileBoxMode mode, string accept)
    {
        var screen = await DataApiServer.Screen(this);
        var box = Render<MyFileBox>(p => p
            .AddCascadingValue("Screen", screen)
            .Add(b => b.ModeOfFileBox, mode)
            .Add(b => b.DefaultFile, new BlobFile { FileName = name }));
        Assert.Equal(accept, box.Find("input[type=file]").GetAttribute("accept"));
    }

    /// <summary>
    /// Rows cover a small PDF shown inline, a PDF of 1,500,000 bytes that is too large, a file that
    /// is not a PDF, and a browser without PDF support. Each row gives the outcome expected in that
    /// case.
    /// </summary>
    [Theory]
    [InlineData("vypis.pdf", 1000, true, "iframe")]
    [InlineData("vypis.pdf", 1500000, true, "PDFContentTooLarge")]
    [InlineData("tabulka.xlsx", 1000, true, "NoPDFContent")]
    [InlineData("vypis.pdf", 1000, false, "Otevrit")]
    public async Task APdfUnder1500000BytesShowsInlineWhereTheBrowserCan(string name, int size, bool browserShowsPdf, string shown)
    {
        var screen = await DataApiServer.Screen(this);
        screen.BrowserWidth = 1200;
        JSInterop.Setup<bool>("bravivan.jsHelper.GetPdfSupport").SetResult(browserShowsPdf);
        var viewer = Render<MyPdfViewer>(p => p
            .AddCascadingValue("Screen", screen)
            .Add(v => v.File, new BlobFile { FileName = name, FileContent = new byte[size] }));
        // For the text outcomes the expected string is the screen's localized text for that key,
        // not the key itself.
        if (shown == "iframe")
            Assert.StartsWith("data:application/pdf;base64,", viewer.Find("iframe").GetAttribute("src"));
        else
            Assert.Contains(screen.Locate(shown), viewer.Markup);
    }
}
