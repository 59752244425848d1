using PridaTra;
using BraviVan.Models;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Forms;
using Microsoft.AspNetCore.Components.Web;

namespace BraviVan.Components
{
    public partial class MyDateTimePicker : ComponentBase, IDisposable
    {
        /// <summary>
        /// Generates an ID for each usage
        /// </summary>
        [Parameter]
        public string Id { get; set; } = Guid.NewGuid().ToString();

        [Parameter]
        public bool MMIFocus { get; set; } = true;

        /// <summary>
        /// Dialog Id
        /// </summary>
        [CascadingParameter(Name = "MyDialogId")]
        public string MyDialogId { get; set; }

        /// <summary>
        /// Reference to the screen
        /// </summary>
        [CascadingParameter(Name = "Screen")]
        public MyScreenData Screen { get; set; }

        /// <summary>
        /// Edit form context
        /// </summary>
        [CascadingParameter] public EditContext EditFormContext { get; set; }

        /// <summary>
        /// Group Id
        /// </summary>
        private readonly string groupId = Guid.NewGuid().ToString();

        /// <summary>
        /// Button Id
        /// </summary>
        private readonly string buttonId = Guid.NewGuid().ToString();

        /// <summary>
        /// Input Id for date
        /// </summary>
        private string inputIdD = Guid.NewGuid().ToString();

        /// <summary>
        /// Input Id for time
        /// </summary>
        private string inputIdT = Guid.NewGuid().ToString();

        /// <summary>
        /// Filter
        /// </summary>
        [CascadingParameter] private MyFilter Filter { get; set; }

        /// <summary>
        /// Init of date and time Ids for JS
        /// </summary>
        protected override void OnParametersSet()
        {
            // JS helpers address inputs by Id, so the caller's Id replaces the generated id of the
            // time input for time and datetime pickers. It replaces the date input's id only for
            // date pickers, so in datetime mode the date input keeps its generated id.
            if (TypeOfPicker != PickerType.date)
            {
                inputIdT = Id;
            }
            else
            {
                inputIdD = Id;
            }

            // _disabled holds the last Disabled seen, so mc is updated only when the parameter
            // changes. The null check covers calls after Dispose has cleared mc.
            if (Disabled != _disabled)
            {
                _disabled = Disabled;
                if (mc != null)
                {
                    mc.Disabled = Disabled;
                }
            }
        }




        /// <summary>
        /// Date input with no two-ways binding
        /// </summary>
        private void OnDateInput(ChangeEventArgs args)
        {
            // Only buffers the raw text. Nothing is validated or pushed until DateChanged runs on
            // focus out or a key.
            DateValue = args.Value;
        }

        /// <summary>
        /// Used for QuickAdd  -1 means NOT, value 1-3 is the setting for parameter
        /// </summary>
        [Parameter]
        public int UseForQuickAdd { get; set; } = -1;

        /// <summary>
        /// Parameters dictionary + Request builder containing the parameters
        /// </summary>
        [Parameter]
        public ParamsHelper FilterParams { get; set; }

        /// <summary>
        /// Used for filter don't apply label and border in print mode
        /// </summary>
        [Parameter]
        public bool NoLabel { get; set; }

        /// <summary>
        /// MatchCode for focus control
        /// - create a ref and register
        /// - Screen.Focus(MatchCode)
        /// </summary>
        [Parameter]
        public string ScreenFocusDesign { get; set; }

        /// <summary>
        /// TabIndex for input tag
        /// </summary>
        [Parameter]
        public int TabIndex { get; set; }

        /// <summary>
        /// Disabled
        /// </summary>
        [Parameter]
        public bool Disabled { get; set; }

        /// <summary>
        /// Value have to be a nullable date time
        /// </summary>
        [Parameter]
        public DateTimeOffset? DefaultValue { get; set; }

        private bool _disabled;

        /// <summary>
        /// Flag for the Dropdown list => Year, Month picker in calendar
        /// </summary>
        private bool ShowDropdown { get; set; }

        /// <summary>
        /// Returns DateTime value
        /// </summary>
        public DateTimeOffset? DateTimeOffsetValue { get; set; }

