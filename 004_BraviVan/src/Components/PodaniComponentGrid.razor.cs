/*
 * Shows PodaniBlazor records for a PodaniCreator, either as one detail or as a filter, grid and
 * detail layout. OnParametersSetAsync runs only when a different Creator instance arrives. It
 * clears the filter values, copies the creator's type and existing ids into Param and, for a
 * single-record creator, loads that record into Vybrany. BuildRenderTree then shows single mode
 * while Creator.IsSingle holds and the user has not closed it; otherwise it shows the list layout.
 * Each change of Vybrany raises TitleChanged, so the host's title follows the selection. Refresh
 * reloads the selected record in whichever detail exists and reloads the grid through Param.
 */
using PridaTra;
using BraviVan.Models;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Forms;
using Microsoft.AspNetCore.Components.Rendering;
using static PridaTra.GlobalFunctions;

namespace BraviVan.Components
{
    public class PodaniComponentGrid : ComponentBase
    {
        [CascadingParameter(Name = "Screen")]
        public MyScreenData Screen { get; set; }

        [Parameter]
        public PodaniCreator Creator { get; set; }

        /// <summary>
        /// The last Creator handled. Its reference comparison with Creator is what keeps
        /// reinitialisation from running on every parameter set. Its EntityId and EntityName are
        /// passed to both detail components.
        /// </summary>
        private PodaniCreator _creator { get; set; }

        /// <summary>
        /// podcomp is captured only in single mode and podcomplst only in list mode, so Refresh has
        /// to null-check each one.
        /// </summary>
        PodaniComponent podcomp;
        PodaniComponent podcomplst;

        private PodaniBlazor _Vybrany;

        /// <summary>
        /// The setter acts only on a real change. It then reports the new Title, so setting null
        /// sends the fallback caption back to the host.
        /// </summary>
        private PodaniBlazor Vybrany
        {
            get
            {
                return _Vybrany;
            }
            set
            {
                if (_Vybrany != value)
                {
                    _Vybrany = value;

                    TitleChanged.InvokeAsync(Title);
                }
            }
        }

        public string Title
        {
            get
            {
                return (Vybrany == null ? "Podání" : Vybrany.DetailNazev);
            }
            set
            {
            }
        }

        [Parameter]
        public EventCallback<string> TitleChanged { get; set; }

        [Parameter]
        public EventCallback OnDelete { get; set; }

        /// <summary>
        /// AllCombo feeds the ShowAll combo and AllTypes feeds the TypPodani combo. Param is the
        /// one object handed to both MyFilter and MyGrid, so filter edits and the values set in
        /// OnParametersSetAsync reach the grid's query.
        /// </summary>
        private ParamsHelper AllCombo = ParamsHelper.CreateComboEnumParams(BlazorEnum.AllTextNoChoose);
        private ParamsHelper AllTypes = ParamsHelper.CreateComboParams<ApiData>(new PodaniTypQuery());
        private ParamsHelper Param = new PodaniQuery();
        private bool loading;

