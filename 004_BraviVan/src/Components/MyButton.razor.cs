/*
 * A Blazor button that either runs a click action or opens a dropdown menu of entries supplied by
 * the parent, with permission checks, keyboard shortcuts and optional confirmation.
 * OnInitializedAsync derives the default title, image, style and shortcut key, then subscribes to
 * the cascaded Screen's permission and key events. Those key events go through OnArrow,
 * OnClickOpen and ItemSelected. The stop flag shared by the last two keeps one click or selection
 * from overlapping another. Dispose detaches the same Screen handlers and removes the registered
 * key help.
 */
namespace BraviVan.Components
{
    #region using

    using PridaTra;
    using BraviVan.Models;
    using Microsoft.AspNetCore.Components;
    using Microsoft.AspNetCore.Components.Rendering;
    using Microsoft.AspNetCore.Components.Web;
    using Microsoft.JSInterop;
    using static BraviVan.Components.MyMessagebox;
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Threading.Tasks;

    #endregion using

    public partial class MyButton : ComponentBase, IDisposable
    {
        #region Enums

        /// <summary>
        /// Chooses which Screen permission ButtonDisabled checks when DataTypeName is set, and
        /// which default image OnInitializedAsync assigns.
        /// </summary>
        public enum Action
        {
            read, insert, update, delete, export
        }

        public enum ButtonType
        {
            /// <summary>
            /// Because scan is pinned to 4, the values are normal 0, grid 1, screen 2, scan 4 and
            /// search 5.
            /// </summary>
            normal, grid, screen, scan = 4, search
        }

        public enum DropDownPosition
        {
            left, right, center
        }

        #endregion Enums

        #region Declarations

        /// <summary>
        /// Set by OnMessageBoxEnd; OnClickOpen polls it while it stays none.
        /// </summary>
        private MessageBoxResults Result = MessageBoxResults.none;
        /// <summary>
        /// Left coordinate of the screen's left element, or of the dialog's for buttons inside a
        /// dialog. OnAfterRenderAsync compares it with the button's own left to decide whether the
        /// dropdown must open to the right.
        /// </summary>
        private long LeftPosition;
        private string buttonStyle = "margin-left:2px;margin-right:2px;";
        /// <summary>
        /// Keys that never fire the shortcut in Screen_OnKeydown, even when KeyName equals one of
        /// them.
        /// </summary>
        private string[] blocks = new string[] { "Enter", "Escape", "ArrowLeft", "ArrowRight", "Tab" };
        #endregion Declarations

        #region Properties

        [CascadingParameter(Name = "Screen")]
        public MyScreenData Screen { get; set; }

        [CascadingParameter(Name = "MyDialogId")]
        public string MyDialogId { get; set; }

        [Inject]
        private IJSRuntime JSRuntime { get; set; }
        [Parameter]
        public string Id { get; set; } = Guid.NewGuid().ToString();

        [Parameter]
        public string[] Dropdowns { get; set; } = new string[] { };

        /// <summary>
        /// Filled by the parent through the DropdownsSet callback in SetDropdowns; a non-empty
        /// GetDropdowns(Dropdowns) turns the button into a dropdown button.
        /// </summary>
        private MyDropdownMenu Menu { get; set; } = new MyDropdownMenu();

        private string SelectedElementId { get; set; } = Guid.NewGuid().ToString();
        private bool ShowDropdown { get; set; } = false;

        [Parameter]
        public string Title { get; set; }

        /// <summary>
        /// Must be true for Screen_OnKeydown to react; OnInitializedAsync sets it whenever it
        /// derives a key from the image.
        /// </summary>
        [Parameter]
        public bool KeyDownCondition { get; set; } = false;

        [Parameter]
        public string KeyName { get; set; }
        [Parameter]
        public string KeyHelp { get; set; }

        [Parameter] public int TabIndex { get; set; } = 0;

        /// <summary>
        /// For search buttons only, its HideFilter flag is forced to true at init and toggled by
        /// ShowFilter.
        /// </summary>
        [Parameter]
        public ParamsHelper? ParamsToHide { get; set; }

        [Parameter]
        public string? ToolTip { get; set; } = null;

        [Parameter]
        public string? ConfirmingMessage { get; set; } = null;

        [Parameter]
        public string? Image { get; set; } = null;

