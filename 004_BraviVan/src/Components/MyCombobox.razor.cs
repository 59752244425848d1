/*
 * Renders a searchable combobox as a hand-built render tree: a text input, a toggle button, an
 * optional settings filter panel, an optional multibox switcher, and a fixed-position dropdown
 * list filled from Screen.ApiDataSource. Automatic re-rendering is switched off, so every visible
 * change goes through Render(). Each keystroke goes to OnIntputExe. That method either filters the
 * already loaded AllData through PrepareData and ShowData, or stores the text in
 * Params.ComboSummary and calls Params.LoadData. The OnParamsChange handler on Params reloads
 * through GetData and ShowData. A chosen item goes through ItemSelected, which updates SelectedId,
 * the edit form through MyControl and the SelectedIdChanged callback, then reloads the data.
 * Handlers attached in OnInitializedAsync are detached again in Dispose.
 */
using PridaTra;
using BraviVan.Models;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Forms;
using Microsoft.AspNetCore.Components.Rendering;
using Microsoft.AspNetCore.Components.Web;
using static PridaTra.GlobalFunctions;

namespace BraviVan.Components
{
    /// <summary>
    /// Implements IDisposable so that Dispose can detach the handlers this component attaches to
    /// Params, FilterParams, Screen and EditFormContext, whose events would otherwise keep calling
    /// into it.
    /// </summary>
    public class MyCombobox : ComponentBase, IDisposable
    {
        /// <summary>
        /// Placeholder text for the input: the localized caption when NoLabel is true, otherwise
        /// empty.
        /// </summary>
        private string plholder;
        /// <summary>
        /// Validation messages produced by MyControl in GetDefaultString and SetValue; they are
        /// rendered by MyControlValidation and replaced in OnShowValidationMessage.
        /// </summary>
        private string[] errors;
        /// <summary>
        /// Last Disabled value received from the parent; comparing against it means mc.Disabled is
        /// pushed only when the parent's value actually changes.
        /// </summary>
        private bool _disabled;
        /// <summary>
        /// Last id resolved by SelectItem; OnParametersSet and ItemSelected compare SelectedId
        /// against it so the lookup runs only when the id really changed.
        /// </summary>
        private string m_SelectedId;
        /// <summary>
        /// Display text of the current selection, copied from InputValue at the end of SelectItem;
        /// ItemSelected restores the input to it and ShowData searches by it.
        /// </summary>
        private string SelectedSummary;
        /// <summary>
        /// Set by EditFormContext_OnFieldChanged so the next SelectItem fetches an id missing from
        /// AllData with GetOne and keeps it, instead of clearing the selection; reset after that
        /// one run.
        /// </summary>
        private bool forceSelect;

        /// <summary>
        /// Records what triggered the latest commit of typed text; ShowData and ItemSelected branch
        /// on it to decide on auto-selection and where focus goes, and both reset it to none.
        /// </summary>
        private enum CommitType
        {
            none,
            key,
            enter,
            fobutton,
            foinput,
            opendropdown,
        }

        private bool _ShowDropdown;
        private bool inputfocus;
        private bool buttonfocus;
        /// <summary>
        /// MyControl helper created in OnInitializedAsync that links this combobox to the edit form
        /// (default value, SetValue, validation, background style, read-only state); Dispose sets
        /// it to null.
        /// </summary>
        private MyControl mc;
        /// <summary>
        /// Filter content from Screen.ComboFilters for these Params; when it is non-null, a
        /// settings button and a MyFilter panel are rendered before the input.
        /// </summary>
        private RenderFragment fil;


        /// <summary>
        /// True from the first keystroke until ItemSelected commits the text or Escape or the
        /// filter panel discards it; focus-out, Enter and OpenDropdown check it to decide whether
        /// typed text must be committed.
        /// </summary>
        private bool Inputed;
        private CommitType TypeOfCommit;
        /// <summary>
        /// Row highlighted by the arrow keys. The render loop compares it by reference with the
        /// items in Data, so it is looked up again whenever Data is replaced.
        /// </summary>
        private ApiData MarkedItem;
        /// <summary>
        /// When true, Enter selects MarkedItem instead of committing the typed text.
        /// </summary>
        private bool SelectMarkItem;

        /// <summary>
        /// True by default, so renders the framework would trigger after events or parameter
        /// updates are suppressed; only Render clears it for a single StateHasChanged call.
        /// </summary>
        private bool StopRender = true;

        protected override bool ShouldRender()
        {
            return !StopRender;
        }

        /// <summary>
        /// StateHasChanged consults ShouldRender during the call itself, so setting StopRender back
        /// to true right afterwards still lets this one render through.
        /// </summary>
        public void Render()
        {
            StopRender = false;
            StateHasChanged();
            StopRender = true;
        }

        /// <summary>
        /// Removes the paragraph's bottom margin under the same condition BuildRenderTree uses to
        /// show the detail line: ShowDetail is true and DetailValue is not empty.
        /// </summary>
        private string Marbot
        {
            get
            {
                if (ShowDetail == true && IsNullString(DetailValue) == false)
                    return "margin-bottom:0px;";
                return "";
            }
        }

        /// <summary>
        /// Each instance gets fresh GUID element ids, so several comboboxes on one page never share
        /// the DOM ids used by the JS focus, scroll and measuring calls.
        /// </summary>
        private string Id { get; set; } = Guid.NewGuid().ToString();
        private string DropDownId { get; set; } = Guid.NewGuid().ToString();
        private string DropMenuId { get; set; } = Guid.NewGuid().ToString();
        private readonly string buttonId = Guid.NewGuid().ToString();
        private string SettingsId { get; set; } = Guid.NewGuid().ToString();
        private string SelectedElementId { get; set; } = Guid.NewGuid().ToString();
        /// <summary>
        /// Exposed as a parameter so a parent can supply its own input id; the keydown handler
        /// recognizes this combobox by it.
        /// </summary>
        [Parameter]
        public string InputId { get; set; } = Guid.NewGuid().ToString();
        /// <summary>
        /// When true, FocusNext moves to the next input through Screen; when false, focus goes to
        /// this combobox's toggle button.
        /// </summary>
        [Parameter]
        public bool MMIFocus { get; set; } = true;
        /// <summary>
        /// With AutoFill on and Params not bound, a result containing exactly one matching row is
        /// selected automatically by ShowData.
        /// </summary>
        [Parameter]
        public bool AutoFill { get; set; } = true;
        [Parameter]
        public bool NoLabel { get; set; }
        [Parameter]
        public int TabIndex { get; set; }
        [Parameter]
        public int UseForQuickAdd { get; set; } = -1;
        /// <summary>
        /// A null value is replaced by Params.ComboDetailDefaultOn during initialization; when
        /// true, each row shows its CoDet, and the height estimate per row rises from 28 to 50 px.
        /// </summary>
        [Parameter]
        public bool? ShowDropDownDetail { get; set; }
        [Parameter]
        public bool? ShowDetail { get; set; }
        /// <summary>
        /// Not a parameter in practice: PrepareData overwrites it with Data.Length, and
        /// DropdownMenuCorrection uses it to estimate the list height.
        /// </summary>
        public int ShownRows { get; set; } = 20;
        [Parameter]
        public bool Disabled { get; set; }
        /// <summary>
        /// Inline CSS values computed by DropdownMenuCorrection, each already ending in "px;".
        /// </summary>
        private string dropdownwidth = "";
        private string dropdownheight = "50px";
        private ApiData[] Data = Array.Empty<ApiData>();         // In filter mode : data from Get call - in Edit mode : allowed data aplied to basic data
        private ApiData[] AllData = Array.Empty<ApiData>();         // Only data from Get call ( without Filter )

