/*
 * Shows a BlobFile as an inline PDF in an iframe when the browser can display PDFs. Otherwise it
 * offers an icon with an open button, or a message with a download button. OnInitializedAsync
 * decides pdfSupp once. The render then picks one of three cases: no PDF support, a data-URL
 * Source built from the content, or a message that the content is missing or too large. After
 * every render, SetHeight measures from an empty marker div to the screen's or dialog's bottom
 * element and, when Height started as "None", sizes the frame to fill that space.
 */
using PridaTra;
using BraviVan.Models;
using Microsoft.AspNetCore.Components;
using System;
using System.Threading.Tasks;

namespace BraviVan.Components
{
    public class MyPdfViewer : ComponentBase
    {
        /// <summary>
        /// False on Android or when Screen.HWM is set; otherwise it takes what the JavaScript
        /// helper reports. It stays false until OnInitializedAsync finishes.
        /// </summary>
        private bool pdfSupp;
        /// <summary>
        /// Height as seen on the first SetHeight call. "None" there means Height is computed from
        /// the layout on every pass; any other value is kept fixed.
        /// </summary>
        private string OriginalHeight;

        protected override void BuildRenderTree(Microsoft.AspNetCore.Components.Rendering.RenderTreeBuilder __builder)
        {
            __builder.OpenElement(0, "div");
            // Empty marker div whose id SetHeight passes to GetElementTop to find where the viewer
            // starts.
            __builder.AddAttribute(1, "id", TopElement);
            __builder.CloseElement();

            if (!pdfSupp)
            {
                __builder.OpenElement(2, "div");
                __builder.AddAttribute(3, "class", "container d-flex align-items-center justify-content-center");
                __builder.OpenElement(4, "div");
                __builder.OpenElement(5, "div");
                __builder.AddAttribute(6, "class", "ms-1 mt-5");
                __builder.OpenComponent<MyFileImage>(7);
                __builder.AddComponentParameter(8, "File", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<BlobFile>(File));
                __builder.AddComponentParameter(9, "Size", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<int>(50));
                __builder.CloseComponent();
                __builder.CloseElement();
                __builder.AddMarkupContent(10, "\r\n            <div class=\"mt-3\"></div>\r\n            ");
                __builder.OpenElement(11, "div");
                __builder.OpenComponent<MyButton>(12);
                __builder.AddComponentParameter(13, "TypeButton", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<MyButton.ButtonType>(MyButton.ButtonType.screen));
                __builder.AddComponentParameter(14, "Title", "Otevrit");
                // The open button only hands File to the parent through OnFileOpen.
                __builder.AddComponentParameter(15, "OnClickButton", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<Microsoft.AspNetCore.Components.EventCallback>(Microsoft.AspNetCore.Components.EventCallback.Factory.Create(this, () => OnFileOpen.InvokeAsync(File))));
                __builder.CloseComponent();
                __builder.CloseElement();
                __builder.CloseElement();
                __builder.CloseElement();
            }
            else if (Source != null)
            {
                __builder.OpenElement(16, "div");
                // Height is a CSS length string such as "770px", usually set by SetHeight. The
                // iframe fills 99% of its width and 98% of its height.
                __builder.AddAttribute(17, "style", "height:" + Height + ";");
                __builder.OpenElement(18, "iframe");
                __builder.AddAttribute(19, "style", "width:99%;height:98%;");
                __builder.AddAttribute(20, "src", Source);
                __builder.CloseElement();
                __builder.CloseElement();
            }
            else
            {
                // With PDF support but no Source, the message depends on size. For example, a
                // 2,000,000-byte pdf or a 200,000-byte non-pdf file gets the too-large text, while
                // a 500-byte non-pdf file or a null File gets the no-content text.
                if (File?.FileContent?.Length >= 150000)
                {
                    __builder.OpenElement(21, "h5");
                    __builder.AddAttribute(22, "style", "opacity:50%");
                    __builder.AddContent(23, Screen.Locate("PDFContentTooLarge"));
                    __builder.CloseElement();
                }
                else
                {
                    __builder.OpenElement(24, "h5");
                    __builder.AddAttribute(25, "style", "opacity:50%");
                    __builder.AddContent(26, Screen.Locate("NoPDFContent"));
                    __builder.CloseElement();
                }

                // The download button needs a File, which it streams through Screen.
                if (File != null)
                {
                    __builder.OpenElement(27, "div");
                    __builder.AddAttribute(28, "class", "mt-5");
                    __builder.AddAttribute(29, "style", "width:150px;");
                    __builder.OpenComponent<MyButton>(30);
                    __builder.AddComponentParameter(31, "TypeButton", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<MyButton.ButtonType>(MyButton.ButtonType.screen));
                    __builder.AddComponentParameter(32, "Title", "Download");
                    __builder.AddComponentParameter(33, "OnClickButton", Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.TypeCheck<Microsoft.AspNetCore.Components.EventCallback>(Microsoft.AspNetCore.Components.EventCallback.Factory.Create(this, Download)));
                    __builder.CloseComponent();
                    __builder.CloseElement();
                }
            }
        }