        [Parameter]
        public string ImageColor { get; set; } = "black";

        [Parameter]
        public string? DataTypeName { get; set; } = null;

        [Parameter]
        public bool IsDisabled { get; set; } = false;

        /// <summary>
        /// IsDisabled wins. Without DataTypeName no permission is checked. Otherwise the button is
        /// disabled when Screen denies the action in PermissionToAction, e.g. delete with
        /// CanDelete(DataTypeName) false. Any other enum value falls through to enabled.
        /// </summary>
        private bool ButtonDisabled
        {
            get
            {
                if (IsDisabled) return true;
                if (DataTypeName is null) return false;
                switch (PermissionToAction)
                {
                    case Action.read: return !Screen.CanRead(DataTypeName);
                    case Action.insert: return !Screen.CanInsert(DataTypeName);
                    case Action.update: return !Screen.CanUpdate(DataTypeName);
                    case Action.delete: return !Screen.CanDelete(DataTypeName);
                    case Action.export: return !Screen.CanExport(DataTypeName);
                    default:
                        break;
                }
                return false;
            }
        }

        [Parameter]
        public bool Focus { get; set; } = false;

        [Parameter]
        public ButtonType TypeButton { get; set; } = ButtonType.normal;

        /// <summary>
        /// Defaults to insert, so a button given only a DataTypeName is checked against insert
        /// permission and gets the plus image and "+" key.
        /// </summary>
        [Parameter]
        public Action PermissionToAction { get; set; } = Action.insert;

        [Parameter]
        public DropDownPosition PositionOfDropDown { get; set; } = DropDownPosition.center;

        [Parameter]
        public EventCallback<string> OnClick { get; set; }
        [Parameter]
        public EventCallback OnClickButton { get; set; }

        [Parameter]
        public EventCallback<MyButtonDropdown> OnClickDropdown { get; set; }

        [Parameter]
        public EventCallback<MyDropdownMenu> DropdownsSet { get; set; }

        /// <summary>
        /// Negative top margin that lifts the menu above the button: 32px per item, 10px per
        /// splitter, plus 72px. For 3 items and 1 splitter that is 3*32 + 1*10 + 72 = 178, giving
        /// "margin-top: -178px".
        /// </summary>
        private string Top
        {
            get
            {
                var cnt = Menu.GetDropdowns(Dropdowns).GroupBy(e => e.IsSplitter)
                    .Select(g => new { spl = g.Key, c = g.Count() }).ToList();
                var c1 = cnt.Where(x => x.spl).FirstOrDefault()?.c ?? 0;
                var c2 = cnt.Where(x => !x.spl).FirstOrDefault()?.c ?? 0;
                return "margin-top: -" + ((c2 * 32) + (c1 * 10) + 72) + "px";
            }
        }
        /// <summary>
        /// right shifts the menu by -6rem, center by -3rem; left adds no margin.
        /// </summary>
        private string DropDownPositionString
        {
            get
            {
                if (PositionOfDropDown == DropDownPosition.right)
                    return "margin-left:-6rem";
                if (PositionOfDropDown == DropDownPosition.center)
                    return "margin-left:-3rem";
                return "";
            }
        }

        /// <summary>
        /// Guard shared by OnClickOpen and ItemSelected. While one runs, a second call returns at
        /// once; every exit path, including exceptions, resets it.
        /// </summary>
        private bool stop = false;
        /// <summary>
        /// True while the confirmation popup for ConfirmingMessage is shown.
        /// </summary>
        private bool showDynamicPopup = false;

        #endregion Properties

        #region Overrides

