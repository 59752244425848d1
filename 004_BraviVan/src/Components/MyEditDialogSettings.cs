/*
 * Settings dialog for an EntitySetting, built on MyEditDialog at small size with the delete and
 * next-entry controls hidden. When the dialog opens, OnShown takes the item and two booleans from
 * the open arguments; these decide whether the QuickAddEnabled and NextEntity checkboxes appear,
 * while CloseAndAdd and CloseAndAddClone always appear. Field-change events keep QuickAddEnabled
 * and CloseAndAdd from both being true and copy the one just changed into NextEntity. Submitting
 * passes to the dialog's CommitChanges for EntitySetting.
 */
using Microsoft.AspNetCore.Components;
using PridaTra;
using System.Threading.Tasks;
using System;
using Microsoft.AspNetCore.Components.Forms;
using BraviVan.Models;
using Microsoft.AspNetCore.Components.Rendering;
using static BraviVan.Components.MyEditDialog;

namespace BraviVan.Components
{
    public  class MyEditDialogSettings:ComponentBase
    {
        [CascadingParameter(Name = "Screen")]
        public MyScreenData Screen { get; set; }


        /// <summary>
        /// The edited object. OnShown sets it, not a parameter, and both the field-change handler
        /// and the CloseAndAddClone Disabled rule read it.
        /// </summary>
        public EntitySetting Value { get; set; }

        /// <summary>
        /// These are filled from the first and second ParamsArray entries in OnShown and only
        /// decide which checkboxes render.
        /// </summary>
        private bool QuickAddAvailable;
        private bool NextEntityAvailable;
        private string title;


        

        public  void OnShown(OpenArgs args)
        {
            Value = args.ItemToEdit as EntitySetting;
            // The title is the Locate text for key Nastaveni, then " - ", then the Locate text for
            // the entity's EntityName.
            title = Screen.Locate("Nastaveni") + " - " + Screen.Locate(Value.EntityName);
            // ParamsArray must hold at least two boxed bool values in this order; any other type
            // fails the cast.
            QuickAddAvailable = (bool)args.ParamsArray[0];
            NextEntityAvailable = (bool)args.ParamsArray[1];
        }

        public   async Task SubmitChanges(MyEditDialog dialog)
        {
            await dialog.CommitChanges<EntitySetting>();
        }

        private void OnEditContextChanged(FieldChangedEventArgs args)
        {

            // Turning QuickAddEnabled on clears CloseAndAdd, so at most one is true. NextEntity
            // then copies QuickAddEnabled: true gives true and false gives false.
            if (args.FieldIdentifier.FieldName == "QuickAddEnabled")
            {
                if (Value.QuickAddEnabled==true && Value.CloseAndAdd == true)
                    Value.CloseAndAdd = false;
                Value.NextEntity = Value.QuickAddEnabled;
                Screen.ValueHasChanged(this);
            }
            // Mirror of the branch above: turning CloseAndAdd on clears QuickAddEnabled, and
            // NextEntity takes CloseAndAdd's value.
            if (args.FieldIdentifier.FieldName == "CloseAndAdd")
            {
                if (Value.CloseAndAdd == true && Value.QuickAddEnabled == true)
                    Value.QuickAddEnabled = false;
                Value.NextEntity = Value.CloseAndAdd;
                Screen.ValueHasChanged(this);
            }


        }

        protected override void BuildRenderTree(RenderTreeBuilder __builder)
        {
            __builder.OpenComponent<MyEditDialog>(0);
            __builder.AddComponentParameter(1, "EditScreen", this);
            __builder.AddComponentParameter(2, "OnShownWithParam", EventCallback.Factory.Create<OpenArgs>(this, OnShown));
            __builder.AddComponentParameter(3, "SubmitChanges", EventCallback.Factory.Create<MyEditDialog>(this, SubmitChanges));
            __builder.AddComponentParameter(4, "OnEditContextChanged", EventCallback.Factory.Create<FieldChangedEventArgs>(this, OnEditContextChanged));
            __builder.AddComponentParameter(5, "HideDelete", true);
            __builder.AddComponentParameter(6, "HideEditNext", true);
            __builder.AddComponentParameter(7, "HideNextEntry", true);
            __builder.AddComponentParameter(8, "DialogTitle", title);
            __builder.AddComponentParameter(9, "Height", MyDialog.HeightType.small);
            __builder.AddComponentParameter(10, "Width", MyDialog.WidthType.small);
            // The fragment reads this component's own Screen and Value, not the screen argument
            // passed in.
            __builder.AddAttribute(11, "DialogContent", (RenderFragment<MyScreenData>)((screen) => (__builder2) =>
            {
                __builder2.OpenElement(12, "span");
                __builder2.AddAttribute(13, "style", "font-size:smaller;opacity:80%;");
                __builder2.AddContent(14, Screen.Locate("NovyZaznam"));
                __builder2.CloseElement();
                __builder2.AddMarkupContent(15, "\r\n        <hr style=\"margin-top: 0px;margin-bottom: 5px;\">");
                if (QuickAddAvailable) 
                {
                    __builder2.OpenElement(16, "div");
                    __builder2.AddAttribute(17, "class", "row");
                    __builder2.OpenComponent<MyCheckBox>(18);
                    __builder2.AddComponentParameter(19, "PropertyName", "QuickAddEnabled");
                    __builder2.CloseComponent();
                    __builder2.CloseElement();
                }

                __builder2.OpenElement(20, "div");
                __builder2.AddAttribute(21, "class", "row");
                __builder2.OpenComponent<MyCheckBox>(22);
                __builder2.AddComponentParameter(23, "PropertyName", "CloseAndAdd");
                __builder2.CloseComponent();
                __builder2.CloseElement();
               
                __builder2.AddMarkupContent(24, "    \r\n        ");
                __builder2.OpenElement(25, "div");
                __builder2.AddAttribute(26, "class", "row mb-2");
                __builder2.OpenComponent<MyCheckBox>(27);
                __builder2.AddComponentParameter(28, "PropertyName", "CloseAndAddClone");
                // CloseAndAddClone is editable only while QuickAddEnabled or CloseAndAdd is true;
                // with both false it is disabled.
                __builder2.AddComponentParameter(29, "Disabled", !(Value.QuickAddEnabled) && !(Value.CloseAndAdd));
                __builder2.CloseComponent();
                __builder2.CloseElement();


                // The NextEntity heading and checkbox show only when the second open argument was
                // true.
                if (NextEntityAvailable) 
                {
                    __builder2.OpenElement(30, "span");
                    __builder2.AddAttribute(31, "style", "font-size:smaller;opacity:80%;");
                    __builder2.AddContent(32, Screen.Locate("Editace"));
                    __builder2.CloseElement();
                    __builder2.AddMarkupContent(33, "\r\n            <hr style=\"margin-top: 0px;margin-bottom: 5px;\">\r\n            ");
                    __builder2.OpenElement(34, "div");
                    __builder2.AddAttribute(35, "class", "row");
                    __builder2.OpenComponent<MyCheckBox>(36);
                    __builder2.AddComponentParameter(37, "PropertyName", "NextEntity");
                    __builder2.CloseComponent();
                    __builder2.CloseElement();

                }
            }));
            __builder.CloseComponent();
        }
    }
}
