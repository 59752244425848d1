/*
 * Shows the log entries for one record in a filterable grid inside a large dialog, and shows the
 * changed-columns text of the selected row. OnShown puts keys taken from its first argument into
 * logParam. That same query object is then passed to both the filter and the grid, and the grid
 * reads its rows through the LoadLogs callback. SelectedChanged stores the row that was clicked in
 * selectedItem, and the panel below the grid is drawn only while that field is set. Errors in
 * OnShown are not thrown to the caller; they are reported through the cascaded Screen.
 */
using PridaTra;
using BraviVan.Models;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Rendering;
using System;
using System.Threading.Tasks;

namespace BraviVan.Components
{
    public class MyLogScreen : ComponentBase
    {
        /// <summary>
        /// Query parameters shared by the filter and the grid. The instance lives as long as the
        /// component, and nothing here clears values that an earlier OnShown call added.
        /// </summary>
        LogQuery logParam = new LogQuery();

        [CascadingParameter(Name = "Screen")]
        public MyScreenData Screen { get; set; }
        /// <summary>
        /// Set only when the dialog argument is an ILogItem. For any other argument it keeps its
        /// previous value, which starts as null.
        /// </summary>
        public ILogItem Item { get; set; }
        /// <summary>
        /// Last row reported by the grid. It stays null until the user selects a row, and while it
        /// is null the changed-columns panel is not rendered.
        /// </summary>
        EntityLog selectedItem = null;

        protected override void BuildRenderTree(RenderTreeBuilder builder)
        {
            // The sequence numbers 0 to 53 are literals and unique across the whole method, nested
            // fragments included. The renderer diffs by these numbers, so any element you add
            // needs a new, unused number.
            builder.OpenComponent<MyScreenDialog>(0);
            builder.AddComponentParameter(1, "DialogScreen", this);
            builder.AddComponentParameter(2, "OnShown", EventCallback.Factory.Create<object[]>(this, OnShown));
            builder.AddComponentParameter(3, "Width", MyDialog.WidthType.large);
            builder.AddAttribute(4, "DialogContent", (RenderFragment<MyScreenData>)(screen => content =>
            {
                content.OpenComponent<MyFilter>(5);
                content.AddComponentParameter(6, "Params", (ParamsHelper)logParam);
                content.AddAttribute(7, "Items", (RenderFragment)(items =>
                {
                    // Two date pickers (FromDate, ToDate) and one text box (ComboSummary). The
                    // three items differ only in control type, parameter name and width.
                    items.OpenComponent<MyFilterItem>(8);
                    items.AddComponentParameter(9, "ControlType", MyFilter.Control.date);
                    items.AddComponentParameter(10, "ParamName", "FromDate");
                    items.AddComponentParameter(11, "Width", "200px");
                    items.CloseComponent();
                    items.AddMarkupContent(12, "\r\n");
                    items.OpenComponent<MyFilterItem>(13);
                    items.AddComponentParameter(14, "ControlType", MyFilter.Control.date);
                    items.AddComponentParameter(15, "ParamName", "ToDate");
                    items.AddComponentParameter(16, "Width", "200px");
                    items.CloseComponent();
                    items.AddMarkupContent(17, "\r\n");
                    items.OpenComponent<MyFilterItem>(18);
                    items.AddComponentParameter(19, "ControlType", MyFilter.Control.textbox);
                    items.AddComponentParameter(20, "ParamName", "ComboSummary");
                    items.AddComponentParameter(21, "Width", "100px");
                    items.CloseComponent();
                }));
                content.CloseComponent();
                content.AddMarkupContent(22, "\r\n");
                content.OpenComponent<MyGrid>(23);
                content.AddComponentParameter(24, "Params", (ParamsHelper)logParam);
                // The grid calls LoadLogs and passes itself in. Because the callback's receiver is
                // this component, the component re-renders after the load completes.
                content.AddComponentParameter(25, "LoadData", EventCallback.Factory.Create<MyGrid>(this, LoadLogs));
                content.AddComponentParameter(26, "Height", "65vh");
                content.AddComponentParameter(27, "ShowRemove", false);
                // This callback also has this component as its receiver, so the re-render that
                // follows SelectedChanged is what makes the panel at the bottom appear.
                content.AddComponentParameter(28, "SelectedItemChange", EventCallback.Factory.Create<object>(this, SelectedChanged));
                content.AddAttribute(29, "Columns", (RenderFragment)(columns =>
                {
                    // Of the four columns, only UserName (150) and LogMessage (200) pass a Width.
                    columns.OpenComponent<MyColumn>(30);
                    columns.AddComponentParameter(31, "PropertyName", "LogDate");
                    columns.AddComponentParameter(32, "Caption", "Datum");
                    columns.CloseComponent();
                    columns.AddMarkupContent(33, "\r\n");
                    columns.OpenComponent<MyColumn>(34);
                    columns.AddComponentParameter(35, "PropertyName", "UserName");
                    columns.AddComponentParameter(36, "Caption", "Uzivatel");
                    columns.AddComponentParameter(37, "Width", 150);
                    columns.CloseComponent();
                    columns.AddMarkupContent(38, "\r\n");
                    columns.OpenComponent<MyColumn>(39);
                    columns.AddComponentParameter(40, "PropertyName", "StndEventName");
                    columns.AddComponentParameter(41, "Caption", "Akce");
                    columns.CloseComponent();
                    columns.AddMarkupContent(42, "\r\n");
                    columns.OpenComponent<MyColumn>(43);
                    columns.AddComponentParameter(44, "PropertyName", "LogMessage");
                    columns.AddComponentParameter(45, "Caption", "Message");
                    columns.AddComponentParameter(46, "Width", 200);
                    columns.CloseComponent();
                }));
                content.CloseComponent();
                // Evaluated on every render of the content fragment, so the panel appears or
                // disappears as selectedItem changes.
                if (selectedItem != null)
                {
                    content.OpenElement(47, "div");
                    content.AddAttribute(48, "class", "mt-4");
                    content.OpenElement(49, "small");
                    content.AddContent(50, Screen.Locate("Zmeneno"));
                    // The colon is followed by a non-breaking space, which keeps the label and the
                    // changed-columns value from being split across lines.
                    content.AddContent(51, ":\u00A0");
                    content.AddContent(52, selectedItem?.ChangedColumns);
                    content.CloseElement();
                    content.CloseElement();
                }
            }));
            // An empty fragment, so the dialog renders no buttons of its own.
            builder.AddAttribute(53, "DialogButtons", (RenderFragment<MyScreenData>)(context => buttons => { }));
            builder.CloseComponent();
        }

