/*
 * Wraps a JavaScript rich-text editor in a div whose id is a per-instance GUID, bound two ways
 * through HtmlValue and HtmlValueChanged. After the first render it calls the script's init with
 * the id, the starting HTML and a reference to this component. The script then calls
 * PellEditorValueChanged when the text is edited.
 */
using Microsoft.AspNetCore.Components;
using Microsoft.JSInterop;
using System;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Threading.Tasks;

namespace BraviVan.Components
{
    public class MyTextEditor : ComponentBase, IDisposable
    {

        private string Id = Guid.NewGuid().ToString();

        /// <summary>
        /// Created in the first OnAfterRenderAsync and released in Dispose, so the script's handle
        /// to this component is freed when the component goes away.
        /// </summary>
        private DotNetObjectReference<MyTextEditor> _objRef;

        protected override void BuildRenderTree(Microsoft.AspNetCore.Components.Rendering.RenderTreeBuilder __builder)
        {
            __builder.OpenElement(0, "div");
            __builder.AddAttribute(1, "id", Id);
            __builder.CloseElement();
        }

        [CascadingParameter(Name = "Screen")]
        public Models.MyScreenData Screen { get; set; }


        [Parameter]
        public string HtmlValue { get; set; }

        [Parameter]
        public EventCallback<string> HtmlValueChanged { get; set; }

        protected override async Task OnAfterRenderAsync(bool firstRender)
        {
            if (firstRender)
            {
                await Screen.Jsh.JSRuntime.InvokeAsync<object>("pelleditor.init",
                    Id, HtmlValue, _objRef = DotNetObjectReference.Create(this));
            }
        }

        public void Dispose()
        {
            _objRef?.Dispose();
            _objRef = null;
        }

        /// <summary>
        /// Called from JavaScript on each edit; it reports the value to the parent at once.
        /// </summary>
        [JSInvokable]
        public async Task PellEditorValueChanged(string html)
        {
            HtmlValue = html;
            // Keeping m_HtmlValue in step means that when the parent re-renders with this same
            // value, OnParametersSet does not treat it as a new change.
            m_HtmlValue = html;
            await HtmlValueChanged.InvokeAsync(html);
        }

        private string m_HtmlValue;

        protected override void OnParametersSet()
        {
            base.OnParametersSet();

            // Only a value from the parent that differs from the last one seen is passed on
            // through HtmlValueChanged.
            if (m_HtmlValue != HtmlValue)
            {
                m_HtmlValue = HtmlValue;

                HtmlValueChanged.InvokeAsync(m_HtmlValue);
            }
        }
    }
}
