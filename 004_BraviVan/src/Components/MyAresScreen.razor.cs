/*
 * Shows a modal search dialog over ARES records in one of two modes, chosen when the dialog is
 * shown. OnShown copies the caller's arguments into IsResidence and into Params, and the same
 * Params instance is handed to both the filter and the grid. The grid fetches AresBlazor rows
 * through LoadData. Picking a row calls SelectedChanged, which stores selectedItem and so enables
 * OK. OK closes the dialog through the cascaded Screen with the picked row as its single result,
 * and the skip button closes it with no result. Errors in OnShown and OK go to Screen.ShowError
 * rather than being rethrown.
 */
using PridaTra;
using Microsoft.AspNetCore.Components;

namespace BraviVan.Components
{
    public class MyAresScreen: ComponentBase
    {
        /// <summary>
        /// Query parameters given to the filter and the grid in both modes; OnShown writes the
        /// "ComboSummary" and "Residence" keys into this object.
        /// </summary>
        ParamsHelper Params= ParamsHelper.CreateQueryParams();

        /// <summary>
        /// Row picked in the grid; stays null until SelectedChanged runs, and is read by OK and by
        /// okadisabled.
        /// </summary>
        private AresBlazor? selectedItem = null;

        /// <summary>
        /// True while no row is picked: it disables the OK button and, outside residence mode, is
        /// the condition for showing the skip button.
        /// </summary>
        bool okadisabled => selectedItem == null;

        /// <summary>
        /// Supplied by an ancestor through the cascading value named "Screen"; OK, OnShown and the
        /// skip button all use it to close the dialog or report errors, so it must be present.
        /// </summary>
        [CascadingParameter(Name = "Screen")]
        public BraviVan.Models.MyScreenData Screen { get; set; }

