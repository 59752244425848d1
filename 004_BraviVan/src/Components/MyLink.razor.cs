/*
 * Renders clickable text that runs OnClick and then OnClickLink, behind a permission check and a
 * flag that drops a click while one is still running. Besides a mouse click, the same path can be
 * started by a Screen keydown that matches KeyName or by a ScreenMenu change event naming this
 * link. On initialization it registers its link id with the menu and its key help with Screen, and
 * Dispose removes these and unhooks both events. A disabled link renders as dimmed text with no
 * handler.
 */
using PridaTra;
using BraviVan.Models;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Rendering;
using Microsoft.AspNetCore.Components.Web;
using Newtonsoft.Json.Linq;
using System;
using System.Linq;
using System.Threading.Tasks;

namespace BraviVan.Components;

/// <summary>
/// Be careful don't make nested (span) because it blocks OnClick
/// </summary>
public class MyLink : ComponentBase, IDisposable
{
    [CascadingParameter(Name = "Screen")]
    private MyScreenData Screen { get; set; }

    [CascadingParameter(Name = "MyMenuItemId")]
    private string MyMenuItemId { get; set; }

    [CascadingParameter(Name = "MyDialogId")]
    public string MyDialogId { get; set; }

    /// <summary>
    /// If will not process same async onClick again if already is running.
    /// </summary>
    [Parameter] public EventCallback<MouseEventArgs> OnClick { get; set; }
    /// <summary>
    /// Called after OnClick is done event naming
    /// </summary>
    [Parameter] public EventCallback OnClickLink { get; set; }

    /// <summary>
    /// With Home set the style gets "font-size:; ", which the browser ignores, so the inherited
    /// size applies.
    /// </summary>
    private string XFontSize => Home ? "" : FontSize;
    [Parameter] public string FontSize { get; set; } = ".85rem";
    /// <summary>
    /// Home will suppress FontSize Parameter
    /// </summary>
    [Parameter] public bool Home { get; set; }
    /// <summary>
    /// Permission name in Permission.cs
    /// </summary>
    [Parameter] public string Permission { get; set; }
    [Parameter] public bool TextNoWrap { get; set; }
    [Parameter] public bool KeyDownCondition { get; set; }
    [Parameter] public string KeyName { get; set; }
    [Parameter] public string KeyHelp { get; set; }
    /// <summary>
    /// Keys that never act as shortcuts, even when KeyName matches.
    /// </summary>
    string[] blocks = ["Enter", "Escape", "ArrowLeft", "ArrowRight", "Tab"];
    string NoWrapString
    {
        get
        {
            string s = "";
            // Bold only when this link is the selected link inside the selected menu item that
            // cascades to it.
            if (MyMenuItemId != null && Screen.ScreenMenu.SelectedMenuItem == MyMenuItemId && Screen.ScreenMenu.SelectedLink == Id)
                s = "font-weight:bold;";
            if (TextNoWrap)
                return s + "white-space:nowrap;";
            return s;
        }
    }

    [Parameter] public bool IsDisabled { get; set; }

    [Parameter] public string Content { get; set; }
    string MContent { get; set; }
    [Parameter] public EventCallback<string> ContentChanged { get; set; }

    [Parameter] public string Color { get; set; }
    /// <summary>
    /// True while a click is running; a second call arriving meanwhile returns at once.
    /// </summary>
    bool stop;

    protected override void OnParametersSet()
    {
        base.OnParametersSet();
        // Fires ContentChanged only when Content differs from the last value seen: "A" then "A"
        // fires once, "A" then "B" fires again with "B". The call is not awaited.
        if (MContent != Content)
        {
            MContent = Content;
            ContentChanged.InvokeAsync(MContent);
        }
    }

    private string Id { get; set; } = Guid.NewGuid().ToString();

