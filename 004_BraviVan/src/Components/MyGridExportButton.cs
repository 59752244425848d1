/*
 * Draws a 15-pixel export icon whose title is the Locate text for Exportovat. Only when CanExport
 * is true does the image get a pointer cursor on hover and an onclick bound to ExportTap.
 * Otherwise it renders at 40% opacity with no click handler.
 */
using BraviVan.Models;
using Microsoft.AspNetCore.Components;

namespace BraviVan.Components
{
    public  class MyGridExportButton:ComponentBase
    {
        [CascadingParameter(Name = "Screen")] public MyScreenData? Screen { get; set; }


        [Parameter] public EventCallback ExportTap { get; set; }
        /// <summary>
        /// Zda je export povolen
        /// </summary>
        [Parameter] public bool? CanExport { get; set; }

        protected override void BuildRenderTree(Microsoft.AspNetCore.Components.Rendering.RenderTreeBuilder __builder)
        {
            // CanExport is nullable; null counts like false and gives the faded, inert icon.
            if (CanExport == true)
            {
                __builder.OpenElement(0, "img");
                __builder.AddAttribute(1, "src", "_content/BraviVan/content/excelfile1.png");
                __builder.AddAttribute(2, "height", "15");
                __builder.AddAttribute(3, "width", "15");
                __builder.AddAttribute(4, "title", Screen.Locate("Exportovat"));
                __builder.AddAttribute(5, "onmouseover", "this.style.cursor = 'pointer';");
                __builder.AddAttribute(6, "style", "padding-right:2px;margin-bottom:3px;");
                // The parent's EventCallback is passed straight through, so a click runs the
                // parent's handler and re-renders the parent as its receiver.
                __builder.AddAttribute(7,"onclick", ExportTap);
                __builder.CloseElement();
            }
            else
            {
                __builder.OpenElement(8, "img");
                __builder.AddAttribute(9, "src", "_content/BraviVan/content/excelfile1.png");
                __builder.AddAttribute(10, "height", "15");
                __builder.AddAttribute(11, "width", "15");
                __builder.AddAttribute(12, "title", Screen.Locate("Exportovat"));
                __builder.AddAttribute(13, "style", "padding-right:2px;margin-bottom:3px;opacity:40%;");
                __builder.CloseElement();
            }

        }
    }
}
