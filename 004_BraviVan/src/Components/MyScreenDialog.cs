using System;
using System.Linq;
using System.Threading.Tasks;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Rendering;
using Microsoft.AspNetCore.Components.Web;
using PridaTra;
using BraviVan.Models;

namespace BraviVan.Components
{
    /// <summary>
    /// My own implementation of dialog control
    /// </summary>
    public partial class MyScreenDialog : ComponentBase, IMyDialog
    {
        /// <summary>
        /// Parameters for dialog
        /// </summary>
        public class OpenArgs
        {
            /// <summary>
            /// Parameters for dialog
            /// </summary>
            /// <param name="dialogAction"></param>
            /// <param name="screenDialog"></param>
            /// <param name="paramsArray"></param>
            public OpenArgs(EventCallback<object[]> dialogAction, MyScreenDialog screenDialog, object[] paramsArray)
            {
                this.DialogAction = dialogAction;
                this.ScreenDialog = screenDialog;
                this.ParamsArray = paramsArray;
            }
            private EventCallback<object[]> DialogAction { get; set; }
            /// <summary>
            /// Run action on confirmed dialog before hiding dialog
            /// </summary>
            /// <param name="paramsArray"></param>
            /// <returns></returns>
            public async Task RunAction(object[] paramsArray)
            {
                // Nothing runs when no callback was supplied or the dialog reference is null.
                if (this.DialogAction.HasDelegate && this.ScreenDialog != null)
                {
                    bool show = !this.ScreenDialog.IsHidden;
                    // The dialog is hidden while the caller's action runs, so any dialog or
                    // message the action opens is not covered by this one. It is shown again
                    // afterwards only if it was visible before.
                    if (show) this.ScreenDialog.ChangeVisibility(false);
                    await this.DialogAction.InvokeAsync(paramsArray);
                    if (show) this.ScreenDialog.ChangeVisibility(true);
                }
            }
            /// <summary>
            /// Dialog that runs action
            /// </summary>
            public MyScreenDialog ScreenDialog { get; set; }
            /// <summary>
            /// Dialog parameters
            /// </summary>
            public object[] ParamsArray { get; set; }
        }
        /// <summary>
        /// Dialog status
        /// </summary>
        public enum DiagStatus
        {
            /// <summary>
            /// Dialog is hidden
            /// </summary>
            hidden,
            /// <summary>
            /// Dialog is shown
            /// </summary>
            detail
        }

        /// <summary>
        /// Dialog result
        /// </summary>
        public enum DiagResult
        {
            /// <summary>
            /// No result set
            /// </summary>
            none,
            /// <summary>
            /// Dialog confirmed via Enter key or OK click
            /// </summary>
            ok
        }
        /// <summary>
        /// Dialog status
        /// </summary>
        public DiagStatus Status { get; set; } = DiagStatus.hidden;
        /// <summary>
        /// Dialog result
        /// </summary>
        public DiagResult Result { get; set; } = DiagResult.none;
        /// <summary>
        /// Dialog show time ticks
        /// </summary>
        public long? ShowTimeTicks { get; private set; } = null;
        private bool ActiveDialogSet = false;
        /// <summary>
        /// Selected dialog tab index
        /// </summary>
        public int? SelectedTab { get; set; } = null;
        /// <summary>
        /// Dialog tab control
        /// </summary>
        public string TabControl { get; set; } = null;
        /// <summary>
        /// Close dialog arguments as array of parameters
        /// </summary>
        public object[] CloseArgs { get; set; } = null;
        /// <summary>
        /// Dialog reference
        /// </summary>
        public MyDialog Dialog { get; set; } = null;

        /// <summary>
        /// Render dialog
        /// </summary>
        public void Render()
        {
            this.StateHasChanged();
        }

