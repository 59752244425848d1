/*
 * Page routed by report Id that embeds a Power BI report. It renders a MyScreen whose OnInit
 * callback loads the report record, takes the title from its Summary, and asks the browser
 * function reportBI.embedPowerBIReport to embed it into a div with a per-instance id. The script
 * calls back through a DotNetObjectReference to OnError, which sends the message to the screen's
 * error display, and to OnLoaded, which does nothing. Dispose releases that reference.
 */
using PridaTra;
using BraviVan.Models;
using Microsoft.AspNetCore.Components;
using Microsoft.JSInterop;
using System;
using System.Linq;
using System.Threading.Tasks;

namespace BraviVan.Components
{
    [Route("/bireport/{Id}")]
    public  class MyBIReport:ComponentBase, IDisposable
    {
        [Parameter] public string Id { get; set; }

        private MyScreenData Screen;

        /// <summary>
        /// A new GUID per instance gives the host div a unique id, so two reports on one page
        /// target different elements.
        /// </summary>
        string elid = Guid.NewGuid().ToString();

        private DotNetObjectReference<MyBIReport> _objRef;


        public BiReportBlazor Report { get; set; }
        string title = "Power BI";

        /// <summary>
        /// The screen is kept in a field because OnError can arrive later from script and needs it.
        /// </summary>
        public async Task OnInit(MyScreenData screen)
        {
            Screen = screen;
            try
            {
                BiReportQuery query = new BiReportQuery();
                query.AddValue("ReportId", Id);
                // Only the first record returned for the ReportId query value is used.
                Report = (await screen.LoadDataAsync<BiReportBlazor>(query, false)).FirstOrDefault();

                title = Report.Summary;
                // Passes a reference to this component so the script can call OnError and
                // OnLoaded; the reference is disposed with the component.
                await screen.Jsh.JSRuntime.InvokeAsync<object>("reportBI.embedPowerBIReport", Report.AccessToken, Report.EmbedUrl, elid, _objRef = DotNetObjectReference.Create(this));
            }

            catch (Exception e)
            {
                // A failure in loading or in the script call is shown on the screen instead of
                // escaping the callback.
                screen.ShowError(e);

            }
        }
        [JSInvokable]
        public void OnError(string args)
        {
            Screen.ShowError(new MyException(args));
        }

        public void Dispose()
        {
            _objRef?.Dispose();
            _objRef = null;
        }

        [JSInvokable]
        public void OnLoaded()
        {

        }

        protected override void BuildRenderTree(Microsoft.AspNetCore.Components.Rendering.RenderTreeBuilder __builder)
        {
            __builder.OpenComponent<MyScreen>(0);
            __builder.AddComponentParameter(1, "OnInit", EventCallback.Factory.Create<MyScreenData>(this, OnInit));
            __builder.AddComponentParameter(2, "ScreenTitle", title);
            __builder.AddAttribute(3, "Content", (RenderFragment<MyScreenData>)(screen => __builder2 =>
            {
                __builder2.OpenElement(4, "div");
                __builder2.AddAttribute(5, "class", "row");
                __builder2.AddAttribute(6, "style", "height:90vh;");
                __builder2.OpenElement(7, "div");
                __builder2.AddAttribute(8, "id", elid);
                __builder2.CloseElement();
                __builder2.CloseElement();
            }));
            __builder.CloseComponent();
        }
    }
}
