/*
 * Provides the /log page, which lists EntityLog records in a grid filtered by a date range and a
 * text field. One logParam object is handed to both the filter and the grid. OnInit, wired to
 * MyScreen's OnInit callback, seeds it with a window around the current time, and the grid fetches
 * its rows through LoadLogs. The date column carries a detail line listing the changed columns,
 * hidden when there are none.
 */
using Microsoft.AspNetCore.Components;
using PridaTra;

namespace BraviVan.Components
{
    /// <summary>
    /// Reached at the "/log" URL; the route takes no parameters, so all filter state lives in
    /// logParam.
    /// </summary>
    [Route("/log")]
    public class MyLogComponent : ComponentBase
    {
        /// <summary>
        /// One LogQuery per page instance, passed to MyFilter and MyGrid where a ParamsHelper is
        /// expected, so both read and write the same FromDate, ToDate and ComboSummary keys.
        /// </summary>
        LogQuery logParam = new LogQuery();


		/// <summary>
		/// Wraps the page in MyScreen titled "Log" with OnInit attached. As in the other builder
		/// code, each sequence number must stay unique and constant for its position so Blazor's
		/// diffing stays correct.
		/// </summary>
		protected override void BuildRenderTree(Microsoft.AspNetCore.Components.Rendering.RenderTreeBuilder __builder)
        {
            __builder.OpenComponent<MyScreen>(0);
            __builder.AddComponentParameter(1, "OnInit", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<Microsoft.AspNetCore.Components.EventCallback<BraviVan.Models.MyScreenData>>(Microsoft.AspNetCore.Components.EventCallback.Factory.Create<BraviVan.Models.MyScreenData>(this, OnInit)));
            __builder.AddComponentParameter(2, "ScreenTitle", "Log");
            __builder.AddAttribute(3, "Content", (Microsoft.AspNetCore.Components.RenderFragment<BraviVan.Models.MyScreenData>)((screen) => (__builder2) =>
            {
                __builder2.OpenElement(4, "div");
                __builder2.AddAttribute(5, "class", "row");
                __builder2.AddAttribute(6, "style", "max-width:1200px");
                // Filter with two date pickers (FromDate, ToDate) and a narrow ComboSummary
                // textbox, all keyed into logParam.
                __builder2.OpenComponent<MyFilter>(7);
                __builder2.AddComponentParameter(8, "Params", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<PridaTra.ParamsHelper>(logParam));
                __builder2.AddAttribute(9, "Items", (Microsoft.AspNetCore.Components.RenderFragment)((__builder3) =>
                {
                    __builder3.OpenComponent<MyFilterItem>(10);
                    __builder3.AddComponentParameter(11, "ControlType", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<BraviVan.Components.MyFilter.Control>(BraviVan.Components.MyFilter.Control.date));
                    __builder3.AddComponentParameter(12, "ParamName", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<string>("FromDate"));
                    __builder3.AddComponentParameter(13, "Width", "200px");
                    __builder3.CloseComponent();
                    __builder3.AddMarkupContent(14, "\r\n                    ");
                    __builder3.OpenComponent<MyFilterItem>(15);
                    __builder3.AddComponentParameter(16, "ControlType", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<BraviVan.Components.MyFilter.Control>(BraviVan.Components.MyFilter.Control.date));
                    __builder3.AddComponentParameter(17, "ParamName", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<string>("ToDate"));
                    __builder3.AddComponentParameter(18, "Width", "200px");
                    __builder3.CloseComponent();
                    __builder3.AddMarkupContent(19, "                    \r\n                    ");
                    __builder3.OpenComponent<MyFilterItem>(20);
                    __builder3.AddComponentParameter(21, "ControlType", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<BraviVan.Components.MyFilter.Control>(BraviVan.Components.MyFilter.Control.textbox));
                    __builder3.AddComponentParameter(22, "ParamName", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<string>("ComboSummary"));
                    __builder3.AddComponentParameter(23, "Width", "100px");
                    __builder3.CloseComponent();
                }));
                __builder2.CloseComponent();
                __builder2.AddMarkupContent(24, "\r\n            ");
                // Grid that loads rows through LoadLogs, with removal off, details on and
                // TypeOfDetail set to shown.
                __builder2.OpenComponent<MyGrid>(25);
                __builder2.AddComponentParameter(26, "Params", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<PridaTra.ParamsHelper>(logParam));
                __builder2.AddComponentParameter(27, "LoadData", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<Microsoft.AspNetCore.Components.EventCallback<MyGrid>>(EventCallback.Factory.Create<MyGrid>(this, LoadLogs)));
                __builder2.AddComponentParameter(28, "ShowRemove", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<bool>(false));
                __builder2.AddComponentParameter(29, "ShowDetail", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<bool>(true));
                __builder2.AddComponentParameter(30, "TypeOfDetail", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<BraviVan.Components.MyGrid.DetailType>(BraviVan.Components.MyGrid.DetailType.shown));
                __builder2.AddAttribute(31, "Columns", (Microsoft.AspNetCore.Components.RenderFragment)((__builder3) =>
                {
                    __builder3.OpenComponent<MyColumn>(32);
                    __builder3.AddComponentParameter(33, "PropertyName", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<string>("LogDate"));
                    __builder3.AddComponentParameter(34, "Caption", "Datum");
                    // Per-row detail under the date column; the fragment gets the row as det.Value
                    // and sets its own visibility.
                    __builder3.AddAttribute(35, "Detail", (Microsoft.AspNetCore.Components.RenderFragment<BraviVan.Models.MyGridColumnDetail>)((det) => (__builder4) =>
                    {
                        // The cast holds because LoadLogs fetches EntityLog rows; any other type
                        // would throw while rendering.
                        var item = (EntityLog)det.Value;
                        // Sets det.IsVisible to false when GlobalFunctions.IsNullString reports
                        // ChangedColumns as empty, so such rows get no detail line.
                        det.IsVisible = !GlobalFunctions.IsNullString(item.ChangedColumns);
                        __builder4.OpenElement(36, "span");
                        __builder4.AddContent(37, item.ChangedColumns);
                        __builder4.CloseElement();
                    }
                    ));
                    __builder3.CloseComponent();
                    __builder3.AddMarkupContent(38, "\r\n                    ");
                    __builder3.OpenComponent<MyColumn>(39);
                    __builder3.AddComponentParameter(40, "PropertyName", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<string>("UserName"));
                    __builder3.AddComponentParameter(41, "Caption", "Uzivatel");
                    // Only the user column (150) and the message column (200) set a Width.
                    __builder3.AddComponentParameter(42, "Width", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<int>(150));
                    __builder3.CloseComponent();
                    __builder3.AddMarkupContent(43, "\r\n                    ");
                    __builder3.OpenComponent<MyColumn>(44);
                    __builder3.AddComponentParameter(45, "PropertyName", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<string>("EntityName"));
                    __builder3.AddComponentParameter(46, "Caption", "Entita");
                    __builder3.CloseComponent();
                    __builder3.AddMarkupContent(47, "\r\n                    ");
                    __builder3.OpenComponent<MyColumn>(48);
                    __builder3.AddComponentParameter(49, "PropertyName", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<string>("StndEventName"));
                    __builder3.AddComponentParameter(50, "Caption", "Akce");
                    __builder3.CloseComponent();
                    __builder3.AddMarkupContent(51, "\r\n                    ");
                    __builder3.OpenComponent<MyColumn>(52);
                    __builder3.AddComponentParameter(53, "PropertyName", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<string>("LogMessage"));
                    __builder3.AddComponentParameter(54, "Caption", "Detail");
                    __builder3.AddComponentParameter(55, "Width", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<int>(200));
                    __builder3.CloseComponent();
                }
                ));
                __builder2.CloseComponent();
                __builder2.CloseElement();
            }
            ));
            __builder.CloseComponent();
        }

        /// <summary>
        /// Seeds a two-day window centred on now. If the page opens at 10:00, FromDate is 10:00 the
        /// previous day and ToDate is 10:00 the next day, both with the local offset.
        /// </summary>
        protected void OnInit(BraviVan.Models.MyScreenData screen)
        {
            logParam.AddValue("FromDate", DateTimeOffset.Now.AddDays(-1));
            logParam.AddValue("ToDate", DateTimeOffset.Now.AddDays(1));
        }

        /// <summary>
        /// Grid load callback: the grid fetches the rows itself, and this method only fixes their
        /// type as EntityLog.
        /// </summary>
        public async Task LoadLogs(MyGrid Grid)
        {
            await Grid.GetData<EntityLog>();
        }
    }
}