        /// <summary>
        /// Show dialog
        /// </summary>
        /// <param name="caption"></param>
        /// <param name="paramarray"></param>
        /// <param name="dialogAction"></param>
        /// <returns></returns>
        /// <exception cref="MyException"></exception>
        public async Task ShowDialog(string caption, object[] paramarray, EventCallback<object[]> dialogAction)
        {
            try
            {
                this.CloseArgs = null;
                // Clearing this flag lets OnAfterRenderAsync register the dialog as active and
                // focus it once more after this showing.
                this.ActiveDialogSet = false;
                // A fresh instance of the same screen type is created on every show, so field
                // values from the previous opening never carry over. DialogScreen must already be
                // set (via the parameter), otherwise GetType throws and the error is shown instead
                // of the dialog.
                this.DialogScreen = Activator.CreateInstance(this.DialogScreen.GetType());
                // Recorded in UTC ticks, and reset to null on hide, so a non-null value means the
                // dialog is currently open.
                this.ShowTimeTicks = DateTimeOffset.UtcNow.Ticks;
                this.Result = DiagResult.none;
                // The caption is checked after the state reset, so a missing caption still leaves
                // CloseArgs, Result and the screen instance cleared.
                if (string.IsNullOrEmpty(caption)) throw new MyException("Dialog caption is missing");
                this.DialogTitle = caption;
                // The progress bar covers both shown callbacks, because they may load data. If
                // either one throws, HideProgressbar is skipped here and ShowError in the catch
                // hides the bar as it reports the error.
                Screen.ShowProgressbar("Nacitani");
                await OnShown.InvokeAsync(paramarray);
                await OnShownWithParam.InvokeAsync(new OpenArgs(dialogAction,this,paramarray));
                Screen.HideProgressbar();
                // The dialog becomes visible and detailed only after the callbacks finish, so the
                // content renders with the data they loaded.
                this.IsHidden = false;
                this.Status = DiagStatus.detail;
                if (!GlobalFunctions.IsNullString(this.DataTypeName))
                {
                    // Only the first grid for the data type is used for arrow navigation. When no
                    // grid matches, gr stays null and the navigation arrow is not rendered.
                    this.gr = this.Screen.GetGridExe(this.DataTypeName).FirstOrDefault();
                }
                this.StateHasChanged();
            }
            catch (Exception e)
            {
                this.Result = DiagResult.none;
                Screen.ShowError(e, false);
            }
        }
        /// <summary>
        /// On after render is called
        /// </summary>
        /// <param name="firstRender"> is it firrst retnder</param>
        /// <returns></returns>
        protected override async Task OnAfterRenderAsync(bool firstRender)
        {
            // This runs once per showing, after MyDialog has reported itself through OnShown or
            // the reference capture. Without the flag, focus would be taken back on every
            // re-render.
            if (!this.ActiveDialogSet && this.Dialog != null)
            {
                this.ActiveDialogSet = true;
                this.Screen.SetActiveDialog(this);
                await Screen.Jsh.FocusElement(this.Dialog?.Id);
            }
        }
        /// <summary>
        /// Change dialog visibility
        /// </summary>
        /// <param name="visible">new visibility value</param>
        public void ChangeVisibility(bool visible)
        {
            this.IsHidden = !visible;
            this.StateHasChanged();
        }
        /// <summary>
        /// Hide dialog
        /// </summary>
        public void HideDialog()
        {
            try
            {
                this.Status = DiagStatus.hidden;
                this.ShowTimeTicks = null;
                // The dialog is unregistered as active before OnClosed runs. OnClosed is not
                // awaited, so the handler may still be running when the dialog reference is
                // cleared and the component re-renders.
                this.Screen.SetActiveDialog(null);
                this.OnClosed.InvokeAsync();
                // Dropping the reference makes the next showing wait for the new MyDialog before
                // focusing.
                this.Dialog = null;
                this.StateHasChanged();
            }
            catch (Exception e)
            {
                Screen.ShowError(e, false);
            }
        }
        /// <summary>
        /// Don't use!
        /// </summary>
        /// <param name="did"></param>
        private void DialogShown(MyDialog did)
        {
            this.Dialog = did;
        }
        /// <summary>
        /// Don't use!
        /// </summary>
        public bool IsActive { get; set; }
    }
    /// <summary>
    /// My Screen Dialog implementation
    /// </summary>
    public partial class MyScreenDialog : ComponentBase, IMyDialog, IDisposable
    {
        /// <summary>
        /// Screen data
        /// </summary>
        [CascadingParameter(Name = "Screen")]
        public MyScreenData Screen { get; set; }