    protected override void OnInitialized()
    {
        // Replaces any Color given in the first parameter set with the current user's UI color.
        Color = Screen.Token.CurrentUser.UIColor;
        // Permission is checked here for the first render and again in OnClickExe on every click.
        if (Permission != null)
            IsDisabled = !Screen.HasPermission(Permission);
        if (MyMenuItemId != null)
        {
            Screen.ScreenMenu.AddLink(MyMenuItemId, Id);
            // Removing before adding keeps the handler from being attached twice.
            Screen.ScreenMenu.OnChange -= ScreenMenu_OnChange;
            Screen.ScreenMenu.OnChange += ScreenMenu_OnChange;
        }
        Screen.OnKeydown -= Screen_OnKeydown;
        Screen.OnKeydown += Screen_OnKeydown;
        Screen.AddKeyHelp(KeyName, KeyHelp, true);
    }

    /// <summary>
    /// Runs the link for its KeyName; Enter, Escape, arrows and Tab are ignored.
    /// </summary>
    private async void Screen_OnKeydown(object sender, KeyboardEventArgs e)
    {
        // The shortcut is off unless KeyDownCondition is true; Shift blocks it, and Screen decides
        // through MyDialogId whether this dialog may take the key.
        if (KeyName == e.Key && !e.ShiftKey && !blocks.Contains(e.Key) 
            && KeyDownCondition
            && Screen.CheckDialogKeyDown(MyDialogId))
        {
            await OnClickExe(new MouseEventArgs());
        }
    }

    private async void ScreenMenu_OnChange(object sender, MenuEventArgs e)
    {
        if (MyMenuItemId != null)
        {
            // Re-renders on every menu change so the bold state follows the selection; the click
            // runs only for an open event naming this item and link.
            StateHasChanged();
            if (e.Open && MyMenuItemId == e.MenuItem && Id == e.Link)
                await OnClickExe(new MouseEventArgs());
        }
    }

    public async Task OnClickExe(MouseEventArgs args)
    {
        if (Permission != null)
            IsDisabled = !Screen.HasPermission(Permission);
        if (!IsDisabled)
        {
            try
            {
                if (stop)
                    return;
                stop = true;
                await OnClick.InvokeAsync(args);
                await OnClickLink.InvokeAsync();
                stop = false;
            }
            catch (Exception)
            {
                // Clears the flag so a failed click doesn't lock the link, then rethrows.
                stop = false;
                throw;
            }
        }
    }

    protected override void BuildRenderTree(RenderTreeBuilder builder)
    {
        string baseStyle = "color:" + Color + "; font-size:" + XFontSize + "; ";

        // The disabled branch uses sequence numbers 0–2 and the enabled branch 3–10, so switching
        // state replaces the span instead of patching it; the disabled span has no id and no click
        // handler.
        if (IsDisabled)
        {
            builder.OpenElement(0, "span");
            builder.AddAttribute(1, "style", baseStyle + "opacity:0.5;");
            builder.AddContent(2, Content);
            builder.CloseElement();
            return;
        }

        builder.OpenElement(3, "span");
        builder.AddAttribute(4, "id", Id);
        builder.AddAttribute(5, "style", baseStyle + NoWrapString);
        // Blazor omits this attribute when MyMenuItemId is null.
        builder.AddAttribute(6, "data-menuitemid", MyMenuItemId);
        builder.AddAttribute(7, "onmouseover", "this.style.cursor = 'pointer'; this.style.textDecoration = 'underline';");
        builder.AddAttribute(8, "onmouseout", "this.style.textDecoration = 'unset';");
        builder.AddAttribute(9, "onclick", EventCallback.Factory.Create<MouseEventArgs>(this, OnClickExe));
        builder.AddContent(10, Content);
        builder.CloseElement();
    }

    /// <summary>
    /// Removing handlers that were never added has no effect, so both events are unhooked
    /// unconditionally.
    /// </summary>
    public void Dispose()
    {
        if (Screen != null)
        {
            Screen.OnKeydown -= Screen_OnKeydown;
            Screen.ScreenMenu.OnChange -= ScreenMenu_OnChange;
            Screen.RemoveKeyHelp(KeyName);
            if (MyMenuItemId != null)
                Screen.ScreenMenu.RemoveLink(MyMenuItemId, Id);
        }
        GC.SuppressFinalize(this);
    }
}