        protected override void BuildRenderTree(RenderTreeBuilder builder)
        {
            // The dialog is added before the mode check, so it is present in both single and list
            // mode.
            builder.OpenComponent<PodaniDialog>(0);
            builder.CloseComponent();

            // Single mode holds only until CloseSingle sets showAll. After that the same creator
            // renders the full list. Example: an IsSingle creator shows the loading text while the
            // fetch runs, then either the record or the not-found text when GetOneAsync gave no
            // record.
            if ((Creator?.IsSingle ?? false) && !showAll)
            {
                if (loading)
                {
                    builder.OpenElement(1, "h5");
                    builder.AddContent(2, Screen.Locate("Nacitani", false, false));
                    builder.CloseElement();
                }
                else if (Vybrany != null)
                {
                    builder.OpenComponent<PodaniComponent>(3);
                    builder.AddComponentParameter(4, "Vybrany", Vybrany);
                    builder.AddComponentParameter(5, "DataTypeToBrowse", "PodaniBlazor");
                    // Closing goes through CloseSingle, not only clearing Vybrany; otherwise the
                    // branch would fall through to the not-found message instead of the list.
                    builder.AddComponentParameter(6, "OnCloseTap", EventCallback.Factory.Create(this, CloseSingle));
                    builder.AddComponentParameter(7, "OnDeleted", EventCallback.Factory.Create(this, OnDelete));
                    builder.AddComponentParameter(8, "OnRefreshTap", EventCallback.Factory.Create<string>(this, Refresh));
                    builder.AddComponentParameter(9, "EntityId", _creator?.EntityId);
                    builder.AddComponentParameter(10, "EntityName", _creator?.EntityName);
                    builder.AddComponentReferenceCapture(11, value => podcomp = (PodaniComponent)value);
                    builder.CloseComponent();
                }
                else
                {
                    builder.OpenElement(12, "h5");
                    builder.AddContent(13, Screen.Locate("Podání nebylo nalezeno", false, false));
                    builder.CloseElement();
                }
                return;
            }

            builder.OpenComponent<MyListDetail>(14);
            // While a record is selected the list is hidden, so the detail gets the space.
            builder.AddComponentParameter(15, "HideList", Vybrany != null);
            builder.AddAttribute(16, "Detail", (RenderFragment)(detail =>
            {
                detail.OpenComponent<PodaniComponent>(17);
                detail.AddComponentParameter(18, "Vybrany", Vybrany);
                detail.AddComponentParameter(19, "DataTypeToBrowse", "PodaniBlazor");
                // In list mode closing only clears the selection, which brings the list back and
                // resets the title through the setter.
                detail.AddComponentParameter(20, "OnCloseTap", EventCallback.Factory.Create(this, () => { Vybrany = null; }));
                detail.AddComponentParameter(21, "OnDeleted", EventCallback.Factory.Create(this, OnDelete));
                detail.AddComponentParameter(22, "OnRefreshTap", EventCallback.Factory.Create<string>(this, Refresh));
                detail.AddComponentParameter(23, "EntityId", _creator?.EntityId);
                detail.AddComponentParameter(24, "EntityName", _creator?.EntityName);
                detail.AddComponentReferenceCapture(25, value => podcomplst = (PodaniComponent)value);
                detail.CloseComponent();
            }));
            builder.AddAttribute(26, "List", (RenderFragment)(list =>
            {
                list.OpenComponent<MyFilter>(27);
                list.AddComponentParameter(28, "Params", Param);
                list.AddAttribute(29, "Items", (RenderFragment)(items =>
                {
                    items.OpenComponent<MyFilterItem>(30);
                    items.AddComponentParameter(31, "ParamName", "TypPodani");
                    items.AddComponentParameter(32, "ControlType", MyFilter.Control.combobox);
                    items.AddComponentParameter(33, "ComboParams", AllTypes);
                    items.CloseComponent();

                    items.OpenComponent<MyFilterItem>(35);
                    items.AddComponentParameter(36, "ParamName", "PodaniId");
                    items.AddComponentParameter(37, "Caption", "Podani");
                    items.AddComponentParameter(38, "ControlType", MyFilter.Control.textbox);
                    items.CloseComponent();

                    // The ShowAll filter is offered only once a creator has been applied.
                    if (_creator != null)
                    {
                        items.OpenComponent<MyFilterItem>(39);
                        items.AddComponentParameter(40, "ParamName", "ShowAll");
                        items.AddComponentParameter(41, "ControlType", MyFilter.Control.combobox);
                        items.AddComponentParameter(42, "ComboParams", AllCombo);
                        items.CloseComponent();
                    }
                }));
                list.CloseComponent();

                list.OpenComponent<MyGrid>(44);
                list.AddComponentParameter(45, "Params", Param);
                // The grid calls back here to fetch its rows, and they are typed as PodaniBlazor.
                list.AddComponentParameter(46, "LoadData", EventCallback.Factory.Create<MyGrid>(this, LoadData));
                list.AddComponentParameter(47, "ShowUnselect", false);
                list.AddComponentParameter(48, "ShowRemove", false);
                list.AddComponentParameter(49, "ShowLog", false);
                list.AddComponentParameter(50, "OnRowRender", EventCallback.Factory.Create<MyGridRowRender>(this, OnRowRender));
                list.AddComponentParameter(51, "SelectedItemChange", EventCallback.Factory.Create<object>(this, SelectedItemChange));
                list.AddAttribute(52, "Columns", (RenderFragment)(columns =>
                {
                    columns.OpenComponent<MyColumn>(53);
                    columns.AddComponentParameter(54, "PropertyName", "TypOznaceni");
                    columns.AddComponentParameter(55, "ControlType", MyGrid.Control.link);
                    // A click on the type link opens that row as the detail.
                    columns.AddComponentParameter(56, "OnClick", EventCallback.Factory.Create<object>(this, OpenDetail));
                    columns.CloseComponent();

                    columns.OpenComponent<MyColumn>(58);
                    columns.AddComponentParameter(59, "PropertyName", "DruhNazev");
                    columns.AddComponentParameter(60, "Width", 120);
                    columns.CloseComponent();

                    columns.OpenComponent<MyColumn>(62);
                    columns.AddComponentParameter(63, "PropertyName", "DatumString");
                    columns.AddComponentParameter(64, "Caption", "Období");
                    columns.AddComponentParameter(65, "Width", 150);
                    columns.CloseComponent();

                    columns.OpenComponent<MyColumn>(67);
                    columns.AddComponentParameter(68, "PropertyName", "StavOznaceni");
                    columns.AddComponentParameter(69, "Width", 80);
                    columns.CloseComponent();

                    columns.OpenComponent<MyColumn>(71);
                    columns.AddComponentParameter(72, "PropertyName", "DatumVytvoreni");
                    columns.CloseComponent();

                    columns.OpenComponent<MyColumn>(74);
                    columns.AddComponentParameter(75, "PropertyName", "UzivatelNazev");
                    columns.CloseComponent();

                    columns.OpenComponent<MyColumn>(77);
                    columns.AddComponentParameter(78, "PropertyName", "Id");
                    columns.AddComponentParameter(79, "Width", 70);
                    columns.CloseComponent();
                }));
                list.CloseComponent();
            }));
            builder.CloseComponent();
        }

