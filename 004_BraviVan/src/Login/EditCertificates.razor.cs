/*
 * Shows a dialog listing the current user's certificate files and lets the user add one or open
 * its settings. A MyFileGrid filtered to PKCS#12 extensions lists files for the user's id and
 * reports selection changes to OnSelectedItemChanged. The Add button calls the grid captured in
 * files. The Nastaveni button opens the CertificateSettingsList dialog for the selected file and
 * stays disabled while nothing is selected.
 */
using PridaTra;
using BraviVan.Components;
using BraviVan.Models;
using Microsoft.AspNetCore.Components;
using System;
using System.Threading.Tasks;
using static BraviVan.Components.MyDialog;

namespace BraviVan.Login
{
    public class EditCertificates : ComponentBase
    {
        /// <summary>
        /// Cascaded under the name "Screen". It supplies both the token used for EntityId and
        /// OpenDialog.
        /// </summary>
        [CascadingParameter(Name = "Screen")]
        public MyScreenData Screen { get; set; }

        /// <summary>
        /// Passed to the grid as AddedTypes; it holds only uzivatelCertifikat.
        /// </summary>
        BlobFile.BlobType[] AddedTypes = new BlobFile.BlobType[] { BlobFile.BlobType.uzivatelCertifikat };

        /// <summary>
        /// Re-read on every render. Convert.ToInt64 throws if UserId cannot be parsed as a number,
        /// and a null Screen, Token or CurrentUser throws before that.
        /// </summary>
        private long EntityId => Convert.ToInt64(Screen.Token.CurrentUser.UserId);

        /// <summary>
        /// Assigned by the reference capture during rendering, so the Add handler can only use it
        /// once the grid has rendered.
        /// </summary>
        MyFileGrid files;
        BlobFile Selected;

        public void OnShown(object[] paramArray)
        {

        }

        public void OnSelectedItemChanged(BlobFile file)
        {
            // The grid's event callback re-renders this component, which re-evaluates IsDisabled
            // on the Nastaveni button.
            Selected = file;
        }

        public async Task OpenProps() 
        { 
            // With no selection nothing opens. Otherwise the selected file is passed as the only
            // element of the dialog's parameter array.
            if (Selected != null) { 
                await Screen.OpenDialog("CertificateSettingsList", "Nastaveni", new object[] { Selected });
            }
        }


        protected override void BuildRenderTree(Microsoft.AspNetCore.Components.Rendering.RenderTreeBuilder __builder)
        {
            __builder.OpenComponent<MyScreenDialog>(0);
            __builder.AddComponentParameter(1, "DialogScreen", this);
            __builder.AddComponentParameter(2, "OnShown", Microsoft.AspNetCore.Components.EventCallback.Factory.Create<object[]>(this, OnShown));
            __builder.AddComponentParameter(3, "Width", WidthType.large);
            __builder.AddAttribute(4, "DialogContent", (Microsoft.AspNetCore.Components.RenderFragment<MyScreenData>)((screen) => (__builder2) => {
                __builder2.OpenComponent<MyFileGrid>(5);
                __builder2.AddComponentParameter(6, "TypeOfBlob", (PridaTra.BlobFile.BlobType)1022);
                __builder2.AddComponentParameter(7, "EntityId", EntityId);
                __builder2.AddComponentParameter(8, "AddedTypes", AddedTypes);
                __builder2.AddComponentParameter(9, "ShowBlobType", true);
                // .p12, .pfx and .pkcs12 are the usual extensions for PKCS#12 certificate
                // containers.
                __builder2.AddComponentParameter(10, "FilterString", ".p12,.pfx,.pkcs12");
                __builder2.AddComponentParameter(11, "OnSelectedItemChanged", Microsoft.AspNetCore.Components.EventCallback.Factory.Create<PridaTra.BlobFile>(this, OnSelectedItemChanged));
                __builder2.AddComponentReferenceCapture(12, (__value) => {
                                   files = (MyFileGrid)__value;
                }
                );
                __builder2.CloseComponent();
            }
            ));
            __builder.AddAttribute(13, "DialogButtons", (Microsoft.AspNetCore.Components.RenderFragment<MyScreenData>)((context) => (__builder2) => {
                __builder2.OpenComponent<MyButton>(14);
                __builder2.AddComponentParameter(15, "Title", "Add");
                __builder2.AddComponentParameter(16, "Image", "plus");
                __builder2.AddComponentParameter(17, "OnClickButton", Microsoft.AspNetCore.Components.EventCallback.Factory.Create(this, async () => {
                // Passes the key "PridatCertifikat" and BlobType.none to the grid's AddFile.
                await files.AddFile("PridatCertifikat",BlobFile.BlobType.none);
                }
                ));
                __builder2.CloseComponent();
                __builder2.AddMarkupContent(18, "\r\n        ");
                __builder2.OpenComponent<MyButton>(19);
                __builder2.AddComponentParameter(20, "Title", "Nastaveni");
                __builder2.AddComponentParameter(21, "Image", "pencil");
                __builder2.AddComponentParameter(22, "OnClickButton", Microsoft.AspNetCore.Components.EventCallback.Factory.Create(this, () => OpenProps()));
                // Evaluated on each render, so the button enables as soon as the grid reports a
                // selection.
                __builder2.AddComponentParameter(23, "IsDisabled", Selected==null);
                __builder2.CloseComponent();
            }
            ));
            __builder.CloseComponent();
        }
    }
}