        /// <summary>
        /// Dialog Id
        /// </summary>
        public string Name { get; set; }
        /// <summary>
        /// Dialog is editable
        /// </summary>
        public bool IsEditable { get { return false; } }
        /// <summary>
        /// Dialog is open
        /// </summary>
        public bool IsOpen { get { return this.Status != DiagStatus.hidden; } }
        /// <summary>
        /// Screen variable of dialog
        /// </summary>
        [Parameter]
        public object DialogScreen { get; set; }
        /// <summary>
        /// Dialog title
        /// </summary>
        [Parameter]
        public string DialogTitle { get; set; }
        /// <summary>
        /// Type name of dialog data
        /// </summary>
        [Parameter]
        public string DataTypeName { get; set; }
        /// <summary>
        /// Event invoked when selected changes
        /// </summary>
        [Parameter]
        public EventCallback<object> SelectedChanged { get; set; }
        /// <summary>
        /// Width of dialog
        /// </summary>
        [Parameter]
        public MyDialog.WidthType Width { get; set; } = MyDialog.WidthType.extraLarge;
        /// <summary>
        /// Height of dialog
        /// </summary>
        [Parameter]
        public MyDialog.HeightType Height { get; set; } = MyDialog.HeightType.full;
        /// <summary>
        /// Is dialog hidden
        /// </summary>
        [Parameter]
        public bool IsHidden { get; set; } = false;
        /// <summary>
        /// Layout rendering code for is hidden
        /// </summary>
        private string IsHiddenString
        {
            get
            {
                // Hiding uses only CSS, so the MyDialog subtree and its state stay alive while it
                // is temporarily hidden.
                if (this.IsHidden) return "display:none;";
                return "";
            }
        }
        /// <summary>
        /// Dialog zindex value
        /// </summary>
        public int Zindex { get; set; } = 1050;
        /// <summary>
        /// Content of dialog
        /// </summary>
        [Parameter]
        public RenderFragment<MyScreenData> DialogContent { get; set; }
        /// <summary>
        /// Dialog buttons fragment
        /// </summary>
        [Parameter]
        public RenderFragment<MyScreenData> DialogButtons { get; set; }
        /// <summary>
        /// On showing dialog with parameters from caller
        /// </summary>
        [Parameter]
        public EventCallback<object[]> OnShown { get; set; }
        /// <summary>
        /// On request to API is finished
        /// </summary>
        [Parameter]
        public EventCallback<ApiWorkerRequest> OnRequestCompleted { get; set; }
        /// <summary>
        /// On showing dialog with parameters from caller
        /// </summary>
        [Parameter]
        public EventCallback<OpenArgs> OnShownWithParam { get; set; }
        /// <summary>
        /// On hiding dialog
        /// </summary>
        [Parameter]
        public EventCallback<object[]> OnClosed { get; set; }
        /// <summary>
        /// On dialog key press
        /// </summary>
        [Parameter]
        public EventCallback<KeyboardEventArgs> OnKeyDown { get; set; }
        /// <summary>
        /// On Shift+Enter pressed in dialog
        /// </summary>
        [Parameter]
        public EventCallback OnShiftEnter { get; set; }
        protected override void OnParametersSet()
        {
            base.OnParametersSet();
            // Name follows the screen's type name, so it is empty until DialogScreen is supplied.
            if (this.DialogScreen != null)
            {
                this.Name = this.DialogScreen.GetType().Name;
            }
        }
        /// <summary>
        /// Key press handle
        /// inherited dialogs can cancel KeyDown with own value
        /// </summary>
        /// <param name="args"></param>
        private async Task KeyDown(KeyboardEventArgs args)
        {
            // Shift+Enter is checked first, so it never reaches OnKeyDown as a plain Enter.
            if (args.ShiftKey && args.Key == "Enter")
            {
                await OnShiftEnter.InvokeAsync();
            }
            else if (args.Key == "ArrowDown" || args.Key == "ArrowUp")
            {
                // Arrow keys step through records only when no grid on the screen has focus or
                // selection and this dialog has a grid. Otherwise they are swallowed and not
                // passed to OnKeyDown.
                if (!Screen.HasGridSelected() && gr != null)
                {
                    // ArrowUp moves to the previous record and ArrowDown to the next.
                    await this.GoNext(args.Key == "ArrowUp");
                }
            }
            else
            {
                await OnKeyDown.InvokeAsync(args);
            }
        }
        /// <summary>
        /// DEBUG: Data entity in dialog name
        /// </summary>
        public string EntityName { get { return null; } }
        /// <summary>
        /// DEBUG: Is dialog read only
        /// </summary>
        public bool IsReadOnly { get { return false; } }
        /// <summary>
        /// DEBUG: Is it possible to delete this screen data
        /// </summary>
        public bool CanDelete { get { return true; } }
        /// <summary>
        /// DEBUG: Dialog buttons are set
        /// </summary>
        public bool HasButtons { get { return this.Dialog?.HasButtons??false; } }
        /// <summary>
        /// DEBUG: It's a new screen data
        /// </summary>
        public bool IsNewEntity { get { return false; } }
        /// <summary>
        /// DEBUG: Is combobox opened
        /// </summary>
        public bool ComboIsOpen { get; set; } = false;
        /// <summary>
        /// Initializator
        /// </summary>
        protected override void OnInitialized()
        {
            try
            {
                // Registration happens at initialisation, so Screen must already be cascaded. A
                // failure is reported to the user rather than thrown.
                Screen.AddDialog(this);
            }
            catch (Exception e)
            {
                Screen.ShowError(e, false);
            }
            base.OnInitialized();
        }
        /// <summary>
        /// Show next record in list
        /// </summary>
        /// <param name="up"></param>
        /// <returns></returns>
        private async Task GoNext(bool up)
        {
            if (this.gr != null)
            {
                await this.gr.ChangeSelectedItem(up);
                // Listeners are notified only when the move leaves a selected item, for example
                // not at the end of an empty list.
                if (this.gr.SelectedItem != null)
                {
                    await this.SelectedChanged.InvokeAsync(this.gr.SelectedItem);
                }
            }
        }
        /// <summary>
        /// On suspending
        /// </summary>
        public void Dispose()
        {
            // The null check covers disposal of a component whose cascading Screen was never
            // supplied.
            Screen?.RemoveDialog(this);
            GC.SuppressFinalize(this);
        }
        /// <summary>
        /// Request from API completed !
        /// </summary>
        /// <param name="request"></param>
        public void RequestCompleted(ApiWorkerRequest request)
        {
            // This is fire-and-forget; the returned task is not observed.
            this.OnRequestCompleted.InvokeAsync(request);
        }
        /// <summary>
        /// Render dialog layout when dialog is shown
        /// </summary>
        /// <param name="builder"></param>
        protected override void BuildRenderTree(RenderTreeBuilder builder)
        {
            // Nothing is rendered while hidden, so MyDialog and its content are torn down on hide
            // and rebuilt on the next show.
            if (this.Status != DiagStatus.detail) return;
            builder.OpenElement(0, "div");
            builder.AddAttribute(1, "style", this.IsHiddenString);
            builder.OpenComponent<MyDialog>(2);
            builder.AddComponentParameter(3, "Title", this.DialogTitle);
            builder.AddComponentParameter(4, "OnCloseClick", EventCallback.Factory.Create<MouseEventArgs>(this, this.HideDialog));
            builder.AddComponentParameter(5, "Width", this.Width);
            builder.AddComponentParameter(6, "Zindex", this.Zindex);
            builder.AddComponentParameter(7, "Height", this.Height);
            builder.AddComponentParameter(8, "OnKeyDown", EventCallback.Factory.Create<KeyboardEventArgs>(this, this.KeyDown));
            builder.AddComponentParameter(9, "OnShown", EventCallback.Factory.Create<MyDialog>(this, this.DialogShown));
            builder.AddComponentParameter(10, "IsActive", this.IsActive);
            // This keeps IsActive in step with MyDialog without a re-render of this component.
            builder.AddComponentParameter(11, "IsActiveChanged", EventCallback.Factory.Create<bool>(this, new Action<bool>(value => this.IsActive = value)));
            builder.AddAttribute(12, "DialogContent", (RenderFragment)(content =>
            {
                content.AddContent(13, this.DialogContent(this.Screen));
            }));
            builder.AddAttribute(14, "LeftFooter", (RenderFragment)(footer =>
            {
                footer.OpenElement(15, "div");
                footer.AddAttribute(16, "class", "d-flex flex-row");
                footer.AddAttribute(17, "style", "margin-left:-5px;");
                if (this.gr != null)
                {
                    footer.OpenComponent<MyTooltip>(18);
                    footer.AddComponentParameter(19, "Tooltip", "DalsiZaznam");
                    footer.AddAttribute(20, "Content", (RenderFragment<MyScreenData>)(context => tip =>
                    {
                        tip.OpenElement(21, "span");
                        tip.AddAttribute(22, "class", "oi oi-arrow-thick-bottom");
                        tip.AddAttribute(23, "aria-hidden", "true");
                        tip.AddAttribute(24, "style", "margin-top:3px;margin-left:2px;opacity:60%;cursor:pointer;");
                        tip.AddAttribute(25, "onclick", EventCallback.Factory.Create<MouseEventArgs>(this, () => this.GoNext(false)));
                        tip.CloseElement();
                    }));
                    footer.CloseComponent();
                }
                footer.CloseElement();
            }));
            builder.AddAttribute(26, "Buttons", (RenderFragment)(buttons =>
            {
                if (this.DialogButtons != null)
                {
                    buttons.AddContent(27, this.DialogButtons(this.Screen));
                }
            }));
            // The reference capture also sets Dialog, so OnAfterRenderAsync can focus it even when
            // MyDialog's OnShown has not fired yet.
            builder.AddComponentReferenceCapture(28, reference => this.Dialog = (MyDialog)reference);
            builder.CloseComponent();
            builder.CloseElement();
        }
        /// <summary>
        /// Corresponding grid with additional navigation button in dialog
        /// </summary>
        private MyGrid gr;
    }
}