        /// <summary>
        /// Used without null checks on almost every path, so it must be supplied by a cascading
        /// value named "Screen".
        /// </summary>
        [CascadingParameter(Name = "Screen")]
        public MyScreenData Screen { get; set; }
        [CascadingParameter(Name = "MyDialogId")]
        public string MyDialogId { get; set; }
        /// <summary>
        /// Only its Id is used, written to the input as the data-myfilter attribute.
        /// </summary>
        [CascadingParameter]
        private MyFilter Filter { get; set; }
        [CascadingParameter]
        public EditContext EditFormContext { get; set; }
        [Parameter]
        public ParamsHelper Params { get; set; }
        [Parameter]
        public ParamsHelper FilterParams { get; set; }

        [Parameter]
        public string ParamName { get; set; }

        [Parameter]
        public string Caption { get; set; }
        /// <summary>
        /// With add, the first arrow press marks the last row instead of the first; forced to
        /// filter when the combobox sits inside a multibox.
        /// </summary>
        [Parameter]
        public ComboType TypeCombo { get; set; }
        [Parameter]
        public string PropertyName { get; set; }

        /// <summary>
        /// Overwritten in OnInitializedAsync from the edit form field or FilterParams, then copied
        /// into SelectedId.
        /// </summary>
        [Parameter]
        public string DefaultSelectedId { get; set; }

        /// <summary>
        /// Bound two ways with SelectedIdChanged; the component also assigns it internally and
        /// raises SelectedIdChanged after its own changes.
        /// </summary>
        [Parameter]
        public string SelectedId { get; set; }
        [Parameter]
        public EventCallback<string> SelectedIdChanged { get; set; }

        /// <summary>
        /// filter is set explicitly to 3, so its numeric value is not 2.
        /// </summary>
        public enum ComboType
        {
            edit,
            add,
            filter = 3
        }


        /// <summary>
        /// The selection is resolved only when the incoming id differs from the last resolved one;
        /// SelectItem is started through InvokeAsync without awaiting, so the parameter update
        /// finishes before any API lookup does.
        /// </summary>
        protected override void OnParametersSet()
        {
            if (m_SelectedId != SelectedId)
            {
                m_SelectedId = SelectedId;
                _ = InvokeAsync(SelectItem);
            }

            #region "Disabled nastavujeme pouze po zmene v rodici - protoze po renderu v listu muzou byt vsechny kontroly disabled"
            if (Disabled != _disabled)
            {
                _disabled = Disabled;
                if (mc != null)
                    mc.Disabled = Disabled;
            }
            #endregion
        }

        /// <summary>
        /// Turns m_SelectedId into display text, detail and Params.ComboSelectedString. With data
        /// loaded, it searches AllData case-insensitively; otherwise it asks the API with GetOne.
        /// An id that cannot be found clears SelectedId, unless forceSelect allows a single fetch.
        /// The method ends by copying InputValue into SelectedSummary and rendering.
        /// </summary>
        private async Task SelectItem()
        {
            if (m_SelectedId != null)
            {
                if (Params.DataLoaded)
                {
                    var it = AllData.Where(e => e.Id.Equals(m_SelectedId, StringComparison.CurrentCultureIgnoreCase)).FirstOrDefault();
                    if (it != null)
                    {
                        InputValue = it.Summary;
                        DetailValue = it.CoDet;
                        Params.ComboSelectedString = it.ObjectString;
                    }
                    else
                    {
                        if (forceSelect)
                        {
                            // The fetched row is appended to AllData so later lookups by this id
                            // succeed without another request; Data, the displayed list, is not
                            // rebuilt here.
                            var it2 = await GetOne(m_SelectedId);
                            if (it2 != null)
                            {
                                InputValue = it2.Summary;
                                DetailValue = it2.CoDet;
                                Params.ComboSelectedString = it2.ObjectString;
                                var l = AllData.ToList();
                                l.Add(it2);
                                AllData = l.ToArray();
                            }
                            else
                                SelectedId = null;
                        }
                        else
                            SelectedId = null;
                    }
                }
                else
                {
                    // Before the list is loaded, a single-row query is used instead of loading
                    // everything.
                    var it = await GetOne(m_SelectedId);
                    if (it != null)
                    {
                        InputValue = it.Summary;
                        DetailValue = it.CoDet;
                        Params.ComboSelectedString = it.ObjectString;
                    }
                    else
                    {
                        SelectedId = null;
                        DetailValue = null;
                    }
                }
            }
            else
            {
                InputValue = null;
                DetailValue = null;
            }

            // Covers every branch above: whenever SelectedId ended up null, the selected string
            // and the detail are cleared as well.
            if (SelectedId == null)
            {
                Params.ComboSelectedString = null;
                DetailValue = null;
            }

            SelectedSummary = InputValue;
            Render();
            forceSelect = false;
        }


        /// <summary>
        /// Builds a new "One" query that copies ActionName, ComboId, QueryNamespace and Path from
        /// Params and adds the Id value. It returns the first row, or null when nothing comes back.
        /// It throws MyException without Params, and returns null for a null id without making a
        /// request.
        /// </summary>
        private async Task<ApiData> GetOne(string Id)
        {
            if (Params == null)
                throw new MyException("Params is missing");

            if (Id == null)
                return null;

            var p = ParamsHelper.CreateQueryParams("One");
            p.ActionName = Params.ActionName;
            p.ComboId = Params.ComboId;
            p.QueryNamespace = Params.QueryNamespace;
            p.AddValue("Id", Id);
            p.Path = Params.Path;
            p.Load("Id", false);

            var l = await Screen.ApiDataSource.GetDataAsync<ApiData>(p);
            return l.FirstOrDefault();
        }

        /// <summary>
        /// Clones Params and sets its ComboSummary, so the lookup runs with the current settings
        /// plus the summary text; returns the first row, null for a null summary, or null when the
        /// clone is null.
        /// </summary>
        private async Task<ApiData> GetOneBySummary(string summary)
        {
            if (Params == null)
                throw new MyException("Params is missing");

            if (summary == null)
                return null;

            var p = ParamsHelper.CreateClon(Params);
            if (p != null)
            {
                p.ComboSummary = summary;
                p.LoadData();
                var l = await Screen.ApiDataSource.GetDataAsync<ApiData>(p);
                return l.FirstOrDefault();
            }

            return null;
        }
        private string ShowDropdownString
        {
            get
            {
                if (ShowDropdown)
                    return "show";
                else
                    return "";
            }
        }

        /// <summary>
        /// Assigning the current value does nothing, so Screen.SetComboDialog is called only on a
        /// real open or close transition.
        /// </summary>
        private bool ShowDropdown
        {
            get { return _ShowDropdown; }
            set
            {
                if (_ShowDropdown == value)
                    return;

                _ShowDropdown = value;
                Screen.SetComboDialog(MyDialogId, value);   // actives/deactives parent-popup
            }
        }

