/*
 * Error boundary that records each exception it catches. When no custom ErrorContent is given, it
 * lists every recorded exception's message and stack trace above a Reload button. OnErrorAsync
 * hands the exception to MyAppData's Localizator under the key errboud, adds it to the list, then
 * defers to the base ErrorBoundary handling. Recover empties the list before the base resets the
 * boundary.
 */
using BraviVan.Models;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Rendering;
using Microsoft.AspNetCore.Components.Web;
using System;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace BraviVan.Components
{
    public  class MyErrorBoudnary:ErrorBoundary
    {
        /// <summary>
        /// Holds every exception since the last Recover, so the fallback view can show more than
        /// CurrentException alone.
        /// </summary>
        List<Exception> receivedExceptions = new List<Exception>();
        protected override void BuildRenderTree(RenderTreeBuilder __builder)
        {
            if (CurrentException == null)
            {
                __builder.AddContent(0, ChildContent);
            }

            else
            {

                // A supplied ErrorContent replaces the built-in view and receives only
                // CurrentException, not the recorded list.
                if (ErrorContent != null)
                {
                    __builder.AddContent(1, ErrorContent(CurrentException));
                }
                else
                {
                    __builder.OpenElement(2, "div");
                    __builder.AddAttribute(3, "style", "max-width:600px;padding:20px;");
                    __builder.AddMarkupContent(4, "<h4>Something went wrong</h4>\r\n        <div style=\"height:2vh;\"></div>");
                    foreach (var item in receivedExceptions)
                    {
                        __builder.OpenElement(5, "h6");
                        __builder.AddAttribute(6, "class", "text-danger");
                        __builder.AddContent(7, "Errror: ");
                        __builder.AddContent(8, item.Message);
                        __builder.CloseElement();
                        __builder.AddMarkupContent(9, "\r\n            ");
                        __builder.OpenElement(10, "span");
                        __builder.AddContent(11, "Stack: ");
                        __builder.AddContent(12, item.StackTrace);
                        __builder.CloseElement();
                    }
                    __builder.AddMarkupContent(13, "<div style=\"height:2vh;\"></div>\r\n        ");
                    __builder.OpenElement(14, "button");
                    __builder.AddAttribute(15, "type", "button");
                    __builder.AddAttribute(16, "class", "btn btn-light mx-3");
                    // The button binds this class's Recover, so the list is cleared together with
                    // the boundary state.
                    __builder.AddAttribute(17,"onclick", EventCallback.Factory.Create(this, Recover));
                    __builder.AddMarkupContent(18, "\r\n            Reload\r\n        ");
                    __builder.CloseElement();
                    __builder.CloseElement();
                }
            }
        }

        protected override Task OnErrorAsync(Exception exception)
        {
            MyAppData.Instance.Localizator.AddException("errboud", exception);
            receivedExceptions.Add(exception);

            return base.OnErrorAsync(exception);
        }
        /// <summary>
        /// Clearing the list first means the view after the next failure starts with only new
        /// exceptions.
        /// </summary>
        public  void Recover()
        {
            receivedExceptions.Clear();

            base.Recover();
        }

    }
}
