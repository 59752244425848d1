/*
 * Shows a single read-only value as an h1 to h6 heading, optionally wrapped in a MyLabel with a
 * caption. The text comes from DefaultValue, formatted by MyControl.ConvertValueToString. Inside
 * an EditForm with a PropertyName, DefaultValue is loaded through a MyControl built at
 * initialization and reloaded whenever that field changes. Screen mode switches to a larger
 * heading, no label and a fixed bottom margin.
 */
using System.Diagnostics.CodeAnalysis;

using PridaTra;

using BraviVan.Models;

using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Forms;
using Microsoft.AspNetCore.Components.Rendering;


namespace BraviVan.Components
{
    public class MySummaryBox : ComponentBase
    {
        /// <summary>
        /// Heading level: the numeric value is appended to "h" to form the tag, so H3 renders an h3
        /// element.
        /// </summary>
        public enum HParam
        {
            H1 = 1,
            H2 = 2,
            H3 = 3,
            H4 = 4,
            H5 = 5,
            H6 = 6
        }

        public enum Mode
        {
            none,
            screen
        }

        /// <summary>
        /// This is the suffix of the wrapper's margin-bottom class. The default gives "mb-auto";
        /// screen mode sets "2", giving "mb-2".
        /// </summary>
        private string bm = "auto";

        /// <summary>
        /// Reading Value sets this as a side effect, through the out parameter of
        /// ConvertValueToString; NowrapString reads it.
        /// </summary>
        private bool Nowrap;
        private MyControl mc;
        [Parameter] public string Id { get; set; } = Guid.NewGuid().ToString();
        [Parameter] public bool NoLabel { get; set; }
        [Parameter] public int UseForQuickAdd { get; set; } = -1;
        [Parameter] public HParam TextHParam { get; set; } = HParam.H6;
        [Parameter] public string Width { get; set; } = "100%";
        [Parameter] public string? BoolTrue { get; set; }
        [Parameter] public Mode SumarryMode { get; set; } = Mode.none;

        [Parameter] public object? DefaultValue { get; set; } = null;


        [CascadingParameter(Name = "MyDialogId")]
        public string? MyDialogId { get; set; }

        [CascadingParameter(Name = "Screen")] public MyScreenData Screen { get; set; }
        [CascadingParameter] public EditContext? EditFormContext { get; set; }

        [Parameter] public MyDataFormating.DateTimeForm DateFormat { get; set; }

        /// <summary>
        /// The value is recomputed on every read: DefaultValue is formatted with DateFormat, and
        /// BoolTrue is passed through Screen.Locate. A conversion exception is reported through
        /// Screen.ShowError and yields an empty string, so rendering continues.
        /// </summary>
        public string Value
        {
            get
            {
                try
                {
                    return MyControl.ConvertValueToString(DefaultValue, DateFormat, Screen.Locate(BoolTrue, false, false), out Nowrap);
                }
                catch (Exception ex)
                {
                    Screen.ShowError(ex, false);
                    return string.Empty;
                }
            }
        }

        private string NowrapString
        {
            get
            {
                if (Nowrap) return @"text-nowrap";
                else return string.Empty;
            }
        }

        [Parameter] public string? PropertyName { get; set; }
        [Parameter] public string? Caption { get; set; }

        protected override async Task OnInitializedAsync()
        {
            // Without a Caption, the label falls back to the property name.
            if (Caption == null) Caption = PropertyName;

            // Screen mode overwrites TextHParam and NoLabel here, replacing any values given as
            // parameters.
            if (SumarryMode == Mode.screen)
            {
                TextHParam = HParam.H5;
                NoLabel = true;
                bm = "2";
            }
            // The MyControl is built with the summary setting type and the current text. Reading
            // Value here also sets Nowrap before the first render.
            mc = new(Screen, MyDialogId, EditFormContext, PropertyName, null, Caption, MyQuickAddSetting.SettingType.summary, UseForQuickAdd, null, null, Value);


            // Only with both an EditContext and a PropertyName is DefaultValue replaced by
            // mc.GetDefaultValue; otherwise the parameter is shown as given. Removing the handler
            // before adding it avoids a double subscription.
            if (EditFormContext != null && PropertyName != null)
            {
                DefaultValue = mc.GetDefaultValue(out string[] prpNames);
                EditFormContext.OnFieldChanged -= EditFormContext_OnFieldChanged;
                EditFormContext.OnFieldChanged += EditFormContext_OnFieldChanged;
            }
            // Awaiting the delay makes the method complete asynchronously, so Blazor renders once
            // at this await and again when initialization finishes.
            await Task.Delay(1);
        }

        private void EditFormContext_OnFieldChanged(object? sender, FieldChangedEventArgs e)
        {
            // Changes are ignored while mc.MyChange is set, and only changes to this component's
            // own PropertyName trigger a reload.
            if (mc.MyChange == false)
                if (e.FieldIdentifier.FieldName == PropertyName && mc != null)
                {
                    DefaultValue = mc.GetDefaultValue(out _);
                    StateHasChanged();
                }
        }

        protected override void BuildRenderTree(RenderTreeBuilder builder)
        {
            builder.OpenElement(0, "div");
            builder.AddAttribute(1, "class", "mb-" + bm);
            if (NoLabel)
            {
                AddValueHeading(builder);
            }
            else
            {
                builder.OpenComponent<MyLabel>(2);
                builder.AddComponentParameter(3, "Caption", Caption);
                builder.AddComponentParameter(4, "Content", (RenderFragment)AddValueHeading);
                builder.CloseComponent();
            }
            builder.CloseElement();
        }

        private void AddValueHeading(RenderTreeBuilder builder)
        {
            // An enum variable can hold any integer, and values outside 1 to 6 would form an
            // invalid tag name, so nothing is rendered for them.
            if (TextHParam < HParam.H1 || TextHParam > HParam.H6) return;
            // Sequence numbers start at 10 so they stay distinct from the enclosing builder's 0
            // and 1 when the heading is emitted inline in the NoLabel case.
            builder.OpenElement(10, "h" + (int)TextHParam);
            builder.AddAttribute(11, "class", NowrapString);
            builder.AddContent(12, Value);
            builder.CloseElement();
        }
    }
}