        /// <summary>
        /// A null value toggles. Opening before any data is loaded only calls Params.LoadData and
        /// returns, leaving the list closed on this call. Opening otherwise marks the current
        /// selection first, so Enter keeps it and arrow keys start from it.
        /// </summary>
        private void SetShowDropdown(bool? value)
        {
            if (value == null)
                value = !ShowDropdown;

            if (ShowDropdown == value)
                return;

            if (value == true)
            {
                if (Params.DataLoaded == false)
                {
                    // comobox je v listu modalu - poprve pokud je Show -
                    Params.LoadData();
                    return;
                }

                MarkedItem = Data.ToList().Where(e => e.Id == SelectedId).FirstOrDefault();
                if (MarkedItem != null)
                    SelectMarkItem = true;
                ShowDropdown = true;
                Render();
            }
            else
            {
                SelectMarkItem = false;
                ShowDropdown = false;
                Render();
            }
        }

        private string InputValue { get; set; }
        private string DetailValue { get; set; }

        /// <summary>
        /// Returns null without a request while Params.IsCompleted is false. Otherwise it loads
        /// AllData, marks the data as loaded, trims it to one page and filters it by
        /// Params.ComboSummary through PrepareData, returning that method's auto-select candidate.
        /// </summary>
        private async Task<ApiData> GetData()
        {
            if (Params.IsCompleted == false)
                return null;

            AllData = (await Screen.ApiDataSource.GetDataAsync<ApiData>(Params)).ToArray();
            Params.DataLoaded = true;
            ShowLoadMore = false;
            // Example: Take 20, ItemsCount 20 and 21 rows returned: the 21st row is dropped and
            // the load-more button is shown.
            if (Params.Take > 0 && Params.ItemsCount < AllData.Length)
            {
                ShowLoadMore = true;
                AllData = AllData.Take(Params.ItemsCount).ToArray();
            }

            return await PrepareData(Params.ComboSummary);
        }
        /// <summary>
        /// Builds Data, the displayed rows, from AllData. It filters by text, restricts to
        /// AllowedValues, picks an auto-select candidate, adds an empty row when no summary is set,
        /// re-marks the selection and recomputes the dropdown geometry. It returns the candidate
        /// without selecting it.
        /// </summary>
        private async Task<ApiData> PrepareData(string filter)
        {
            List<ApiData> l = new();

            #region "Filtruji hodnoty podle zadaneho filtru"

            // A blank or whitespace-only filter keeps every row; otherwise, for example, "pra"
            // matches a Summary of "Praha" regardless of case, or any CoDet containing "pra".
            if (string.IsNullOrEmpty(filter) || string.IsNullOrWhiteSpace(filter))
                l = AllData.ToList();
            else
                l = AllData.Where(e => e.Summary.Contains(filter, StringComparison.CurrentCultureIgnoreCase) == true ||
                                        (e.CoDet != null && e.CoDet?.ToLower()?.Contains(filter.ToLower()) == true)).ToList();
            #endregion

            #region "Omezeni licence na AllowedValues"

            if (Params.AllowedValues.Any() == true)
                l = l.Where(e => Params.AllowedValues.Contains(e.Id)).ToList();

            #endregion


            #region "Autoselect"

            ApiData autoselected = null;
            // Checked before the empty row is inserted, so a count of 1 means exactly one real
            // match.
            if (AutoFill == true && Params.IsBinded == false && l.Count == 1)
                autoselected = l.First();

            #endregion

            #region "V normalnim rezimu pridej do kolekce prazdnou hodnotu"

            // The empty row has a null Id, so clicking it goes through ItemSelected and clears the
            // selection.
            if (IsNullString(Params.ComboSummary) == true)
                l.Insert(0, new ApiData() { Id = null, Res = 1, Summary = "[------]" });

            #endregion

            Data = l.ToArray();
            // Includes the empty row, which also takes up height in the estimate.
            ShownRows = Data.Length;
            MarkedItem = Data.ToList().Where(e => e.Id == SelectedId).FirstOrDefault();

            await DropdownMenuCorrection();

            return autoselected;
        }

        /// <summary>
        /// An auto-select candidate is taken at once unless the commit came from opening the
        /// dropdown, where the user should see the list. Without a commit, it checks that the
        /// current selection still exists and clears it only when a summary lookup also finds
        /// nothing. Any other commit refocuses the input if needed and opens the list.
        /// </summary>
        private async Task ShowData(ApiData autoselected)
        {

            if (autoselected != null && TypeOfCommit != CommitType.opendropdown)
                await ItemSelected(autoselected);
            else
            {
                switch (TypeOfCommit)
                {
                    #region "Nebyl volan onneho z commitu"
                    case CommitType.none:
                        if (SelectedId != null)
                        {
                            var a = AllData.Where(e => e.Id == SelectedId).Any();
                            if (a == false)
                            {
                                // Nebyl volan commit - napr pri start pri zmene zaznamu v seznamu kolekci
                                // pro [edit-combo] se nevola commit
                                // i pri [filter-combo] a violi se zbytecne DB, pokud je myItem = null
                                var a2 = await GetOneBySummary(SelectedSummary);
                                if (a2 == null)
                                    await ItemSelected(null);
                            }
                        }
                        TypeOfCommit = CommitType.none;
                        break;
                    #endregion

                    #region "Find data in Get call"
                    default:
                        // Typed text whose input and button have both lost focus gets focus back
                        // on the input, so typing can continue there.
                        if (Inputed == true && buttonfocus == false && inputfocus == false)
                            await Screen.Jsh.FocusElement(InputId);

                        if (ShowDropdown == false)
                        {
                            ShowDropdown = true;
                            Render();
                        }
                        TypeOfCommit = CommitType.none;
                        break;
                        #endregion
                }
            }
        }


        /// <summary>
        /// The existing text is selected on focus only when nothing uncommitted was typed, so the
        /// next keystroke replaces the shown summary but partial typing is kept.
        /// </summary>
        private async void OnFocusIn(FocusEventArgs args)
        {
            inputfocus = true;
            if (Inputed == false)
                await Screen.Jsh.SelectElement(InputId);        // Focus to input with text
        }
        /// <summary>
        /// Leaving the input with typed text commits it as foinput, one of the commit types that
        /// load data.
        /// </summary>
        private async void OnFocusOut(FocusEventArgs args)
        {
            inputfocus = false;
            if (Inputed == true)
                await OnIntputExe(InputValue, CommitType.foinput);
            else
                if (ShowDropdown == true)  // Focus must go to button for automatic opening of dropdown
                    await Screen.Jsh.FocusElement(buttonId);
        }
        private void OnButtonFocusIn(FocusEventArgs args)
        {
            buttonfocus = true;
        }
        /// <summary>
        /// Leaving the button with typed text commits it as fobutton; the button's focus flag is
        /// cleared first, so ItemSelected sees the combobox as unfocused.
        /// </summary>
        private async Task OnButtonFocusOut(FocusEventArgs args)
        {
            buttonfocus = false;
            if (Inputed == true)
                await OnIntputExe(InputValue, CommitType.fobutton);
        }

