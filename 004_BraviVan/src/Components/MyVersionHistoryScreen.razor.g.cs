namespace BraviVan.Components
{
    public partial class MyVersionHistoryScreen
    {
        protected override void BuildRenderTree(Microsoft.AspNetCore.Components.Rendering.RenderTreeBuilder __builder)
        {
            __builder.OpenComponent<BraviVan.Components.MyScreenDialog>(0);
            __builder.AddComponentParameter(1, "DialogScreen", this);
            __builder.AddComponentParameter(2, "OnShown", Microsoft.AspNetCore.Components.EventCallback.Factory.Create<object[]>(this, OnShown));
            __builder.AddComponentParameter(3, "Width", MyDialog.WidthType.extraLarge);
            __builder.AddAttribute(4, "DialogContent", (Microsoft.AspNetCore.Components.RenderFragment<BraviVan.Models.MyScreenData>)((screen) => (__builder2) => {
                __builder2.OpenComponent<BraviVan.Components.MyFilter>(5);
                __builder2.AddComponentParameter(6, "Params", Verze);
                __builder2.AddAttribute(7, "Items", (Microsoft.AspNetCore.Components.RenderFragment)((__builder3) => {
                    __builder3.OpenComponent<BraviVan.Components.MyFilterItem>(8);
                    __builder3.AddComponentParameter(9, "ControlType", MyFilter.Control.search);
                    __builder3.CloseComponent();
                }
                ));
                __builder2.CloseComponent();
                __builder2.AddMarkupContent(10, "\r\n        ");
                __builder2.OpenComponent<BraviVan.Components.MyGrid>(11);
                __builder2.AddComponentParameter(12, "Params", Verze);
                __builder2.AddComponentParameter(13, "LoadData", Microsoft.AspNetCore.Components.EventCallback.Factory.Create<MyGrid>(this, LoadData));
                __builder2.AddComponentParameter(14, "ShowRemove", false);
                __builder2.AddComponentParameter(15, "TypeOfGrid", MyGrid.GridType.list);
                __builder2.AddComponentParameter(16, "OnRowRender", Microsoft.AspNetCore.Components.EventCallback.Factory.Create<BraviVan.Models.MyGridRowRender>(this, RowRender));
                __builder2.AddComponentParameter(17, "OnItemTap", Microsoft.AspNetCore.Components.EventCallback.Factory.Create<object>(this, OnTap));
                __builder2.AddAttribute(18, "Columns", (Microsoft.AspNetCore.Components.RenderFragment)((__builder3) => {
                    __builder3.OpenComponent<BraviVan.Components.MyColumn>(19);
                    __builder3.AddAttribute(20, "Content", (Microsoft.AspNetCore.Components.RenderFragment<System.Object>)((item) => (__builder4) => {
                        var dataLine = (PridaTra.ApiVerzeAplikace)item;
                        __builder4.OpenElement(21, "div");
                        __builder4.AddAttribute(22, "class", "d-flex flex-row");
                        __builder4.OpenComponent<BraviVan.Components.MyTextbox>(23);
                        __builder4.AddComponentParameter(24, "Entity", dataLine);
                        __builder4.AddComponentParameter(25, "PropertyName", "PubDate");
                        __builder4.AddComponentParameter(26, "DateFormat", BraviVan.Models.MyDataFormating.DateTimeForm.onlydate);
                        __builder4.CloseComponent();
                        __builder4.AddMarkupContent(27, "\r\n                                ");
                        __builder4.OpenComponent<BraviVan.Components.MyTextbox>(28);
                        __builder4.AddComponentParameter(29, "Entity", dataLine);
                        __builder4.AddComponentParameter(30, "PropertyName", "Title");
                        __builder4.CloseComponent();
                        __builder4.AddMarkupContent(31, "\r\n                                <div class=\"ms-auto\"></div>\r\n                                ");
                        __builder4.OpenComponent<BraviVan.Components.MyTextbox>(32);
                        __builder4.AddComponentParameter(33, "Entity", dataLine);
                        __builder4.AddComponentParameter(34, "PropertyName", "Version");
                        __builder4.CloseComponent();
                        __builder4.CloseElement();
                        __builder4.OpenElement(35, "div");
                        __builder4.AddAttribute(36, "class", "row");
                        __builder4.AddAttribute(37, "style", "font-size:0.85rem;opacity:70%;");
                        __builder4.OpenComponent<BraviVan.Components.ComponentFromString>(38);
                        __builder4.AddComponentParameter(39, "ContentString", dataLine.Description);
                        __builder4.CloseComponent();
                        __builder4.CloseElement();
                    }
                    ));
                    __builder3.CloseComponent();
                }
                ));
                __builder2.CloseComponent();
            }
            ));
            __builder.AddAttribute(40, "DialogButtons", (Microsoft.AspNetCore.Components.RenderFragment<BraviVan.Models.MyScreenData>)((context) => (__builder2) => {
            }
            ));
            __builder.CloseComponent();
        }
    }
}
