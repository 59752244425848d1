/*
 * Renders a row of tab buttons from Pages and keeps the active tab number in ActivePageNr. Clicks,
 * and left/right arrow keys from the screen's OnKeydown event, go through the SelectedTab setter.
 * The setter changes or clears the selection, raises SelectedTabChanged and SelectedItemChanged,
 * then blurs the focused element. On initialization the component subscribes to the key event and
 * registers its GUID id with the screen through ChangeTabControl; Dispose undoes both.
 */
using PridaTra;
using BraviVan.Models;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Forms;
using Microsoft.AspNetCore.Components.Rendering;
using Microsoft.AspNetCore.Components.Web;
using Microsoft.JSInterop;
using System;
using System.Linq;

namespace BraviVan.Components
{
    public class MyTabHeader : ComponentBase, IDisposable
    {
        private readonly string id = Guid.NewGuid().ToString();


        [CascadingParameter(Name = "Screen")]
        public MyScreenData Screen { get; set; }
        [CascadingParameter(Name = "MyDialogId")]
        public string MyDialogId { get; set; }
        [Parameter] public string ButtonStyle { get; set; } = "";

        /// <summary>
        /// Loop counter written by BuildRenderTree so GetM knows which button is being drawn; it
        /// only has meaning during rendering.
        /// </summary>
        int i;

        /// <summary>
        /// The active tab gets a darker background and, when Color is set, a 1px border in that
        /// colour. For example, active with Color "red" gives
        /// "background-color:#d9d9d9;border-width:1px;border-color:red".
        /// </summary>
        string GetButtonColor(TabHeaderItem page)
        {
            var backgroundColor = page.TabNr == ActivePageNr ? "#d9d9d9" : "#f6f6f6";
            var border = "";
            if (page.Color != null && page.TabNr == ActivePageNr)
            {
                border = ";border-width:1px;border-color:" + page.Color;
            }
            return "background-color:" + backgroundColor + border;
        }


        public int ActivePageNr { get; set; }

        protected override void OnInitialized()
        {
            // A DefaultSelectedTab that differs from the current tab goes through the setter and
            // raises both events; otherwise the parent is only told tab 0.
            if (SelectedTab != DefaultSelectedTab && DefaultSelectedTab.HasValue)
                SelectedTab = DefaultSelectedTab.Value;
            else
                SelectedTabChanged.InvokeAsync(0);

            // Removing before adding keeps a repeated initialization from subscribing the handler
            // twice.
            Screen.OnKeydown -= Screen_OnKeydown;
            Screen.OnKeydown += Screen_OnKeydown;
            Screen.ChangeTabControl(id, true);
        }

        /// <summary>
        /// Fire-and-forget: the setter calls this without waiting for the blur to finish.
        /// </summary>
        async void Focus()
        {
            await Screen.Jsh.BlurElement();
        }

        [Parameter] public bool UnselectEnabled { get; set; }
        [Parameter] public int? DefaultSelectedTab { get; set; }

        private int SelectedTab
        {
            get { return ActivePageNr; }
            set
            {
                bool changed = false;
                // Choosing the current tab again unselects it (ActivePageNr -1) only when
                // UnselectEnabled is set; otherwise nothing changes and no event is raised.
                if (value != ActivePageNr)
                {
                    ActivePageNr = value;
                    changed = true;
                }
                else if (UnselectEnabled)
                {
                    ActivePageNr = -1;
                    changed = true;
                }
                if (changed)
                {
                    // Reports ActivePageNr, so after an unselect the parent receives -1 while
                    // SelectedItemChanged receives null.
                    SelectedTabChanged.InvokeAsync(ActivePageNr);
                    SelectedItemChanged.InvokeAsync(Pages.Where(e => e.TabNr == ActivePageNr).FirstOrDefault());
                }
                Focus();
            }
        }



        [Parameter] public TabHeaderItem[] Pages { get; set; } = Array.Empty<TabHeaderItem>();

        [Parameter] public EventCallback<int> SelectedTabChanged { get; set; }
        /// <summary>
        /// Item pro číslem
        /// </summary>
        [Parameter] public EventCallback<TabHeaderItem> SelectedItemChanged { get; set; }

     
       
        /// <summary>
        /// Picks a margin class from the current value of i set by the render loop.
        /// </summary>
        public string GetM()
        {
            if (i == 1)
                return "ml-1";
            if (i == Pages.Length)
                return "mr-1";
            return "";
        }
        private int GetPageNr(string page)
        {
            return Pages.Where(e => e.Name == page).FirstOrDefault()?.TabNr ?? 0;
        }


        public void ActivePage(TabHeaderItem page)
        {
            // A null page selects tab 0 through the setter, so the usual events fire.
            if (page == null)
                SelectedTab = 0;
            else
                SelectedTab = page.TabNr;
            StateHasChanged();
        }

        private void Screen_OnKeydown(object sender, KeyboardEventArgs e)
        {
            if ((e.Key == "ArrowLeft") || (e.Key == "ArrowRight"))
            {
                // Arrow keys act only when CheckDialogKeyDown accepts this header's dialog id and
                // no message box is open.
                if (Screen.CheckDialogKeyDown(MyDialogId) && (Screen.MessageBoxIsOpen == false))
                {
                    if (e.Key == "ArrowLeft")
                    {
                        // Left stops at 0, or moves from 0 to -1 when unselecting is allowed.
                        // Right stops at Pages.Length - 1, so from -1 it moves to tab 0.
                        if (SelectedTab > 0)
                            SelectedTab--;
                        else if (UnselectEnabled)
                            SelectedTab = -1;
                    }
                    if (e.Key == "ArrowRight")
                    {
                        if (SelectedTab < Pages?.Length - 1)
                            SelectedTab++;
                    }
                }
            }
        }
        public void Dispose()
        {
            if (Screen != null)
            {
                Screen.OnKeydown -= Screen_OnKeydown;
                Screen.ChangeTabControl(id, false);
            }            
            GC.SuppressFinalize(this);
        }

        protected override void BuildRenderTree(RenderTreeBuilder __builder)
        {
            __builder.OpenElement(0, "div");
            __builder.AddAttribute(1, "class", "btn-group my-1");
            __builder.AddAttribute(2, "role", "group");
            __builder.AddAttribute(3, "style", "display: inline-block;overflow: auto;");
            // Reset before the loop so GetM sees 0 for the first button.
            i = 0;
            foreach (var tabPage in Pages)
            {
                __builder.OpenElement(4, "button");
                __builder.AddAttribute(5, "type", "button");
                // tabindex -1 keeps the buttons out of the keyboard tab order; the arrow keys
                // drive selection instead.
                __builder.AddAttribute(6, "tabindex", "-1");
                __builder.AddAttribute(7, "class", "btn my-1 mx-1 " + GetM());
                __builder.AddAttribute(8, "onclick", EventCallback.Factory.Create<MouseEventArgs>(this, () => ActivePage(tabPage)));
                __builder.AddAttribute(9, "style", GetButtonColor(tabPage) + ";" + ButtonStyle + ";");
                __builder.AddContent(10, Screen.Locate(tabPage.Name));
                __builder.CloseElement();
                i++;
            }
            __builder.CloseElement();
        }

    }
}