        /// <summary>
        /// Positions the fixed dropdown from element measurements. It places the list below the
        /// input when it fits, otherwise above if there is more room there, with the height capped
        /// by the available space. The width is based on the input.
        /// </summary>
        private async Task DropdownMenuCorrection()
        {
            long offs = 0;
            if (Screen.TryGetDialog(MyDialogId, out IMyDialog it))
                if (it?.Dialog != null)
                    offs = await Screen.Jsh.GetElementScrollTop(it.Dialog.BodyId);

            long inputTop = await Screen.Jsh.GetElementTop(InputId);
            long sbotte = await Screen.Jsh.GetElementTop(Screen.BottomElement);
            long dtop = await Screen.Jsh.GetElementTop(Screen.TopElement);
            // Example: input top 600, bottom element 800 and top element 100 give a bottomoffset
            // of 800-600-50 = 150 and a topoffset of 500.
            int bottomoffset = (int)sbotte - (int)inputTop - 50;
            int topoffset = (int)inputTop - (int)dtop;

            // jak vysoky je dropdown
            int dropdownheightpos = ShownRows * 28;
            if (ShowDropDownDetail == true)
                if (Data.Where(e => IsNullString(e.CoDet) == false).Any())
                    dropdownheightpos = ShownRows * 50;
            // Continuing the example: 10 rows give 280+40 = 320, which is more than 150; since 150
            // is less than 500, the list opens upward with a height of 320, and with no dialog
            // scroll the style becomes margin-top:-320px.
            dropdownheightpos += 40;        // Pridano pro tlacitko "Load more..."

            bool ontop = false;
            if (dropdownheightpos > bottomoffset)
            {
                if (bottomoffset < topoffset)
                {
                    if (dropdownheightpos > topoffset)
                        dropdownheightpos = topoffset;
                    ontop = true;
                }
                else
                    dropdownheightpos = bottomoffset;
            }

            dropdownheight = dropdownheightpos.ToString() + "px;";

            if (ontop == true)      // Dropdown je dole u okena - je korektni ukazat jej nad inputem
            {
                int iii = Convert.ToInt32(offs);
                top = "margin-top:-" + (iii + dropdownheightpos).ToString() + "px;";
            }
            else    // Pridani mista pro tlacitko hledani
            {
                int jjj = -Convert.ToInt32(offs);
                top = "padding-top:2rem;";
                if (jjj != 0)
                    top += "margin-top:" + jjj.ToString() + "px;";
            }

            // Example: an input 200 px wide gives 225px;, or 250px; inside a multibox.
            int irecW = await Screen.Jsh.GetElementWidth(InputId);
            irecW += 25;
            if (Parent != null)
                irecW += 25;           // v multibox je menu odsazeno o 25 vpravo
            dropdownwidth = irecW.ToString() + "px;";

            Render();
        }



        /// <summary>
        /// Order matters here. Params is claimed first, then defaults are filled, then MyControl is
        /// created. Each handler is removed before it is added, so repeated subscription never
        /// doubles it. A default selection from FilterParams overrides one from the edit form
        /// because it is read later. Any exception is shown through Screen.ShowError instead of
        /// being rethrown.
        /// </summary>
        protected override async Task OnInitializedAsync()
        {
            try
            {
                if (Params == null)
                    throw new MyException("Params is not defined for combobox");

                // pokud jedny parametry na vstupu maji vice Comboboxu je chyba
                if (Params.ComboId != null && Params.ComboId != Id)
                    Screen.ShowMessageBox("Warning", "Only one combobox can be assigned to parameters: " + Params.Path);
                // Claims Params for this instance; GetOne copies the id into its queries, and
                // Dispose releases it.
                Params.ComboId = Id;

                Caption ??= PropertyName;
                ShowDropDownDetail ??= Params.ComboDetailDefaultOn;
                ShowDetail ??= Params.ComboDetailDefaultOn;

                mc = new MyControl(Screen, MyDialogId, EditFormContext, PropertyName, ParamName, Caption, MyQuickAddSetting.SettingType.combo, UseForQuickAdd, FilterParams, Params, null, MyControl.TypeOfInput.stringType, Disabled);
                Params.OnParamsChange += OnParamsChange;
                // Forces the first opening of the dropdown to load data instead of using stale
                // rows.
                Params.DataLoaded = false;

                Screen.OnDialogScroll -= Screen_OnDialogScroll;
                Screen.OnDialogScroll += Screen_OnDialogScroll;
                Screen.OnComboFilterClose -= Screen_OnComboFilterClose;
                Screen.OnComboFilterClose += Screen_OnComboFilterClose;

                if (EditFormContext != null && PropertyName != null)
                {
                    DefaultSelectedId = mc.GetDefaultString(out errors);
                    EditFormContext.OnFieldChanged -= EditFormContext_OnFieldChanged;
                    EditFormContext.OnFieldChanged += EditFormContext_OnFieldChanged;
                }
                if (mc.IsEditableScreen == true || ParamName != null)
                {
                    Screen.OnShowValidationMessage -= OnShowValidationMessage;
                    Screen.OnShowValidationMessage += OnShowValidationMessage;
                }

                if (FilterParams != null && ParamName != null)
                {
                    FilterParams.OnParamsChange -= FilterParams_OnParamsChange;
                    FilterParams.OnParamsChange += FilterParams_OnParamsChange;
                    DefaultSelectedId = Convert.ToString(FilterParams.Parameters[ParamName]);
                }

                // Raising SelectedIdChanged lets a bound parent receive the default value straight
                // away.
                if (DefaultSelectedId != null)
                {
                    SelectedId = DefaultSelectedId;
                    await SelectedIdChanged.InvokeAsync(SelectedId);
                }

                // Inside a multibox, the combobox registers itself with the parent and always
                // behaves as a filter.
                if (Parent != null)
                {
                    Parent.AddItem(this);
                    TypeCombo = ComboType.filter;
                }

                drup = "dropdown";
                lefts = "0px";

                if (NoLabel == true)
                    plholder = Screen.Locate(Caption);
                else
                    plholder = "";

                fil = Screen.ComboFilters.GetFilter(Params);

                Screen.OnElementKeydown -= Screen_OnElementKeydown;
                Screen.OnElementKeydown += Screen_OnElementKeydown;
            }
            catch (Exception ex)
            {
                Screen.ShowError(ex);
            }

            base.OnInitialized();
        }

        /// <summary>
        /// Handles a screen-wide key event, filtered to this combobox's input and button. Enter
        /// first selects a marked row, then commits typed text, and otherwise moves focus when the
        /// list is closed. Escape discards typing and reselects the current id, which restores its
        /// text.
        /// </summary>
        private async void Screen_OnElementKeydown(object sender, MyElementKeyEventArgs e)
        {
            if (e.ElementId != InputId && e.ElementId != buttonId)
                return;

            switch (e.ActionName)
            {
                case "OnArrowUp":
                    await OnArrow(true);
                    break;
                case "OnArrowDown":
                    await OnArrow(false);
                    break;
                case "OnSettings":
                    await SetFilterDD(true);
                    break;
                case "OnEnter":
                    if (SelectMarkItem == true)
                    {
                        SelectMarkItem = false;
                        TypeOfCommit = CommitType.enter;
                        await ItemSelected(MarkedItem);
                        break;
                    }

                    if (Inputed == true)
                        await OnIntputExe(InputValue, CommitType.enter);
                    else
                        if (ShowDropdown == false)
                        await FocusNext();
                    break;
                case "OnEscape":
                    var prevshow = ShowDropdown || Inputed;
                    SelectMarkItem = false;
                    Inputed = false;
                    {
                        // GetOne returns null for a null SelectedId, so Escape with no selection
                        // ends in ItemSelected(null).
                        var d = await GetOne(SelectedId);
                        await ItemSelected(d);
                        if (prevshow == true)
                            await Screen.Jsh.BlurElement(null);
                    }
                    break;
                case "OnFocusInput":
                    SelectMarkItem = false;
                    if (inputfocus == false)
                        await Screen.Jsh.FocusElement(InputId);        // Focus to input with text
                    break;
            }
        }

