/*
 * Renders the message box directly with a test screen and checks its title, message and buttons,
 * and what it reports through OnClick. The theory maps each button set to its captions and to the
 * result that a click at a given index produces. The fact checks that the close cross renders only
 * when ShowClose is set, and that clicking it reports cancel.
 */
using BraviVan.Components;
using static BraviVan.Components.MyMessagebox;

namespace BraviVan.Tests;

public class MyMessageboxTests : BunitContext
{
    [Theory]
    [InlineData(MessageBoxButtons.ok, new[] { "OK" }, 0, MessageBoxResults.ok)]
    [InlineData(MessageBoxButtons.okcancel, new[] { "OK", "Storno" }, 1, MessageBoxResults.cancel)]
    [InlineData(MessageBoxButtons.yesno, new[] { "Ano", "Ne" }, 0, MessageBoxResults.yes)]
    [InlineData(MessageBoxButtons.yesno, new[] { "Ano", "Ne" }, 1, MessageBoxResults.no)]
    public async Task ShowsTitleMessageAndButtonsAndReportsTheClickedButton(MessageBoxButtons buttons, string[] captions, int clicked, MessageBoxResults expected)
    {
        // These tests use TestScreen rather than the data API server, and the class joins no
        // collection.
        var screen = await TestScreen.Create(this);
        MessageBoxResults result = MessageBoxResults.none;
        var box = Render<MyMessagebox>(p => p
            .AddCascadingValue("Screen", screen)
            .Add(m => m.IsShown, true)
            .Add(m => m.Title, "Pozor")
            .Add(m => m.Message, "Smazat záznam?")
            .Add(m => m.Buttons, buttons)
            .Add(m => m.OnClick, r => result = r));

        Assert.Equal("Pozor", box.Find(".modal-title").TextContent);
        Assert.Contains("Smazat záznam?", box.Find(".modal-body").TextContent);
        var footer = box.FindAll(".modal-footer button");
        Assert.Equal(captions, footer.Select(b => b.TextContent));
        // The result is read right after the click without any waiting, so the handler must set it
        // during the click itself.
        footer[clicked].Click();
        Assert.Equal(expected, result);
    }

    [Fact]
    public async Task ClosesWithCancelOnlyWhenTheCloseButtonIsShown()
    {
        var screen = await TestScreen.Create(this);
        MessageBoxResults result = MessageBoxResults.none;
        var box = Render<MyMessagebox>(p => p
            .AddCascadingValue("Screen", screen)
            .Add(m => m.IsShown, true)
            .Add(m => m.OnClick, r => result = r));
        // Without ShowClose no close cross is rendered at all.
        Assert.Empty(box.FindAll(".btn-close"));

        box.Render(p => p.Add(m => m.ShowClose, true));
        box.Find(".btn-close").Click();
        Assert.Equal(MessageBoxResults.cancel, result);
    }
}
