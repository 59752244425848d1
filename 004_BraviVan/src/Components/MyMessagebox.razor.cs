/*
 * Renders a modal message box in code when IsShown is true. The title and the localized labels go
 * through Screen.Locate, and the message is rendered by ComponentFromString. Buttons chooses one
 * of three footer layouts. Every choice the user makes is reported through the OnClick callback as
 * a MessageBoxResults value. When IsShown turns true, a delayed call registers the modal with
 * window.modalFocusHandler and focuses the first button. The keyboard handler lets Escape cancel
 * when ShowClose is set, and the arrow keys move focus between the two buttons.
 */
using BraviVan.Models;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Rendering;
using Microsoft.AspNetCore.Components.Web;
using Microsoft.JSInterop;
using System;
using System.Threading.Tasks;

namespace BraviVan.Components
{
    public class   MyMessagebox :ComponentBase
    {
        [CascadingParameter(Name = "Screen")]
        public MyScreenData Screen     { get; set; }

        [Parameter]
        public bool IsShown { get; set; } = false;

        [Parameter]
        public bool ShowClose { get; set; } = false;

        [Parameter]
        public string Title { get; set; }

        [Parameter]
        public string Message { get; set; }

        public enum MessageBoxButtons
        {
            ok = 0,
            yesno,
            okcancel
        }

        [Parameter]
        public MessageBoxButtons Buttons { get; set; }

        /// <summary>
        /// Values are mapped from clicks and keys by OnOK, OnCancel, CloseDialog and KeyDown; none
        /// of them ever sends none.
        /// </summary>
        public enum MessageBoxResults
        {
            none = 0,
            cancel = 5,
            ok = 1,
            yes = 3,
            no = 4
        }


        [Parameter]
        public EventCallback<MessageBoxResults> OnClick { get; set; }


       

        /// <summary>
        /// Fresh GUIDs for each instance keep element ids unique when several boxes exist. Id marks
        /// the modal div and goes to the JS focus handler. ButtonId is the first footer button and
        /// ButtonId2 the second.
        /// </summary>
        public string Id { get; } = Guid.NewGuid().ToString();
        readonly string ButtonId = Guid.NewGuid().ToString();
        readonly string ButtonId2 = Guid.NewGuid().ToString();

        /// <summary>
        /// Holds the last IsShown value seen, so focus is scheduled only when IsShown goes from
        /// false to true, not on every parameter update.
        /// </summary>
        private bool m_IsShown = false;

        protected override void OnParametersSet()
        {
            base.OnParametersSet();
            // Converted before the render that shows it; once the text holds "<br>" it is left
            // alone so breaks are not doubled.
            if (!string.IsNullOrEmpty(Message) && !Message.Contains("<br>"))
            {
                // Only the exact Environment.NewLine sequence is replaced; with "\n" as the
                // newline, "A\nB" becomes "A<br>B".
                Message = Message.Replace(Environment.NewLine, "<br>");
            }
            if (m_IsShown != IsShown)
            {
                m_IsShown = IsShown;
                if (IsShown)
                {
                    FocusOnButton();
                }
            }
            

        }

        /// <summary>
        /// Runs fire-and-forget from OnParametersSet, which comes before the render that creates
        /// the modal. The delay gives that render time to put the elements in the DOM before script
        /// looks them up by id.
        /// </summary>
        private async void FocusOnButton()
        {
            await Task.Delay(300);
            await Screen.Jsh.JSRuntime.InvokeAsync<object>("window.modalFocusHandler.addEvent", Id);
            await Screen.Jsh.FocusElement(ButtonId);
        }

        public async Task OnOK(MouseEventArgs args)
        {
            // The left button means yes in yesno mode and ok in the okcancel and ok modes.
            if (Buttons == MessageBoxButtons.yesno)
            {
                await OnClick.InvokeAsync(MessageBoxResults.yes);
                return;
            }

            await OnClick.InvokeAsync(MessageBoxResults.ok);

        }

        public async Task OnCancel(MouseEventArgs args)
        {
            // The right button means no in yesno mode and cancel in okcancel mode.
            if (Buttons == MessageBoxButtons.yesno)
            {
                await OnClick.InvokeAsync(MessageBoxResults.no);
                return;
            }

            await OnClick.InvokeAsync(MessageBoxResults.cancel);
        }


        public async Task CloseDialog(MouseEventArgs args)
        {
            // The close button is rendered only with ShowClose, and this guard keeps the same rule
            // if the method is reached another way.
            if (!ShowClose) return;

            await OnClick.InvokeAsync(MessageBoxResults.cancel);
        }