        /// <summary>
        /// Callback for SetDate
        /// </summary>
        [Parameter] public EventCallback<DateTimeOffset?> ValueChanged { get; set; }

        /// <summary>
        /// Gets the stored date in string format: {0:yyyy-MM-dd}
        /// </summary>
        private string DefaultDateString
        {
            get
            {
                // Null leaves the input empty.
                if (!DateTimeOffsetValue.HasValue)
                {
                    return null;
                }
                // Formats the DateTimeOffset in its own offset, without converting to local time.
                return string.Format("{0:yyyy-MM-dd}", DateTimeOffsetValue);
            }
        }

        /// <summary>
        /// Gets the stored time in string format: {0:HH:mm}
        /// </summary>
        private string DefaultTimeString
        {
            get
            {
                if (!DateTimeOffsetValue.HasValue)
                {
                    return null;
                }
                return string.Format("{0:HH:mm}", DateTimeOffsetValue);
            }
        }

        /// <summary>
        /// Returns date part as string in returning format: {0:yyyy-MM-dd}
        /// </summary>
        private object DateValue { get; set; }

        /// <summary>
        /// Returns time part as string in returning format: {0:HH:mm}
        /// </summary>
        private object TimeValue { get; set; }

        /// <summary>
        /// The error code that descripbes the validity of the control.<br />
        /// If null then the control is valid.
        /// </summary>
        private string[] errors;

        /// <summary>
        /// Returns the masking code
        /// </summary>
        [Parameter]
        public PickerType TypeOfPicker { get; set; }

        /// <summary>
        /// Which picker?
        /// </summary>
        [Parameter]
        public PickerMode ModeOfPicker { get; set; }

        /// <summary>
        /// Displays the box caption
        /// </summary>
        [Parameter]
        public string Caption { get; set; }

        /// <summary>
        /// Property name for setting value in EditContext
        /// </summary>
        [Parameter]
        public string PropertyName { get; set; }
        private MyControl mc;

        /// <summary>
        /// GridColumn name Used for filter
        /// </summary>
        [Parameter]
        public string ParamName { get; set; }

        /// <summary>
        /// Ge Date from object value
        /// </summary>
        /// <param name="value"></param>
        /// <returns></returns>
        private static DateTime? GetPickerDate(object value)
        {
            DateTime candidateTime;
            // Parsed with the current culture. An empty or unparsable string gives null, and a
            // time-only string such as "14:30" lands on today's date.
            if (value != null && DateTime.TryParse(value.ToString(), out candidateTime))
            {
                return candidateTime;
            }
            return null;
        }


        /// <summary>
        /// Reaction on date changed
        /// </summary>
        private async void DateChanged()
        {
            // Both parts are re-read from the buffered raw input, so a change in one input is
            // combined with the other input's current text.
            DateTime? date = GetPickerDate(DateValue);
            DateTime? time = GetPickerDate(TimeValue);

            // An out-of-range date only sets an error. The stored value, EditContext and
            // ValueChanged are left untouched.
            if (!ValueCheck(date))
            {
                return;               
            }
            DateTimeOffset? val = null;
            if (date != null)
            {
                if (TypeOfPicker == PickerType.date)
                {
                    // The date picker always stores midnight with the machine's current offset
                    // (DateTimeOffset.Now.Offset), not the offset of the previous value.
                    val = new DateTimeOffset(new DateTime(date.Value.Year, date.Value.Month, date.Value.Day, 0, 0, 0), DateTimeOffset.Now.Offset);
                }
                if (this.TypeOfPicker == PickerType.datetime)
                {
                    if (time == null)
                    {
                        time = DateTime.Now;
                    }
                    // In datetime mode a date without a time takes the current clock time, so
                    // picking a date at 14:05:09 with an empty time stores that date at 14:05:09.
                    val = new DateTimeOffset(new DateTime(date.Value.Year, date.Value.Month, date.Value.Day, time.Value.Hour, time.Value.Minute, time.Value.Second), DateTimeOffset.Now.Offset);
                }
            }
            await SetDateTimeOffsetValue(val);
        }

