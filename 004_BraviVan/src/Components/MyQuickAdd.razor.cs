/*
 * Shows a quick-add bar docked at the bottom of the page as a modal, for the form model that an
 * enclosing EditContext supplies. At initialisation it reads the summary settings' properties from
 * that model by reflection and joins them into a header line. Each render then lays out one input
 * component per setting in SerialNumber order, followed by Add, optional Selected, Detail and
 * close buttons. It saves no data itself: clicks, Escape, Shift+Enter and outside clicks only
 * raise callbacks, which receive Props or Title. During rendering, Id is set to the first
 * non-summary field, and the first OnAfterRenderAsync focuses that field.
 */
using PridaTra;
using BraviVan.Models;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Forms;
using Microsoft.AspNetCore.Components.Rendering;
using Microsoft.AspNetCore.Components.Web;
using Microsoft.JSInterop;
namespace BraviVan.Components
{
    public class MyQuickAdd : ComponentBase
    {
        /// <summary>
        /// Stays false until an OnAfterRenderAsync call has finished its one-second wait.
        /// OutSideClicked passes outside clicks on only once this is true.
        /// </summary>
        private bool OutSideEnabled;
        /// <summary>
        /// Filled in by BuildRenderTree, not by a parameter. Because it is only assigned while
        /// null, the field chosen on the first render stays the focus target for good.
        /// </summary>
        private string Id { get; set; }
        /// <summary>
        /// A new Guid for each instance, so several open modals never share a DOM id. It is used
        /// both as the outer div's id and as the argument to the script registration in
        /// OnInitializedAsync.
        /// </summary>
        private string ModalId { get; set; } = Guid.NewGuid().ToString();
        /// <summary>
        /// Given to the Add button as its element id.
        /// </summary>
        public string SaveButtonId { get; set; } = Guid.NewGuid().ToString();
        /// <summary>
        /// Cascaded by the name "Screen". It supplies Jsh for the focus, blur and script calls and
        /// Locate for the displayed texts.
        /// </summary>
        [CascadingParameter(Name = "Screen")] public MyScreenData Screen { get; set; }
        [Parameter] public string Title { get; set; }
        /// <summary>
        /// When true, an extra button is rendered that raises OnSelectedClick.
        /// </summary>
        [Parameter] public bool HasSelected { get; set; }
        [Parameter] public EventCallback OnCloseClick { get; set; }
        /// <summary>
        /// Required. OnInitializedAsync throws without it, and its Model is the object whose
        /// properties the summary line reads.
        /// </summary>
        [CascadingParameter] public EditContext EditFormContext { get; set; }
        [Parameter] public EventCallback<string> OutSideClick { get; set; }
        /// <summary>
        /// Gets the whole Props collection, not a single value, from both the Add button and
        /// Shift+Enter.
        /// </summary>
        [Parameter] public EventCallback<IEnumerable<MyQuickAddSetting>> OnAddClick { get; set; }
        [Parameter] public EventCallback<IEnumerable<MyQuickAddSetting>> OnDetailClick { get; set; }
        [Parameter] public EventCallback<string> OnSelectedClick { get; set; }
        /// <summary>
        /// Settings that drive both the summary text and the rendered fields. Items are matched on
        /// TypeSetting and SerialNumber.
        /// </summary>
        [Parameter] public IEnumerable<MyQuickAddSetting> Props { get; set; }
        /// <summary>
        /// Built once in OnInitializedAsync. Later changes to the model do not update it.
        /// </summary>
        public string Summary = "";
        /// <summary>
        /// Only settings of type summary with SerialNumber 0 feed the header, and they are taken in
        /// Props order, not sorted. Example: two such settings whose properties hold "A12" and null
        /// give "A12, ?".
        /// </summary>
        protected override async Task OnInitializedAsync()
        {
            // Inside an EditForm the EditContext is cascaded. Used outside one, the component
            // stops here at initialisation.
            if (EditFormContext is null) throw new Exception("EditFormContext is missing");
            if (Props is not null)
            {
                foreach (var item1 in Props.Where(e => e.TypeSetting == MyQuickAddSetting.SettingType.summary && e.SerialNumber == 0).ToList())
                {
                    var s = "?";
                    // PropertyName must name a public property of the model's runtime type.
                    // Otherwise GetProperty returns null and the GetValue call throws.
                    var o = EditFormContext.Model.GetType().GetProperty(item1.PropertyName).GetValue(EditFormContext.Model);
                    // A null property value appears in the summary as "?".
                    if (o is not null) s = o.ToString();
                    // The first value goes in without a separator, and each later one is prefixed
                    // with ", ".
                    if (Summary == "")
                        Summary = s;
                    else
                        Summary += ", " + s;
                }
            }
            // Passes ModalId to the page-level script function so it can locate this modal's
            // element.
            await Screen.Jsh.JSRuntime.InvokeAsync<object>("window.modalFocusHandler.addEvent", ModalId);
        }
        /// <summary>
        /// Runs after every render. The first render has already executed BuildRenderTree, so Id
        /// holds the first non-summary field's id by the time FocusElement is called.
        /// </summary>
        protected override async Task OnAfterRenderAsync(bool firstRender)
        {
            if (firstRender)
            {
                await Screen.Jsh.FocusElement(Id);
            }
            // Every render waits one second before setting the flag. Only the first completion
            // changes anything, because the flag is never reset.
            await Task.Delay(1000);
            OutSideEnabled = true;
        }
        /// <summary>
        /// The mouse arguments are ignored. Closing is left entirely to the parent's OnCloseClick
        /// handler.
        /// </summary>
        public async Task CloseDialog(MouseEventArgs args)
        {
            await OnCloseClick.InvokeAsync();
        }
        /// <summary>
        /// The button's string argument is ignored, and the parent receives the full settings
        /// collection.
        /// </summary>
        private async Task AddSelected(string menuItem)
        {
            await OnAddClick.InvokeAsync(Props);
        }
        /// <summary>
        /// Title is the argument, so a parent that hosts several quick-adds can tell which one was
        /// clicked outside.
        /// </summary>
        private async void OutSideClicked()
        {
            if (OutSideEnabled) await OutSideClick.InvokeAsync(Title);
        }
        /// <summary>
        /// Like AddSelected, this ignores the button argument and hands over Props.
        /// </summary>
        private async Task DetailSelected(string menuItem)
        {
            await OnDetailClick.InvokeAsync(Props);
        }
        /// <summary>
        /// Unlike the other handlers, this forwards the button's string argument unchanged.
        /// </summary>
        private async Task ShowSelected(string menuItem)
        {
            await OnSelectedClick.InvokeAsync(menuItem);
        }
        /// <summary>
        /// Attached to the outer modal div, so key presses that bubble up from any input inside
        /// reach it. The two checks are independent ifs.
        /// </summary>
        private async void OnKeyDown(KeyboardEventArgs key)
        {
            if (key.Key == "Escape")
            {
                await OnCloseClick.InvokeAsync();
            }
            if (key.ShiftKey && key.Key == "Enter")
            {
                // The input being edited loses focus before the callback, so the browser raises its
                // change event. Focus goes to no button: the same Enter would click it and add again.
                await Screen.Jsh.BlurElement();
                await OnAddClick.InvokeAsync(Props);
            }
        }
        /// <summary>
        /// Sequence numbers are fixed per source position, and each field type has its own range.
        /// This lets Blazor's diff match elements across renders even when the set of settings
        /// changes.
        /// </summary>
        protected override void BuildRenderTree(RenderTreeBuilder builder)
        {
            builder.OpenElement(0, "div");
            builder.AddAttribute(1, "id", ModalId);
            builder.AddAttribute(2, "class", "modal");
            builder.AddAttribute(3, "tabindex", "-1");
            builder.AddAttribute(4, "style", "display:block;background-color:rgba(150, 150, 150, 0.18);");
            // The handler is wrapped as an Action because OnKeyDown returns void rather than Task.
            builder.AddAttribute(5, "onkeydown", new Action<KeyboardEventArgs>(OnKeyDown));
            builder.OpenElement(6, "div");
            builder.AddAttribute(7, "class", "modal-frame fixed-bottom");
            builder.AddAttribute(8, "role", "document");
            // OutsideHandleContainer wraps all the visible content. Its OnClickOutside is routed
            // through OutSideClicked and its enable flag.
            builder.OpenComponent<OutsideHandleContainer>(9);
            builder.AddComponentParameter(10, "OnClickOutside", new Action(OutSideClicked));
            builder.AddAttribute(11, "ChildContent", (RenderFragment)(content =>
            {
                content.OpenElement(12, "div");
                content.AddAttribute(13, "class", "modal-content modal-bottom");
                content.OpenElement(14, "div");
                content.AddAttribute(15, "class", "modal-body bg-light");
                content.OpenElement(16, "div");
                content.AddAttribute(17, "class", "row");
                content.OpenElement(18, "div");
                content.AddAttribute(19, "class", "col");
                content.OpenElement(20, "div");
                content.AddAttribute(21, "class", "font-weight-bold");
                content.AddMarkupContent(22, "<span class=\"oi oi-account-login\" aria-hidden=\"true\"></span>\r\n                                    ");
                // The title is passed through Screen.Locate before display. The summary built at
                // initialisation goes on a second line.
                content.AddContent(23, Screen.Locate(Title, false, false));
                content.AddMarkupContent(24, "<br>");
                content.AddContent(25, Summary);
                content.CloseElement();
                content.CloseElement();
                // ToList takes a snapshot of the sorted order. Fields appear by SerialNumber
                // whatever the order of Props.
                foreach (var item in Props.OrderBy(x => x.SerialNumber).ToList())
                {
                    // Summary settings are skipped because they are read-only displays or header
                    // text, not input fields.
                    if (Id == null && item.TypeSetting != MyQuickAddSetting.SettingType.summary)
                        Id = item.Id;
                    // Each type gets a column with its own max-width, so the fields share one row
                    // in the bar.
                    if (item.TypeSetting == MyQuickAddSetting.SettingType.combo)
                    {
                        content.OpenElement(26, "div");
                        content.AddAttribute(27, "class", "col");
                        content.AddAttribute(28, "style", "max-width:220px;");
                        content.OpenComponent<MyCombobox>(29);
                        content.AddComponentParameter(30, "InputId", item.Id);
                        // For combo settings, Params must hold a ParamsHelper or null. Any other
                        // type makes this cast throw.
                        content.AddComponentParameter(31, "Params", (ParamsHelper)item.Params);
                        content.AddComponentParameter(32, "Caption", item.PropertyCaption);
                        content.AddComponentParameter(33, "TypeCombo", MyCombobox.ComboType.add);
                        content.AddComponentParameter(34, "PropertyName", item.PropertyName);
                        content.AddComponentParameter(35, "AutoFill", true);
                        content.CloseComponent();
                        content.CloseElement();
                    }
                    // Date, datetime and time settings all use MyDateTimePicker and differ only in
                    // TypeOfPicker and column width.
                    if (item.TypeSetting == MyQuickAddSetting.SettingType.date)
                    {
                        content.OpenElement(36, "div");
                        content.AddAttribute(37, "class", "col");
                        content.AddAttribute(38, "style", "max-width:180px;");
                        content.OpenComponent<MyDateTimePicker>(39);
                        content.AddComponentParameter(40, "Id", item.Id);
                        content.AddComponentParameter(41, "Caption", item.PropertyCaption);
                        content.AddComponentParameter(42, "TypeOfPicker", MyDateTimePicker.PickerType.date);
                        content.AddComponentParameter(43, "PropertyName", item.PropertyName);
                        content.CloseComponent();
                        content.CloseElement();
                    }
                    if (item.TypeSetting == MyQuickAddSetting.SettingType.datetime)
                    {
                        content.OpenElement(44, "div");
                        content.AddAttribute(45, "class", "col");
                        content.AddAttribute(46, "style", "max-width:280px;");
                        content.OpenComponent<MyDateTimePicker>(47);
                        content.AddComponentParameter(48, "Id", item.Id);
                        content.AddComponentParameter(49, "Caption", item.PropertyCaption);
                        content.AddComponentParameter(50, "TypeOfPicker", MyDateTimePicker.PickerType.datetime);
                        content.AddComponentParameter(51, "PropertyName", item.PropertyName);
                        content.CloseComponent();
                        content.CloseElement();
                    }
                    if (item.TypeSetting == MyQuickAddSetting.SettingType.time)
                    {
                        content.OpenElement(52, "div");
                        content.AddAttribute(53, "class", "col");
                        content.AddAttribute(54, "style", "max-width:150px;");
                        content.OpenComponent<MyDateTimePicker>(55);
                        content.AddComponentParameter(56, "Id", item.Id);
                        content.AddComponentParameter(57, "Caption", item.PropertyCaption);
                        content.AddComponentParameter(58, "TypeOfPicker", MyDateTimePicker.PickerType.time);
                        content.AddComponentParameter(59, "PropertyName", item.PropertyName);
                        content.CloseComponent();
                        content.CloseElement();
                    }
                    // An if/else chain starts here, after separate ifs. Each item has a single
                    // TypeSetting, so at most one branch renders for it.
                    if (item.TypeSetting == MyQuickAddSetting.SettingType.checkbox)
                    {
                        content.OpenElement(60, "div");
                        content.AddAttribute(61, "class", "col");
                        content.AddAttribute(62, "style", "max-width:100px;");
                        content.OpenComponent<MyCheckBox>(63);
                        content.AddComponentParameter(64, "Id", item.Id);
                        content.AddComponentParameter(65, "Caption", item.PropertyCaption);
                        content.AddComponentParameter(66, "PropertyName", item.PropertyName);
                        content.CloseComponent();
                        content.CloseElement();
                    }
                    else if (item.TypeSetting == MyQuickAddSetting.SettingType.longValue)
                    {
                        content.OpenElement(67, "div");
                        content.AddAttribute(68, "class", "col");
                        content.AddAttribute(69, "style", "max-width:120px;");
                        content.OpenComponent<MyInputBox>(70);
                        content.AddComponentParameter(71, "Id", item.Id);
                        content.AddComponentParameter(72, "Caption", item.PropertyCaption);
                        content.AddComponentParameter(73, "PropertyName", item.PropertyName);
                        content.CloseComponent();
                        content.CloseElement();
                    }
                    else if (item.TypeSetting == MyQuickAddSetting.SettingType.decimalValue)
                    {
                        content.OpenElement(74, "div");
                        content.AddAttribute(75, "class", "col");
                        content.AddAttribute(76, "style", "max-width:120px;");
                        content.OpenComponent<MyInputBox>(77);
                        content.AddComponentParameter(78, "Id", item.Id);
                        content.AddComponentParameter(79, "Caption", item.PropertyCaption);
                        content.AddComponentParameter(80, "PropertyName", item.PropertyName);
                        content.CloseComponent();
                        content.CloseElement();
                    }
                    else if (item.TypeSetting == MyQuickAddSetting.SettingType.value)
                    {
                        content.OpenElement(81, "div");
                        content.AddAttribute(82, "class", "col");
                        content.AddAttribute(83, "style", "max-width:150px;");
                        content.OpenComponent<MyInputBox>(84);
                        content.AddComponentParameter(85, "Id", item.Id);
                        content.AddComponentParameter(86, "Caption", item.PropertyCaption);
                        content.AddComponentParameter(87, "PropertyName", item.PropertyName);
                        content.CloseComponent();
                        content.CloseElement();
                    }
                    else if (item.TypeSetting == MyQuickAddSetting.SettingType.summary && item.SerialNumber > 0)
                    {
                        // Without a PropertyName the box shows the fixed StringValue. With one, it
                        // receives the property name instead.
                        if (item.PropertyName == null)
                        {
                            content.OpenElement(88, "div");
                            content.AddAttribute(89, "class", "col");
                            content.AddAttribute(90, "style", "max-width:100px;");
                            content.OpenComponent<MySummaryBox>(91);
                            content.AddComponentParameter(92, "Id", item.Id);
                            content.AddComponentParameter(93, "Caption", item.PropertyCaption);
                            content.AddComponentParameter(94, "DefaultValue", item.StringValue);
                            content.CloseComponent();
                            content.CloseElement();
                        }
                        else
                        {
                            content.OpenElement(95, "div");
                            content.AddAttribute(96, "class", "col");
                            content.AddAttribute(97, "style", "max-width:100px;");
                            content.OpenComponent<MySummaryBox>(98);
                            content.AddComponentParameter(99, "Id", item.Id);
                            content.AddComponentParameter(100, "Caption", item.PropertyCaption);
                            content.AddComponentParameter(101, "PropertyName", item.PropertyName);
                            content.CloseComponent();
                            content.CloseElement();
                        }
                    }
                }
                // The button row follows the fields in the same row.
                content.OpenElement(102, "div");
                content.AddAttribute(103, "class", "col");
                content.AddAttribute(104, "style", "padding-top:10px;");
                content.OpenElement(105, "div");
                content.AddAttribute(106, "class", "row");
                content.OpenElement(107, "div");
                content.AddAttribute(108, "class", "col");
                content.AddAttribute(109, "style", "max-width:60px;");
                content.OpenComponent<MyButton>(110);
                content.AddComponentParameter(111, "Id", SaveButtonId);
                content.AddComponentParameter(112, "Title", "Add");
                content.AddComponentParameter(113, "Image", "plus");
                // With this as the receiver, the component renders again after the handler
                // completes.
                content.AddComponentParameter(114, "OnClick", EventCallback.Factory.Create<string>(this, AddSelected));
                // The tooltip names the same Shift+Enter shortcut that OnKeyDown handles.
                content.AddComponentParameter(115, "ToolTip", "Přidat záznam (Shift+Enter)");
                content.CloseComponent();
                content.CloseElement();
                // The Selected button has no tooltip or id and exists only when the parent sets
                // HasSelected.
                if (HasSelected)
                {
                    content.OpenElement(116, "div");
                    content.AddAttribute(117, "class", "col");
                    content.AddAttribute(118, "style", "max-width:60px;");
                    content.OpenComponent<MyButton>(119);
                    content.AddComponentParameter(120, "Title", "Vybrane");
                    content.AddComponentParameter(121, "Image", "box");
                    content.AddComponentParameter(122, "OnClick", EventCallback.Factory.Create<string>(this, ShowSelected));
                    content.CloseComponent();
                    content.CloseElement();
                }
                content.OpenElement(123, "div");
                content.AddAttribute(124, "class", "col");
                content.AddAttribute(125, "style", "max-width:60px;");
                content.OpenComponent<MyButton>(126);
                content.AddComponentParameter(127, "Title", "Detail");
                content.AddComponentParameter(128, "Image", "browser");
                content.AddComponentParameter(129, "OnClick", EventCallback.Factory.Create<string>(this, DetailSelected));
                // TabIndex -1 keeps Detail out of keyboard tab order, so tabbing from the fields
                // reaches Add.
                content.AddComponentParameter(130, "TabIndex", -1);
                content.AddComponentParameter(131, "ToolTip", "Otevřít editační dialog");
                content.CloseComponent();
                content.CloseElement();
                content.CloseElement();
                content.CloseElement();
                // Whitespace markup between the button row and the close column.
                content.AddMarkupContent(132, "\r\n                        \r\n                            ");
                content.OpenElement(133, "div");
                content.AddAttribute(134, "class", "col-auto");
                content.OpenElement(135, "button");
                content.AddAttribute(136, "type", "button");
                content.AddAttribute(137, "class", "btn-close btn-sm");
                content.AddAttribute(138, "data-dismiss", "modal");
                // The close button is also left out of tab order, and Escape in OnKeyDown gives
                // the keyboard route to close.
                content.AddAttribute(139, "tabindex", "-1");
                content.AddAttribute(140, "aria-label", "Close");
                content.AddAttribute(141, "onclick", EventCallback.Factory.Create<MouseEventArgs>(this, CloseDialog));
                // The localized close text gets an "(Esc)" suffix to point at the keyboard
                // shortcut.
                content.AddAttribute(142, "title", string.Format("{0} {1}", Screen.Locate("Zavrit", false, false), "(Esc)"));
                content.CloseElement();
                content.CloseElement();
                // Closes the col, row, modal-body and modal-content elements opened at the top of
                // ChildContent.
                content.CloseElement();
                content.CloseElement();
                content.CloseElement();
            }));
            // Closes the OutsideHandleContainer, then the modal-frame div and finally the outer
            // modal div.
            builder.CloseComponent();
            builder.CloseElement();
            builder.CloseElement();
        }
    }
}