        /// <summary>
        /// Expects at least one element. A null array or a null first element throws on purpose. An
        /// empty array fails on the index instead. The catch below reports all three cases through
        /// Screen.ShowError.
        /// </summary>
        public void OnShown(object[] paramArray)
        {
            try
            {
                if (paramArray == null)
                {
                    throw new ArgumentNullException("ParamArray");
                }

                if (paramArray[0] == null)
                {
                    throw new Exception("Log item is missing");
                }

                // An ILogItem filters by entity. For example, an item with EntityId 5 and
                // EntityName "Order" adds EntityId=5 and EntityName=Order to logParam.
                if (paramArray[0] is ILogItem)
                {
                    Item = paramArray[0] as ILogItem;
                    logParam.AddValue("EntityId", Item.EntityId);
                    logParam.AddValue("EntityName", Item.EntityName);
                }
                else
                {
                    // Any non-null value that is not an ILogItem is used as-is for the PodaniId
                    // key. For example, passing 42 adds PodaniId=42.
                    logParam.AddValue("PodaniId", paramArray[0]);
                }
            }
            catch (Exception x)
            {
                Screen.ShowError(x);
            }
        }

        public async Task LoadLogs(MyGrid Grid)
        {
            // Asks the grid to fetch its rows as EntityLog. SelectedChanged casts rows back to
            // EntityLog, so the two types must match.
            await Grid.GetData<EntityLog>();
        }

        public void SelectedChanged(object item)
        {
            // A direct cast. A row of another type throws InvalidCastException, while a null item
            // passes through and hides the panel again.
            selectedItem = (EntityLog)item;
        }

    }
}
