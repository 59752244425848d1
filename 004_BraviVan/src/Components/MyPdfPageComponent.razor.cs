/*
 * Serves the /pdf/{Id} route as a full screen that shows one file in MyPdfViewer. MyScreen calls
 * OnInit with its screen data, which is kept and used to download the file by the route Id. Until
 * that download finishes, or if it fails, File is null and the viewer has nothing to show.
 */
using PridaTra;
using BraviVan.Models;
using Microsoft.AspNetCore.Components;
using System;
using System.Net.Http;
using System.Net.Http.Headers;
using System.Threading.Tasks;

namespace BraviVan.Components
{
    [Route("/pdf/{Id}")]
    public class MyPdfPageComponent : ComponentBase
    {
        /// <summary>
        /// Set only in OnInit from the MyScreen callback, not received as a cascading value.
        /// </summary>
        private MyScreenData Screen;

        protected override void BuildRenderTree(Microsoft.AspNetCore.Components.Rendering.RenderTreeBuilder __builder)
        {
            __builder.OpenComponent<MyScreen>(0);
            __builder.AddComponentParameter(1, "OnInit", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<Microsoft.AspNetCore.Components.EventCallback<BraviVan.Models.MyScreenData>>(Microsoft.AspNetCore.Components.EventCallback.Factory.Create<BraviVan.Models.MyScreenData>(this, OnInit)));
            __builder.AddComponentParameter(2, "ScreenTitle", "PDF");
            __builder.AddAttribute(3, "Content", (Microsoft.AspNetCore.Components.RenderFragment<BraviVan.Models.MyScreenData>)((screen) => (__builder2) => {
                __builder2.OpenElement(4, "div");
                __builder2.AddAttribute(5, "class", "row");
                __builder2.AddAttribute(6, "style", "height:90vh;");
                __builder2.OpenComponent<BraviVan.Components.MyPdfViewer>(7);
                __builder2.AddComponentParameter(8, "File", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<PridaTra.BlobFile>(File));
                __builder2.CloseComponent();
                __builder2.CloseElement();
            }
            ));
            __builder.CloseComponent();
        }

        [Parameter]
        public string Id { get; set; }

        BlobFile File { get; set; }

        public async Task OnInit(MyScreenData screen)
        {
            Screen = screen;

            try
            {
                // Id is the raw route string. Any failure is reported through the screen, and File
                // keeps its previous value.
                File = await Screen.DownloadFileById(Id);
            }
            catch (Exception exc)
            {
                screen.ShowError(exc);
            }
        }
    }
}
