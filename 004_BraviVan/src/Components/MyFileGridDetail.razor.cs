/*
 * Backs a file-detail view for the BlobFile in Value. It fetches the full file through the
 * cascading Screen and offers preview, e-mail, download and delete actions. Downloaded holds the
 * fetched copy, which FileContentString and Download share. Closing goes through OnCloseClick,
 * whose flag is true only after a delete.
 */
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Web;
using System;
using System.Linq;
using System.Threading.Tasks;
using BraviVan.Components;
using PridaTra;
using BraviVan.Models;

namespace BraviVan.Components
{
    public partial class MyFileGridDetail : ComponentBase
    {
        string Id { get; set; }
        [CascadingParameter(Name = "Screen")] public MyScreenData Screen { get; set; }
        public static string Title { get => "SouborDetail"; }

        [Parameter]
        public BlobFile Value { get; set; }
        public BlobFile Downloaded { get; set; }
        /// <summary>
        /// Images are fetched at start without a progress bar; other files wait until Download
        /// asks.
        /// </summary>
        protected override async Task OnInitializedAsync()
        {
            if (Value == null)
                return;
            if (Value.IsImage)
                await DownloadFile(false);
        }
        private async Task DownloadFile(bool showProgressBar = true)
        {
            if (Value == null)
                return;
            if (showProgressBar)
                Screen.ShowProgressbar("ProbihaStahovani");
            // The query asks for the record with Value's Id; FirstOrDefault leaves Downloaded null
            // when none comes back.
            ParamsHelper parm = ParamsHelper.CreateOne(Value.Id);
            try
            {
                Downloaded = (await Screen.LoadDataAsync<BlobFile>(parm)).FirstOrDefault();
            }
            catch (Exception e)
            {
                // A failed load is shown and leaves Downloaded null, as an empty one does.
                Screen.ShowError(e);
            }
            // The progress bar is hidden only if it was shown, so the startup load never touches
            // it.
            if (showProgressBar)
                Screen.HideProgressbar();
        }
        private void Preview()
        {
            if (Value == null)
                return;
            Screen.ShowPDF(Value);
        }
        private async Task Send()
        {
            if (Value == null)
                return;
            // Files not marked CanSend open no dialog.
            if (!Value.CanSend)
                return;
            await Screen.OpenDialog("MySendEmailDialog", Screen.Locate("OdeslatEmail"), new object[] { Value });
        }
        public string FileContentString
        {
            get
            {
                return Downloaded?.GetContentString();
            }
        }
        [Parameter]
        public bool ShowDelete { get; set; }

        [Parameter]
        public EventCallback<bool> OnCloseClick { get; set; }

        private async void OnKeyDown(KeyboardEventArgs key)
        {
            if (key.Key == "Escape")
                await OnCloseClick.InvokeAsync(false);
        }

        public async Task CloseDialog(MouseEventArgs args)
        {
            await OnCloseClick.InvokeAsync(false);
        }

        /// <summary>
        /// Download reuses Downloaded when present, or else fetches it first with a progress bar.
        /// If that fetch fails or finds nothing, null is passed on.
        /// </summary>
        public async Task Download()
        {
            if (Downloaded == null)
                await DownloadFile();
            await Screen.DownloadFileFromStream(Downloaded);
        }
        public async Task Delete()
        {
            // The dialog closes with true only after the delete completes; an exception skips the
            // close.
            await Screen.DeleteEntity(Value, true);
            await OnCloseClick.InvokeAsync(true);
        }
    }
}