        /// <summary>
        /// Reaction on Time changed
        /// </summary>
        private async void TimeChanged()
        {
            DateTime? date = GetPickerDate(DateValue);
            DateTime? time = GetPickerDate(TimeValue);
            // Only the date part is range checked. For a time picker DateValue holds whatever
            // SetDefaultValue last put there.
            if (!ValueCheck(date))
            {
                return;
            }
            DateTimeOffset? val=null;
            // The time picker anchors the time on today's date, so a value stepped past midnight
            // with +/- loses the date change.
            if (TypeOfPicker == PickerType.time && time != null)
            {
                date = DateTime.Now;
                val = new DateTimeOffset(new DateTime(date.Value.Year, date.Value.Month, date.Value.Day, time.Value.Hour, time.Value.Minute, time.Value.Second), DateTimeOffset.Now.Offset);
            }
            // In datetime mode an empty date yields null even when a time is entered. Unlike
            // DateChanged, a missing time gives midnight here.
            if (TypeOfPicker == PickerType.datetime && date != null)
            {
                if (time == null)
                {
                    val = new DateTimeOffset(new DateTime(date.Value.Year, date.Value.Month, date.Value.Day, 0, 0, 0), DateTimeOffset.Now.Offset);
                }
                else
                {
                    val = new DateTimeOffset(new DateTime(date.Value.Year, date.Value.Month, date.Value.Day, time.Value.Hour, time.Value.Minute, time.Value.Second), DateTimeOffset.Now.Offset);
                }
            }
            await SetDateTimeOffsetValue(val);
        }

        /// <summary>
        /// OnChange
        /// </summary>
        /// <param name="Value"></param>
        private async Task SetDateTimeOffsetValue(DateTimeOffset? Value)
        {
            // Order matters: the local value first, then the EditContext through mc (which
            // rewrites errors), then clearing the inputs, and the parent callback last.
            DateTimeOffsetValue = Value;
            if (EditFormContext != null && PropertyName != null)
            {
                mc.SetValue(Value, out errors);
            }
            if (Value == null)
            {
                //needed for unset
                await Screen.Jsh.SetInputValue(inputIdD, null);
                await Screen.Jsh.SetInputValue(inputIdT, null);
            }
            // Raised for every change, including null and a value equal to the previous one.
            await ValueChanged.InvokeAsync(Value);
        }

        /// <summary>
        /// Init
        /// </summary>
        protected override void OnInitialized()
        {
            MyQuickAddSetting.SettingType qtype = MyQuickAddSetting.SettingType.date;
            // The caption falls back to PropertyName before mc is built, because mc receives the
            // caption.
            Caption ??= PropertyName;
            if (TypeOfPicker == PickerType.datetime)
            {
                qtype = MyQuickAddSetting.SettingType.datetime;
            }
            if (TypeOfPicker == PickerType.time)
            {
                qtype = MyQuickAddSetting.SettingType.time;
            }

            // mc must exist before the blocks below, which read its defaults and IsEditableScreen.
            // The markup also dereferences mc.IsReadOnlyDialog.
            mc = new MyControl(Screen, MyDialogId, EditFormContext, PropertyName, ParamName, Caption, qtype, UseForQuickAdd, FilterParams, null, null, MyControl.TypeOfInput.stringType, Disabled);

            if (PropertyName != null && EditFormContext != null)
            {
                // In a form, the initial value comes from the EditContext and overrides the
                // DefaultValue parameter.
                DefaultValue = mc.GetDefaultDatetimeOffset(out errors);
                // Removing before adding keeps a single handler if this runs again on the same
                // instance.
                EditFormContext.OnFieldChanged -= EditFormContext_OnFieldChanged;
                EditFormContext.OnFieldChanged += EditFormContext_OnFieldChanged;
            }

            //validations from formPage
            if (mc.IsEditableScreen || ParamName != null)
            {
                Screen.OnShowValidationMessage -= OnShowValidationMessage;
                Screen.OnShowValidationMessage += OnShowValidationMessage;

            }

            if (FilterParams != null && ParamName != null)
            {
                FilterParams.OnParamsChange -= FilterParams_OnParamsChange;
                FilterParams.OnParamsChange += FilterParams_OnParamsChange;
                // A filter value overrides both the parameter and the edit-context default. The
                // cast throws if the stored parameter is neither null nor a DateTimeOffset.
                DefaultValue = (DateTimeOffset?)FilterParams.Parameters[ParamName];
            }

            SetDefaultValue(DefaultValue);

            if (ScreenFocusDesign != null)
            {
                Screen.RegisterToFocus(ScreenFocusDesign, Id);
            }
        }