        /// <summary>
        /// Opens the list when it is closed; otherwise it moves the highlight by one row and stops
        /// at both ends. Example: with 5 rows and the last one marked, down keeps it. If MarkedItem
        /// is not found, IndexOf gives -1, so down marks the first row and up changes nothing.
        /// </summary>
        private async Task OnArrow(bool up)
        {
            // This scrolls the previously marked row into view, since it runs before the render
            // that moves the highlight.
            await Screen.Jsh.ScrollElementToView2(SelectedElementId);
            SelectMarkItem = true;
            if (ShowDropdown == false)
                await OpenDropdown();
            else
            {
                if (Data != null && Data.Length > 0)
                {
                    if (MarkedItem == null)
                    {
                        if (TypeCombo == ComboType.add)
                            MarkedItem = Data.Last();
                        else
                            MarkedItem = Data.First();
                    }
                    else
                    {
                        var iii = Data.ToList();
                        int iai = iii.IndexOf(MarkedItem);
                        if (up == true)
                        {
                            if (iai - 1 > -1)
                                MarkedItem = iii[iai - 1];
                        }
                        else
                          if (iai < iii.Count - 1)
                            MarkedItem = iii[iai + 1];
                    }

                    Render();
                }
            }
        }

        /// <summary>
        /// Only the combobox whose filter panel is open reacts; it closes the panel and returns
        /// focus to its input.
        /// </summary>
        private async void Screen_OnComboFilterClose(object sender, EventArgs e)
        {
            if (ShowFilerDropdown == true)
            {
                await SetFilterDD(false);
                await Screen.Jsh.FocusElement(InputId);
            }
        }

        /// <summary>
        /// Recalculates the position only for scrolls of the dialog this combobox lives in, because
        /// the offsets depend on that dialog's scroll position.
        /// </summary>
        private async void Screen_OnDialogScroll(object sender, EventArgs e)
        {
            if (sender != null && MyDialogId == ((MyDialog)sender).MyDialogId)
                await DropdownMenuCorrection();
        }

        /// <summary>
        /// Mirrors an external change of this ParamName into the selection, and tells the multibox
        /// parent when a value was set.
        /// </summary>
        private async void FilterParams_OnParamsChange(object sender, ParamsChangedEventArgs e)
        {
            if (e.ParamName == ParamName)
            {
                DefaultSelectedId = (string)e.ParamValue;
                SelectedId = DefaultSelectedId;
                await SelectedIdChanged.InvokeAsync(SelectedId);
                if (Parent != null && SelectedId != null)
                    Parent.ComboSelected(this);
            }
        }

        /// <summary>
        /// Ignores changes made by mc itself (MyChange), so writing a value back does not re-enter
        /// here. forceSelect lets ids outside the loaded list still show their text. The background
        /// flashes for 100 ms, and mc is checked again after the delay because Dispose may have
        /// cleared it meanwhile.
        /// </summary>
        private async void EditFormContext_OnFieldChanged(object sender, FieldChangedEventArgs e)
        {
            if (mc != null && mc.MyChange == false)
            {
                if (e.FieldIdentifier.FieldName == PropertyName)
                {
                    DefaultSelectedId = mc.GetDefaultString(out errors);
                    forceSelect = true;
                    SelectedId = DefaultSelectedId;
                    await SelectedIdChanged.InvokeAsync(SelectedId);
                    mc.ChangeBackGround(true);
                    Render();
                    await Task.Delay(100);
                    if (mc != null)
                    {
                        mc.ChangeBackGround(false);
                        Render();
                    }
                }
            }
        }

        /// <summary>
        /// Marks the rows as stale, then reloads and shows them; ShowData may auto-select a single
        /// match.
        /// </summary>
        private async void OnParamsChange(object sender, EventArgs args)
        {
            Params.DataLoaded = false;
            var a = await GetData();
            await ShowData(a);
        }

        /// <summary>
        /// Clears the selection, notifies the bound parent without awaiting, and drops any summary
        /// filter with a reload; it does nothing when nothing is selected.
        /// </summary>
        public void ClearParameter()
        {
            if (SelectedId != null)
            {
                SelectedId = null;
                SelectedIdChanged.InvokeAsync(SelectedId);
                if (Params.ComboSummary != null)
                {
                    Params.ComboSummary = null;
                    Params.LoadData();
                }

                Render();
            }
        }
        /// <summary>
        /// Every keystroke counts as a key commit, which does not load data by itself unless the
        /// list is open.
        /// </summary>
        private async Task OnIntput(ChangeEventArgs args)
        {
            inputfocus = true;
            Inputed = true;
            await OnIntputExe(args?.Value, CommitType.key);
        }
        /// <summary>
        /// The load flag is true for commits that end typing, and always when the list is open.
        /// Empty text clears the selection when loading, and otherwise only clears the text and
        /// filter. Example: "ab" typed with the list closed and no summary just waits. Enter then
        /// sets ComboSummary to "ab" and loads. Typing "abc" with the list open keeps that summary
        /// and filters locally, unless more pages remain.
        /// </summary>
        private async Task OnIntputExe(object Value, CommitType Comtype)
        {
            string term = Value?.ToString();
            term ??= null;
            var inpt = term;

            bool load = Comtype == CommitType.enter || Comtype == CommitType.fobutton || Comtype == CommitType.foinput || Comtype == CommitType.opendropdown;
            if (ShowDropdown == true)
            {
                load = true;
                Comtype = CommitType.opendropdown;
            }   
            TypeOfCommit = Comtype;

            if (IsNullString(inpt) == true)
            {
                if (load == true)
                    await ItemSelected(null);
                else
                {
                    InputValue = null;
                    if (Params.ComboSummary != null)
                        Params.ComboSummary = null;
                }
            }
            else
            {
                InputValue = inpt;
                // Example: summary "abc" and text "ab" drops the summary, while "abcd" keeps it.
                if (Params.ComboSummary != null && inpt.Contains(Params.ComboSummary) == false)     // Have been deleted part of param
                    Params.ComboSummary = null;
                if (Params.ComboSummary == null)
                {
                    // Without a summary, the old rows and paging no longer match the text, so both
                    // are reset before any new load.
                    AllData = Array.Empty<ApiData>();
                    Params.ResetPage();
                    ShowLoadMore = false;
                }

                if (load == true && Params.ComboSummary == null)
                {
                    Params.ComboSummary = inpt;
                    Params.LoadData();
                }
                else if (Params.ComboSummary != null && ShowLoadMore == true)
                {
                    Params.ComboSummary = inpt;
                    Params.LoadData();
                }
                else if (Params.ComboSummary == null)
                {
                    if (ShowDropdown == true)
                    {
                        ShowDropdown = false;
                        Render();
                    }

                    TypeOfCommit = CommitType.none;
                }
                else
                {
                    // It is Params.DataLoaded = true
                    var autoselected = await PrepareData(inpt);
                    await ShowData(autoselected);
                }
            }
        }