		/// <summary>
		/// Renders a MyScreenDialog with this component as DialogScreen, OnShown as its shown
		/// callback, a fixed title and small height and width. The integers passed to each builder
		/// call are Blazor sequence numbers used for diffing: each must stay unique and constant
		/// for its position, so added calls need fresh numbers rather than a renumbering.
		/// </summary>
		protected override void BuildRenderTree(Microsoft.AspNetCore.Components.Rendering.RenderTreeBuilder __builder)
        {
            __builder.OpenComponent<MyScreenDialog>(0);
            __builder.AddComponentParameter(1, "DialogScreen", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<object>(this));
            __builder.AddComponentParameter(2, "OnShown", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<Microsoft.AspNetCore.Components.EventCallback<object[]>>(Microsoft.AspNetCore.Components.EventCallback.Factory.Create<object[]>(this, OnShown)));
            __builder.AddComponentParameter(3, "DialogTitle", "Vyhledat v ARES");
            __builder.AddComponentParameter(4, "Height", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<MyDialog.HeightType>(MyDialog.HeightType.small));
            __builder.AddComponentParameter(5, "Width", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<MyDialog.WidthType>(MyDialog.WidthType.small));
            // Dialog body, rebuilt on each render so it always follows the current IsResidence.
            __builder.AddAttribute(6, "DialogContent", (Microsoft.AspNetCore.Components.RenderFragment<BraviVan.Models.MyScreenData>)((screen) => (__builder2) =>
            {
                __builder2.OpenElement(7, "div");
                __builder2.AddAttribute(8, "style", "height:50vh;");
                // The two branches use separate sequence ranges (9–31 and 32–70), so a change of
                // mode makes Blazor replace the filter and grid rather than patch them in place.
                if (IsResidence)
                {
                    // Residence mode: one textbox filter bound to the "ComboSummary" key of
                    // Params.
                    __builder2.OpenComponent<MyFilter>(9);
                    __builder2.AddComponentParameter(10, "Params", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<ParamsHelper>(Params));
                    __builder2.AddAttribute(11, "Items", (Microsoft.AspNetCore.Components.RenderFragment)((__builder3) =>
                    {
                        __builder3.OpenComponent<MyFilterItem>(12);
                        __builder3.AddComponentParameter(13, "ControlType", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<MyFilter.Control>(MyFilter.Control.textbox));
                        __builder3.AddComponentParameter(14, "ParamName", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<string>("ComboSummary"));
                        __builder3.AddComponentParameter(15, "Caption", "Zadejte ulici, obec...");
                        __builder3.AddComponentParameter(16, "Width", "248px");
                        __builder3.CloseComponent();
                    }));
                    __builder2.CloseComponent();
                    __builder2.AddMarkupContent(17, "\r\n                ");
                    // List-style grid that loads rows through LoadData and reports the picked row
                    // to SelectedChanged; removal is switched off.
                    __builder2.OpenComponent<MyGrid>(18);
                    __builder2.AddComponentParameter(19, "Params", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<ParamsHelper>(Params));
                    __builder2.AddComponentParameter(20, "LoadData", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<Microsoft.AspNetCore.Components.EventCallback<MyGrid>>(EventCallback.Factory.Create<MyGrid>(this, LoadData)));
                    __builder2.AddComponentParameter(21, "ShowRemove", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<bool>(false));
                    __builder2.AddComponentParameter(22, "SelectedItemChange", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<Microsoft.AspNetCore.Components.EventCallback<object>>(EventCallback.Factory.Create<object>(this, SelectedChanged)));
                    __builder2.AddComponentParameter(23, "TypeOfGrid", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<MyGrid.GridType>(MyGrid.GridType.list));
                    __builder2.AddAttribute(24, "Columns", (Microsoft.AspNetCore.Components.RenderFragment)((__builder3) =>
                    {
                        __builder3.OpenComponent<MyColumn>(25);
                        __builder3.AddAttribute(26, "Content", (Microsoft.AspNetCore.Components.RenderFragment<object>)((item) => (__builder4) =>
                        {
                            // Rows come from GetData<AresBlazor>, so the cast holds; any other row
                            // type would throw InvalidCastException while rendering.
                            var agg = (AresBlazor)item;
                            __builder4.OpenElement(27, "div");
                            __builder4.AddAttribute(28, "class", "d-flex flex-row");
                            __builder4.OpenElement(29, "span");
                            __builder4.AddAttribute(30, "style", "font-size:smaller;");
                            // In residence mode each row shows only its Summary text.
                            __builder4.AddContent(31, agg.Summary);
                            __builder4.CloseElement();
                            __builder4.CloseElement();
                        }
                        ));
                        __builder3.CloseComponent();
                    }
                    ));
                    __builder2.CloseComponent();
                }
                else
                {
                    // Default mode: the same ComboSummary textbox over the same Params, wider and
                    // with its own caption.
                    __builder2.OpenComponent<MyFilter>(32);
                    __builder2.AddComponentParameter(33, "Params", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<ParamsHelper>(Params));
                    __builder2.AddAttribute(34, "Items", (Microsoft.AspNetCore.Components.RenderFragment)((__builder3) =>
                    {
                        __builder3.OpenComponent<MyFilterItem>(35);
                        __builder3.AddComponentParameter(36, "ControlType", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<MyFilter.Control>(MyFilter.Control.textbox));
                        __builder3.AddComponentParameter(37, "ParamName", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<string>("ComboSummary"));
                        __builder3.AddComponentParameter(38, "Caption", "Zadejte IČO nebo část názvu");
                        __builder3.AddComponentParameter(39, "Width", "300px");
                        __builder3.CloseComponent();
                    }));
                    __builder2.CloseComponent();
                    __builder2.AddMarkupContent(40, "\r\n                ");
                    __builder2.OpenComponent<MyGrid>(41);
                    __builder2.AddComponentParameter(42, "Params", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<ParamsHelper>(Params));
                    __builder2.AddComponentParameter(43, "LoadData", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<Microsoft.AspNetCore.Components.EventCallback<MyGrid>>(EventCallback.Factory.Create<MyGrid>(this, LoadData)));
                    __builder2.AddComponentParameter(44, "ShowRemove", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<bool>(false));
                    __builder2.AddComponentParameter(45, "SelectedItemChange", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<Microsoft.AspNetCore.Components.EventCallback<object>>(EventCallback.Factory.Create<object>(this, SelectedChanged)));
                    __builder2.AddComponentParameter(46, "TypeOfGrid", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<MyGrid.GridType>(MyGrid.GridType.list));
                    __builder2.AddAttribute(47, "Columns", (Microsoft.AspNetCore.Components.RenderFragment)((__builder3) =>
                    {
                        __builder3.OpenComponent<MyColumn>(48);
                        __builder3.AddAttribute(49, "Content", (Microsoft.AspNetCore.Components.RenderFragment<object>)((item) => (__builder4) =>
                        {
                            var agg = (AresBlazor)item;
                            __builder4.OpenElement(50, "div");
                            __builder4.AddAttribute(51, "class", "d-flex flex-row");
                            __builder4.OpenElement(52, "span");
                            __builder4.AddAttribute(53, "style", "font-weight:bold");
                            // Each row has three lines: Nazev in bold, then ICO and DIC in smaller
                            // text, then Summary.
                            __builder4.AddContent(54, agg.Nazev);
                            __builder4.CloseElement();
                            __builder4.CloseElement();
                            __builder4.AddMarkupContent(55, "\r\n                                    ");
                            __builder4.OpenElement(56, "div");
                            __builder4.AddAttribute(57, "class", "d-flex flex-row");
                            __builder4.AddAttribute(58, "style", "font-size:smaller;");
                            __builder4.OpenElement(59, "span");
                            __builder4.AddContent(60, agg.ICO);
                            __builder4.CloseElement();
                            __builder4.AddMarkupContent(61, "\r\n                                        ");
                            __builder4.OpenElement(62, "span");
                            __builder4.AddAttribute(63, "class", "ms-1");
                            __builder4.AddContent(64, agg.DIC);
                            __builder4.CloseElement();
                            // The DPH badge is static markup added only when JePlatceDPH is true;
                            // without it the second line ends after DIC.
                            if (agg.JePlatceDPH)
                            {
                                __builder4.AddMarkupContent(65, "<span style=\"font-weight: bold;background-color: lightsteelblue;color: white;\r\n                                                         padding-left: 2px;padding-right: 2px;padding-top: 1px;margin-bottom: 1px;font-size: smaller;\" class=\"ms-1\">DPH</span>");
                            }
                            __builder4.CloseElement();
                            __builder4.AddMarkupContent(66, "\r\n                                    ");
                            __builder4.OpenElement(67, "div");
                            __builder4.AddAttribute(68, "class", "d-flex flex-row");
                            __builder4.OpenElement(69, "span");
                            __builder4.AddContent(70, agg.Summary);
                            __builder4.CloseElement();
                            __builder4.CloseElement();
                        }
                        ));
                        __builder3.CloseComponent();
                    }
                    ));
                    __builder2.CloseComponent();
                }
                __builder2.CloseElement();
            }
            ));
            // Buttons are rebuilt on every render, so they follow okadisabled as soon as a
            // SelectedChanged call re-renders the component.
            __builder.AddAttribute(71, "DialogButtons", (Microsoft.AspNetCore.Components.RenderFragment<BraviVan.Models.MyScreenData>)((context) => (__builder2) =>
            {
                // Skip appears only in default mode and only while nothing is picked; once a row
                // is selected it disappears and OK becomes usable. It closes with DiagResult.none
                // and no result array.
                if (!IsResidence && okadisabled)
                {
                    __builder2.OpenComponent<MyButton>(72);
                    __builder2.AddComponentParameter(73, "Image", "share");
                    __builder2.AddComponentParameter(74, "OnClickButton", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<Microsoft.AspNetCore.Components.EventCallback>(EventCallback.Factory.Create(this, ()=> { Screen.CloseDialog(this, MyScreenDialog.DiagResult.none); })));
                    __builder2.AddComponentParameter(75, "Title", "Přeskočit");
                    __builder2.CloseComponent();
                }
                // OK is always rendered but disabled until a row is picked; its handler also
                // checks selectedItem itself.
                __builder2.OpenComponent<MyButton>(76);
                __builder2.AddComponentParameter(77, "Image", "check");
                __builder2.AddComponentParameter(78, "OnClickButton", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<Microsoft.AspNetCore.Components.EventCallback>(EventCallback.Factory.Create(this,()=> { OK(); })));
                __builder2.AddComponentParameter(79, "Title", "OK");
                __builder2.AddComponentParameter(80, "IsDisabled", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<bool>(okadisabled));
                __builder2.CloseComponent();
            }
            ));
            __builder.CloseComponent();
        }

