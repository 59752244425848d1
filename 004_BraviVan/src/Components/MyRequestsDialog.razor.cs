/*
 * Shows a user's worker requests in a grid dialog. When shown, it stores an active-requests flag
 * and the current user's id in the request query parameters; loading fills the grid with
 * ApiWorkerRequest rows colored by completion, and choosing a row opens a detail dialog.
 */
using System;
using System.Threading.Tasks;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Forms;
using Microsoft.AspNetCore.Components.Routing;
using Microsoft.AspNetCore.Components.Web;
using Microsoft.JSInterop;
using System.Net.Http.Json;
using PridaTra;
using BraviVan.Models;

namespace BraviVan.Components
{
    public partial class MyRequestsDialog
    {
        [CascadingParameter(Name = "Screen")] public MyScreenData Screen { get; set; }
        private bool ActiveRequests;

        private ParamsHelper usercombo = new UsersQuery();
        private ParamsHelper taskcombo = new TaskTypesQuery();
        private ParamsHelper Param = new WorkerRequestQuery();

        public void OnShown(object[] paramArray)
        {
            try
            {
                // An empty array or a non-bool first item throws here and goes to the error
                // handler, so neither value is added.
                ActiveRequests = (bool)paramArray[0];
                Param.AddValue("ActiveRequests", ActiveRequests);
                Param.AddValue("UserId",Screen.Token.CurrentUser.UserId.ToString());
            }
            catch (Exception ex)
            {
                Screen.ShowError(ex, false);
            }
        }
        public async Task Load(MyGrid Grid)
        {
            await Grid.GetData<ApiWorkerRequest>();
        }
        public void RowRender(MyGridRowRender row)
        {
            ApiWorkerRequest request = (ApiWorkerRequest)row.Item;
            row.MarkColor = request.CompletedColor;
        }

        public async Task ShowDetail(object item)
        {
            ApiWorkerRequest request = (ApiWorkerRequest)item;
            // The title is the located "Request" text, a dash and the Id; request 42 gives "<text>
            // - 42".
            await Screen.OpenDialog("MyRequestCompletedDialog", $"{Screen.Locate("Request",false,false)} - {request.Id}", new object[] { false, request }, false);
        }
    }
}
