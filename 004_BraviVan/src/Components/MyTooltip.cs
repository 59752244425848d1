/*
 * Wraps Content in a div that tracks mouse hover in the Shown field. While hovered, it draws a
 * small fixed-position box with the Locate text of Tooltip, offset upward by MarginTop. When
 * Disabled is true only the content renders, with no hover handling.
 */
using Microsoft.AspNetCore.Components;
using BraviVan.Models;
using Microsoft.AspNetCore.Components.Routing;
using Microsoft.AspNetCore.Components.Rendering;

namespace BraviVan.Components
{
    public class MyTooltip:ComponentBase
    {
        [CascadingParameter(Name = "Screen")] public MyScreenData? Screen { get; set; }
        [Parameter] public RenderFragment<MyScreenData>? Content { get; set; }
        [Parameter] public string? Tooltip { get; set; }
        [Parameter] public string MarginTop { get; set; } = "-30px";

        [Parameter] public bool Disabled { get; set; }


        bool Shown;
        protected override void BuildRenderTree(RenderTreeBuilder __builder)
        {
          
            if (Disabled == false)
            {
                if (Content != null)
                {
                    __builder.OpenElement(0, "div");
                    // Each handler sets Shown and calls StateHasChanged, so the box appears or
                    // disappears on the next render.
                    __builder.AddAttribute(1, "onmouseover", EventCallback.Factory.Create(this, () => { Shown = true; this.StateHasChanged(); })); ;
                    __builder.AddAttribute(2, "onmouseout", EventCallback.Factory.Create(this, () => { Shown = false; this.StateHasChanged(); })); ;
                    __builder.AddContent(3, Content(Screen));
                    __builder.CloseElement();
                }
                // Shown is checked even when Content is null, but without the content div no
                // handler can set it.
                if (Shown == true)
                {
                    __builder.OpenElement(4, "span");
                    // The box uses position fixed with z-index 1061, and MarginTop defaults to
                    // -30px.
                    __builder.AddAttribute(5, "style", "background-color:whitesmoke;border:solid;border-width:thin;padding:5px;margin-top:" + MarginTop + ";font-size:x-small;z-index:1061;position: fixed;");
                    __builder.AddContent(6, Screen.Locate(Tooltip));
                    __builder.CloseElement();
                }
            }
            else
            {
                __builder.AddContent(7, Content(Screen));
            }
        }
    }
}
