/*
 * Shows a PDF in an extra-large dialog, with buttons to send it, download it, print it or open it
 * in a new window. OnShown takes a BlobFile from its first argument. If the file's content is an
 * empty array, OnShown replaces it with the file returned by Screen.DownloadFileById for the same
 * Id. OnClose clears the file. The viewer and every button handler read the same File property,
 * and which buttons appear depends on that file's CanSend flag and on the platform flags of
 * MyAppData.Instance.
 */
using PridaTra;
using BraviVan.Models;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Rendering;
using System;
using System.Threading.Tasks;

namespace BraviVan.Components
{
    public class MyPdfDialog : ComponentBase
    {
        [CascadingParameter(Name = "Screen")]
        public MyScreenData Screen { get; set; }

        /// <summary>
        /// Null before the dialog is shown and again after OnClose. The handlers below dereference
        /// it without checking.
        /// </summary>
        BlobFile File { get; set; }

        protected override void BuildRenderTree(RenderTreeBuilder builder)
        {
            builder.OpenComponent<MyScreenDialog>(0);
            builder.AddComponentParameter(1, "DialogScreen", this);
            builder.AddComponentParameter(2, "OnShown", EventCallback.Factory.Create<object[]>(this, OnShown));
            builder.AddComponentParameter(3, "OnClosed", EventCallback.Factory.Create<object[]>(this, OnClose));
            builder.AddComponentParameter(4, "Width", MyDialog.WidthType.extraLarge);
            builder.AddAttribute(5, "DialogContent", (RenderFragment<MyScreenData>)(screen => content =>
            {
                content.OpenComponent<MyPdfViewer>(6);
                content.AddComponentParameter(7, "File", this.File);
                // The viewer's OnFileOpen goes to the same OpenInNewWindow handler as the toolbar
                // button. That handler takes no parameter, so the BlobFile the viewer passes is
                // ignored and this.File is used instead.
                content.AddComponentParameter(8, "OnFileOpen", EventCallback.Factory.Create<BlobFile>(this, OpenInNewWindow));
                content.CloseComponent();
            }));
            builder.AddAttribute(9, "DialogButtons", (RenderFragment<MyScreenData>)(context => buttons =>
            {
                // When File is null, the ?? turns the null into false, so the send button is
                // hidden instead of throwing.
                if (this.File?.CanSend ?? false)
                {
                    buttons.OpenComponent<MyButton>(10);
                    buttons.AddComponentParameter(11, "Title", "Poslat");
                    buttons.AddComponentParameter(12, "Image", "envelope-closed");
                    buttons.AddComponentParameter(13, "OnClickButton", EventCallback.Factory.Create(this, SendByEmail));
                    buttons.CloseComponent();
                }
                buttons.OpenComponent<MyButton>(14);
                buttons.AddComponentParameter(15, "Title", "Download");
                buttons.AddComponentParameter(16, "Image", "cloud-download");
                buttons.AddComponentParameter(17, "OnClickButton", EventCallback.Factory.Create(this, Download));
                buttons.CloseComponent();
                // Print is offered everywhere except Android. The new-window button appears only
                // when running in a browser.
                if (!MyAppData.Instance.IsAndroid)
                {
                    buttons.OpenComponent<MyButton>(18);
                    buttons.AddComponentParameter(19, "Title", "Tisk");
                    buttons.AddComponentParameter(20, "Image", "file");
                    buttons.AddComponentParameter(21, "OnClickButton", EventCallback.Factory.Create(this, Print));
                    buttons.CloseComponent();
                }
                if (MyAppData.Instance.IsInBrowser)
                {
                    buttons.OpenComponent<MyButton>(22);
                    buttons.AddComponentParameter(23, "Title", "NoveOkno");
                    buttons.AddComponentParameter(24, "Image", "layers");
                    buttons.AddComponentParameter(25, "OnClickButton", EventCallback.Factory.Create(this, OpenInNewWindow));
                    buttons.CloseComponent();
                }
            }));
            builder.CloseComponent();
        }

        public async Task OnShown(object[] paramArray)
        {
            try
            {
                // A wrong argument type or a null array throws here, and the catch reports it
                // through Screen.ShowError.
                this.File = (BlobFile)paramArray[0];
                // True only when content exists and has length 0. With null content, null == 0 is
                // false, so no download happens.
                if (this.File.FileContent?.Length == 0)
                {
                    this.File = await Screen.DownloadFileById(this.File.Id, "ProbihaStahovani");
                }
            }
            catch (Exception x)
            {
                Screen.ShowError(x);
            }

        }

        public void OnClose()
        {
            this.File = null;
        }

        /// <summary>
        /// On Android the file goes to AndroidOpenPdf. In a browser the app navigates to "pdf/"
        /// plus the Id, for example "pdf/7" for Id 7, but only for files that are not new. In every
        /// other case nothing happens.
        /// </summary>
        public void OpenInNewWindow()
        {
            if (MyAppData.Instance.IsAndroid)
            {
                MyAppData.Instance.AndroidOpenPdf(this.File, Screen);
            }
            else if (MyAppData.Instance.IsInBrowser && !this.File.IsNew)
            {
                Screen.Navigate("pdf/" + this.File.Id, true);
            }
        }

        public async Task SendByEmail()
        {
            // Waits for the email dialog to finish, then closes this dialog with ok whatever the
            // email dialog returned.
            await Screen.OpenDialog("MySendEmailDialog", Screen.Locate("OdeslatEmail"), new object[] { this.File });
            Screen.CloseDialog(this, MyScreenDialog.DiagResult.ok);
        }

        public async Task Download()
        {
            // Download and Print both hand the current File straight to Screen.
            await Screen.DownloadFileFromStream(this.File);
        }
        public async Task Print()
        {
            await Screen.PrintFileAsync(this.File);
        }
    }
}
