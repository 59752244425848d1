/*
 * Renders a three-state checkbox (true, false or null) that is bound to a parent through BoolItem
 * and BoolItemChanged, or to a model field through a MyControl helper when an EditContext and
 * PropertyName are cascaded. Initialization builds the MyControl, reads the starting value and
 * subscribes to field-change and validation events, which Dispose removes. User input from oninput
 * or the arrow keys goes through ItemChanged, which sends the value to the parent callback and to
 * the model. BuildRenderTree writes no checked attribute, so the browser box is set through
 * Screen.Jsh.SetCheckBoxValue after the first render and after each keyboard or external change.
 */
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Forms;
using Microsoft.AspNetCore.Components.Rendering;
using Microsoft.AspNetCore.Components.Web;
using Microsoft.Extensions.Primitives;
using Microsoft.JSInterop;
using System.Threading.Tasks;
using System;
using System.ComponentModel.DataAnnotations;
using BraviVan.Models;

namespace BraviVan.Components
{
    public class MyCheckBox : ComponentBase, IDisposable
    {
        /// <summary>
        /// Validation messages filled through the out parameters of MyControl calls and passed to
        /// MyControlValidation on each render; null until one of those calls sets it.
        /// </summary>
        private string[] errors;
            [CascadingParameter(Name = "MyDialogId")] public string? MyDialogId {  get; set; }
        [CascadingParameter(Name = "Screen")] public MyScreenData? Screen {  get; set; }
        [CascadingParameter] public EditContext? EditFormContext { get; set; }
        [Parameter]
        public string? PropertyName { get; set; }
        [Parameter]
        public string? TabIndex { get; set; }
        [Parameter]
        public string Id { get; set; } = Guid.NewGuid().ToString();
        [Parameter]
        public bool Disabled { get; set; }
        [Parameter]
        public bool? BoolItem { get; set; }
        [Parameter]
        public EventCallback<bool?> BoolItemChanged { get; set; }
        /// <summary>
        /// Text shown beside the box: the localized "Yes" or "No" for true or false, and the
        /// literal " - " for null; Screen must be set.
        /// </summary>
        public string BoolItemString
        {
            get {
                if (BoolItem == true)
                    return Screen.Locate("Yes");
                else if (BoolItem == false)
                    return Screen.Locate("No");
                else
                    return " - ";
            }


        }
        [Parameter]
        public string Caption { get; set; }
        [Parameter]
        public int UseForQuickAdd { get; set; } = -1;


        [Parameter]
        public bool MMIFocus { get; set; } = true;
        private object DefaultValue { get; set; }
        private object Value { get; set; }
        private MyControl mc;
        /// <summary>
        /// Last Disabled value seen, so OnParametersSet forwards only changes to mc.
        /// </summary>
        private bool _disabled = false;
        protected override void OnParametersSet()
        {
            base.OnParametersSet();
            if (Disabled != _disabled)
            {
                _disabled = Disabled;
                if (mc != null)
                    mc.Disabled = Disabled;
            }
        }

        protected override async Task OnInitializedAsync()
        {
            // Without a caption, the property name becomes the key looked up through Screen.Locate
            // for the label.
            if(Caption == null)
                Caption = PropertyName;


            // Disabled is passed here once; afterwards only OnParametersSet updates mc.Disabled.
            mc = new MyControl(Screen, MyDialogId, EditFormContext, PropertyName, null, Caption, MyQuickAddSetting.SettingType.checkbox, (int)UseForQuickAdd, null, null, null, MyControl.TypeOfInput.stringType, Disabled);
            DefaultValue = BoolItem;
            // The model value replaces BoolItem only when both EditContext and PropertyName are
            // present; removing the handler before adding it keeps a single subscription if
            // initialization runs again.
            if (EditFormContext != null && PropertyName != null)
            {
                DefaultValue = mc.GetDefaultValue(out errors);
                EditFormContext.OnFieldChanged -= EditFormContext_OnFieldChanged;
                EditFormContext.OnFieldChanged += EditFormContext_OnFieldChanged;
            }
            if (mc.IsEditableScreen)
            {
                Screen.OnShowValidationMessage -= OnShowValidationMessage;
                Screen.OnShowValidationMessage += OnShowValidationMessage;
            }

            // A null start value leaves Value null and BoolItem as the parent passed it; a
            // non-null value is cast to bool?, so it must be a bool.
            if (DefaultValue != null)
            {
                Value = DefaultValue;
                BoolItem = (bool?)Value;
            }
            await Task.Delay(1);
        }

        protected async override Task OnAfterRenderAsync(bool firstRender)
        {
            // The browser box is synced once here; later changes are pushed by the handlers that
            // make them.
            if(firstRender)
                await Screen.Jsh.SetCheckBoxValue(Id, (bool?)Value); 
            await base.OnAfterRenderAsync(firstRender);
        }

