using Microsoft.JSInterop;

namespace BraviVan.Models
{
    /// <summary>
    /// The screen's calls into the page script (wwwroot/bravivan.js). Each member calls the function
    /// of the same name on the script's "bravivan.jsHelper" object, e.g. FocusElement calls
    /// bravivan.jsHelper.FocusElement(id). A missing element makes the script return 0, false or
    /// nothing.
    /// </summary>
    public class JSHelper
    {
        public JSHelper(IJSRuntime runtime, MyScreenData screen)
        {
            JSRuntime = runtime;
            Screen = screen;
        }
        public IJSRuntime JSRuntime { get; }
        public MyScreenData Screen { get; }
        /// <summary>
        /// The version of the page script; the screen asks for a reload unless it is "10".
        /// </summary>
        public async Task<string> GetScriptVersion() => await JSRuntime.InvokeAsync<string>("bravivan.jsHelper.GetScriptVersion");
        /// <summary>
        /// The browser's user agent.
        /// </summary>
        public async Task<string> GetBrowserName() => await JSRuntime.InvokeAsync<string>("bravivan.jsHelper.GetBrowserName");
        public async Task<bool> IsElementInView(string id) => await JSRuntime.InvokeAsync<bool>("bravivan.jsHelper.IsElementInView", id);
        public async Task<bool> IsElementHidden(string id) => await JSRuntime.InvokeAsync<bool>("bravivan.jsHelper.IsElementHidden", id);
        /// <summary>
        /// Focuses the next input after the element (after the focused one when id is null); false
        /// when there is none.
        /// </summary>
        public async Task<bool> FocusNextInput(string id) => await JSRuntime.InvokeAsync<bool>("bravivan.jsHelper.FocusNextInput", id);
        /// <summary>
        /// Opens the address in a new tab.
        /// </summary>
        public async Task GoToUrl(string url) => await JSRuntime.InvokeVoidAsync("bravivan.jsHelper.GoToUrl", url);
        public async Task FocusElement(string id) => await JSRuntime.InvokeVoidAsync("bravivan.jsHelper.FocusElement", id);
        /// <summary>
        /// Blurs the element, or the focused element when id is null.
        /// </summary>
        public async Task BlurElement(string id = null) => await JSRuntime.InvokeVoidAsync("bravivan.jsHelper.BlurElement", id);
        /// <summary>
        /// Focuses the input and selects its text.
        /// </summary>
        public async Task SelectElement(string id) => await JSRuntime.InvokeVoidAsync("bravivan.jsHelper.SelectElement", id);
        public async Task SetInputValue(string id, string value) => await JSRuntime.InvokeVoidAsync("bravivan.jsHelper.SetInputValue", id, value);
        /// <summary>
        /// Null shows the checkbox as indeterminate.
        /// </summary>
        public async Task SetCheckBoxValue(string id, bool? value) => await JSRuntime.InvokeVoidAsync("bravivan.jsHelper.SetCheckBoxValue", id, value);
        public async Task<long> GetElementTop(string id) => await JSRuntime.InvokeAsync<long>("bravivan.jsHelper.GetElementTop", id);
        public async Task<long> GetElementLeft(string id) => await JSRuntime.InvokeAsync<long>("bravivan.jsHelper.GetElementLeft", id);
        public async Task<int> GetElementWidth(string id) => await JSRuntime.InvokeAsync<int>("bravivan.jsHelper.GetElementWidth", id);
        public async Task<int> GetElementClientHeight(string id) => await JSRuntime.InvokeAsync<int>("bravivan.jsHelper.GetElementClientHeight", id);
        public async Task<long> GetElementScrollTop(string id) => await JSRuntime.InvokeAsync<long>("bravivan.jsHelper.GetElementScrollTop", id);
        public async Task ScrollElementToView(string id) => await JSRuntime.InvokeVoidAsync("bravivan.jsHelper.ScrollElementToView", id);
        /// <summary>
        /// Scrolls only within the element's scrolled container, e.g. a dropdown list.
        /// </summary>
        public async Task ScrollElementToView2(string id) => await JSRuntime.InvokeVoidAsync("bravivan.jsHelper.ScrollElementToView2", id);
        /// <summary>
        /// True when the browser shows PDF files itself.
        /// </summary>
        public async Task<bool> GetPdfSupport() => await JSRuntime.InvokeAsync<bool>("bravivan.jsHelper.GetPdfSupport");
    }
}