        /// <summary>
        /// Set by OnShown; it starts as false, so any render before OnShown uses the default mode.
        /// </summary>
        bool IsResidence { get; set; }
        /// <summary>
        /// Reads up to two arguments. Element 0 becomes the "ComboSummary" search text, and element
        /// 1, a bool, selects residence mode and is also stored as "Residence". Because the
        /// callback has this component as its receiver, Blazor re-renders it afterwards, so the new
        /// mode shows. For example, new object[] { "Main", true } gives a residence search
        /// prefilled with "Main", and new object[] { "Main" } gives the default mode.
        /// </summary>
        public void OnShown(object[] paramArray)
        {
            try
            {
                // Both branches write the key, so a null first element is stored as null rather
                // than left out. An empty array throws here and is reported through
                // Screen.ShowError, leaving IsResidence unchanged.
                if (paramArray[0] != null)
                {
                    Params.AddValue( "ComboSummary", paramArray[0]);
                }
                else
                {
                    Params.AddValue( "ComboSummary", null);
                }
                // A missing second element means default mode, and "Residence" is still written as
                // false.
                if (paramArray.Length > 1)
                {
                    // Unboxing throws if element 1 is null or not a bool. The catch then reports
                    // it, IsResidence keeps its previous value, and "Residence" is not written.
                    IsResidence = (bool)paramArray[1];
                    Params.AddValue("Residence", IsResidence);
                }
                else
                {
                    IsResidence = false;
                    Params.AddValue( "Residence", false);
                }
            }
            catch (Exception ex)
            {
                Screen.ShowError(ex);
            }
        }

        /// <summary>
        /// Grid load callback: the grid fetches the rows itself, and this method only fixes their
        /// type as AresBlazor.
        /// </summary>
        public async Task LoadData(MyGrid Grid)
        {
            await Grid.GetData<AresBlazor>();
        }

        /// <summary>
        /// The cast throws for a non-AresBlazor item, while a null item casts to null and disables
        /// OK again. As an EventCallback with this component as receiver, each call is followed by
        /// a re-render that updates okadisabled and the buttons.
        /// </summary>
        public void SelectedChanged(object item)
        {
            selectedItem = (AresBlazor)item;
        }

        /// <summary>
        /// Closes with DiagResult.ok and a one-element array holding the picked AresBlazor row. The
        /// null check backs up the button's disabled state: a call with nothing picked shows a
        /// message through Screen.ShowError instead of closing without a row.
        /// </summary>
        public void OK()
        {
            try
            {
                if (selectedItem == null)
                    throw new Exception("Vyberte prosím adresu adresa");

                Screen.CloseDialog(this, MyScreenDialog.DiagResult.ok, new object[1] { selectedItem });
            }
            catch (Exception ex)
            {
                Screen.ShowError(ex);
            }
        }
    }
}