        /// <summary>
        /// Steps run in dependency order: Image is settled before the key lookup, because the
        /// shortcut key is derived from the image name.
        /// </summary>
        protected override async Task OnInitializedAsync()
        {
            // A search button starts with its filter hidden.
            if (ParamsToHide is not null && TypeButton == ButtonType.search) ParamsToHide.HideFilter = true;

            if (Title is null && DataTypeName is not null) Title = DataTypeName;

            if (DataTypeName is not null && Image is null)
            {
                if (PermissionToAction == Action.insert) Image = "plus";
                if (PermissionToAction == Action.update) Image = "pencil";
                if (PermissionToAction == Action.delete) Image = "trash";
                if (PermissionToAction == Action.export) Image = "account-logout";
            }
            // Removing before adding keeps a repeated initialization from attaching the handler
            // twice; the other Screen subscriptions below do the same.
            Screen.OnPermissionLoaded -= Screen_OnPermissionLoaded;
            Screen.OnPermissionLoaded += Screen_OnPermissionLoaded;

            // A dropdown button with no image gets the list icon.
            if (Menu.GetDropdowns(Dropdowns).Any() && Image is null) Image = "list";
            if (ToolTip is null) ToolTip = Title;

            if (TypeButton == ButtonType.screen)
            {
                if (Image is null) buttonStyle = "height:32px;background-color:#e6e6e6;width:100%;font-size:.85rem;";
                else buttonStyle = "margin-top:5px;margin-bottom:15px;background-color:#e6e6e6;width:100%;font-size:.85rem;";
            }
            if (TypeButton == ButtonType.scan)
                buttonStyle = "height:32px;background-color:#512BD4;width:100%;font-size:.85rem;color:white;";

            // When Screen.HWM is set, the dropdown always opens to the right.
            if (Screen.HWM) PositionOfDropDown = DropDownPosition.right;

            Screen.OnKeydown -= Screen_OnKeydown;
            Screen.OnKeydown += Screen_OnKeydown;

            Screen.OnElementKeydown -= Screen_OnElementKeydown;
            Screen.OnElementKeydown += Screen_OnElementKeydown;

            // May be replaced in the first render for buttons inside a dialog.
            LeftPosition = await Screen.Jsh.GetElementLeft(Screen.LeftElement);
            // plus maps to "+" and text to "t". Any other image name is looked up as an app key;
            // lookup failures are shown through Screen.ShowError rather than thrown.
            if (Image == "plus")
            {
                KeyName = "+";
                KeyDownCondition = true;
            }
            else if (Image == "text")
            {
                KeyName = "t";
                KeyDownCondition = true;
            }
            else
            {
                try
                {
                    var ak = MyAppData.Instance.GetAppKey(Image);
                    if (ak is not null)
                    {
                        KeyName = ak.Key;
                        KeyDownCondition = true;
                        Screen.AddKeyHelp(ak.Key, ak.Help, true);
                    }
                }
                catch (Exception e)
                {
                    Screen.ShowError(new MyException("Keys: " + e.Message));
                }
            }
            // Registers whatever KeyName holds now, together with KeyHelp, including a key that
            // was set as a parameter.
            Screen.AddKeyHelp(KeyName, KeyHelp, true);

        }

        #endregion Overrides

        #region Events

        /// <summary>
        /// Reacts only to element key events aimed at this button's Id, translating the named
        /// actions into arrow movement, closing the menu or confirming.
        /// </summary>
        private async void Screen_OnElementKeydown(object sender, MyElementKeyEventArgs e)
        {
            if (e.ElementId == Id)
            {
                switch (e.ActionName)
                {
                    case "OnArrowUp":
                        await OnArrow(true);
                        break;
                    case "OnArrowDown":
                        await OnArrow(false);
                        break;
                    case "CloseDropdown":
                        if (ShowDropdown)
                        {
                            ShowDropdown = false;
                            StateHasChanged();
                        }
                        await Screen.Jsh.BlurElement(Id);
                        break;
                    // Confirm toggles the filter on a search button. On an open dropdown it
                    // selects the marked item; otherwise it acts as a click.
                    case "Confirmed":
                        if (TypeButton == ButtonType.search)
                        {
                            ShowFilter(new MouseEventArgs());
                        }
                        else
                        {
                            if (ShowDropdown)
                            {
                                if (MarkedItem is not null)
                                    await ItemSelected(MarkedItem);
                            }
                            else
                                await OnClickOpen(new MouseEventArgs());
                        }


                        break;

                    default: break;
                }
            }

        }

        /// <summary>
        /// The shortcut fires only for an exact key match without Shift, when the key is not
        /// blocked, KeyDownCondition is true and Screen allows key handling for this dialog. It
        /// marks the first selectable item before opening.
        /// </summary>
        private async void Screen_OnKeydown(object? sender, KeyboardEventArgs e)
        {
            if (KeyName == e.Key && !e.ShiftKey && !blocks.Contains(e.Key) && KeyDownCondition && Screen.CheckDialogKeyDown(MyDialogId))
            {
                MarkFirst(await GetForArrow(false), true);
                await OnClickOpen(new MouseEventArgs());
            }
        }

