/*
 * Shows a dialog that lists the certificate settings for one blob file and has an Add button to
 * create a new one. The dialog host calls OnShown with its parameters. That call stores the
 * BlobFile in cert and adds its type id to the shared query Param object, which is handed to the
 * grid. LoadFiles then fetches CertificateSetting rows, and Add opens an editor on a new setting
 * of the same type. OnShown must run before the content renders or Add is clicked, because both
 * read cert.
 */
namespace BraviVan.Components;

using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Rendering;
using PridaTra;
using BraviVan.API;
using System.Threading.Tasks;
using BraviVan.Models;

public class CertificateSettingsList : ComponentBase {
    ParamsHelper Param = ParamsHelper.CreateQueryParams();
    [CascadingParameter(Name = "Screen")]
    public MyScreenData Screen { get; set; }
    BlobFile cert;

    protected override void BuildRenderTree(RenderTreeBuilder builder) {
        builder.OpenComponent<MyScreenDialog>(0);
        builder.AddComponentParameter(1, "DialogScreen", this);
        builder.AddComponentParameter(2, "OnShown", EventCallback.Factory.Create<object[]>(this, this.OnShown));
        builder.AddComponentParameter(3, "Width", MyDialog.WidthType.none);
        builder.AddComponentParameter(4, "Height", MyDialog.HeightType.small);
        // The numbers passed to the builder calls are Blazor sequence numbers. They identify each
        // node for diffing, so they must stay fixed per call site and must not be renumbered from
        // runtime values.
        builder.AddAttribute(5, "DialogContent", (RenderFragment<MyScreenData>)(screen => content => {
            content.OpenElement(6, "div");
            content.AddAttribute(7, "style", "height:50vh");
            content.OpenElement(8, "h6");
            content.AddContent(9, this.cert.FileDescription);
            content.CloseElement();
            content.OpenComponent<MyGrid>(11);
            content.AddComponentParameter(12, "Params", this.Param);
            content.AddComponentParameter(13, "LoadData", EventCallback.Factory.Create<MyGrid>(this, this.LoadFiles));
            content.AddComponentParameter(14, "ShowRemove", true);
            // The grid shows a single column, bound to each row's ParameterName property.
            content.AddAttribute(15, "Columns", (RenderFragment)(columns => {
                columns.OpenComponent<MyColumn>(16);
                columns.AddComponentParameter(17, "PropertyName", "ParameterName");
                columns.CloseComponent();
            }));
            content.CloseComponent();
            content.CloseElement();
        }));
        builder.AddAttribute(18, "DialogButtons", (RenderFragment<MyScreenData>)(context => buttons => {
            buttons.OpenComponent<MyButton>(19);
            buttons.AddComponentParameter(20, "Title", "Add");
            buttons.AddComponentParameter(21, "Image", "plus");
            buttons.AddComponentParameter(22, "OnClickButton", EventCallback.Factory.Create(this, this.Add));
            buttons.CloseComponent();
        }));
        builder.CloseComponent();
    }

    public async Task LoadFiles(MyGrid Grid) {
        await Grid.GetData<CertificateSetting>();
    }

    public void OnShown(object[] paramArray) {
        try {
            // This throws if the array is empty or its first item is not a BlobFile. The catch
            // reports the error through the screen instead of letting it escape the dialog
            // callback.
            this.cert = (BlobFile)paramArray[0];
            // The id goes into the same Param instance the grid receives, so the grid's data
            // request carries this file's certificate type.
            this.Param.AddValue("CertificateType", this.cert.TypeOfBlobId);
        } catch (System.Exception ex) {
            this.Screen.ShowError(ex, false);
        }
    }

    public async Task Add() {
        // The new setting takes its CertificateType from the file's TypeOfBlob, so it opens
        // already tied to this file's kind of certificate.
        var nr = new CertificateSetting() { CertificateType = this.cert.TypeOfBlob };
        await this.Screen.OpenEdit(nr, "EditCertificateSetting");
    }

}
