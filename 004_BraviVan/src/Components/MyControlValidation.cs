/*
 * Renders a list of validation messages. Errors passes through BlazorFunctions.GetErrors, and each
 * resulting key becomes a list item: yellowish when its flag is true, red when false. After the
 * list is built, the optional MyControl is told that validation has been shown.
 */
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Rendering;
using BraviVan.Models;

namespace BraviVan.Components
{
    /// <summary>
    /// Komponenta pro zobrezení erros z MyControla
    /// </summary>
    public class MyControlValidation : ComponentBase
    {
        /// <summary>
        /// Errors z MyControla
        /// </summary>
        [Parameter] public string[]? Errors { get; set; }
        [Parameter] public MyControl? Mc { get; set; }

        protected override void BuildRenderTree(RenderTreeBuilder __builder)
        {
            // When Errors is null nothing renders and Mc is not notified.
            if (Errors != null)
            {
                __builder.OpenElement(0, "ul");
                __builder.AddAttribute(1, "style", "margin-bottom:0px; margin-top:5px;font-size:smaller;");
                foreach (var item in BlazorFunctions.GetErrors(Errors))
                {
                    // item.Value picks the colour; item.Key is the text shown.
                    if (item.Value)
                    {
                        __builder.OpenElement(2, "li");
                        __builder.AddAttribute(3, "style", "color:#b3b300;");
                        __builder.AddContent(4, item.Key);
                        __builder.CloseElement();
                    }
                    else
                    {
                        __builder.OpenElement(5, "li");
                        __builder.AddAttribute(6, "style", "color:red;");
                        __builder.AddContent(7, item.Key);
                        __builder.CloseElement();
                    }
                }
        
                __builder.CloseElement();
                // ConfirmValidationShown runs on every render that has errors, re-renders
                // included.
                if (Mc != null)
                {
                    Mc.ConfirmValidationShown();
                }

            }
        }
    }
}