        /// <summary>
        /// Refreshes the menu first so the parent can change entries. all=true returns every entry,
        /// splitters included. Otherwise it returns only enabled non-splitter entries sorted by
        /// descending Index, so dd[0] has the highest Index.
        /// </summary>
        private async Task<List<MyButtonDropdown>> GetForArrow(bool all)
        {
            await SetDropdowns();
            var ll = Menu.GetDropdowns(Dropdowns).Select(e => e).ToList();
            if (all) return ll;
            return ll.Where(e => !e.IsSplitter && !e.IsDisabled).OrderByDescending(e => e.Index).ToList();
        }

        private MyButtonDropdown MarkedItem = null;
        /// <summary>
        /// Does nothing when the menu has no entries at all. On a closed menu it marks an end item
        /// and opens. On an open menu it moves the mark with wrap-around. Example with indices
        /// [5,3,1] and 3 marked: up moves to 1, up again wraps to 5, down from 5 wraps to 1.
        /// </summary>
        public async Task OnArrow(bool up)
        {
            if ((await GetForArrow(true)).Any())
            {
                var dd = await GetForArrow(false);
                if (ShowDropdown)
                {
                    if (dd.Any())
                    {
                        if (MarkedItem is not null)
                        {
                            // If the marked item has disappeared, item is null and pos is -1. Up
                            // then lands on dd[0], and down fails pos-1 > -1 and lands on the last
                            // entry.
                            var item = dd.Where(e => e.Index == MarkedItem.Index).FirstOrDefault();
                            var pos = dd.IndexOf(item);
                            if (up)
                            {
                                if (pos + 1 < dd.Count)
                                    MarkedItem = dd[pos + 1];
                                else MarkedItem = dd[0];
                            }
                            else
                            {
                                if (pos - 1 > -1)
                                    MarkedItem = dd[pos - 1];
                                else MarkedItem = dd[dd.Count - 1];
                            }
                        }
                        else
                        {
                            if (up)
                                MarkedItem = dd[0];
                            else
                                MarkedItem = dd[dd.Count - 1];
                        }
                        StateHasChanged();
                    }
                }
                else
                {
                    MarkFirst(dd, up);
                    await OnClickOpen(new MouseEventArgs());
                }
            }
        }

        /// <summary>
        /// up marks dd[0], the highest Index; down marks the last entry. An empty list clears the
        /// mark.
        /// </summary>
        private void MarkFirst(List<MyButtonDropdown> dd, bool up)
        {
            if (dd is null) return;
            if (dd.Any())
            {
                if (up) MarkedItem = dd[0];
                else MarkedItem = dd[dd.Count - 1];
            }
            else MarkedItem = null;
        }
        /// <summary>
        /// Re-renders so ButtonDisabled is evaluated again with the loaded permissions.
        /// </summary>
        private void Screen_OnPermissionLoaded(object sender, EventArgs e)
        {
            StateHasChanged();
        }
        public void Render() => StateHasChanged();
        /// <summary>
        /// The first render focuses the button if requested, fills the menu and, for dialog
        /// buttons, takes LeftPosition from the dialog's left element. Every render then checks
        /// whether the button's left plus 100 exceeds LeftPosition, e.g. 750 + 100 &gt; 800. If so
        /// it switches to the right position; the != right test keeps this from re-rendering
        /// repeatedly.
        /// </summary>
        protected override async Task OnAfterRenderAsync(bool firstRender)
        {
            if (firstRender && Focus)
            {
                await Screen.Jsh.FocusElement(Id);
            }
            if (firstRender)
            {
                await SetDropdowns();
                if (MyDialogId != null)
                {
                    var dialog = Screen.GetDialog(MyDialogId);
                    var dl = await Screen.Jsh.GetElementLeft(dialog.Dialog?.LeftElement);
                    LeftPosition = dl;
                }
            }
            var bl = await Screen.Jsh.GetElementLeft(Id);
            if (bl + 100 > LeftPosition && PositionOfDropDown != DropDownPosition.right)
            {
                PositionOfDropDown = DropDownPosition.right;
                StateHasChanged();
            }
        }

