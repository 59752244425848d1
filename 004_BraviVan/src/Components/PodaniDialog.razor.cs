/*
 * Hosts PodaniComponentGrid inside a MyScreenDialog. OnShown takes the PodaniCreator from the
 * first open parameter, resets the title and seeds CloseArgs with a single false. A delete in the
 * grid, or any completed API worker request, sets that element to true. The dialog title follows
 * the grid through OnTitleChanged. A completed DotazNaPodaniQuery request that carries an entity
 * id also refreshes that record in the grid.
 */
using PridaTra;
using BraviVan.Components;
using BraviVan.Models;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Rendering;
using static PridaTra.GlobalFunctions;

namespace BraviVan.Components
{
    public class PodaniDialog : ComponentBase
    {
        [CascadingParameter(Name = "Screen")]
        public MyScreenData Screen { get; set; }

        string Title;
        PodaniCreator Creator;
        PodaniComponentGrid pgrid;

        protected override void BuildRenderTree(RenderTreeBuilder builder)
        {
            builder.OpenComponent<CreatePodaniDialog>(0);
            builder.CloseComponent();

            builder.OpenComponent<MyScreenDialog>(2);
            builder.AddComponentParameter(3, "DialogScreen", this);
            builder.AddComponentParameter(4, "OnShownWithParam", EventCallback.Factory.Create<MyScreenDialog.OpenArgs>(this, OnShown));
            builder.AddComponentParameter(5, "Width", MyDialog.WidthType.extraLarge);
            builder.AddComponentParameter(6, "DialogTitle", Title);
            builder.AddComponentParameter(7, "OnRequestCompleted", EventCallback.Factory.Create<ApiWorkerRequest>(this, OnRequestCompleted));
            builder.AddAttribute(8, "DialogContent", (RenderFragment<MyScreenData>)(screen => content =>
            {
                content.OpenComponent<PodaniComponentGrid>(9);
                content.AddComponentParameter(10, "Creator", Creator);
                content.AddComponentParameter(11, "TitleChanged", EventCallback.Factory.Create<string>(this, OnTitleChanged));
                content.AddComponentParameter(12, "OnDelete", EventCallback.Factory.Create(this, OnDelete));
                content.AddComponentReferenceCapture(13, value => pgrid = (PodaniComponentGrid)value);
                content.CloseComponent();
            }));
            builder.CloseComponent();
        }

        public void OnShown(MyScreenDialog.OpenArgs args)
        {
            try
            {
                Title = Screen.Locate("Podani", false, false);
                // The first open parameter must be a PodaniCreator. A wrong type or an empty array
                // throws and ends up in ShowError.
                Creator = (PodaniCreator)args.ParamsArray[0];
                dialog = args.ScreenDialog;
                // A one-element array, so OnDelete and OnRequestCompleted can set element 0 in
                // place on the same object the dialog holds.
                dialog.CloseArgs = new object[] { false };
            }
            catch (Exception ex)
            {
                Screen.ShowError(ex, false);
            }
        }

        private void OnTitleChanged(string val) { Title = val; }

        private MyScreenDialog dialog;

        private void OnDelete()
        {
            dialog.CloseArgs[0] = true;
        }

        private async Task OnRequestCompleted(ApiWorkerRequest req)
        {
            dialog.CloseArgs[0] = true;
            // The request type is recognised by comparing WorkerTaskId with that of a new
            // DotazNaPodaniQuery instance. Requests without an entity id only set the close flag.
            if (req.WorkerTaskId == new DotazNaPodaniQuery().WorkerTaskId && req.EntityId!=null)
            {
                await pgrid.Refresh(req.EntityId);
            }
        }
    }
}