        /// <summary>
        /// Focus moves to the input first. Typed text is committed as opendropdown. Otherwise the
        /// full list is prepared from loaded rows, or fetched with IsCompleted forced to true so
        /// that GetData does not return early. SetShowDropdown then opens it.
        /// </summary>
        private async Task OpenDropdown()
        {
            await Screen.Jsh.FocusElement(InputId);
            if (Inputed == true)
            {
                await OnIntputExe(InputValue, CommitType.opendropdown);
            }
            else
            {
                if (Params.DataLoaded == true)
                {
                    await PrepareData(null);
                }
                else
                {
                    // Je to prvni zapadem - omezenim HaveToLoad ( pri zadani Filtru) se taky nikdy nenatahne vse .
                    Params.IsCompleted = true;      // Pokud bylo otevrande formulare s prazdnymi parametrry je komplet false
                    await GetData();
                }
                SetShowDropdown(true);        // Show Dropdown - it is automatic if ca be selected only one item
            }

        }

        /// <summary>
        /// Commits a row, or null to clear. In order, it sets the id and detail, resolves the text
        /// through SelectItem when the id changed, writes to the form, notifies the parent, closes
        /// the list and syncs the input text. It then reloads data and moves focus according to the
        /// commit type.
        /// </summary>
        private async Task ItemSelected(ApiData item)
        {
            // Disabling the input while neither it nor the button has focus makes the browser drop
            // focus from it during the update.
            if (inputfocus == false && buttonfocus == false)
                ButtonDisabled = true;      // Needed for Blur input
            if (item == null)
            {
                SelectedId = null;
                DetailValue = null;
            }
            else
            {
                SelectedId = item.Id;
                DetailValue = item.CoDet;
            }

            if (m_SelectedId != SelectedId)
            {
                m_SelectedId = SelectedId;
                await InvokeAsync(SelectItem);
            }

            if (PropertyName != null && EditFormContext != null && mc != null)
                mc.SetValue(SelectedId, out errors);

            await SelectedIdChanged.InvokeAsync(SelectedId);    // tady je komu na prvni radek v data-gridu

            // After clearing, or when the summary had narrowed AllData to one row, the summary is
            // dropped so the PrepareData run inside the GetData below keeps every row.
            if (SelectedId == null || AllData.Length == 1)
            {
                if (Params.ComboSummary != null)
                    Params.ComboSummary = null;
            }

            if (ShowDropdown)
                SetShowDropdown(false);

            // The element's live text can differ from the last rendered value after typing, so the
            // text is written directly through JS.
            if (InputValue != SelectedSummary)
            {
                InputValue = SelectedSummary;
                await Screen.Jsh.SetInputValue(InputId, InputValue);
            }

            if (SelectedId == null)
                Params.ResetPage();

            if (Params.IsCompleted == false)        // Was timeout on initial OnParamsChange
                Params.IsCompleted = true;
            await GetData();
            Inputed = false;

            ButtonDisabled = false;
            if (TypeOfCommit == CommitType.enter)
                await FocusNext();
            else
                if (TypeOfCommit == CommitType.key)     // Have been typed text
                await Screen.Jsh.FocusElement(buttonId);      //Focus to button from input - It is need for Isfocused to show input value

            TypeOfCommit = CommitType.none;
        }

        private async Task FocusNext()
        {
            if (MMIFocus == true)
                await Screen.FocusNextInput(InputId, MyDialogId);
            else
                await Screen.Jsh.FocusElement(buttonId);
        }

        /// <summary>
        /// A read-only dialog keeps the input disabled no matter what is stored. The setter renders
        /// only on a real change, and only when mc exists and the dialog is not read-only.
        /// </summary>
        private bool m_ButtonDisabled;
        private bool ButtonDisabled
        {
            get
            {
                if (mc?.IsReadOnlyDialog == true)
                    return true;

                return m_ButtonDisabled;
            }
            set
            {
                if (m_ButtonDisabled != value)
                {
                    m_ButtonDisabled = value;
                    if (mc?.IsReadOnlyDialog == false)
                        Render();
                }
            }
        }

        /// <summary>
        /// Clicks are ignored unless the button's focusin fired first, as well as while the input
        /// is disabled.
        /// </summary>
        private async void ButtonClicked(MouseEventArgs args)
        {
            if (ButtonDisabled)
                return;

            if (buttonfocus == false)
                return;

            if (ShowDropdown == true)
                SetShowDropdown(false);     // It must be out because for Multi is this <div> out
            else
                await OpenDropdown();
        }

        /// <summary>
        /// After a mouse pick, focus goes to the toggle button rather than back to the input.
        /// </summary>
        private async Task DropdownClicked(ApiData item)
        {
            await ItemSelected(item);
            await Screen.Jsh.FocusElement(buttonId);
        }

        private bool ShowFilerDropdown;

        private bool m_ShowMultiDropdown;

#pragma warning disable CA1043 // Use Integral Or String Argument For Indexers
        /// <summary>
        /// When set, only the multibox's selected combobox renders its body, and a switcher lists
        /// Parent.ItemsDef.
        /// </summary>
        [CascadingParameter(Name = "multibox")]
        private MyMultiBox Parent { get; set; }           // Need for filter

        private bool ShowMultiDropdown
        {
            get
            {
                return m_ShowMultiDropdown;
            }
            set
            {
                if (m_ShowMultiDropdown == value)
                    return;

                m_ShowMultiDropdown = value;

            }
        }

        private bool ShowLoadMore;
        private string drup;
        private string top;
        private string lefts;
        /// <summary>
        /// Waits 200 ms for scrolling to settle, then loads more only when the button comes into
        /// view, not while it stays visible.
        /// </summary>
        private async Task OnScroll()
        {
            await Task.Delay(200);
            bool inview = await Screen.Jsh.IsElementInView(SLMId);
            if (inview != LoadMoreOn)
            {
                LoadMoreOn = inview;
                if (inview == true)
                    LoadMoreClicked();
            }
        }
        private bool LoadMoreOn { get; set; }

        private readonly string SLMId = Guid.NewGuid().ToString();
        /// <summary>
        /// Moves Params to the next page and hides the button; this method makes no request itself.
        /// </summary>
        private void LoadMoreClicked()
        {
            Params.Page++;
            ShowLoadMore = false;
        }

#pragma warning restore CA1043 // Use Integral Or String Argument For Indexers

        /// <summary>
        /// Only inside a multibox: closes this combobox's list and toggles the switcher menu.
        /// </summary>
        private void MultiButtonClicked(MouseEventArgs args)
        {
            if (Parent != null)
            {
                SetShowDropdown(false);
                if (ShowMultiDropdown)
                    ShowMultiDropdown = false;
                else
                    ShowMultiDropdown = true;

                Render();
            }
        }

        /// <summary>
        /// Switching the multibox to another combobox first clears this one's value.
        /// </summary>
        private void ComboSelected(MyCombobox item)
        {
            ShowMultiDropdown = false;
            ClearParameter();
            Parent?.ComboSelected(item);
        }

        /// <summary>
        /// Renders only when mc reports that the messages changed; errors is replaced through the
        /// out argument.
        /// </summary>
        public void OnShowValidationMessage(object sender, ValidationMessageEventArgs e)
        {
            if (mc != null)
                if (mc.OnShowValidationMessage(e, errors, out errors) == true)
                    Render();
        }

