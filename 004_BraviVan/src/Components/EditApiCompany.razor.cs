/*
 * Shows an edit dialog for an ApiCompany record. In it, the user picks another company from a
 * searchable grid, and saving reloads the whole app. When the dialog opens, OnShown stores the
 * record and resets the grid to its first page. Picking a row in the grid writes that row's Id
 * into the record's NewId and tells the Screen that the value changed. On submit the dialog
 * commits the record; only if that succeeds is the current user refreshed and the browser sent to
 * the root with a full reload.
 */
using System;
using System.Threading.Tasks;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Rendering;
using System.Data;
using PridaTra;
using BraviVan.Models;

namespace BraviVan.Components
{
    /// <summary>
    /// The markup is built by hand in BuildRenderTree, and the component's work happens in the
    /// callbacks wired to MyEditDialog and MyGrid.
    /// </summary>
    public class EditApiCompany : ComponentBase
    {
        /// <summary>
        /// The cascaded screen reports errors, receives change notifications and refreshes the
        /// current user after a save.
        /// </summary>
        [CascadingParameter(Name = "Screen")] public MyScreenData Screen { get; set; }

        [Inject] private NavigationManager Nav { get; set; }

        /// <summary>
        /// One parameter object serves the grid for the whole life of the component, so each
        /// opening of the dialog resets its Page.
        /// </summary>
        private ParamsHelper ph = ParamsHelper.CreateQueryParams("UnSelected");

        /// <summary>
        /// Blazor diffs renders by these sequence numbers, so each one must stay fixed and unique
        /// for its place in the tree.
        /// </summary>
        protected override void BuildRenderTree(RenderTreeBuilder __builder)
        {
            __builder.OpenComponent<MyEditDialog>(0);
            __builder.AddComponentParameter(1, "EditScreen", this);
            __builder.AddComponentParameter(2, "OnShown", EventCallback.Factory.Create<object>(this, OnShown));
            __builder.AddComponentParameter(3, "HideDelete", true);
            __builder.AddComponentParameter(4, "SubmitChanges", EventCallback.Factory.Create<MyEditDialog>(this, SubmitChanges));
            __builder.AddComponentParameter(5, "Width", MyDialog.WidthType.large);
            __builder.AddComponentParameter(6, "HideNextEntry", true);
            __builder.AddComponentParameter(7, "CloseConfirmDisabled", true);
            // The dialog body shows CompanyName and UserName as unlabelled headings, then the
            // company grid.
            __builder.AddAttribute(8, "DialogContent", (RenderFragment<MyScreenData>)(screen => __builder2 =>
            {
                __builder2.OpenElement(9, "div");
                __builder2.AddAttribute(10, "class", "row");
                __builder2.OpenComponent<MySummaryBox>(11);
                __builder2.AddComponentParameter(12, "PropertyName", "CompanyName");
                __builder2.AddComponentParameter(13, "NoLabel", true);
                __builder2.AddComponentParameter(14, "TextHParam", MySummaryBox.HParam.H3);
                __builder2.CloseComponent();
                __builder2.CloseElement();
                __builder2.AddMarkupContent(15, "        \r\n        ");
                __builder2.OpenElement(16, "div");
                __builder2.AddAttribute(17, "class", "row mb-2");
                __builder2.OpenComponent<MySummaryBox>(18);
                __builder2.AddComponentParameter(19, "PropertyName", "UserName");
                __builder2.AddComponentParameter(20, "NoLabel", true);
                __builder2.CloseComponent();
                __builder2.CloseElement();
                __builder2.AddMarkupContent(21, "                \r\n        ");
                __builder2.OpenComponent<MyGrid>(22);
                __builder2.AddComponentParameter(23, "Params", ph);
                // The grid loads its rows through LoadCompany and reports row picks to
                // SelectedChanged.
                __builder2.AddComponentParameter(24, "LoadData", EventCallback.Factory.Create<MyGrid>(this, LoadCompany));
                __builder2.AddComponentParameter(25, "ShowRemove", false);
                __builder2.AddComponentParameter(26, "ShowSearch", true);
                __builder2.AddComponentParameter(27, "SelectedItemChange", EventCallback.Factory.Create<object>(this, SelectedChanged));
                __builder2.AddAttribute(28, "Columns", (RenderFragment)(__builder3 =>
                {
                    __builder3.OpenComponent<MyColumn>(29);
                    __builder3.AddComponentParameter(30, "PropertyName", "CompanyName");
                    __builder3.CloseComponent();
                    __builder3.AddMarkupContent(31, "\r\n                ");
                    __builder3.OpenComponent<MyColumn>(32);
                    __builder3.AddComponentParameter(33, "PropertyName", "UserName");
                    // The user column gets a fixed caption and a width of 75, and the company
                    // column uses its defaults.
                    __builder3.AddComponentParameter(34, "Caption", "Uzivatel");
                    __builder3.AddComponentParameter(35, "Width", 75);
                    __builder3.CloseComponent();
                }));
                __builder2.CloseComponent();
            }));
            // This fragment is empty, so the dialog adds no extra buttons.
            __builder.AddAttribute(36, "AddedButtons", (RenderFragment<MyScreenData>)(context => __builder2 =>
            {
            }));
            __builder.CloseComponent();
        }

        /// <summary>
        /// A Selected value that is not an ApiCompany throws on the cast, and the error is shown
        /// through the screen and not raised further.
        /// </summary>
        public void OnShown(object Selected) {
            try
            {
                ph.Page = 0;
                Value = (ApiCompany)Selected;
            } catch (Exception e) {
                Screen.ShowError(e, false);
            }
        }

        /// <summary>
        /// The grid fetches its ApiCompany rows itself, and this method only says which type it
        /// wants.
        /// </summary>
        public async Task LoadCompany(MyGrid Grid)
        {
            await Grid.GetData<ApiCompany>();
        }

        /// <summary>
        /// If CommitChanges returns false, the dialog stays open and nothing is refreshed.
        /// </summary>
        public async Task SubmitChanges(MyEditDialog dialog)
        {
            if (await dialog.CommitChanges<ApiCompany>(null)) {
                await Screen.ApiDataSource.RefreshCurrentUser();
                // The true argument forces a full browser reload, so all client state is rebuilt
                // after the company change.
                Nav.NavigateTo("/", true);
            }
        }

        public void SelectedChanged(object item)
        {
            selectedItem = (ApiCompany)item;
            // Clearing the selection yields a null item, and the null-conditional then sets NewId
            // to null.
            Value.NewId = selectedItem?.Id;
            // This tells the screen that the record changed, so the change can be submitted.
            Screen.ValueHasChanged(this, false, null);
        }

        /// <summary>
        /// Holds the record received in OnShown, and SelectedChanged writes NewId into it.
        /// </summary>
        private ApiCompany Value;
        private ApiCompany selectedItem;
    }
}