        private async void EditFormContext_OnFieldChanged(object sender, FieldChangedEventArgs e)
        {
            // Notifications are ignored while mc.MyChange is set and for other fields; for its own
            // field the component rereads the model value, updates the browser box and re-renders.
            if (mc != null && ! mc.MyChange)
            {
                if (e.FieldIdentifier.FieldName == PropertyName)
                {
                    DefaultValue = mc.GetDefaultValue(out errors);
                    Value = DefaultValue;
                    BoolItem = (bool?)Value;
                    await Screen.Jsh.SetCheckBoxValue(Id, (bool?)Value);
                    StateHasChanged();
                }
            }
        }
        /// <summary>
        /// Common path for user changes: updates BoolItem, starts the parent callback without
        /// awaiting it, and when bound writes Value to the model, refreshing errors.
        /// </summary>
        private void ItemChanged()
        {
            BoolItem = (bool?)Value;
            BoolItemChanged.InvokeAsync((bool?)Value);
            if (EditFormContext != null && PropertyName != null && mc != null)
                mc.SetValue(Value, out errors);
        }

        public void OnShowValidationMessage(object sender, ValidationMessageEventArgs e)
        {
            // The current errors go in and the updated list comes back through the out argument;
            // the component re-renders only when the call returns true.
            if (mc != null && mc.OnShowValidationMessage(e, errors, out errors))
                StateHasChanged();
        }
        public void OnValueChange(ChangeEventArgs args)
        {

            // ItemChanged casts this to bool?, so the event value must be a bool or null.
            Value = args.Value;
            ItemChanged();

        }
        private async void OnKeyUp(KeyboardEventArgs key)
        {

            // The arrow keys cycle the three states: ArrowDown goes false → true → null → false,
            // and ArrowUp goes the other way, false → null → true → false.
            if (key.Key == "ArrowDown")
            {
                if (BoolItem == false)
                    Value = true;
                else if (BoolItem == true)
                    Value = null;
                else
                    Value = false;
                ItemChanged();
                // A keyboard change does not come from the browser box itself, so the box is set
                // explicitly.
                await Screen.Jsh.SetCheckBoxValue(Id, (bool?)Value);
            }
            if (key.Key == "ArrowUp")
            {
                if (BoolItem == false)
                    Value = null;
                else if (BoolItem == true)
                    Value = false;
                else
                    Value = true;
                ItemChanged();
                await Screen.Jsh.SetCheckBoxValue(Id, (bool?)Value);
            }
            // Enter without Shift moves focus to the next input in the same dialog, but only when
            // MMIFocus is true.
            if (key.Key == "Enter" && !key.ShiftKey && MMIFocus)
            {
                await Screen.FocusNextInput(Id, MyDialogId);
            }
        }

        /// <summary>
        /// Unsubscribes from Screen and EditContext, which can outlive this component, so their
        /// events stop calling it.
        /// </summary>
        public void Dispose()
        {
            if (Screen != null)
                Screen.OnShowValidationMessage -= OnShowValidationMessage;
            if (EditFormContext != null)
                EditFormContext.OnFieldChanged -= EditFormContext_OnFieldChanged; ;
            mc = null;
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Builds a label, an input group holding the checkbox and the state text, then the
        /// validation display; the sequence numbers are fixed constants so Blazor can diff renders.
        /// </summary>
        protected override void BuildRenderTree(RenderTreeBuilder builder)
        {
            builder.OpenElement(0, "p");

            builder.OpenElement(1, "label");
            builder.AddAttribute(2, "for", Id);
            builder.AddAttribute(3, "class", "lb-sm");
            builder.AddAttribute(4, "style", "margin-bottom:0px");
            builder.AddContent(5, Screen.Locate(Caption));
            builder.CloseElement();
            builder.AddMarkupContent(6, "    \r\n    ");

            builder.OpenElement(7, "div");
            builder.AddAttribute(8, "class", "input-group input-group-sm");

            builder.OpenElement(9, "div");
            builder.AddAttribute(10, "class", "input-group-text");
            builder.OpenElement(11, "input");
            builder.AddAttribute(12, "id", Id);
            builder.AddAttribute(13, "class", "form-check-input mt-0 ");
            builder.AddAttribute(14, "type", "checkbox");
            builder.AddAttribute(15, "style", "margin-top:0px");
            // The disabled attribute follows mc.IsReadOnlyDialog rather than the Disabled
            // parameter; mc must already exist when rendering.
            builder.AddAttribute(16, "disabled", mc.IsReadOnlyDialog);
            builder.AddAttribute(17, "data-dialogId", MyDialogId);
            builder.AddAttribute(18, "aria-label", "input");
            builder.AddAttribute(19, "oninput", EventCallback.Factory.Create<ChangeEventArgs>(this, OnValueChange));
            builder.AddAttribute(20, "onkeyup", EventCallback.Factory.Create<KeyboardEventArgs>(this, OnKeyUp));
            builder.AddAttribute(21, "tabindex", TabIndex);
            builder.CloseElement();
            builder.CloseElement();
            builder.AddMarkupContent(22, "\r\n        ");

            builder.OpenElement(23, "span");
            builder.AddAttribute(24, "class", "input-group-text");
            builder.AddContent(25, BoolItemString);
            builder.CloseElement();

            builder.CloseElement();
            builder.AddMarkupContent(26, "\r\n\r\n    ");

            builder.OpenComponent<MyControlValidation>(27);
            builder.AddComponentParameter(28, "Errors", errors);
            builder.AddComponentParameter(29, "Mc", mc);
            builder.CloseComponent();

            builder.CloseElement();
        }
    }
}
