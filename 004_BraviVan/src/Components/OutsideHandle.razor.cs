/*
 * Wraps child content in a div with a GUID id and registers that id with the script function
 * outsideClickHandler.addEvent. The registration passes a DotNetObjectReference, so script can
 * call InvokeClickOutside, which runs the OnClickOutside action if one is set. Dispose releases
 * the reference, after which script can no longer reach this instance.
 */
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Rendering;
using Microsoft.JSInterop;
using System;
using System.Threading.Tasks;

namespace BraviVan.Components
{
    public class OutsideHandleContainer :ComponentBase, IDisposable
    {

        [Inject] private IJSRuntime JSRuntime { get; set; }

        private string Id { get; set; } = Guid.NewGuid().ToString();

        private DotNetObjectReference<OutsideHandleContainer> _objRef;


        [Parameter]
        public Action OnClickOutside { get; set; } // Callback for click outside

        [Parameter]
        public RenderFragment ChildContent { get; set; } // This allows wrapping any child content

        protected override async Task OnInitializedAsync()
        {
            // Call JavaScript function to set up the event listener
            _objRef = DotNetObjectReference.Create(this);
            // The same Id is rendered on the wrapping div, so the script can locate the element it
            // watches.
            await JSRuntime.InvokeAsync<object>("outsideClickHandler.addEvent", Id, _objRef);
        }

        public void Dispose()
        {
            _objRef?.Dispose();
            _objRef = null;
        }

        [JSInvokable]
        public void InvokeClickOutside()
        {
            // Does nothing when no callback was supplied.
            OnClickOutside?.Invoke();
        }

        protected override void BuildRenderTree(RenderTreeBuilder builder)
        {
            builder.OpenElement(0, "div");
            builder.AddAttribute(1, "id", Id);
            builder.AddContent(2, ChildContent);
            builder.CloseElement();
        }

    }

}