        /// <summary>
        /// Min max kontrola
        /// </summary>
        /// <param name="date"></param>
        /// <returns></returns>
        private bool ValueCheck(DateTime? date)
        {
            // Both bounds are inclusive: 1900-01-01 00:00:00 is accepted and anything earlier is
            // rejected.
            if (date != null && (date < DateTime.Parse("1900-01-01 00:00:00") || date > DateTime.Parse("2079-06-06 23:59:59")))
            {
                // Replaces any existing errors with the single localized message. StateHasChanged
                // is called because this runs from event handlers.
                errors = new string[] { Screen.Locate("ChybnaHodnota") }.ToList().ToArray();
                StateHasChanged();
                return false;
            }
            else
            { return true; }
        }

        /// <summary>
        /// Set default values after init and register or unregister for date changed
        /// </summary>
        /// <param name="date"></param>
        private void SetDefaultValue(DateTimeOffset? date)
        {         
            // Updates the buffers and the stored value only, without calling the EditContext or
            // ValueChanged. Callers that must publish follow up with DateChanged or TimeChanged.
            DefaultValue = date;
            if (DefaultValue != null)
            {
                // Both buffers get the same local DateTime, and each input's change handler
                // extracts its own part.
                DateValue = DefaultValue.Value.DateTime;
                TimeValue = DefaultValue.Value.DateTime;
            }
            else
            {
                DateValue = null;
                TimeValue = null;
            }
            DateTimeOffsetValue = DefaultValue;
        }

        /// <summary>
        /// Reaction on EditFormContext value changing
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private async void EditFormContext_OnFieldChanged(object sender, FieldChangedEventArgs e)
        {
            // Ignored while mc.MyChange is set and for changes to other fields.
            if (mc!=null && !mc.MyChange)
            {
                if (e.FieldIdentifier.FieldName == PropertyName)
                {                    
                    SetDefaultValue(mc.GetDefaultDatetimeOffset(out errors));                    
                    // The background is highlighted for 100 ms. mc is checked again after the
                    // delay because Dispose may have cleared it in between.
                    mc.ChangeBackGround(true);
                    StateHasChanged();
                    await Task.Delay(100);
                    if (mc!=null)
                    {
                        mc.ChangeBackGround(false);
                        StateHasChanged();
                    }
                }
            }
        }

        /// <summary>
        /// Filter Params_OnParamsChange
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        private void FilterParams_OnParamsChange(object sender, ParamsChangedEventArgs e)
        {
            if (e.ParamName == ParamName)
            {
                // Updates the display only, without raising ValueChanged.
                SetDefaultValue((DateTimeOffset?)e.ParamValue);
            }
        }

        /// <summary>
        /// Screen method - show bad property highlighted
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        public void OnShowValidationMessage(object sender, ValidationMessageEventArgs e)
        {
            // mc decides whether errors change, and the control re-renders only in that case.
            if (mc.OnShowValidationMessage(e, errors, out errors))
            {
                StateHasChanged();
            }
        }

