/*
 * Renders a row of filter inputs for a query parameter set (Params) and keeps that set, a readable
 * summary of the chosen values and the input focus in step with one another. Items reach ItemsDef
 * through AddItem. OnInitializedAsync waits until registration settles, then registers each
 * parameter name, applies defaults, subscribes to Params events and loads data. BuildRenderTree
 * draws each item as a combobox, date or date-time picker or input box, groups multibox items into
 * one box, and hides hidden items behind a toggle button. Each value change goes through
 * SelectedChanged into ViewParam and Params, and rendering happens only when Render is called.
 */
using PridaTra;
using BraviVan.Models;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Rendering;
using Microsoft.AspNetCore.Components.Web;
using Microsoft.JSInterop;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Threading.Tasks;
using static BraviVan.Components.MyDateTimePicker;

namespace BraviVan.Components
{
    /// <summary>
    /// Implements IDisposable so that the Params and Screen event handlers attached during
    /// initialization are detached when the component is removed.
    /// </summary>
    public class MyFilter : ComponentBase, IDisposable
    {

        /// <summary>
        /// Chooses the control that BuildRenderTree emits and how ViewParam formats the value;
        /// textbox, search and search_query have no case of their own, so they take the default
        /// string input box and the plain ToString summary.
        /// </summary>
        public enum Control { textbox, datetime, date, combobox, search, decimalvalue, search_query,  longvalue }
        /// <summary>
        /// Blocks renders that the framework starts by itself, so the component redraws only
        /// through Render; the first render still happens because Blazor renders a component that
        /// has never rendered without asking ShouldRender.
        /// </summary>
        private bool StopRender = true;
        /// <summary>
        /// Serial number from which items stay hidden until the toggle is pressed. The default of
        /// 1000 shows every non-multibox item while fewer than 1000 are registered.
        /// </summary>
        private int minHiddenSerial = 1000;
        /// <summary>
        /// Blazor calls this synchronously inside StateHasChanged, so the value of StopRender at
        /// that moment decides whether a render is queued.
        /// </summary>
        protected override bool ShouldRender()
        {
            return !StopRender;
        }
        /// <summary>
        /// Opens the render gate only for the duration of the StateHasChanged call, which is where
        /// ShouldRender is consulted, and then closes it again so later automatic renders stay
        /// blocked.
        /// </summary>
        public void Render()
        {
            StopRender = false;
            StateHasChanged();
            StopRender = true;
        }
        [CascadingParameter(Name = "Screen")] public MyScreenData Screen { get; set; }
        [CascadingParameter(Name = "MyDialogId")] public string MyDialogId { get; set; }
        /// <summary>
        /// Per-instance id passed to the JavaScript filterFocusHandler.addEvent call at the end of
        /// initialization.
        /// </summary>
        public string Id = Guid.NewGuid().ToString();
        [Parameter] public bool NoLabel { get; set; } = true;
        /// <summary>
        /// Registered items in the order they were added; their SerialNr is 1-based by that order,
        /// and ParamName is unique within the list.
        /// </summary>
        private readonly List<MyFilterItem> ItemsDef = new();
        /// <summary>
        /// True when any registered item is hidden, which decides whether the toggle button is
        /// drawn.
        /// </summary>
        private bool HasHidden  => ItemsDef.Where(e => e.IsHidden).Any();
        /// <summary>
        /// Multibox numbers already emitted during the current build pass; it is cleared at the
        /// start of each pass.
        /// </summary>
        private List<int> MbxRender = new();
        private string othersButtonTitle = "...";
        /// <summary>
        /// Id of the element to focus after rendering. It is set to the first item when
        /// FocusFirstItem is on, and during building to the last visible item that has Focus set.
        /// </summary>
        private string? FirstId { get; set; } = null;
        [Parameter] public ParamsHelper? Params { get; set; }
        /// <summary>
        /// Remembers that FirstId has received focus, so focus is not taken again on every render
        /// until the element becomes hidden.
        /// </summary>
        private bool Focused = false;
        private bool ShowingHidden = false;

