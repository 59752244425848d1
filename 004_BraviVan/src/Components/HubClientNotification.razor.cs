/*
 * Renders a small clickable indicator for the worker hub connection, taken from the cascaded
 * Screen: an icon and colour for the connection state, plus the user's request count.
 * OnInitialized subscribes to Screen.OnRequestProcessed and Dispose unsubscribes. Each processed
 * request is passed to Screen.WorkerRequestChanged, and the indicator then flashes a green check
 * for about 800 ms. Clicking the indicator opens the requests dialog through Screen.OpenDialog.
 */
using BraviVan.API;
using 
    BraviVan.Models;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Authorization;
using Microsoft.AspNetCore.Components.Forms;
using Microsoft.AspNetCore.Components.Rendering;
using Microsoft.AspNetCore.Components.Web;
using Microsoft.AspNetCore.SignalR.Client;
using Microsoft.JSInterop;
using System;
using System.Net.Http.Json;
using System.Security.Claims;
using System.Threading.Tasks;

namespace BraviVan.Components
{
    public class MyHubClientNotification : ComponentBase,IDisposable
    {

        [CascadingParameter(Name = "Screen") ]
        public MyScreenData Screen {  get; set; }


        /// <summary>
        /// While true, ConnImage and ImageColor ignore the connection state and show the green
        /// check; it is set only during the short flash after a processed request.
        /// </summary>
        bool IsChanged = false;

        int URC
        {
            get
            {
                // Any null link from Screen through WorkerCache gives 0, so ReqCount and IsShown
                // never fail on a missing token or cache.
                return Screen?.Token?.WorkerCache?.UserRequestsCount ?? 0;
            }
        }

        public bool IsShown
        {
            get
            {         
                // Screen itself is dereferenced unchecked; only a missing client hides the
                // indicator. For example, a disconnected client with 2 pending requests is shown,
                // but a disconnected client with 0 requests is hidden.
                if (Screen.ApiWorkerClient == null) return false;

                if (URC > 0) return true;
                if (Screen.ApiWorkerClient.ConnectionState != HubConnectionState.Disconnected) 
                    return true;
                                
                return false;
            }
        }


        public string ConnImage
        {
            get
            {
                if (IsChanged)
                {                 
                    return "circle-check";
                }

                // The branch order matches ImageColor: Connecting or Reconnecting gives
                // "cloud-upload", Connected gives "cog", and any other state or a null client
                // falls through to "circle-x".
                if (Screen.ApiWorkerClient?.ConnectionState == HubConnectionState.Connecting ||
                    Screen.ApiWorkerClient?.ConnectionState == HubConnectionState.Reconnecting)
                {
                    return "cloud-upload";
                }
                else
                if (Screen.ApiWorkerClient?.ConnectionState == HubConnectionState.Connected)
                {
                    return "cog";
                }
                
                return "circle-x";
            }
        }


        public string ImageColor 
        {
            get
            {

                if( IsChanged)
                {
                    return "green";
                }

                // Gives blue, black or red for the same states that choose the icons in ConnImage,
                // so the icon and the colour always agree.
                if (Screen.ApiWorkerClient?.ConnectionState == HubConnectionState.Connecting ||
                    Screen.ApiWorkerClient?.ConnectionState == HubConnectionState.Reconnecting)
                {
                    return "blue";
                }
                else
                if (Screen.ApiWorkerClient?.ConnectionState == HubConnectionState.Connected)
                {
                    return "black";
                }
                return "red";
            }
        }

        public string ReqCount 
        { 
            get 
            {
               
                return URC.ToString();   
            }
        }

       
        public async void OnClickExe(MouseEventArgs args)
        {
            // Opens the dialog under the name "MyRequestsDialog". The object array and the false
            // flag are passed to Screen.OpenDialog unchanged.
            await Screen.OpenDialog("MyRequestsDialog", "Ulohy", new object[] { true }, false); 
        }

        protected override void OnInitialized()
        {
            // Removing the handler before adding it means the handler is never attached twice.
            Screen.OnRequestProcessed -= Screen_OnRequestProcessed;
            Screen.OnRequestProcessed += Screen_OnRequestProcessed;
        }

        /// <summary>
        /// The event may be raised outside the renderer's context, so all state changes and
        /// StateHasChanged calls are marshalled through InvokeAsync.
        /// </summary>
        private async void Screen_OnRequestProcessed(object sender, RequestCompletedEventArgs e)
        {
            // invoke update asynchronously

            await InvokeAsync(
                async () =>
                {
                    Screen.WorkerRequestChanged(e.Request);

                    await Task.Delay(100);

                    IsChanged = true;
                    StateHasChanged();

                    // The check stays for 800 ms. Clearing the flag then brings back the icon and
                    // colour chosen by the connection state.
                    await Task.Delay(800);
                    IsChanged = false;
                    StateHasChanged();
                }
            );           
        }


        public void Dispose()
        {
            // Screen is null when no cascading value was supplied, so there is nothing to
            // unsubscribe.
            if(Screen != null)
            {
                Screen.OnRequestProcessed -= Screen_OnRequestProcessed;
            }
            GC.SuppressFinalize(this);
        }

        protected override void BuildRenderTree(RenderTreeBuilder builder)
        {
            // Nothing is rendered when hidden, so the click handler exists only while the
            // indicator is visible.
            if (IsShown)
            {
                builder.OpenElement(0, "div");
                builder.AddAttribute(1, "class", "d-flex flex-row");
                builder.AddAttribute(2, "style", "padding-top:3px;padding-right:10px;color:" + ImageColor);
                builder.AddAttribute(3, "onmouseover", "this.style.cursor = 'pointer';");
                builder.AddAttribute(4, "onclick", EventCallback.Factory.Create<MouseEventArgs>(this, OnClickExe));

                builder.OpenElement(5, "span");
                builder.AddAttribute(6, "class", "oi oi-" + ConnImage);
                builder.AddAttribute(7, "style", "padding-top:2px;padding-right:1px;");
                builder.AddAttribute(8, "aria-hidden", "true");
                // ApiWorkerClient is non-null here because IsShown returns true only after
                // checking it.
                builder.AddAttribute(9, "title", Screen.ApiWorkerClient.ConnectionStateString);
                builder.CloseElement();

                builder.OpenElement(10, "span");
                builder.AddAttribute(11, "style", "font-weight:bolder;");
                builder.AddContent(12, ReqCount);
                builder.CloseElement();

                builder.CloseElement();
            }
        }
    }
}