        /// <summary>
        /// It is bound to onkeyup. The three checks are independent, and Shift+Escape does not
        /// cancel.
        /// </summary>
        private async void KeyDown(KeyboardEventArgs args)
        {
            if (args.Key == "Escape" && !args.ShiftKey && ShowClose)
            {
                await OnClick.InvokeAsync(MessageBoxResults.cancel);
            }

            if (args.Key == "ArrowLeft")
            {
                await Screen.Jsh.FocusElement(ButtonId);
            }

            if (args.Key == "ArrowRight")
            {
                await Screen.Jsh.FocusElement(ButtonId2);
            }
        }

        protected override void BuildRenderTree(RenderTreeBuilder builder)
        {
            // A hidden box renders nothing, so no part of the modal stays in the DOM between
            // showings.
            if (!IsShown) return;

            builder.OpenElement(0, "div");
            builder.AddAttribute(1, "id", Id);
            builder.AddAttribute(2, "class", "modal");
            builder.AddAttribute(3, "tabindex", "0");
            // display:block shows the modal directly, and the translucent grey background acts as
            // the backdrop.
            builder.AddAttribute(4, "style", "display:block;background-color:rgba(150, 150, 150, 0.20);");
            builder.AddAttribute(5, "role", "dialog");
            builder.AddAttribute(6, "onkeyup", EventCallback.Factory.Create<KeyboardEventArgs>(this, KeyDown));

            builder.OpenElement(7, "div");
            builder.AddAttribute(8, "class", "modal-dialog modal-dialog-centered");
            builder.AddAttribute(9, "role", "document");
            builder.AddAttribute(10, "style", "padding-left:20px;padding-right:20px;z-index:2000;");

            builder.OpenElement(11, "div");
            builder.AddAttribute(12, "class", "modal-content");

            // header
            builder.OpenElement(13, "div");
            builder.AddAttribute(14, "class", "modal-header bg-light");
            builder.OpenElement(15, "h5");
            builder.AddAttribute(16, "class", "modal-title");
            builder.AddContent(17, Screen.Locate(Title, false, false));
            builder.CloseElement();
            if (ShowClose)
            {
                builder.OpenElement(18, "button");
                // tabindex -1 keeps the close button out of the tab order, so keyboard focus stays
                // on the footer buttons.
                builder.AddAttribute(19, "tabindex", "-1");
                builder.AddAttribute(20, "type", "button");
                builder.AddAttribute(21, "class", "btn-close btn-sm");
                builder.AddAttribute(22, "data-dismiss", "modal");
                builder.AddAttribute(23, "aria-label", "Close");
                builder.AddAttribute(24, "onclick", EventCallback.Factory.Create<MouseEventArgs>(this, CloseDialog));
                builder.AddAttribute(25, "style", "margin-left:2px;");
                builder.AddAttribute(26, "title", $"{Screen.Locate("Zavrit", false, false)} (Esc)");
                builder.CloseElement();
            }
            builder.CloseElement();

            // body
            builder.OpenElement(27, "div");
            builder.AddAttribute(28, "class", "modal-body");
            // The message, already converted by OnParametersSet, is handed over as ContentString.
            builder.OpenComponent<ComponentFromString>(29);
            builder.AddComponentParameter(30, "ContentString", Message);
            builder.CloseComponent();
            builder.CloseElement();

            // footer
            builder.OpenElement(31, "div");
            builder.AddAttribute(32, "class", "modal-footer bg-light");
            // AddButton uses seq through seq+5. Each start value therefore needs six free numbers:
            // 33 uses 33..38 and 40 uses 40..45. This keeps each branch's sequence numbers
            // distinct and stable for diffing.
            if (Buttons == MessageBoxButtons.okcancel)
            {
                AddButton(builder, 33, ButtonId, OnOK, "OK");
                AddButton(builder, 40, ButtonId2, OnCancel, Screen.Locate("Storno", false, false));
            }
            else if (Buttons == MessageBoxButtons.yesno)
            {
                AddButton(builder, 50, ButtonId, OnOK, Screen.Locate("Ano", false, false));
                AddButton(builder, 60, ButtonId2, OnCancel, Screen.Locate("Ne", false, false));
            }
            else
            {
                AddButton(builder, 70, ButtonId, OnOK, "OK");
            }
            builder.CloseElement();

            builder.CloseElement();
            builder.CloseElement();
            builder.CloseElement();
        }

        /// <summary>
        /// Emits one footer button whose click calls onClick. seq takes six consecutive sequence
        /// numbers, and id lets FocusOnButton and KeyDown focus it.
        /// </summary>
        private void AddButton(RenderTreeBuilder builder, int seq, string id, Func<MouseEventArgs, Task> onClick, string text)
        {
            builder.OpenElement(seq, "button");
            builder.AddAttribute(seq + 1, "id", id);
            builder.AddAttribute(seq + 2, "type", "button");
            builder.AddAttribute(seq + 3, "class", "btn btn-light");
            builder.AddAttribute(seq + 4, "onclick", EventCallback.Factory.Create<MouseEventArgs>(this, onClick));
            builder.AddContent(seq + 5, text);
            builder.CloseElement();
        }
    }
}
