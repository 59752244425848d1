/*
 * Renders one red span holding the cascaded Screen's Locate text for the key PristupOdepren; the
 * component takes no parameters of its own.
 */
using BraviVan.Models;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Rendering;

namespace BraviVan.Components
{
    public  class MyAccessDenied:ComponentBase
    {

        [CascadingParameter(Name = "Screen")]
        private MyScreenData? Screen { get; set; }

        protected override void BuildRenderTree(RenderTreeBuilder __builder)
        {

            __builder.OpenElement(0, "span");
            __builder.AddAttribute(1,"style", "color:red;"); 
            __builder.AddContent(2,Screen.Locate("PristupOdepren"));
            __builder.CloseElement();
        }
    }
}