        /// <summary>
        /// Reaction on time enter key [time input]
        /// Shift+Enter => True Enter
        /// Time Enter => Change
        /// Time "m" => set first day of month
        /// Time "d" => input set to now
        /// Time + => plus one hour
        /// Time - => minus one hour
        /// </summary>
        /// <param name="key"></param>
        private async void OnKeyUpT(KeyboardEventArgs key)
        {
            if (key.Key == "Enter" && !key.ShiftKey)
            {
                if (MMIFocus)
                {
                    // With MMIFocus, Enter only moves focus, and the value is applied by the
                    // input's focusout handler.
                    await Screen.FocusNextInput(inputIdT, MyDialogId);
                }
                else
                {
                    TimeChanged();
                }
            }
            else if (key.Key == "d")
            {
                SetDefaultValue(DateTimeOffset.Now);
                TimeChanged();
            }

            else if (key.Key == "m")
            {
                // Gives "m" a base month when nothing is stored yet.
                if (DateTimeOffsetValue == null)
                {
                    DateTimeOffsetValue = DateTimeOffset.Now;
                }
                // Jumps to the 1st of the same month at 00:00 and keeps the offset, so the 17th at
                // 15:40 becomes the 1st at 00:00.
                SetDefaultValue(new DateTimeOffset(new DateTime(DateTimeOffsetValue.Value.Year, DateTimeOffsetValue.Value.Month, 1), DateTimeOffsetValue.Value.Offset));
                TimeChanged();
            }

            else if (key.Key == "+")
            {
                // AddHours also moves the date across midnight, so 23:30 + 1 h gives 00:30 on the
                // next day. With no value the result is null, which clears and reports null.
                SetDefaultValue(DateTimeOffsetValue?.AddHours(1));
                TimeChanged();

            }
            else if (key.Key == "-")
            {
                SetDefaultValue(DateTimeOffsetValue?.AddHours(-1));
                TimeChanged();

            }


        }

        /// <summary>
        /// Reaction on date enter key [Date input]
        /// Shift+Enter => True Enter
        /// Date Enter => Change
        /// Date "m" => set first day of month
        /// Date "d" => input set to now
        /// Date + => plus day
        /// Date - => minus day
        /// </summary>
        /// <param name="key"></param>
        private async void OnKeyUpD(KeyboardEventArgs key)
        {
            if (key.Key == "Enter" && !key.ShiftKey)
            {
                if (MMIFocus)
                {
                    await Screen.FocusNextInput(inputIdD, MyDialogId);
                }
                else
                {
                    DateChanged();
                }
            }
            else if (key.Key == "d")
            {
                SetDefaultValue(DateTimeOffset.Now);
                DateChanged();
            }

            else if (key.Key == "m")
            {
                if (DateTimeOffsetValue == null)
                {
                    DateTimeOffsetValue = DateTimeOffset.Now;
                }
                SetDefaultValue(new DateTimeOffset(new DateTime(DateTimeOffsetValue.Value.Year, DateTimeOffsetValue.Value.Month, 1), DateTimeOffsetValue.Value.Offset));
                DateChanged();
            }

            else if (key.Key == "+")
            {
                // AddDays keeps the time of day. DateChanged then resets a date picker to
                // midnight.
                SetDefaultValue(DateTimeOffsetValue?.AddDays(1));
                DateChanged();

            }
            else if (key.Key == "-")
            {
                SetDefaultValue(DateTimeOffsetValue?.AddDays(-1));
                DateChanged();

            }
        }

        /// <summary>
        /// Dispose
        /// </summary>
        public void Dispose()
        {
            // Removes the handlers OnInitialized added. Removing a handler that was never added
            // does nothing.
            if (Screen != null)
            {
                Screen.OnShowValidationMessage -= OnShowValidationMessage;
                if (ScreenFocusDesign != null)
                {
                    Screen.RemoveFocusRegistration(ScreenFocusDesign);
                }
            }

            if (EditFormContext != null)
            {
                EditFormContext.OnFieldChanged -= EditFormContext_OnFieldChanged;
            }

            if (FilterParams != null)
            {
                FilterParams.OnParamsChange -= FilterParams_OnParamsChange;
            }

            // Clearing mc stops the delayed highlight reset in EditFormContext_OnFieldChanged.
            mc = null;
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Picker usage
        /// </summary>
        public enum PickerMode
        {
            form = 0,
            filter = 1,
        }

        /// <summary>
        /// Picker content
        /// </summary>
        public enum PickerType
        {
            date = 0,
            time = 1,
            datetime = 2,
        }
    }
}