        /// <summary>
        /// A null value toggles. Screen.ComboFilters.IsOpen is written before the equality check,
        /// so it follows every request. Opening discards typing by reselecting the current id, or
        /// simply closes the list, and blurs the input and button. The settings button is always
        /// blurred before rendering.
        /// </summary>
        private async Task SetFilterDD(bool? show)
        {
            if (show == null)
                show = !ShowFilerDropdown;

            Screen.ComboFilters.IsOpen = (bool)show;

            if ((bool)show == ShowFilerDropdown)
                return;

            if (show == true)
            {
                if (Inputed == true)
                {
                    SelectMarkItem = false;
                    Inputed = false;
                    var a = await GetOne(SelectedId);
                    await ItemSelected(a);
                }
                else
                    SetShowDropdown(false);

                await Screen.Jsh.BlurElement(InputId);
                await Screen.Jsh.BlurElement(buttonId);
            }


            await Screen.Jsh.BlurElement(SettingsId);
            ShowFilerDropdown = (bool)show;
            Render();
        }

        /// <summary>
        /// Detaches every handler attached in OnInitializedAsync and releases ComboId, so another
        /// combobox can take these Params without the warning. Clearing mc makes a pending
        /// field-change handler skip its second render.
        /// </summary>
        public void Dispose()
        {
            if (Params != null)
            {
                Params.OnParamsChange -= OnParamsChange;
                Params.ComboId = null;
            }

            if (Screen != null)
            {
                Screen.OnComboFilterClose -= Screen_OnComboFilterClose;
                Screen.OnDialogScroll -= Screen_OnDialogScroll;
                Screen.OnShowValidationMessage -= OnShowValidationMessage;
                Screen.OnElementKeydown -= Screen_OnElementKeydown;     // At this time is Screen disposed
            }

            if (EditFormContext != null)
                EditFormContext.OnFieldChanged -= EditFormContext_OnFieldChanged;


            if (FilterParams != null)
                FilterParams.OnParamsChange -= FilterParams_OnParamsChange;

            mc = null;
            GC.SuppressFinalize(this);
        }
        /// <summary>
        /// Called by the outer OutsideHandleContainer when a click lands outside the component; it
        /// closes the list.
        /// </summary>
        public void ClickOut()
        {
            SetShowDropdown(false);
        }

        /// <summary>
        /// Sequence numbers are fixed literals so the Blazor diff can match frames across renders;
        /// keep each number tied to its position. Inside a multibox, nothing is rendered unless
        /// this combobox is the selected one.
        /// </summary>
        protected override void BuildRenderTree(RenderTreeBuilder builder)
        {
            builder.OpenComponent<OutsideHandleContainer>(0);
            builder.AddComponentParameter(1, "OnClickOutside", new Action(ClickOut));
            builder.AddAttribute(2, "ChildContent", (RenderFragment)(content =>
            {
                if (Parent == null || Parent.SelectedItem == this)
                {
                    content.OpenElement(3, "p");
                    content.AddAttribute(4, "style", Marbot);
                    if (NoLabel == false)
                    {
                        content.OpenElement(5, "label");
                        content.AddAttribute(6, "for", Id);
                        content.AddAttribute(7, "class", "lb-sm");
                        content.AddAttribute(8, "style", "margin-bottom:0px");
                        content.AddContent(9, Screen.Locate(Caption));
                        content.CloseElement();
                    }

                    content.OpenComponent<MyTooltip>(10);
                    content.AddComponentParameter(11, "Tooltip", Screen.Locate(Caption));
                    content.AddComponentParameter(12, "MarginTop", "2px");
                    // The tooltip is active only with NoLabel, where the caption is otherwise
                    // visible only as the placeholder.
                    content.AddComponentParameter(13, "Disabled", !NoLabel);
                    content.AddAttribute(14, "Content", (RenderFragment<MyScreenData>)(context => BuildInputGroup));
                    content.CloseComponent();

                    if (ShowDetail == true && IsNullString(DetailValue) == false)
                    {
                        content.OpenElement(134, "span");
                        content.AddAttribute(135, "class", "text-nowrap ms-1");
                        content.AddAttribute(136, "style", "font-size:x-small;opacity:50%;margin-top:-17px;");
                        content.AddContent(137, DetailValue);
                        content.CloseElement();
                    }

                    content.OpenComponent<MyControlValidation>(138);
                    content.AddComponentParameter(139, "Errors", errors);
                    content.AddComponentParameter(140, "Mc", mc);
                    content.CloseComponent();
                    content.CloseElement();
                }
            }));
            builder.CloseComponent();
        }

