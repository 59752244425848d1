/*
 * Gates a content fragment on a data object. Content renders only when Value is set and its IsNew
 * is false; otherwise a padded div shows the Screen's Locate text for the key SaveFirstMessage.
 */
using PridaTra;
using BraviVan.Models;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Rendering;

namespace BraviVan.Components
{
    public  class HideWhenIsNew:ComponentBase
    {
        [CascadingParameter(Name = "Screen")] public MyScreenData? Screen { get; set; }

        [Parameter] public RenderFragment Content { get; set; }
        /// <summary>
        /// Pokud je property._IsNew == true, nezobrazi content, ale zobrazi info pro savenuti
        /// </summary>
        [Parameter] public ApiDataBase Value { get; set; }



        protected override void BuildRenderTree(RenderTreeBuilder __builder)
        {
            // A null Value also takes the else branch, so an unassigned object shows the message
            // instead of the content.
            if (Value != null && Value.IsNew==false)
            {
                __builder.AddContent(0, Content);
            }
            else
            {
                __builder.OpenElement(1, "div");
                __builder.AddAttribute(2, "class", "d-flex mx-5 mt-5");
                __builder.AddContent(3, Screen.Locate("SaveFirstMessage"));
                __builder.CloseElement();
            }
        }
    }
}
