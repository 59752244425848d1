using BraviVan.Components;
using BraviVan.Models;
using Microsoft.JSInterop;
using PridaTra;
using static BraviVan.Components.MyMessagebox;

namespace BraviVan.Tests;

[Collection(DataApiCollection.Name)]
public class FilesTests : BunitContext
{
    static byte[] Downloaded(BunitJSInterop js) =>
        ((System.IO.MemoryStream)((DotNetStreamReference)js.Invocations["downloadFileFromStream"].Last().Arguments[1]).Stream).ToArray();

    [Fact]
    public async Task AFileAttachedToARecordDownloadsByteForByteAndCanBeDeleted()
    {
        var screen = await DataApiServer.Screen(this);
        screen.OnShowMessageBox += (s, e) => screen.MessageBoxResult = MessageBoxResults.yes;
        byte[] content = [0, 1, 2, 250, 255, 37];
        await screen.SubmitChanges(new BlobFile { FileName = "priloha.bin", FileContent = content, EntityId = 4711, TypeOfBlob = BlobFile.BlobType.documentAttachment });

        var grid = Render<MyFileGrid>(p => p
            .AddCascadingValue("Screen", screen)
            .Add(g => g.TypeOfBlob, BlobFile.BlobType.documentAttachment)
            .Add(g => g.EntityId, 4711L));
        grid.WaitForAssertion(() => Assert.Contains("priloha.bin", grid.Markup), TimeSpan.FromSeconds(10));
        await grid.InvokeAsync(() => grid.Find("td div.flex-fill").Click());
        grid.WaitForElement("button[title=Stáhnout]");
        await grid.InvokeAsync(() => grid.Find("button[title=Stáhnout]").Click());
        grid.WaitForAssertion(() => Assert.Equal(content, Downloaded(JSInterop)), TimeSpan.FromSeconds(5));

        await grid.InvokeAsync(() => grid.Find("button[title=Odstranit]").Click());
        grid.WaitForAssertion(() => Assert.DoesNotContain("priloha.bin", grid.Markup), TimeSpan.FromSeconds(10));
        Assert.Empty(await screen.LoadDataAsync<BlobFile>(new BlobFileQuery { EntityId = 4711 }));
    }
}
