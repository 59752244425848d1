/*
 * Shows an XML string through a JavaScript renderer inside a scrollable div of the given Height. A
 * change of XMLValue starts a two-render cycle. The first render leaves out the inner target div;
 * the next one brings it back. Only then is the script called with the div's id and the XML.
 */
using PridaTra;
using Microsoft.AspNetCore.Components;
using Microsoft.JSInterop;
using System;

namespace BraviVan.Components
{
    public class MyXMLDisplay : ComponentBase
    {
        private string Id = Guid.NewGuid().ToString();

        protected override void BuildRenderTree(Microsoft.AspNetCore.Components.Rendering.RenderTreeBuilder __builder)
        {
            __builder.OpenElement(0, "div");
            __builder.AddAttribute(1, "style", "height: " + Height + ";font-size: smaller;overflow-x: hidden;");

            if (!_xml.IsNullString() && !clear)
            {
                __builder.OpenElement(2, "div");
                __builder.AddAttribute(3, "id", Id);
                __builder.CloseElement();
            }

            __builder.CloseElement();
        }

        [CascadingParameter(Name = "Screen")] 
        public Models.MyScreenData Screen { get; set; }

        [Parameter]
        public string Height { get; set; } = "40vh";

        [Parameter]
        public string XMLValue { get; set; }

        private string _xml;
        private bool xmlinit = false;
        /// <summary>
        /// True from a new XMLValue until the next after-render pass. While it is true the target
        /// div is not rendered, so the script's earlier output is removed from the page.
        /// </summary>
        private bool clear = false;

        protected override void OnParametersSet()
        {
            if (XMLValue != _xml)
            {
                _xml = XMLValue;
                // Both flags are set so that OnAfterRenderAsync first clears the old view and then
                // sets up the new one.
                xmlinit = true;
                clear = true;
            }
        }

        protected override async System.Threading.Tasks.Task OnAfterRenderAsync(bool firstRender)
        {
            if (xmlinit)
            {
                if (clear)
                {
                    clear = false;
                    // This re-render puts the target div back, and its after-render pass then
                    // reaches the else branch.
                    StateHasChanged();
                }
                else
                {
                    xmlinit = false;
                    if (!_xml.IsNullString())
                    {
                        // The script is called after a 100 ms wait. A failure is shown through
                        // Screen rather than thrown out of the render cycle.
                        await System.Threading.Tasks.Task.Delay(100);

                        try
                        {
                            await Screen.Jsh.JSRuntime.InvokeAsync<object>("xmldispl.init",
                                Id, _xml);

                        }
                        catch (Exception exc)
                        {
                            Screen.ShowError(exc, false);
                        }
                    }
                }
            }
        }
    }
}