        /// <summary>
        /// Clears the menu and lets the parent repopulate it. ??= recreates it if Dispose has
        /// nulled it. Errors are shown, not thrown.
        /// </summary>
        private async Task SetDropdowns()
        {
            try
            {
                Menu ??= new MyDropdownMenu();
                Menu.Reset();
                await DropdownsSet.InvokeAsync(Menu);
            }
            catch (Exception e)
            {
                Screen.ShowError(e);
            }
        }

        /// <summary>
        /// Ends the polling loop in OnClickOpen.
        /// </summary>
        public void OnMessageBoxEnd(MessageBoxResults args)
        {
            Result = args;
            StateHasChanged();
        }
        /// <summary>
        /// Toggles HideFilter, only for search buttons with ParamsToHide.
        /// </summary>
        protected void ShowFilter(MouseEventArgs args)
        {
            if (ParamsToHide is not null && TypeButton == ButtonType.search)
            {
                if (ParamsToHide.HideFilter)
                {
                    ParamsToHide.HideFilter = false;
                    return;
                }
                ParamsToHide.HideFilter = true;
            }
        }

        /// <summary>
        /// A disabled button only gets focus. A dropdown button refreshes and shows its menu
        /// without invoking callbacks. A plain button asks for confirmation when a message is set
        /// and raises its click callbacks only on yes.
        /// </summary>
        protected async Task OnClickOpen(MouseEventArgs args)
        {
            if (stop) return;
            stop = true;
            await Screen.Jsh.FocusElement(Id);
            if (!ButtonDisabled)
            {
                try
                {

                    if (Menu is not null && Menu.GetDropdowns(Dropdowns).Any())
                    {
                        await SetDropdowns();
                        ShowDropdown = true;
                        StateHasChanged();
                        stop = false;
                        return;
                    }
                    else
                    {
                        if (ConfirmingMessage is not null)
                        {
                            showDynamicPopup = true;
                            Result = MessageBoxResults.none;
                            StateHasChanged();
                            // Polls every 100 ms until OnMessageBoxEnd supplies a result; stop
                            // stays true meanwhile, so other clicks are ignored.
                            while (Result == MessageBoxResults.none)
                            {
                                await Task.Delay(100);
                            }
                        }
                        else
                            Result = MessageBoxResults.yes;

                        showDynamicPopup = false;
                        StateHasChanged();
                        // A plain click passes an empty string to OnClick, unlike ItemSelected,
                        // which passes the caption.
                        if (Result == MessageBoxResults.yes)
                        {
                            await OnClick.InvokeAsync("");
                            await OnClickButton.InvokeAsync();
                        }
                    }
                }
                catch (Exception)
                {
                    stop = false;
                    throw;
                }
            }
            stop = false;
        }

        /// <summary>
        /// Null or disabled items are ignored. Otherwise it closes the menu, blurs the button, then
        /// invokes OnClick with the caption, OnClickButton and OnClickDropdown in that order.
        /// </summary>
        private async Task ItemSelected(MyButtonDropdown item)
        {
            if (stop) return;
            stop = true;
            try
            {
                if (item is null)
                {
                    stop = false;
                    return;
                }
                if (item.IsDisabled)
                {
                    stop = false;
                    return;
                }
                ShowDropdown = false;
                StateHasChanged();
                await Screen.Jsh.BlurElement(Id);
                await OnClick.InvokeAsync(item.DropdownCaption);
                await OnClickButton.InvokeAsync();
                await OnClickDropdown.InvokeAsync(item);
                stop = false;
            }
            catch (Exception)
            {
                stop = false;
                throw;
            }
        }

        #endregion Events

        #region IDisposable
        /// <summary>
        /// Detaches every Screen handler added in OnInitializedAsync and removes the key help under
        /// the current KeyName; SetDropdowns can later recreate the nulled Menu.
        /// </summary>
        public void Dispose()
        {
            if (Screen is not null)
            {
                Screen.OnPermissionLoaded -= Screen_OnPermissionLoaded;
                Screen.RemoveKeyHelp(this.KeyName);
                Screen.OnKeydown -= Screen_OnKeydown;
                Screen.OnElementKeydown -= Screen_OnElementKeydown;
            }
            Dropdowns = null;
            Menu = null;
            GC.SuppressFinalize(this);
        }
        #endregion IDisposable

    }
}