        protected override async Task OnParametersSetAsync()
        {
            try
            {
                // Reference comparison: passing the same instance again does nothing. A null
                // Creator only toggles loading and keeps the previous _creator and filters.
                if (Creator != _creator)
                {
                    // Blazor renders when this method first awaits, so the loading text shows
                    // while GetOneAsync is pending.
                    loading = true;
                    if (Creator != null)
                    {
                        _creator = Creator;
                        // Reset so that a new single-record creator shows single mode again after
                        // an earlier close.
                        showAll = false;
                        // A new creator starts from empty filters. The grid keeps its own
                        // Params object, so the values are cleared in place.
                        Param.AddValue("TypPodani", null);
                        Param.AddValue("PodaniString", null);

                        Vybrany = null;

                        // The filter takes the enum's integer value as a string. Neznamy leaves
                        // the type filter cleared.
                        if (Creator.TypPodani != TypPodaniEnum.Neznamy)
                        {
                            Param.AddValue("TypPodani", ((int)Creator.TypPodani).ToString());
                        }

                        if (Creator.HasPodanis)
                        {
                            // The creator's existing ids are joined with "|" into PodaniString,
                            // which limits the grid to those records.
                            Param.AddValue("PodaniString", ListToArrayString(Creator.ExistPodani.ToList(), "|"));
                        }

                        if (Creator.IsSingle)
                        {
                            // Single mode shows the first id in ExistPodani, fetched fresh from
                            // the API.
                            Vybrany = await Screen.ApiDataSource.GetOneAsync<PodaniBlazor>(Creator.ExistPodani[0].ToString());
                            Param.AddValue("PodaniString", ListToArrayString(Creator.ExistPodani.ToList(), "|"));
                        }
                    }
                    loading = false;
                }
            }
            catch (Exception ex)
            {
                // Any failure in loading or setting filters is reported through the screen, not
                // thrown to the renderer.
                Screen.ShowError(ex, false);
            }
        }

        private bool showAll = false;

        /// <summary>
        /// Clears the selection and leaves single mode for good for this creator, until a different
        /// Creator instance resets showAll.
        /// </summary>
        private void CloseSingle()
        {
            Vybrany = null;
            showAll = true;
        }

        public async Task LoadData(MyGrid Grid)
        {
            await Grid.GetData<PodaniBlazor>();
        }

        public async Task Refresh(string PodaniId)
        {
            // The shown record and its detail components are reloaded only when the refreshed id
            // is the selected one. The grid reload below always runs.
            if (Vybrany?.Id == PodaniId)
            {
                await Screen.RefreshEntity<PodaniBlazor>(Vybrany);
                podcomp?.Refresh();
                podcomplst?.Refresh();
            }
            // Reloads the grid through the shared Param, so list rows reflect the change even when
            // another record was refreshed.
            Param.LoadData();
        }

        public void OnRowRender(MyGridRowRender row)
        {
            var doc = (PodaniBlazor)row.Item;
            // Each row's marker colour comes from the record's own Barva value.
            row.MarkColor = doc.Barva;
        }

        private PodaniBlazor SelectedItem;

        public async Task OpenDetail(object item)
        {
            var id = ((PodaniBlazor)item).Id;
            // Fetches a fresh copy by id instead of showing the grid's row object.
            Vybrany = await Screen.ApiDataSource.GetOneAsync<PodaniBlazor>(id);

        }

        public async Task SelectedItemChange(object itm)
        {
            // The row is always remembered, but the detail switches only while one is already
            // open. With no detail open, selecting a row leaves the list as it is.
            SelectedItem = (PodaniBlazor)itm;
            if (itm != null && Vybrany != null)
            {
                await OpenDetail(itm);
            }
        }

    }
}
