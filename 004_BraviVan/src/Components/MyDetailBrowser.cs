/*
 * A side panel that registers with the cascaded screen object, draws a close control, optional
 * content and action buttons, and reacts to key presses the screen raises. When DataType is set,
 * the action list starts with up/down actions that move the selection in the first grid the screen
 * returns for that type, followed by the caller's actions, whose key help is registered with the
 * screen. OnInitialized subscribes to Screen.OnKeydown and registers the panel; Dispose reverses
 * both. MyAppData.Instance.IsInBrowser decides which of two layouts is rendered.
 */
using PridaTra;
using BraviVan.Models;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Rendering;
using Microsoft.AspNetCore.Components.Web;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text.Json;
using System.Threading.Tasks;

namespace BraviVan.Components;

public class MyDetailBrowser : ComponentBase, IDisposable
{
    [CascadingParameter(Name = "Screen")] public MyScreenData Screen { get; set; }
    [CascadingParameter(Name = "MyDialogId")] public string? MyDialogId { get; set; }
    /// <summary>
    /// A new GUID for each instance, written as the id attribute of the outer div in both layouts.
    /// </summary>
    public string Id { get; set; } = Guid.NewGuid().ToString();
    /// <summary>
    /// Not a parameter; it is set from outside and gates arrow-key navigation and the selection
    /// strip in the browser layout.
    /// </summary>
    public bool IsSelected { get; set; }
    [Parameter] public bool KeysDisabled { get; set; }
    [Parameter] public string DataType { get; set; }
    [Parameter] public EventCallback OnCloseClick { get; set; }
    [Parameter] public RenderFragment Content { get; set; }
    [Parameter] public MyBrowserAction[] BrowserActions { get; set; }
    /// <summary>
    /// _DataType and _BrowserActions keep the last values seen so OnParametersSet can detect
    /// changes; actions is the built list that rendering and the key handler both read.
    /// </summary>
    private string? _DataType;
    private MyBrowserAction[] _BrowserActions;
    List<MyBrowserAction> actions = new List<MyBrowserAction>();
  
    protected override void OnParametersSet()
    {
        // The two checks are independent, so if both values change in one call, SetActions runs
        // twice. On the first call _DataType is null, so a null DataType does not trigger the
        // second check.
        if (!GlobalFunctions.CompareArrays(BrowserActions, _BrowserActions))
        {
            _BrowserActions = BrowserActions;
            SetActions();
        }
        if (_DataType != DataType)
        {
            _DataType = DataType;
            SetActions();
        }

    }
   
    /// <summary>
    /// Builds a fresh list each time, with navigation first and then the caller's actions in array
    /// order. The key handler takes the first match, so an earlier array entry wins when two
    /// actions share a KeyUp.
    /// </summary>
    private void SetActions()
    {
        actions = new List<MyBrowserAction>();
        if (DataType != null)
        {
            string upimage = "arrow-top";
            string downimage = "arrow-bottom";
            if (!MyAppData.Instance.IsInBrowser)
            {
                upimage = "caret-top";
                downimage = "caret-bottom";
            }
            // The click value is ignored; true moves the selection up and false moves it down.
            actions.Add(new MyBrowserAction()
            {
                OnClick = new EventCallbackFactory().Create(this, async (object value) => await ChangeSelectedDocument(true)),
                Image = upimage,
                Title = "Nahoru"
            });
            actions.Add(new MyBrowserAction()
            {
                OnClick = new EventCallbackFactory().Create(this, async (object value) => await ChangeSelectedDocument(false)),
                Image = downimage,
                Title = "Dolu"
            });
        }
        if (_BrowserActions != null)
        {
            // Actions are added before the try block, so a failure while registering key help
            // still leaves them rendered and reachable by key.
            actions.AddRange(_BrowserActions);
            try
            {
                // Only actions with both KeyUp and KeyHelp get a help entry, and the screen
                // re-renders only when at least one does.
                var _actions = _BrowserActions.Where(e => e.KeyUp != null && e.KeyHelp != null).ToList();
                if (_actions.Any() == true)
                {
                    foreach (var action in _actions)
                    {
                        Screen.AddKeyHelp(action.KeyUp, action.KeyHelp);
                    }
                    Screen.ScreenRender();
                }
            }catch(Exception e) 
            {
                Screen.ShowError(new MyException("Keys: "+e.Message));
            }
            
        }
        StateHasChanged();
    }
    /// <summary>
    /// Uses the first grid Screen.GetGridExe returns for DataType and does nothing if there is
    /// none. Exceptions go to Screen.ShowError instead of propagating to the button or key handler
    /// that called it.
    /// </summary>
    private async Task ChangeSelectedDocument(bool up)
    {
        try
        {
            var grid = Screen.GetGridExe(DataType).FirstOrDefault();
            if (grid != null)
            {
                await grid.ChangeSelectedItem(up);
            }
        }
        catch (Exception e)
        {
            Screen.ShowError(e);
        }
    }