        [CascadingParameter(Name = "Screen")]
        public MyScreenData Screen { get; set; }

        /// <summary>
        /// Set when the viewer sits inside a dialog. SetHeight then measures to that dialog's
        /// bottom element instead of the screen's.
        /// </summary>
        [CascadingParameter(Name = "MyDialogId")]
        public string MyDialogId { get; set; }

        /// <summary>
        /// Runs before the first render, so the choice between iframe and fallback is made once.
        /// Screen must be cascaded unless the app runs on Android.
        /// </summary>
        protected override async Task OnInitializedAsync()
        {
            if (MyAppData.Instance.IsAndroid)
            {
                pdfSupp = false;
            }
            else if (Screen.HWM)
            {
                pdfSupp = false;
            }
            else
            {
                pdfSupp = await Screen.Jsh.GetPdfSupport();
            }
        }

        [Parameter]
        public BlobFile File { get; set; }

        [Parameter]
        public EventCallback<BlobFile> OnFileOpen { get; set; }

        public string Source
        {
            get
            {
                // The null-conditional chain makes a null File or null content return null. Only a
                // pdf with 1 to 1,499,999 bytes becomes a data URL; an empty or larger one returns
                // null, and the render falls to the message branch.
                if (File?.FileNameExt == "pdf" && File?.FileContent?.Length > 0 &&
                    File?.FileContent?.Length < 1500000)
                {
                    string data = File.GetContentString();

                    return $"data:application/pdf;base64,{data}";
                }
                else
                {
                    return null;
                }
            }
        }

        private async Task Download()
        {
            await Screen.DownloadFileFromStream(File);
        }

        /// <summary>
        /// Runs after every render, so the height is checked again whenever the layout may have
        /// moved.
        /// </summary>
        protected override async Task OnAfterRenderAsync(bool firstRender)
        {
            await SetHeight();
        }

        public async Task SetHeight()
        {
            if (OriginalHeight == null)
            {
                OriginalHeight = Height;
            }

            // For example, with the marker at 120, the screen bottom at 900 and no dialog, the
            // height is 900 - 120 - 10 = 770, and Height becomes "770px".
            if (OriginalHeight == "None")
            {
                long elTop = await Screen.Jsh.GetElementTop(TopElement);
                long bottomTop = await Screen.Jsh.GetElementTop(Screen.BottomElement);
                int offset = 10;

                // Inside a dialog, the bottom comes from the dialog's own bottom element. The
                // margin becomes 50 when the dialog has buttons and 35 when it has none.
                if (MyDialogId != null)
                {
                    IMyDialog dialog = Screen.GetDialog(MyDialogId);
                    bottomTop = await Screen.Jsh.GetElementTop(dialog.Dialog?.BottomElement);

                    if (dialog.HasButtons)
                    {
                        offset = 50;
                    }
                    else
                    {
                        offset = 35;
                    }
                }

                int height = (int)(bottomTop - elTop) - offset;
                string newHeight = height.ToString() + "px";

                // Re-rendering only when the string changes stops the after-render call from
                // looping: the next pass computes the same string and does nothing.
                if (newHeight != Height)
                {
                    Height = newHeight;
                    await Task.Delay(10);
                    StateHasChanged();
                }
            }
            else
            {
                // A fixed Height is reset to its first value on each pass, so a later change to
                // the parameter does not stick.
                Height = OriginalHeight;
            }
        }

        /// <summary>
        /// A new GUID per instance, so several viewers on one page each measure their own marker.
        /// </summary>
        private string TopElement { get; set; } = Guid.NewGuid().ToString();

        /// <summary>
        /// The default "None" turns on layout-based sizing. Any other CSS length is used as given.
        /// </summary>
        [Parameter]
        public string Height { get; set; } = "None";
    }
}
