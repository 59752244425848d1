/*
 * Lets a user replace and download the file held by a BlobFile record inside a MyEditDialog. The
 * dialog hands the record to OnShown, which keeps it in Value. LoadFile reads a picked file into
 * Value's content, name, creation time and size, then tells the cascaded Screen that the value
 * changed. SubmitChanges asks the dialog to commit the record as a BlobFile. DownloadFile loads
 * the record again by its Id through Screen and streams it to the browser. The fileChange flag
 * hides the MyFileBox preview while an upload is being read.
 */
using PridaTra;
using BraviVan.Models;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Forms;
using System;
using System.IO;
using System.Linq;
using System.Threading.Tasks;

namespace BraviVan.Components
{
    public class EditImage : ComponentBase
    {
        /// <summary>
        /// Supplied by an ancestor under the name "Screen". DownloadFile and LoadFile use it for
        /// progress, loading, downloading, error display and change notification, so this component
        /// needs an ancestor that provides it.
        /// </summary>
        [CascadingParameter(Name = "Screen")]
        public Models.MyScreenData Screen { get; set; }

        protected override void BuildRenderTree(Microsoft.AspNetCore.Components.Rendering.RenderTreeBuilder __builder)
        {
            // The component passes itself as EditScreen and wires its own methods to the dialog's
            // OnShown and SubmitChanges callbacks, so the dialog decides when Value is set and
            // when changes are committed.
            __builder.OpenComponent<MyEditDialog>(0);
            __builder.AddComponentParameter(1, "EditScreen", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<object>(this));
            __builder.AddComponentParameter(2, "OnShown", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<Microsoft.AspNetCore.Components.EventCallback<object>>(Microsoft.AspNetCore.Components.EventCallback.Factory.Create<object>(this, OnShown)));
            __builder.AddComponentParameter(3, "SubmitChanges", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<Microsoft.AspNetCore.Components.EventCallback<BraviVan.Components.MyEditDialog>>(Microsoft.AspNetCore.Components.EventCallback.Factory.Create<BraviVan.Components.MyEditDialog>(this, SubmitChanges)));
            __builder.AddAttribute(4, "DialogContent", (Microsoft.AspNetCore.Components.RenderFragment<BraviVan.Models.MyScreenData>)((screen) => (__builder2) => {
                // While LoadFile is reading a picked file, fileChange is true and the preview of
                // the current file is left out. The preview returns once the read finishes.
                if (!fileChange)
                {
                    __builder2.OpenComponent<BraviVan.Components.MyFileBox>(5);
                    __builder2.AddComponentParameter(6, "DefaultFile", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<object>(Value));
                    __builder2.CloseComponent();
                }
                __builder2.OpenElement(7, "div");
                __builder2.AddAttribute(8, "class", "row");
                __builder2.OpenComponent<Microsoft.AspNetCore.Components.Forms.InputFile>(9);
                __builder2.AddComponentParameter(10, "OnChange", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<Microsoft.AspNetCore.Components.EventCallback<Microsoft.AspNetCore.Components.Forms.InputFileChangeEventArgs>>(Microsoft.AspNetCore.Components.EventCallback.Factory.Create<Microsoft.AspNetCore.Components.Forms.InputFileChangeEventArgs>(this, LoadFile)));
                __builder2.CloseComponent();
                __builder2.CloseElement();
                __builder2.AddMarkupContent(11, " \r\n        ");
                __builder2.OpenElement(12, "div");
                __builder2.AddAttribute(13, "class", "row");
                __builder2.OpenComponent<BraviVan.Components.MySummaryBox>(14);
                // The two summary rows name the FileName and SizeName properties. LoadFile updates
                // FileName and Size on Value.
                __builder2.AddComponentParameter(15, "PropertyName", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<string>("FileName"));
                __builder2.CloseComponent();
                __builder2.CloseElement();
                __builder2.AddMarkupContent(16, " \r\n        ");
                __builder2.OpenElement(17, "div");
                __builder2.AddAttribute(18, "class", "row");
                __builder2.OpenComponent<BraviVan.Components.MySummaryBox>(19);
                __builder2.AddComponentParameter(20, "PropertyName", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<string>("SizeName"));
                __builder2.CloseComponent();
                __builder2.CloseElement();
            }
            ));
            __builder.AddAttribute(21, "AddedButtons", (Microsoft.AspNetCore.Components.RenderFragment<BraviVan.Models.MyScreenData>)((context) => (__builder2) => {
                __builder2.OpenComponent<BraviVan.Components.MyButton>(22);
                // An extra Download button in the dialog footer calls DownloadFile.
                __builder2.AddComponentParameter(23, "Image", "data-transfer-download");
                __builder2.AddComponentParameter(24, "Title", "Download");
                __builder2.AddComponentParameter(25, "OnClick", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<Microsoft.AspNetCore.Components.EventCallback<string>>(Microsoft.AspNetCore.Components.EventCallback.Factory.Create<string>(this, DownloadFile)));
                __builder2.CloseComponent();
            }
            ));
            __builder.CloseComponent();
        }

        public BlobFile Value { get; set; }

        /// <summary>
        /// Called by the dialog with the item being edited. Anything that is not a BlobFile leaves
        /// Value null, and LoadFile and DownloadFile then end in their catch blocks.
        /// </summary>
        public void OnShown(object ItemToEdit)
        {
            Value = ItemToEdit as BlobFile;
        }

        public async Task SubmitChanges(MyEditDialog dialog)
        {
            // Commits the edited record through the dialog, typed as BlobFile.
            await dialog.CommitChanges<BlobFile>();
        }

        public async void DownloadFile(string menuItem)
        {
            try
            {
                // The record is fetched again by Id instead of using Value as it stands. The first
                // item of the result, or null if none came back, is handed to the stream download.
                Screen.ShowProgressbar("ProbihaStahovani");
                ParamsHelper ph = ParamsHelper.CreateOne(Value.Id);
                var data = await Screen.LoadDataAsync<BlobFile>(ph, false, true);

                await Screen.DownloadFileFromStream(data.FirstOrDefault());

                Screen.HideProgressbar();
            }
            catch (Exception e)
            {
                Screen.ShowError(e);
            }
        }

        /// <summary>
        /// True only while LoadFile is copying an upload. The render reads it to leave out the file
        /// preview.
        /// </summary>
        private bool fileChange = false;

        public async Task LoadFile(InputFileChangeEventArgs args)
        {
            try
            {
                // Setting fileChange and re-rendering first hides the MyFileBox preview while the
                // new content is read.
                fileChange = true;
                StateHasChanged();

                using (MemoryStream mn = new MemoryStream())
                {
                    // OpenReadStream is given a maximum of 8,120,000 bytes. A larger file makes
                    // the read throw, which lands in the catch and goes to ShowError.
                    await args.File.OpenReadStream(8120000).CopyToAsync(mn);
            
                    Value.FileContent = mn.ToArray();
                    Value.FileName = args.File.Name;
                    Value.Created = DateTimeOffset.Now;
                    // Size is taken from the copied bytes, so a 2,048-byte upload gives Size 2048.
                    Value.Size = Value.FileContent.Length;
                    // Screen is told of the change before fileChange is cleared and the preview is
                    // rendered again with the new Value.
                    Screen.ValueHasChanged(this);
                    fileChange = false;
                    StateHasChanged();
                }
            }
            catch (Exception e)
            {
                Screen.ShowError(e);
            }
        }
    }
}
