/*
 * Renders one icon image for a BlobFile, chosen by its FileNameExt and drawn as a square whose
 * side is Size. A null File shows a not-found icon. Otherwise the extension is compared against
 * fixed lowercase strings in order, the first match wins, and anything else falls to the
 * unknown-file icon.
 */
using Microsoft.AspNetCore.Components;

namespace BraviVan.Components
{
    public class MyFileImage : ComponentBase
    {

        protected override void BuildRenderTree(Microsoft.AspNetCore.Components.Rendering.RenderTreeBuilder __builder)
        {
            if (File == null)
            {
                __builder.OpenElement(0, "img");
                __builder.AddAttribute(1, "src", "_content/BraviVan/content/not-found.png");
                __builder.AddAttribute(2, "height", Size);
                __builder.AddAttribute(3, "width", Size);
                __builder.AddAttribute(4, "title", "Not found");
                __builder.CloseElement();
            }
            else if (File.FileNameExt == "xlsx" ||
                    File.FileNameExt == "xls")
            {
                __builder.OpenElement(5, "img");
                __builder.AddAttribute(6, "src", "_content/BraviVan/content/excelfile1.png");
                __builder.AddAttribute(7, "height", Size);
                __builder.AddAttribute(8, "width", Size);
                __builder.AddAttribute(9, "title", "ExcelFile");
                __builder.CloseElement();
            }
            else if (File.FileNameExt == "pdf")
            {
                __builder.OpenElement(10, "img");
                __builder.AddAttribute(11, "src", "_content/BraviVan/content/pdffile1.png");
                __builder.AddAttribute(12, "height", Size);
                __builder.AddAttribute(13, "width", Size);
                __builder.AddAttribute(14, "title", "PdfFile");
                __builder.CloseElement();
            }
            else if (File.FileNameExt == "pfx"
                    || File.FileNameExt == "p12"
                    || File.FileNameExt == "pkcs12")
            {
                __builder.OpenElement(15, "img");
                __builder.AddAttribute(16, "src", "_content/BraviVan/content/certfile.png");
                __builder.AddAttribute(17, "height", Size);
                __builder.AddAttribute(18, "width", Size);
                __builder.AddAttribute(19, "title", "PdfFile");
                __builder.CloseElement();
            }
            else
            {
                __builder.OpenElement(20, "img");
                __builder.AddAttribute(21, "src", "_content/BraviVan/content/unknownfile1.png");
                __builder.AddAttribute(22, "height", Size);
                __builder.AddAttribute(23, "width", Size);
                __builder.AddAttribute(24, "title", "UnknownFile");
                __builder.CloseElement();
            }
        }

        /// <summary>
        /// May be null. The render then shows the not-found icon and never reads FileNameExt.
        /// </summary>
        [Parameter]
        public PridaTra.BlobFile File { get; set; }

        /// <summary>
        /// Used for both height and width, so every icon is square. It is 25 unless the parent
        /// passes another value, as MyPdfViewer does with 50.
        /// </summary>
        [Parameter]
        public int Size { get; set; } = 25;
    }
}