        [Parameter] public EventCallback<Object> OnSubmit { get; set; }
        /// <summary>
        /// Produces "display:none;" when Params.HideFilter is true and an empty string otherwise,
        /// including when Params is null. It is appended to the outer div style.
        /// </summary>
        private string DisplayString
        {
            get
            {
                if(Params?.HideFilter ?? false)
                    return "display:none;";

                return "";
            }
        }
        /// <summary>
        /// Runs after every render, not only the first, so focus can be restored whenever the first
        /// element becomes visible again.
        /// </summary>
        protected override async Task OnAfterRenderAsync(bool firstrender)
        {
            await FocusFirst();
        }
        /// <summary>
        /// While not Focused, it focuses FirstId only if the browser reports the element as
        /// visible. While Focused, it clears the flag as soon as the element is hidden, so a later
        /// render focuses it again.
        /// </summary>
        private async Task FocusFirst()
        {
            if (FirstId != null)
            {
                if (!Focused)
                {
                    if (await Screen.Jsh.IsElementHidden(FirstId) == false)
                    {
                        // The flag is set before the delay and the focus call, so another render
                        // finishing in the meantime does not start a second focus attempt.
                        Focused = true;
                        await Task.Delay(300);
                        await Screen.Jsh.FocusElement(FirstId);
                    }
                }
                else
                {
                    if (await Screen.Jsh.IsElementHidden(FirstId))
                        Focused = false;
                }
            }
        }
        [Parameter] public bool FocusFirstItem { get; set; }
        [Parameter] public EventCallback<ParamsHelper> SetParamsDefaults { get; set; }
        [Parameter] public RenderFragment? Items { get; set; }
        /// <summary>
        /// Resets the multibox record so that every build pass decides afresh which box to emit.
        /// </summary>
        private void ClearMbx() { MbxRender = new List<int>(); }
#pragma warning disable BL0006 // Do not use RenderTree types
        /// <summary>
        /// Checks and marks in one step. The first call for a number returns false and records it,
        /// and each later call in the same pass returns true, so every multibox group is emitted
        /// once.
        /// </summary>
        private bool MbxIsRendered(int mbxnr)
        {
            if (MbxRender.Contains(mbxnr))
                return true;
            else
            {
                MbxRender.Add(mbxnr);
                return false;
            }
        }
#pragma warning restore BL0006 // Do not use RenderTree types
        /// <summary>
        /// Builds the human-readable entry for one parameter. The label is looked up through
        /// Screen.Locate, and the value is formatted by control type and stored with
        /// Params.AddParamView. It does nothing when Params is null.
        /// </summary>
        private void ViewParam(string ParamName, object ParamValue, Control controlType, ParamsHelper? comboParams = null)
        {
            if (Params == null)
                return;

            var label = Screen.Locate(ParamName, false, true);
            switch (controlType)
            {
                case Control.datetime:
                    // Date-time values are shown as day.month.year with hours and minutes;
                    // date-only items drop the time part.
                    Params.AddParamView(label, string.Format("{0:d.M.yyyy HH:mm}", ParamValue));
                    break;
                case Control.date:
                    Params.AddParamView(label, string.Format("{0:d.M.yyyy}", ParamValue));
                    break;
                // A combobox shows the Summary of the ApiData obtained from its own combo
                // parameters rather than the selected id. Without comboParams no view is added.
                case Control.combobox:
                    if (comboParams != null)
                    {
                        var app = MyScreenData.GCS<ApiData>(comboParams);
                        Params.AddParamView(label, app?.Summary);
                    }
                    break;
                case Control.decimalvalue:
                    // The cast requires ParamValue to be a boxed decimal or null.
                    Params.AddParamView(label, GlobalFunctions.ConvertStringFromDecimal((decimal?)ParamValue));
                    break;
                default:
                    Params.AddParamView(label, ParamValue?.ToString());
                    break;
            }
        }
        /// <summary>
        /// Single entry point for every control's change callback: it refreshes the summary first,
        /// then stores the value in Params, then redraws. It is ignored while Params is null.
        /// </summary>
        public void SelectedChanged(string ParamName, object ParamValue, Control controlType, ParamsHelper comboParams = null)
        {
            if (Params == null)
                return;
            ViewParam(ParamName, ParamValue, controlType, comboParams);
            Params.ChangeValue(ParamName, ParamValue);
            Render();
        }
        /// <summary>
        /// Ignores null items and any item whose ParamName is already registered, so only the first
        /// registration of a name counts. Each hidden item overwrites minHiddenSerial with its own
        /// serial. For example, with items 1 and 2 visible, 3 hidden and 4 visible, the value
        /// becomes 3, so item 4 is also held back until the toggle is pressed.
        /// </summary>
        public void AddItem(MyFilterItem item)
        {
            if (item != null)
            {
                if (!ItemsDef.Where(e => e.ParamName == item.ParamName).Any())
                {
                    item.SerialNr = ItemsDef.Count + 1;
                    ItemsDef.Add(item);
                    if (item.IsHidden)
                        minHiddenSerial = item.SerialNr;
                }
            }
        }
        /// <summary>
        /// Child items register while the component is starting, so this polls every 30 ms until
        /// the item count is above zero and unchanged since the previous check. It tries at most
        /// 1000 times, about 30 seconds. If Params is null, or no item ever registers, the loop
        /// runs to its limit and only the keydown and JavaScript steps below take effect.
        /// </summary>
        protected override async Task OnInitializedAsync()
        {
            int i = 0, itemsc = 0;
            do
            {
                // itemsc holds the count seen on the previous pass. For example, the first pass
                // sees 0 against 3, stores 3 and waits; the next pass sees 3 against 3 and
                // proceeds.
                if (Params != null && itemsc == ItemsDef.Count && itemsc > 0)
                {
                    Params.HasFilter = true;
                    foreach (var item in ItemsDef)
                    {
                        if (FocusFirstItem && FirstId == null)
                            FirstId = item.Id;
                        if (item.ControlType == Control.combobox)
                        {
                            Params.AddParam(item.ParamName);
                            // Ties the combobox's own parameters to the filter parameter name it
                            // fills.
                            item.ComboParams.BindedParamName = item.ParamName;
                        }
                        else
                        {
                            Params.AddParam(item.ParamName);
                        }
                    }
                    // Defaults are applied after every parameter name is registered, so the
                    // callback can set any of them.
                    if (SetParamsDefaults.HasDelegate)
                        await SetParamsDefaults.InvokeAsync(Params);
                    // Draws the controls once the item list is final, since automatic renders are
                    // blocked.
                    Render();
                    // Handlers are attached before LoadData is called, so any change event it
                    // raises is already handled.
                    Params.OnParamsChange += Params_OnParamsChange;
                    Params.OnHideFilerChanged += Params_OnHideFilerChanged;
                    Params.LoadData();
                    break;
                }
                else
                    itemsc = ItemsDef.Count;
                await Task.Delay(30);
                ++i;
            } while (i < 1000);
            // Removing before adding keeps the handler from being attached twice if initialization
            // runs again for the same Screen.
            Screen.OnKeydown -= Screen_OnKeydown;
            Screen.OnKeydown += Screen_OnKeydown;
            // Registers this filter's id with the browser-side focus handler. The call is made
            // whether or not the wait loop above found items.
            await Screen.Jsh.JSRuntime.InvokeAsync<object>("filterFocusHandler.addEvent", Id);
        }
        /// <summary>
        /// Refreshes the summary of every item from the values currently held in Params. Comboboxes
        /// read the value through GetString, and all other items read the Parameters entry.
        /// </summary>
        protected override void OnParametersSet()
        {
            if (ItemsDef != null && Params != null)
            {
                try
                {
                    foreach (var item in ItemsDef)
                    {
                        if (item.ControlType == Control.combobox)
                            ViewParam(item.ParamName, Params.GetString(item.ParamName), item.ControlType, item.ComboParams);
                        else
                            ViewParam(item.ParamName, Params.Parameters[item.ParamName], item.ControlType);
                    }
                }
                catch (Exception) { }
            }
        }
        /// <summary>
        /// Pressing "f" while this filter's dialog accepts keys closes any open grid dropdown and
        /// focuses the first registered item, whether or not it is currently shown.
        /// </summary>
        private async void Screen_OnKeydown(object? sender, KeyboardEventArgs e)
        {
            if (e.Key == "f")
            {
                if (Screen.CheckDialogKeyDown(MyDialogId))
                {
                    Screen.HideGridDropDown();
                    var elid = ItemsDef.FirstOrDefault()?.Id;
                    if (elid != null)
                        await Screen.Jsh.FocusElement(elid);
                }
            }
        }
        private void Params_OnHideFilerChanged(object? sender, EventArgs e)
        {
            Render();
        }
        /// <summary>
        /// Any parameter change asks the screen to update its export validation for this query,
        /// passing null as the second argument.
        /// </summary>
        private void Params_OnParamsChange(object? sender, ParamsChangedEventArgs e)
        {
            Screen.ShowExportValidation(Params.QueryName, null);
        }
        /// <summary>
        /// Switches between showing and hiding items at or above minHiddenSerial and swaps the
        /// button caption. The caption is "..." while they are hidden and the localized text while
        /// they are shown. Grids are redrawn too, since the filter's height changes.
        /// </summary>
        public void ShowOthers(MouseEventArgs args)
        {
            if (ShowingHidden)
            {
                othersButtonTitle = "...";
                ShowingHidden = false;
            }
            else
            {
                othersButtonTitle = Screen.Locate("Skryt", false, false);
                ShowingHidden = true;
            }
            Render();
            Screen.RenderGrids();
        }
        /// <summary>
        /// Detaches only what initialization attached. Null checks cover a component disposed
        /// before its cascading Screen or Params was set.
        /// </summary>
        public void Dispose()
        {
            if (Params != null)
            {
                Params.OnParamsChange -= Params_OnParamsChange;
                Params.OnHideFilerChanged -= Params_OnHideFilerChanged;
            }
            if (Screen != null)
                Screen.OnKeydown -= Screen_OnKeydown;
            GC.SuppressFinalize(this);
        }
        /// <summary>
        /// Sequence numbers are fixed literals per source position, as the render-tree diff
        /// requires, even inside loops. Two branches that emit the same component therefore use
        /// different numbers.
        /// </summary>
        protected override void BuildRenderTree(RenderTreeBuilder builder)
        {
            builder.OpenElement(0, "div");
            builder.AddAttribute(1, "class", "row mt-2");
            builder.AddAttribute(2, "style", "margin-left:0rem;margin-bottom:-0.5rem;" + DisplayString);
            // Cascades this instance to everything inside, including the Items fragment, so nested
            // components receive the filter as a cascading value.
            builder.OpenComponent<CascadingValue<MyFilter>>(3);
            builder.AddComponentParameter(4, "Value", this);
            builder.AddComponentParameter(5, "ChildContent", (RenderFragment)(content =>
            {
                // The multibox record must be empty at the start of each pass, or groups emitted
                // in an earlier render would be skipped.
                ClearMbx();
                foreach (var item in ItemsDef)
                {
                    // Multibox items are emitted regardless of IsHidden and the toggle state.
                    if (item.MultiboxNumber > 0)
                    {
                        if (!MbxIsRendered(item.MultiboxNumber))
                        {
                            // Collects every group member not flagged MultiboxSet, including the
                            // current item. For example, if items 1 and 4 share box 2, one
                            // MyMultiBox holding both appears where item 1 sits, and item 4 is
                            // skipped later because the group is already marked.
                            var multiItems = ItemsDef.Where(e => e.MultiboxNumber == item.MultiboxNumber && !e.MultiboxSet).Select(e => e.Id).ToList();
                            if (multiItems.Count > 0)
                            {
                                content.OpenElement(6, "div");
                                content.AddAttribute(7, "class", "ps-0");
                                // The group's width comes from the first member reached in list
                                // order.
                                content.AddAttribute(8, "style", "width:" + item.Width + ";");
                                content.OpenComponent<MyMultiBox>(9);
                                content.AddComponentParameter(10, "Items", (RenderFragment)(boxes =>
                                {
                                    foreach (var mit in multiItems)
                                    {
                                        // Looked up by id from the same list the ids came from, so
                                        // the match is found.
                                        var it = ItemsDef.Where(i => i.Id == mit).First();
                                        boxes.OpenComponent<MyCombobox>(11);
                                        boxes.AddComponentParameter(12, "InputId", it.Id);
                                        boxes.AddComponentParameter(13, "Caption", it.Caption);
                                        boxes.AddComponentParameter(14, "Params", it.ComboParams);
                                        boxes.AddComponentParameter(15, "TypeCombo", MyCombobox.ComboType.filter);
                                        boxes.AddComponentParameter(16, "AutoFill", it.ComboAutoFill);
                                        boxes.AddComponentParameter(17, "FilterParams", Params);
                                        boxes.AddComponentParameter(18, "ParamName", it.ParamName);
                                        // it is declared inside the loop, so each lambda captures
                                        // its own item and reports to that item's parameter name.
                                        boxes.AddComponentParameter(19, "SelectedIdChanged", EventCallback.Factory.Create<string>(this, val => SelectedChanged(it.ParamName, val, Control.combobox, it.ComboParams)));
                                        boxes.CloseComponent();
                                    }
                                }));
                                content.CloseComponent();
                                content.CloseElement();
                            }
                        }
                    }
                    else if (item.SerialNr < minHiddenSerial || ShowingHidden)
                    {
                        // Set during building, so FocusFirst uses it after this render completes.
                        // When several visible items have Focus set, the last one wins.
                        if (item.Focus)
                            FirstId = item.Id;
                        content.OpenElement(20, "div");
                        content.AddAttribute(21, "class", "ps-0");
                        content.AddAttribute(22, "style", "width:" + item.Width + ";");
                        switch (item.ControlType)
                        {
                            case Control.combobox:
                                content.OpenComponent<MyCombobox>(23);
                                content.AddComponentParameter(24, "InputId", item.Id);
                                content.AddComponentParameter(25, "Caption", item.Caption);
                                content.AddComponentParameter(26, "Params", item.ComboParams);
                                content.AddComponentParameter(27, "TypeCombo", MyCombobox.ComboType.filter);
                                content.AddComponentParameter(28, "FilterParams", Params);
                                content.AddComponentParameter(29, "ParamName", item.ParamName);
                                content.AddComponentParameter(30, "NoLabel", NoLabel);
                                content.AddComponentParameter(31, "ShowDetail", (bool?)item.ShowComboDetail);
                                content.AddComponentParameter(32, "MMIFocus", false);
                                content.AddComponentParameter(33, "SelectedIdChanged", EventCallback.Factory.Create<string>(this, val => SelectedChanged(item.ParamName, val, item.ControlType, item.ComboParams)));
                                content.AddComponentParameter(34, "AutoFill", item.ComboAutoFill);
                                content.CloseComponent();
                                break;
                            case Control.datetime:
                                content.OpenComponent<MyDateTimePicker>(35);
                                content.AddComponentParameter(36, "Id", item.Id);
                                content.AddComponentParameter(37, "Caption", item.Caption);
                                content.AddComponentParameter(38, "FilterParams", Params);
                                content.AddComponentParameter(39, "ParamName", item.ParamName);
                                content.AddComponentParameter(40, "NoLabel", NoLabel);
                                content.AddComponentParameter(41, "MMIFocus", false);
                                content.AddComponentParameter(42, "TypeOfPicker", PickerType.datetime);
                                content.AddComponentParameter(43, "ModeOfPicker", PickerMode.filter);
                                content.AddComponentParameter(44, "ValueChanged", EventCallback.Factory.Create<DateTimeOffset?>(this, val => SelectedChanged(item.ParamName, val, item.ControlType)));
                                content.CloseComponent();
                                break;
                            case Control.date:
                                content.OpenComponent<MyDateTimePicker>(45);
                                content.AddComponentParameter(46, "Id", item.Id);
                                content.AddComponentParameter(47, "Caption", item.Caption);
                                content.AddComponentParameter(48, "FilterParams", Params);
                                content.AddComponentParameter(49, "ParamName", item.ParamName);
                                content.AddComponentParameter(50, "NoLabel", NoLabel);
                                content.AddComponentParameter(51, "MMIFocus", false);
                                content.AddComponentParameter(52, "TypeOfPicker", PickerType.date);
                                content.AddComponentParameter(53, "ModeOfPicker", PickerMode.filter);
                                content.AddComponentParameter(54, "ValueChanged", EventCallback.Factory.Create<DateTimeOffset?>(this, val => SelectedChanged(item.ParamName, val, item.ControlType)));
                                content.CloseComponent();
                                break;
                            case Control.decimalvalue:
                                // With a submit handler, the input also gets OnSubmit,
                                // OnSearchClick and a right search button. Without one, it emits
                                // the same input without those three parameters. The longvalue and
                                // default cases follow the same pattern.
                                if (OnSubmit.HasDelegate)
                                {
                                    content.OpenComponent<MyInputBox>(55);
                                    content.AddComponentParameter(56, "Id", item.Id);
                                    content.AddComponentParameter(57, "Caption", item.Caption);
                                    content.AddComponentParameter(58, "Width", item.Width);
                                    content.AddComponentParameter(59, "InputType", MyControl.TypeOfInput.decimalType);
                                    content.AddComponentParameter(60, "FilterParams", Params);
                                    content.AddComponentParameter(61, "ParamName", item.ParamName);
                                    content.AddComponentParameter(62, "NoLabel", NoLabel);
                                    content.AddComponentParameter(63, "MMIFocus", false);
                                    content.AddComponentParameter(64, "OnSubmit", OnSubmit);
                                    content.AddComponentParameter(65, "OnSearchClick", OnSubmit);
                                    content.AddComponentParameter(66, "RightSearchButton", true);
                                    content.AddComponentParameter(67, "DecimalItemChanged", EventCallback.Factory.Create<decimal?>(this, val => SelectedChanged(item.ParamName, val, item.ControlType)));
                                    content.CloseComponent();
                                }
                                else
                                {
                                    content.OpenComponent<MyInputBox>(68);
                                    content.AddComponentParameter(69, "Id", item.Id);
                                    content.AddComponentParameter(70, "Caption", item.Caption);
                                    content.AddComponentParameter(71, "Width", item.Width);
                                    content.AddComponentParameter(72, "InputType", MyControl.TypeOfInput.decimalType);
                                    content.AddComponentParameter(73, "FilterParams", Params);
                                    content.AddComponentParameter(74, "ParamName", item.ParamName);
                                    content.AddComponentParameter(75, "NoLabel", NoLabel);
                                    content.AddComponentParameter(76, "MMIFocus", false);
                                    content.AddComponentParameter(77, "DecimalItemChanged", EventCallback.Factory.Create<decimal?>(this, val => SelectedChanged(item.ParamName, val, item.ControlType)));
                                    content.CloseComponent();
                                }
                                break;
                            case Control.longvalue:
                                if (OnSubmit.HasDelegate)
                                {
                                    content.OpenComponent<MyInputBox>(78);
                                    content.AddComponentParameter(79, "Id", item.Id);
                                    content.AddComponentParameter(80, "Caption", item.Caption);
                                    content.AddComponentParameter(81, "Width", item.Width);
                                    content.AddComponentParameter(82, "InputType", MyControl.TypeOfInput.longType);
                                    content.AddComponentParameter(83, "FilterParams", Params);
                                    content.AddComponentParameter(84, "ParamName", item.ParamName);
                                    content.AddComponentParameter(85, "NoLabel", NoLabel);
                                    content.AddComponentParameter(86, "MMIFocus", false);
                                    content.AddComponentParameter(87, "OnSubmit", OnSubmit);
                                    content.AddComponentParameter(88, "OnSearchClick", OnSubmit);
                                    content.AddComponentParameter(89, "RightSearchButton", true);
                                    content.AddComponentParameter(90, "LongItemChanged", EventCallback.Factory.Create<long?>(this, val => SelectedChanged(item.ParamName, val, item.ControlType)));
                                    content.CloseComponent();
                                }
                                else
                                {
                                    content.OpenComponent<MyInputBox>(91);
                                    content.AddComponentParameter(92, "Id", item.Id);
                                    content.AddComponentParameter(93, "Caption", item.Caption);
                                    content.AddComponentParameter(94, "Width", item.Width);
                                    content.AddComponentParameter(95, "InputType", MyControl.TypeOfInput.longType);
                                    content.AddComponentParameter(96, "FilterParams", Params);
                                    content.AddComponentParameter(97, "ParamName", item.ParamName);
                                    content.AddComponentParameter(98, "NoLabel", NoLabel);
                                    content.AddComponentParameter(99, "MMIFocus", false);
                                    content.AddComponentParameter(100, "LongItemChanged", EventCallback.Factory.Create<long?>(this, val => SelectedChanged(item.ParamName, val, item.ControlType)));
                                    content.CloseComponent();
                                }
                                break;
                            default:
                                if (OnSubmit.HasDelegate)
                                {
                                    content.OpenComponent<MyInputBox>(101);
                                    content.AddComponentParameter(102, "Id", item.Id);
                                    content.AddComponentParameter(103, "Caption", item.Caption);
                                    content.AddComponentParameter(104, "NoLabel", NoLabel);
                                    content.AddComponentParameter(105, "Width", item.Width);
                                    content.AddComponentParameter(106, "IsEAN", item.IsEAN);
                                    content.AddComponentParameter(107, "HasScanner", item.HasScanner);
                                    // Wraps the item's own ScannerButtonTab delegate so the input
                                    // box can invoke it with itself as the argument.
                                    content.AddComponentParameter(108, "ScannerButtonTab", EventCallback.Factory.Create<MyInputBox>(this, item.ScannerButtonTab));
                                    content.AddComponentParameter(109, "MMIFocus", false);
                                    content.AddComponentParameter(110, "OnSubmit", OnSubmit);
                                    content.AddComponentParameter(111, "OnSearchClick", OnSubmit);
                                    content.AddComponentParameter(112, "RightSearchButton", true);
                                    content.AddComponentParameter(113, "FilterParams", Params);
                                    content.AddComponentParameter(114, "ParamName", item.ParamName);
                                    content.AddComponentParameter(115, "ScreenFocusDesign", item.ScreenFocusDesign);
                                    content.AddComponentParameter(116, "StringItemChanged", EventCallback.Factory.Create<string>(this, val => SelectedChanged(item.ParamName, val, item.ControlType)));
                                    content.CloseComponent();
                                }
                                else
                                {
                                    content.OpenComponent<MyInputBox>(117);
                                    content.AddComponentParameter(118, "Id", item.Id);
                                    content.AddComponentParameter(119, "Caption", item.Caption);
                                    content.AddComponentParameter(120, "NoLabel", NoLabel);
                                    content.AddComponentParameter(121, "Width", item.Width);
                                    content.AddComponentParameter(122, "IsEAN", item.IsEAN);
                                    content.AddComponentParameter(123, "HasScanner", item.HasScanner);
                                    content.AddComponentParameter(124, "ScannerButtonTab", EventCallback.Factory.Create<MyInputBox>(this, item.ScannerButtonTab));
                                    content.AddComponentParameter(125, "MMIFocus", false);
                                    content.AddComponentParameter(126, "FilterParams", Params);
                                    content.AddComponentParameter(127, "ParamName", item.ParamName);
                                    content.AddComponentParameter(128, "ScreenFocusDesign", item.ScreenFocusDesign);
                                    content.AddComponentParameter(129, "StringItemChanged", EventCallback.Factory.Create<string>(this, val => SelectedChanged(item.ParamName, val, item.ControlType)));
                                    content.CloseComponent();
                                }
                                break;
                        }
                        content.CloseElement();
                    }
                }
                // The toggle is drawn after all items. A tabindex of -1 keeps it out of keyboard
                // tab order.
                if (HasHidden)
                {
                    content.OpenElement(130, "div");
                    content.AddAttribute(131, "class", "ps-0");
                    content.AddAttribute(132, "style", "width:40px;");
                    content.OpenElement(133, "button");
                    content.AddAttribute(134, "tabindex", "-1");
                    content.AddAttribute(135, "class", "btn btn-sm btn-light");
                    content.AddAttribute(136, "style", "height:32px;margin-top:-1px;margin-bottom:12px;background-color:#e6e6e6;");
                    content.AddAttribute(137, "onclick", EventCallback.Factory.Create<MouseEventArgs>(this, ShowOthers));
                    content.AddContent(138, othersButtonTitle);
                    content.CloseElement();
                    content.CloseElement();
                }
                // The Items fragment is rendered last, inside the cascade, after the generated
                // controls.
                content.AddContent(139, Items);
            }));
            builder.CloseComponent();
            builder.CloseElement();
        }
    }
}