    public void Render()
    {
        StateHasChanged();
    }
    
    protected override void OnInitialized()
    {
        // Removing before adding keeps a repeated initialization from subscribing the handler
        // twice; removing a handler that is not attached has no effect.
        Screen.OnKeydown -= Screen_OnKeydown;
        Screen.OnKeydown += Screen_OnKeydown;
        Screen.ChangeDetailBrowsers(this, true);


    }

    /// <summary>
    /// Arrow keys never fall through to the action lookup, even when their conditions fail. Escape
    /// closes the panel only when the screen has no active dialog. Any other key runs the first
    /// action whose KeyUp equals the key and whose KeyUpCondition is true.
    /// </summary>
    private async void Screen_OnKeydown(object? sender, KeyboardEventArgs e)
    {
        if (e.Key == "ArrowUp" || e.Key == "ArrowDown")
        {
            // Navigation needs the panel selected, a DataType that GlobalFunctions.IsNullString
            // accepts as set, and Screen.CheckDialogKeyDown agreeing for this panel's dialog id.
            if (IsSelected && !GlobalFunctions.IsNullString(DataType) && Screen.CheckDialogKeyDown(MyDialogId))
            {
                if (e.Key == "ArrowUp")
                {
                    await ChangeSelectedDocument(true);
                }
                if (e.Key == "ArrowDown")
                {
                    await ChangeSelectedDocument(false);
                }

                // The key event does not come from this component's own markup, so nothing else
                // re-renders it.
                StateHasChanged();
            }
        }
        else if(e.Key== "Escape")
        {
            
            if(!Screen.HasActiveDialog() && Screen.CheckDialogKeyDown(MyDialogId))
            {
                await OnCloseClick.InvokeAsync();
            }
        }
        else
        {
            var tmpaction = actions.Where(k => k.KeyUp == e.Key && k.KeyUpCondition).FirstOrDefault();
            if(tmpaction != null && Screen.CheckDialogKeyDown(MyDialogId))
            {
                await tmpaction.OnClick.InvokeAsync();
            }
        }
        
    }

    public void Dispose()
    {
        // Skips cleanup when no Screen was cascaded; otherwise removes the handler and
        // registration added in OnInitialized.
        if (Screen != null)
        {
            Screen.OnKeydown -= Screen_OnKeydown;
            Screen.ChangeDetailBrowsers(this, false);
        }
        GC.SuppressFinalize(this);
    }

