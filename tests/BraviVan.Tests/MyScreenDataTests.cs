/*
 * Tests two MyScreenData behaviours on a test screen. ShowMessageBoxWithResult raises
 * OnShowMessageBox and its task waits until MessageBoxResult is set; newlines in the message
 * arrive as <br>. ShowError turns an exception into a box titled Chyba. A MyException's message is
 * shown as given, while any other exception's message is HTML-encoded and followed by a small-font
 * block that names the method where it was thrown.
 */
using BraviVan.Components;
using BraviVan.Models;
using static BraviVan.Components.MyMessagebox;

namespace BraviVan.Tests;

public class MyScreenDataTests : BunitContext
{
    [Fact]
    public async Task AQuestionWaitsForTheAnswerGivenInTheMessageBox()
    {
        var screen = await TestScreen.Create(this);
        MessageboxEventArgs shown = null;
        screen.OnShowMessageBox += (s, e) => shown = e;

        var answer = screen.ShowMessageBoxWithResult("Smazat", "Opravdu?" + Environment.NewLine + "Nelze vratit.", MessageBoxButtons.yesno);
        // The short delay gives the task time to finish if it did not wait for an answer, so the
        // check below would catch that.
        await Task.Delay(150);
        Assert.False(answer.IsCompleted);
        Assert.True(screen.MessageBoxIsOpen);
        Assert.Equal(("Smazat", "Opravdu?<br>Nelze vratit.", MessageBoxButtons.yesno), (shown.Title, shown.Message, shown.Buttons));

        // Setting the result is what completes the waiting task and closes the box. The event
        // handler itself answers nothing.
        screen.MessageBoxResult = MessageBoxResults.yes;
        Assert.Equal(MessageBoxResults.yes, await answer.WaitAsync(TimeSpan.FromSeconds(5)));
        Assert.False(screen.MessageBoxIsOpen);
    }

    [Theory]
    [InlineData(true, "Soubor <b>chybi</b>")]
    [InlineData(false, "Soubor &lt;b&gt;chybi&lt;/b&gt;<br><br><font size=\"1\">")]
    public async Task AnErrorForTheUserShowsOnlyItsMessageAnyOtherAlsoWhereItHappened(bool forUser, string start)
    {
        var screen = await TestScreen.Create(this);
        var shown = new TaskCompletionSource<MessageboxEventArgs>();
        screen.OnShowMessageBox += (s, e) => shown.TrySetResult(e);
        Exception error;
        try
        {
            // Thrown and caught rather than only constructed, so the exception carries a stack
            // trace naming this test method.
            throw forUser ? new MyException("Soubor <b>chybi</b>") : new InvalidOperationException("Soubor <b>chybi</b>");
        }
        catch (Exception ex)
        {
            error = ex;
        }

        screen.ShowError(error);
        var box = await shown.Task.WaitAsync(TimeSpan.FromSeconds(5));
        Assert.Equal("Chyba", box.Title);
        Assert.StartsWith(start, box.Message);
        // Only the non-user error includes where it happened, detected by looking for this
        // method's name in the message.
        Assert.Equal(forUser, !box.Message.Contains(nameof(AnErrorForTheUserShowsOnlyItsMessageAnyOtherAlsoWhereItHappened)));
    }
}