        /// <summary>
        /// Emits the multibox switcher, then the settings filter when fil exists, then the input,
        /// the toggle button and the fixed dropdown list with its optional load-more button.
        /// </summary>
        private void BuildInputGroup(RenderTreeBuilder builder)
        {
            builder.OpenElement(15, "div");
            builder.AddAttribute(16, "id", Id);
            builder.AddAttribute(17, "class", "input-group");

            if (Parent != null)
            {
                builder.OpenComponent<OutsideHandleContainer>(18);
                builder.AddComponentParameter(19, "OnClickOutside", new Action(() =>
                {
                    if (ShowMultiDropdown)
                    {
                        ShowMultiDropdown = false;
                        Render();
                    }
                }));
                builder.AddAttribute(20, "ChildContent", (RenderFragment)(multi =>
                {
                    multi.OpenElement(21, "div");
                    multi.AddAttribute(22, "class", "input-group-prepend");
                    multi.OpenElement(23, "button");
                    multi.AddAttribute(24, "tabindex", "-1");
                    multi.AddAttribute(25, "class", "btn btn-sm dropdown-toggle");
                    multi.AddAttribute(26, "type", "button");
                    multi.AddAttribute(27, "aria-haspopup", "true");
                    multi.AddAttribute(28, "aria-expanded", "false");
                    multi.AddAttribute(29, "style", "background-color:#e6e6e6");
                    multi.AddAttribute(30, "title", "Show drop-down");
                    multi.AddAttribute(31, "disabled", mc.IsReadOnlyDialog);
                    multi.AddAttribute(32, "onclick", EventCallback.Factory.Create<MouseEventArgs>(this, MultiButtonClicked));
                    multi.CloseElement();
                    multi.CloseElement();

                    multi.OpenElement(34, "div");
                    multi.AddAttribute(35, "class", "dropdown");
                    multi.OpenElement(36, "div");
                    multi.AddAttribute(37, "class", "dropdown-menu " + (ShowMultiDropdown ? "show" : ""));
                    multi.AddAttribute(38, "style", "max-height:50vh;font-size:small;");
                    foreach (var it in Parent.ItemsDef)
                    {
                        multi.OpenElement(39, "div");
                        multi.AddAttribute(40, "class", "dropdown-item");
                        multi.AddAttribute(41, "onclick", EventCallback.Factory.Create<MouseEventArgs>(this, () => ComboSelected(it)));
                        multi.AddContent(42, Screen.Locate(it.Caption));
                        multi.CloseElement();
                    }
                    multi.CloseElement();
                    multi.CloseElement();
                }));
                builder.CloseComponent();
            }

            if (fil != null)
            {
                builder.OpenComponent<OutsideHandleContainer>(43);
                // A click outside the settings panel closes it.
                builder.AddComponentParameter(44, "OnClickOutside", new Action(async () => await SetFilterDD(false)));
                builder.AddAttribute(45, "ChildContent", (RenderFragment)(settings =>
                {
                    settings.OpenElement(46, "div");
                    settings.AddAttribute(47, "class", "input-group-prepend");
                    settings.OpenElement(48, "button");
                    settings.AddAttribute(49, "id", SettingsId);
                    settings.AddAttribute(50, "tabindex", "-1");
                    settings.AddAttribute(51, "class", "btn btn-sm");
                    settings.AddAttribute(52, "type", "button");
                    settings.AddAttribute(53, "aria-haspopup", "true");
                    settings.AddAttribute(54, "aria-expanded", "false");
                    settings.AddAttribute(55, "style", "background-color:#e6e6e6");
                    settings.AddAttribute(56, "title", Screen.Locate("Nastaveni"));
                    settings.AddAttribute(57, "disabled", mc.IsReadOnlyDialog);
                    settings.AddAttribute(58, "onclick", EventCallback.Factory.Create<MouseEventArgs>(this, async () => await SetFilterDD(null)));
                    settings.AddMarkupContent(59, "<span class=\"oi oi-cog\"></span>");
                    settings.CloseElement();
                    settings.CloseElement();

                    settings.OpenElement(61, "div");
                    settings.AddAttribute(62, "class", "dropdown");
                    settings.OpenElement(63, "div");
                    settings.AddAttribute(64, "class", "bg-light dropdown-menu " + (ShowFilerDropdown ? "show" : ""));
                    settings.AddAttribute(65, "style", "max-height:50vh;font-size:small;padding:10px;");
                    // MyFilter is created only while the panel is open.
                    if (ShowFilerDropdown)
                    {
                        settings.OpenComponent<MyFilter>(66);
                        settings.AddComponentParameter(67, "NoLabel", false);
                        settings.AddComponentParameter(68, "FocusFirstItem", true);
                        settings.AddComponentParameter(69, "Params", Params);
                        settings.AddAttribute(70, "Items", (RenderFragment)(items => items.AddContent(71, fil)));
                        settings.CloseComponent();
                    }
                    settings.CloseElement();
                    settings.CloseElement();
                }));
                builder.CloseComponent();
            }

            builder.OpenElement(72, "input");
            builder.AddAttribute(73, "id", InputId);
            builder.AddAttribute(74, "class", "form-control form-control-sm dr");
            builder.AddAttribute(75, "style", mc?.BackGroundColorStyle);
            builder.AddAttribute(76, "type", "text");
            builder.AddAttribute(77, "placeholder", plholder);
            builder.AddAttribute(78, "value", InputValue);
            builder.AddAttribute(79, "aria-label", "input");
            builder.AddAttribute(80, "oninput", EventCallback.Factory.Create<ChangeEventArgs>(this, OnIntput));
            builder.AddAttribute(81, "onfocusout", EventCallback.Factory.Create<FocusEventArgs>(this, OnFocusOut));
            builder.AddAttribute(82, "onfocusin", EventCallback.Factory.Create<FocusEventArgs>(this, OnFocusIn));
            // Bound to ButtonDisabled, which ItemSelected sets while it updates the selection.
            builder.AddAttribute(83, "disabled", ButtonDisabled);
            builder.AddAttribute(84, "tabindex", TabIndex);
            builder.AddAttribute(85, "data-combobox", "true");
            builder.AddAttribute(86, "data-myfilter", Filter?.Id);
            builder.AddAttribute(87, "data-dialogId", MyDialogId);
            builder.CloseElement();

            builder.OpenElement(89, "div");
            builder.AddAttribute(90, "class", "input-group-append");
            builder.OpenElement(91, "button");
            builder.AddAttribute(92, "id", buttonId);
            builder.AddAttribute(93, "tabindex", "-1");
            builder.AddAttribute(94, "class", "btn btn-sm dropdown-toggle");
            builder.AddAttribute(95, "type", "button");
            builder.AddAttribute(96, "aria-haspopup", "true");
            builder.AddAttribute(97, "aria-expanded", "false");
            builder.AddAttribute(98, "style", "background-color:#e6e6e6");
            builder.AddAttribute(99, "title", "Show drop-down");
            builder.AddAttribute(100, "disabled", mc.IsReadOnlyDialog);
            builder.AddAttribute(101, "data-combobox", "true");
            builder.AddAttribute(102, "onclick", EventCallback.Factory.Create<MouseEventArgs>(this, ButtonClicked));
            builder.AddAttribute(103, "onfocusin", EventCallback.Factory.Create<FocusEventArgs>(this, OnButtonFocusIn));
            builder.AddAttribute(104, "onfocusout", EventCallback.Factory.Create<FocusEventArgs>(this, OnButtonFocusOut));
            builder.CloseElement();
            builder.CloseElement();

            builder.OpenElement(106, "div");
            builder.AddAttribute(107, "id", DropDownId);
            builder.AddAttribute(108, "class", drup);
            // Uses the top style computed by DropdownMenuCorrection.
            builder.AddAttribute(109, "style", "position:fixed; z-index:5000; " + top + ";");
            builder.OpenElement(110, "div");
            builder.AddAttribute(111, "id", DropMenuId);
            builder.AddAttribute(112, "class", "dropdown-menu " + ShowDropdownString);
            builder.AddAttribute(113, "style", "overflow-y:scroll;height:" + dropdownheight + "; font-size:small;left: " + lefts + "; min-width:" + dropdownwidth + "; cursor:pointer;");
            builder.AddAttribute(114, "onscroll", EventCallback.Factory.Create<EventArgs>(this, OnScroll));

            foreach (var it in Data)
            {
                string activeClass = "";
                string elementId = "";
                // Reference comparison with MarkedItem selects the single row that gets the
                // "active" class and SelectedElementId, the id OnArrow scrolls to.
                if (it == MarkedItem)
                {
                    elementId = SelectedElementId;
                    activeClass = "active";
                }

                builder.OpenElement(115, "div");
                builder.AddAttribute(116, "id", elementId);
                builder.AddAttribute(117, "class", "dropdown-item " + activeClass);
                // The foreach variable is a new variable on each pass, so every row's click
                // handler refers to its own item.
                builder.AddAttribute(118, "onclick", EventCallback.Factory.Create<MouseEventArgs>(this, async () => await DropdownClicked(it)));
                builder.OpenElement(119, "span");
                builder.AddContent(120, it.Summary);
                builder.CloseElement();
                if (IsNullString(it.CoDet) == false && ShowDropDownDetail == true)
                {
                    builder.AddMarkupContent(121, "<br>");
                    builder.OpenElement(122, "span");
                    builder.AddAttribute(123, "style", "font-size:x-small;opacity:50%;");
                    builder.AddContent(124, it.CoDet);
                    builder.CloseElement();
                }
                builder.CloseElement();
            }

            // OnScroll watches this button through SLMId and triggers the same action as clicking
            // it.
            if (ShowLoadMore)
            {
                builder.OpenElement(125, "button");
                builder.AddAttribute(126, "id", SLMId);
                builder.AddAttribute(127, "tabindex", "-1");
                builder.AddAttribute(128, "type", "button");
                builder.AddAttribute(129, "class", "btn btn-sm btn-light mx-3 mt-2");
                builder.AddAttribute(130, "style", "font-size:.80rem");
                builder.AddAttribute(131, "onclick", EventCallback.Factory.Create<MouseEventArgs>(this, () => LoadMoreClicked()));
                builder.AddContent(132, Screen.Locate("NacistDalsi"));
                builder.CloseElement();
                builder.AddMarkupContent(133, "<div class=\"mt-4\"></div>");
            }

            builder.CloseElement();
            builder.CloseElement();
            builder.CloseElement();
        }
    }
}
