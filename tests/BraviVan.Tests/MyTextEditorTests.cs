/*
 * Checks MyTextEditor's two-way binding. An edit the editor's script reports through
 * PellEditorValueChanged must reach the parent via HtmlValueChanged. When the parent renders again
 * with that value, the editor must keep it.
 */
using BraviVan.Components;

namespace BraviVan.Tests;

public class MyTextEditorTests : BunitContext
{
    [Fact]
    public async Task EachEditReachesTheParentAndSurvivesItsRerender()
    {
        var screen = await TestScreen.Create(this);
        string body = "<p>puvodni</p>";
        var editor = Render<MyTextEditor>(ps => ps
            .AddCascadingValue("Screen", screen)
            .Add(p => p.HtmlValue, body)
            .Add(p => p.HtmlValueChanged, v => body = v));

        // the script calls this on each edit
        await editor.InvokeAsync(() => editor.Instance.PellEditorValueChanged("<p>nova</p>"));
        // Passes the parent's updated value back in, as a bound parent would on its next render.
        editor.Render(ps => ps.Add(p => p.HtmlValue, body));

        Assert.Equal("<p>nova</p>", body);
        Assert.Equal("<p>nova</p>", editor.Instance.HtmlValue);
    }
}