    protected override void BuildRenderTree(RenderTreeBuilder builder)
    {
        // Outside the browser the panel is a narrow vertical strip of icon-only buttons, with
        // close first and then the actions; Content and titles are not drawn here.
        if (!MyAppData.Instance.IsInBrowser)
        {
            builder.OpenElement(0, "div");
            builder.AddAttribute(1, "id", Id);
            builder.AddAttribute(2, "class", "col");
            builder.AddAttribute(3, "style", "max-width:60px;margin-right:-15px;");
            if (OnCloseClick.HasDelegate)
            {
                builder.OpenElement(4, "button");
                builder.AddAttribute(5, "class", "btn btn-light btn-sm");
                builder.AddAttribute(6, "tabindex", "-1");
                builder.AddAttribute(7, "style", "width:100%;background-color:#e6e6e6;");
                builder.AddAttribute(8, "onclick", EventCallback.Factory.Create<MouseEventArgs>(this, () => { OnCloseClick.InvokeAsync(); }));
                builder.AddMarkupContent(9, "<span class=\"oi oi-x\"></span>");
                builder.CloseElement();
            }
            if (actions.Any())
            {
                foreach (var action in actions)
                {
                    builder.OpenElement(10, "button");
                    builder.AddAttribute(11, "class", "btn btn-light btn-sm");
                    builder.AddAttribute(12, "tabindex", "-1");
                    builder.AddAttribute(13, "style", "width:100%;background-color:#e6e6e6;");
                    builder.AddAttribute(14, "onclick", EventCallback.Factory.Create<MouseEventArgs>(this, action.OnClick));
                    builder.OpenElement(15, "span");
                    builder.AddAttribute(16, "class", "oi oi-" + action.Image);
                    builder.CloseElement();
                    builder.CloseElement();
                }
            }
            builder.CloseElement();
            return;
        }

        // Both browser rows use flex-row-reverse, so the first child sits rightmost: the close
        // icon appears to the right of Content, and the selection strip appears to the right of
        // the navigation actions.
        builder.OpenElement(17, "div");
        builder.AddAttribute(18, "id", Id);
        builder.AddAttribute(19, "class", "col");
        builder.AddAttribute(20, "style", "margin-right:-5px;margin-top:-5px;");

        builder.OpenElement(21, "div");
        builder.AddAttribute(22, "class", "d-flex flex-row-reverse");
        if (OnCloseClick.HasDelegate)
        {
            builder.OpenElement(23, "span");
            builder.AddAttribute(24, "class", "oi oi-x");
            builder.AddAttribute(25, "onclick", EventCallback.Factory.Create<MouseEventArgs>(this, () => { OnCloseClick.InvokeAsync(); }));
            builder.AddAttribute(26, "style", "padding:8px;");
            builder.AddAttribute(27, "onmouseover", "this.style.cursor = 'pointer';this.style.backgroundColor='red';this.style.color='white';");
            builder.AddAttribute(28, "onmouseout", "this.style.backgroundColor='white';this.style.color='black';");
            builder.CloseElement();
        }
        if (Content != null)
        {
            builder.OpenElement(29, "div");
            builder.AddAttribute(30, "style", "margin-top: 0.5rem;margin-right:0.9rem;");
            builder.AddContent(31, Content);
            builder.CloseElement();
        }
        builder.CloseElement();

        if (actions.Any())
        {
            builder.OpenElement(32, "div");
            builder.AddAttribute(33, "class", "d-flex flex-row-reverse");
            if (IsSelected)
            {
                // An empty div whose background and left padding form a thin coloured strip
                // marking the selected panel.
                builder.AddMarkupContent(34, "<div style=\"background-color:lightskyblue;padding-left:5px;\"></div>");
            }
            foreach (var action in actions)
            {
                builder.OpenElement(35, "div");
                builder.AddAttribute(36, "class", "d-flex flex-row");
                builder.AddAttribute(37, "style", "line-height: normal; padding:0.3rem;");
                builder.AddAttribute(38, "onmouseover", "this.style.cursor = 'pointer';this.style.backgroundColor='#f2f2f2';");
                builder.AddAttribute(39, "onmouseout", "this.style.backgroundColor='white';");
                builder.AddAttribute(40, "onclick", EventCallback.Factory.Create<MouseEventArgs>(this, action.OnClick));

                builder.OpenElement(41, "span");
                builder.AddAttribute(42, "class", "oi oi-" + action.Image);
                // The icon colour reads Screen.Token.CurrentUser.UIColor, so a current user must
                // be present whenever actions are drawn.
                builder.AddAttribute(43, "style", "margin-right:0.2rem;color:" + Screen.Token.CurrentUser.UIColor);
                builder.CloseElement();

                if (Screen.VWD)
                {
                    builder.OpenElement(44, "span");
                    builder.AddAttribute(45, "style", "font-family:Calibri;font-size:smaller;");
                    builder.AddContent(46, Screen.Locate(action.Title, false, false));
                    builder.CloseElement();
                }
                builder.CloseElement();
            }
            builder.CloseElement();
        }
        builder.CloseElement();
    }
}
