/*
 * Provides the edit form for one CertificateSetting, shown inside MyEditDialog. The dialog hands
 * the item to OnShown, reports field edits to ContextChanged, and calls SubmitChanges to commit.
 * The form holds a single combo bound to ParameterId. A localized warning row appears while that
 * field's value is the string "10".
 */
using PridaTra;
using BraviVan.Components;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Forms;
using System.Threading.Tasks;

namespace BraviVan.Login
{
    public class EditCertificateSetting : ComponentBase
    {
        /// <summary>
        /// Read during rendering. It changes only when ParameterId is edited, so it starts false
        /// even if the item being edited already has "10".
        /// </summary>
        bool showwarn;
        /// <summary>
        /// Combo options are built once per component instance from the CertSetting enum.
        /// </summary>
        ParamsHelper paramcombo = ParamsHelper.CreateComboEnumParams(GlobalFunctions.BlazorEnum.CertSetting);

  
        public CertificateSetting Value { get; set; }
        public void OnShown(object ItemToEdit)
        {
            // The as cast leaves Value null if the dialog passes anything other than a
            // CertificateSetting.
            Value = ItemToEdit as CertificateSetting;
        }
        public async Task SubmitChanges(MyEditDialog dialog)
        {
            // Committing is left to the dialog; this form only supplies the type and a null
            // argument.
            await dialog.CommitChanges<CertificateSetting>(null);
        }
        public void ContextChanged(FieldChangedEventArgs args)
        {
            // Edits to any other field leave the warning flag as it was.
            if (args.FieldIdentifier.FieldName == "ParameterId")
            {
                if (Value.ParameterId =="10")
                {
                    showwarn = true;
                }
                else
                    showwarn = false;
            }
        }


        protected override void BuildRenderTree(Microsoft.AspNetCore.Components.Rendering.RenderTreeBuilder __builder)
        {
            __builder.OpenComponent<MyEditDialog>(0);
            __builder.AddComponentParameter(1, "EditScreen", this);
            __builder.AddComponentParameter(2, "OnShown", Microsoft.AspNetCore.Components.EventCallback.Factory.Create<object>(this, OnShown));
            __builder.AddComponentParameter(3, "SubmitChanges", Microsoft.AspNetCore.Components.EventCallback.Factory.Create<BraviVan.Components.MyEditDialog>(this, (dialog) => this.SubmitChanges(dialog)));
            __builder.AddComponentParameter(4, "OnEditContextChanged", Microsoft.AspNetCore.Components.EventCallback.Factory.Create<Microsoft.AspNetCore.Components.Forms.FieldChangedEventArgs>(this, ContextChanged));
            // The warning text is looked up through screen.Locate with the key
            // ServiceCertificateWarning, so it follows the screen's localization.
            __builder.AddAttribute(5, "DialogContent", (Microsoft.AspNetCore.Components.RenderFragment<BraviVan.Models.MyScreenData>)((screen) => (__builder2) => {
                __builder2.OpenElement(6, "div");
                __builder2.AddAttribute(7, "class", "row");
                __builder2.OpenComponent<MyCombobox>(8);
                __builder2.AddComponentParameter(9, "PropertyName", "ParameterId");
                __builder2.AddComponentParameter(10, "Params", paramcombo);
                __builder2.CloseComponent();
                __builder2.CloseElement();
                if (showwarn)
                {
                    __builder2.OpenElement(11, "div");
                    __builder2.AddAttribute(12, "class", "row mt-auto");
                    __builder2.OpenElement(13, "p");
                    __builder2.OpenElement(14, "span");
                    __builder2.AddAttribute(15, "style", "color:darkred;");
                    __builder2.AddContent(16, 
                               screen.Locate("ServiceCertificateWarning")  
                    );
                    __builder2.CloseElement();
                    __builder2.CloseElement();
                    __builder2.CloseElement();
                }
            }
            ));
            __builder.CloseComponent();
        }
    }
}
