/*
 * Renders a Blazor input bound to a string, long or decimal value. It keeps that value in sync
 * with the parent's parameters, with an EditContext field through a MyControl helper, or with a
 * named filter parameter. OnInitialized builds the MyControl, picks the starting value and
 * subscribes to screen, form and filter events; Dispose removes those subscriptions again. Each
 * keystroke goes through OnValueChange, which cleans the text and writes it back to the browser
 * field. Leaving the field or a "Confirmed" key event then runs ItemChanged, which compares Value
 * with OldValue and pushes the converted value to the change callbacks and the form model.
 * Plus/minus buttons and arrow keys step numeric values, and BuildRenderTree draws either a lone
 * scan button or the label, tooltip, input group and validation messages.
 */
using System.Globalization;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Forms;
using Microsoft.AspNetCore.Components.Rendering;
using Microsoft.AspNetCore.Components.Web;
using Microsoft.AspNetCore.SignalR.Client;
using Microsoft.JSInterop;
using PridaTra;
using BraviVan.Models;

namespace BraviVan.Components
{
    public class MyInputBox: ComponentBase, IDisposable
    {
        [Inject]
        private IJSRuntime JSRuntime { get; set; }
        /// <summary>
        /// Invoked with the committed Value after a "Confirmed" key event, once focus has moved on.
        /// </summary>
        [Parameter] public EventCallback<object> OnSubmit { get; set; }
        /// <summary>
        /// Messages passed to MyControlValidation; filled by MyControl calls through out parameters
        /// and replaced by a single message when parsing or a commit throws.
        /// </summary>
        private string[] errors;
        /// <summary>
        /// Last Disabled value seen, so mc.Disabled is updated only when the parameter actually
        /// changes.
        /// </summary>
        private bool _disabled;

       
       

        /// <summary>
        /// Value given to the input's value attribute; chosen in OnInitialized and replaced when
        /// the form field or the filter parameter changes.
        /// </summary>
        private object DefaultValue { get; set; }

        [Parameter]
        public bool RightSearchButton { get; set; }
        [Parameter]
        public int Rows { get; set; }
        [Parameter]
        public char[] BlockedChars { get; set; }
        /// <summary>
        /// Current, possibly uncommitted, field value; may hold a string, long, decimal or null
        /// depending on where it came from.
        /// </summary>
        private object Value { get; set; }
        /// <summary>
        /// Last value committed by ItemChanged; change callbacks fire only when Value differs from
        /// it.
        /// </summary>
        private object OldValue { get; set; }

       
        [CascadingParameter(Name = "MyDialogId")]
        public string MyDialogId { get; set; }
        [CascadingParameter(Name = "Screen")]
        public MyScreenData Screen { get; set; }
        [CascadingParameter]
        public EditContext EditFormContext { get; set; }
        /// <summary>
        /// Its Id is written to the input as data-myfilter.
        /// </summary>
        [CascadingParameter] private MyFilter Filter { get; set; }

        /// <summary>
        /// bez popisku
        /// </summary>
        [Parameter] public bool NoLabel { get; set; }
        /// <summary>
        /// nezobrazovat nápovědu
        /// </summary>
        [Parameter] public bool HideToolTip { get; set; }
        [Parameter] public string TabIndex { get; set; }
        [Parameter] public bool Disabled { get; set; }
        [Parameter] public string PropertyName { get; set; }
        [Parameter] public string ParamName { get; set; }
        [Parameter] public bool IsPassword { get; set; }
        [Parameter] public ParamsHelper FilterParams { get; set; }
        /// <summary>
        /// Shadow copies of the bound parameters, so OnParametersSet writes to the browser only
        /// when the parent passes a different value.
        /// </summary>
        private string m_StringItem;
        [Parameter] public string StringItem { get; set; }
        /// <summary>
        /// zobrazit u vstupního pole scanner
        /// </summary>
        [Parameter] public bool HasScanner { get; set; }
        /// <summary>
        /// Raised by the "Skenovat" scan button with this instance as argument, which gives the
        /// receiver access to InsertValue.
        /// </summary>
        [Parameter] public EventCallback<MyInputBox> ScannerButtonTab { get; set; }
        /// <summary>
        /// Runs the same commit path as leaving the field; the "Zrusit" scan button calls it with
        /// null to clear the value.
        /// </summary>
        public async void InsertValue(string QRResult)
        {
            Value = QRResult;
            await ItemChanged();
        }
        [Parameter] public EventCallback<string> StringItemChanged { get; set; }
        private long? m_LongItem;
        [Parameter] public long? LongItem { get; set; }
        [Parameter] public EventCallback<long?> LongItemChanged { get; set; }
        private decimal? m_DecimalItem;
        [Parameter] public decimal? DecimalItem { get; set; }
        [Parameter] public EventCallback<decimal?> DecimalItemChanged { get; set; }        
        /// <summary>
        /// Sets Value and writes its text into the browser input with this Id; decimals are
        /// formatted with "." as separator. Callers do not wait for the write, and without a Screen
        /// only Value changes.
        /// </summary>
        private async void SetValue(object val)
        {            
            Value = val;
            string js = Value?.ToString();
            if (val is decimal) js = GlobalFunctions.ConvertStringFromDecimal((decimal?)val, ".", null);
            if (Screen != null) await Screen.Jsh.SetInputValue(Id, js);
        }
        [Parameter] public string Caption { get; set; }
        [Parameter] public bool NotLocalizeCaption { get; set; }

        [Parameter] public bool Focus { get; set; }
        [Parameter] public string ScreenFocusDesign { get; set; }
        [Parameter] public EventCallback<object> OnSearchClick { get; set; }
        [Parameter] public EventCallback OnArrowUp { get; set; }
        [Parameter] public EventCallback OnArrowDown { get; set; }
        /// <summary>
        /// Vstup je EAN kód (konvertovat krátce po sobě psané znaky)
        /// </summary>
        [Parameter] public bool IsEAN { get; set; }
        [Parameter] public MyControl.TypeOfInput InputType { get; set; }
        /// <summary>
        /// Each bound parameter is compared with its shadow copy in the order string, long,
        /// decimal, and only changed ones reach SetValue, so if several change at once the last one
        /// ends up in Value. Example: LongItem goes from null to 5, m_LongItem becomes 5 and "5" is
        /// written to the input.
        /// </summary>
        protected override void OnParametersSet()
        {
            base.OnParametersSet();
           
            
            if (Disabled != _disabled)
            {
                _disabled = Disabled;
                if (mc != null) mc.Disabled = Disabled;
            }

            // Normalising "" to null makes an empty string equal the initial null shadow copy, so
            // no write happens for it.
            if (StringItem == "") StringItem = null;

            if (m_StringItem != StringItem)
            {                
                m_StringItem = StringItem;
                SetValue(m_StringItem);
            }

            if (m_LongItem != LongItem)
            {                
                m_LongItem = LongItem;
                SetValue(m_LongItem);
            }

            if (m_DecimalItem != DecimalItem)
            {                
                m_DecimalItem = DecimalItem;
                SetValue(m_DecimalItem);
            }
        }

        /// <summary>
        /// Plus/minus buttons appear only for long and decimal inputs and only when HideButtons is
        /// false.
        /// </summary>
        private bool ButtonsVisible
        {
            get
            {
                if (HideButtons) return false;
                switch (mc?.InputType)
                {
                    case MyControl.TypeOfInput.longType:
                    case MyControl.TypeOfInput.decimalType:
                        return true;
                    default:
                        return false;
                }
            }
        }


        /// <summary>
        /// When the parent binds OnArrowUp or OnArrowDown, that callback replaces the built-in
        /// stepping for that direction.
        /// </summary>
        private async void ChangeQuantity(bool plus)
        {
            if (plus) if (OnArrowUp.HasDelegate) { await OnArrowUp.InvokeAsync(); return; }
            if (!plus) if (OnArrowDown.HasDelegate) { await OnArrowDown.InvokeAsync(); return; }
            
            if (mc?.InputType == MyControl.TypeOfInput.longType || mc?.InputType==MyControl.TypeOfInput.decimalType)
            {
                // A null or empty Value counts as 0, so stepping an empty field starts from 0.
                // For example, with Step 1, plus gives 1.
                decimal val = GlobalFunctions.IsNullString(Value as string) ? 0 : Convert.ToDecimal(Value);
                // Example: Value "3", Step 0.5 and minus give 2.5, which ItemChanged then commits.
                if (plus) val = val + Step;
                else val = val - Step;
                Value = val;
                await ItemChanged();
            }

        }
       
        /// <summary>
        /// A fresh GUID by default; used to address the input from JavaScript and to pick this
        /// input's key events out of the screen-wide stream.
        /// </summary>
        [Parameter] public string Id { get; set; } = Guid.NewGuid().ToString();
        /// <summary>
        /// Id of the input-group div, which the label's for attribute points at.
        /// </summary>
        private string GroupId { get; set; } = Guid.NewGuid().ToString();
        /// <summary>
        /// Kod na určení, na kterých datových formách se tento input má aktivovat v mmi. Pokud je null -> zobrazovat i v mmi, pokud <0-> nezobrazovat, pokud >0: zobrazovat pouze na konkrétních mmi formulářích, které mají tento parametr stejný. Tento parametr si MmiFromDataForm získává z MyControlu, který je obsažen v db formuláři s parametrem ee_zobrazit_na_pc_terminalu
        /// </summary>
        [Parameter] public int UseForQuickAdd { get; set; } = -1;
        /// <summary>
        /// MMI Focus - po odeslání se fokus přesune na další element
        /// </summary>
        [Parameter] public bool MMIFocus { get; set; } = true;
        /// <summary>
        /// Password overrides the type; long inputs get a browser number field, decimals stay plain
        /// text and are cleaned by OnValueChange.
        /// </summary>
        private string InputTypeString
        {
            get
            {
                if (IsPassword) return "password";
                switch (mc?.InputType)
                {
                    case MyControl.TypeOfInput.longType:
                        return "number";
                    case MyControl.TypeOfInput.decimalType:
                        return "text";
                    default:
                        return "text";

                }


            }
        }
        [Parameter] public string Width { get; set; } = "100%";
        /// <summary>
        /// Amount added or subtracted per plus/minus click or arrow key.
        /// </summary>
        [Parameter] public decimal Step { get; set; } = 1;
        [Parameter] public bool HideButtons { get; set; } = true;
        /// <summary>
        /// Targets of focus for the OnHome and OnEnd key actions.
        /// </summary>
        private string LeftButtonId { get; set; } = Guid.NewGuid().ToString();
        private string RightButtonId { get; set; } = Guid.NewGuid().ToString();

        /// <summary>
        /// Built in OnInitialized and set to null in Dispose; the null checks in the event handlers
        /// depend on that.
        /// </summary>
        MyControl mc;
        /// <summary>
        /// Placeholder text, set in BuildRenderTree before RenderInputGroup reads it; it holds the
        /// caption only when NoLabel is set.
        /// </summary>
        string plholder = "";

        /// <summary>
        /// Caption is defaulted before MyControl is built because the constructor takes it. The
        /// start value is chosen in rising priority: bound parameter by input type, then the form
        /// field, then the filter parameter.
        /// </summary>
        protected override void OnInitialized()
        {

            if (Caption == null) Caption = PropertyName;
            if (ScreenFocusDesign != null) Screen.RegisterToFocus(ScreenFocusDesign, Id);
            mc = new MyControl(Screen, MyDialogId, EditFormContext, PropertyName, ParamName, Caption, MyQuickAddSetting.SettingType.none, UseForQuickAdd, FilterParams, null, null, InputType, Disabled);

            DefaultValue = mc.InputType switch
            {
                MyControl.TypeOfInput.longType => LongItem,
                MyControl.TypeOfInput.decimalType => DecimalItem,
                _ => StringItem
            };
            if ((EditFormContext != null) && (PropertyName != null))
            {
                DefaultValue = GetDefautValue();
                // Removing before adding keeps a single subscription if this runs more than once.
                EditFormContext.OnFieldChanged -= EditFormContext_OnFieldChanged;
                EditFormContext.OnFieldChanged += EditFormContext_OnFieldChanged;

            }

            // Validation messages are only wanted for editable screens or inputs tied to a filter
            // parameter.
            if (mc.IsEditableScreen || ParamName!=null)
            {
                Screen.OnShowValidationMessage -= OnShowValidationMessage;
                Screen.OnShowValidationMessage += OnShowValidationMessage;
            }

            if (FilterParams != null)
                if (ParamName != null)
                {
                    FilterParams.OnParamsChange -= FilterParams_OnParamsChange;
                    FilterParams.OnParamsChange += FilterParams_OnParamsChange;
                    DefaultValue = FilterParams.Parameters[ParamName];
                    
                }
            // Seeding OldValue equal to Value means leaving the field without edits fires no
            // change callbacks.
            if (DefaultValue is not null)
            {
                Value = DefaultValue;
                OldValue = DefaultValue;
            }
            // Subscribed unconditionally, so Screen must be supplied as a cascading value here.
            Screen.OnElementKeydown -= Screen_OnElementKeydown;
            Screen.OnElementKeydown += Screen_OnElementKeydown;
            
        }

        /// <summary>
        /// The screen raises key events for every element, so only those with this Id are handled.
        /// "Confirmed" first commits the value, then moves focus when MMIFocus is set, then raises
        /// OnSubmit. OnEnd and OnHome focus the right and left buttons, and the arrow keys step the
        /// value.
        /// </summary>
        private async void Screen_OnElementKeydown(object sender, MyElementKeyEventArgs e)
        {
            if (e.ElementId == Id)
            {
                switch (e.ActionName)
                {
                    case "Confirmed":
                        await ItemChanged();
                        if(MMIFocus) await Screen.FocusNextInput(Id, MyDialogId);
                        await OnSubmit.InvokeAsync(Value);
                        break;
                    case "OnEnd":
                        await Screen.Jsh.FocusElement(RightButtonId);
                        break;
                    case "OnHome":
                        await Screen.Jsh.FocusElement(LeftButtonId);
                        break;
                    case "OnArrowUp":
                        ChangeQuantity(true);                        
                        break;
                    case "OnArrowDown":                        
                        ChangeQuantity(false);
                        break;
                }
            }
        }

        protected override async Task OnAfterRenderAsync(bool firstRender)
        {            
            // After the first render with Focus set, it waits 500 ms before focusing the input.
            if (firstRender && Focus)
            {
                await Task.Delay(500);
                await Screen.Jsh.FocusElement(Id);
            }           
        }
       

        /// <summary>
        /// Replaces DefaultValue and Value but not OldValue, so the next ItemChanged compares
        /// against the last committed value and may fire callbacks.
        /// </summary>
        private void FilterParams_OnParamsChange(object sender, ParamsChangedEventArgs e)
        {
            if (e.ParamName == ParamName)
            {
                DefaultValue = e.ParamValue;
                Value = DefaultValue;
                StateHasChanged();
            }
        }

      

        /// <summary>
        /// Runs only when mc.MyChange is false and the changed field is PropertyName. It reloads
        /// the value and shows the highlight background for 100 ms. mc is checked again after the
        /// delay because Dispose may have cleared it meanwhile.
        /// </summary>
        private async void EditFormContext_OnFieldChanged(object sender, FieldChangedEventArgs e)
        {
            if (mc != null)
            {
                if (!mc.MyChange)
                {
                    if (e.FieldIdentifier.FieldName == PropertyName)
                    {
                        DefaultValue = GetDefautValue();
                        Value = DefaultValue;
                        mc.ChangeBackGround(true);
                        StateHasChanged();
                        await Task.Delay(100);
                        if (mc != null)
                        {
                            mc.ChangeBackGround(false);
                            StateHasChanged();
                        }
                    }
                }
            }
        }
        /// <summary>
        /// Reads the model value through mc, which also refills errors, and returns it as text:
        /// decimals via ShowDecimal, longs as integer text, null stays null. Example: a long 12
        /// becomes "12".
        /// </summary>
        private string GetDefautValue()
        {
            object value = mc.GetDefaultValue(out errors);
            if (value == null)
                return null;
            if (mc.InputType == MyControl.TypeOfInput.decimalType)
                return BlazorFunctions.ShowDecimal(Convert.ToDecimal(value));
            else if (mc.InputType == MyControl.TypeOfInput.longType)
                return Convert.ToInt64(value).ToString();
            else return Convert.ToString(value);
        }



        /// <summary>
        /// metoda pro zpracování hodnoty při lostfocus, nebo zadání enter
        /// pokud je propertyName null, pracuje samostatně - tj. pouze s předanými hodnotami Value, OldValue, StringItem,deciamlItem, longItem
        /// pokud je propertyname vyplněno, je plnohodnotná - má i míru protivalidace atd.   
        /// </summary>
        /// <returns></returns>
        private async Task ItemChanged()
        {
            if (GlobalFunctions.ValueHasChanged(OldValue, Value))
            {
                // A commit is already running, since awaits inside can let another event arrive;
                // the new value is reverted to OldValue and dropped.
                if (valueischanging)
                {
                    Value = OldValue;//aby se to nezacyklilo
                    return;
                }
                valueischanging = true;
                // OldValue is updated before any await, so a re-entrant call sees this value as
                // already committed.
                OldValue = Value;
                // The model is written only when the input is bound to an EditContext field.
                bool toset = ((EditFormContext != null) && (PropertyName != null));
                if (mc != null)
                {
                    if (mc.InputType == MyControl.TypeOfInput.stringType)
                    {
                        string sval = (string)Value;
                        // Typed EAN text (no scanner) is character-corrected, and the corrected
                        // text is written back into the field.
                        if (IsEAN && !HasScanner)
                        {
                            sval = EANCharCorrection(sval);
                            await Screen.Jsh.SetInputValue(Id, sval);
                        }
                        StringItem = sval;
                        if (toset) mc.SetValue(StringItem, out errors);
                        await StringItemChanged.InvokeAsync(sval);
                        // Unless bound to a filter parameter, an EAN field is cleared 100 ms after
                        // commit and OldValue reset, so entering the same code again counts as a
                        // change.
                        if (IsEAN && (FilterParams == null || ParamName == null))
                        {
                            await Task.Delay(100);
                            OldValue = null;
                            Value = null;
                            StateHasChanged();
                            if (!HasScanner)
                                await Screen.Jsh.SetInputValue(Id, null);

                        }
                    }
                    else
                    {
                        try
                        {
                            // Null for empty or unparsable text, in which case a parse error is
                            // recorded.
                            decimal? dv = GetDecimalValue(Value);
                            if (mc.InputType == MyControl.TypeOfInput.decimalType)
                            {

                                DecimalItem = dv;
                                if (toset) mc.SetValue(DecimalItem, out errors);
                                await DecimalItemChanged.InvokeAsync(dv);
                                await FormatDecimal(dv, false);
                            }
                            else
                            {
                                long? lv;
                                lv = null;
                                // Convert.ToInt64 rounds a decimal to the nearest whole number,
                                // with ties to even: 2.5 becomes 2 and 3.5 becomes 4.
                                if (dv is not null) lv = Convert.ToInt64(dv);
                                LongItem = lv;
                                if (toset) mc.SetValue(LongItem, out errors);
                                await LongItemChanged.InvokeAsync(lv);
                            }
                        }
                        catch (Exception ex)
                        {
                            // A failure in conversion, model write or callback becomes the single
                            // shown error; valueischanging is still reset afterwards.
                            errors = new string[1] { ex.Message };
                        }
                    }
                }
                valueischanging = false;

            }
            else if (mc?.InputType == MyControl.TypeOfInput.decimalType)
            {
                //pokud se hodnota nezměnila, pouze přeformátujeme
                await FormatDecimal(GetDecimalValue(Value), false);
            }

        }

        /// <summary>
        /// Only acts on decimal inputs. Writes the ShowDecimal text to the field; with remWs set,
        /// spaces are removed, which OnFocusIn uses for editing.
        /// </summary>
        private async Task FormatDecimal(decimal? val, bool remWs)
        {
            if (mc?.InputType == MyControl.TypeOfInput.decimalType)
            {
                string s = BlazorFunctions.ShowDecimal(val);
                if (remWs) s = s?.Replace(" ", "");
                await Screen.Jsh.SetInputValue(Id, s);
            }
        }
        /// <summary>
        /// Commas become dots and spaces are dropped before parsing with en-US rules. Example: "1
        /// 234,5" becomes "1234.5", which gives 1234.5. "1.234,5" becomes "1.234.5", which fails,
        /// so it returns null and records an error.
        /// </summary>
        private decimal? GetDecimalValue(object val)
        {
            decimal? dv;
            dv = null;
            try
            {
                string s = null;
                if (val != null)
                {
                    s = val.ToString().Replace(",", ".");
                    s = s.Replace(" ", "");
                }
                if (!GlobalFunctions.IsNullString(s))
                {
                    var ci = new CultureInfo("en-US");
                    dv = decimal.Parse(s, NumberStyles.Number, ci);//tato funkce správně převede vstupní text na desetinné číslo , i když h nají uživatelé desetinnou čárku
                }
            }
            catch (Exception ex)
            {
                errors = new string[1] { ex.Message };
            }
            return dv;
        }


      

       
   


        


        /// <summary>
        /// Each Replace works on the output of the previous one, so the order of the lines decides
        /// the final string. Null or empty input is returned unchanged.
        /// </summary>
        private static string EANCharCorrection(string value)
        {
            if (GlobalFunctions.IsNullString(value)) return value;
            value = value.Replace("`", ";");
            value = value.Replace("+", "1");
            value = value.Replace("ě", "2");
            value = value.Replace("š", "3");
            value = value.Replace("č", "4");
            value = value.Replace("ř", "5");
            value = value.Replace("ž", "6");
            value = value.Replace("ý", "7");
            value = value.Replace("á", "8");
            value = value.Replace("í", "9");
            value = value.Replace("é", "0");
            value = value.Replace("=", "-");

            value = value.Replace("y", "z");
            value = value.Replace("z", "y");

            value = value.Replace("ú", "[");
            value = value.Replace(")", "]");
            value = value.Replace("ů", ";");
            value = value.Replace("§", "'");
            value = value.Replace("-", "/");

            return value;
        }




        /// <summary>
        /// Zobrazí protivalidace - pokud jsou v listu - DisplayValidations - událost OnDisplayValidation - pokud je mytable = v
        /// toto protivalidace najde a zašle na vyžádání
        /// 
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        public void OnShowValidationMessage(object sender, ValidationMessageEventArgs e)
        {
            if ((EditFormContext != null) && (PropertyName != null) && (mc != null))
            {
                if (mc.OnShowValidationMessage(e, errors, out errors))
                    StateHasChanged();
            }
        }

        /// <summary>
        /// Runs on every keystroke. For decimals, only digits and the first comma or dot (as ".")
        /// are kept, and a "-" restarts the text as "-". Example: "1,2.3" gives "1.23" and "12-3"
        /// gives "-3". The cleaned text is written back to the field.
        /// </summary>
        public async void OnValueChange(ChangeEventArgs args)
        {
            if (mc?.InputType==MyControl.TypeOfInput.decimalType)
            {
                string s = (string)args.Value;
                string numbers = "1234567890";
                bool useddot = false;
               
                string result = "";
                for (int i = 0; i < s.Length; i++)
                {
                    string sg = s.Substring(i, 1);
                    if (sg == "-") result = sg;
                    else if (numbers.Contains(sg)) result = result + sg;
                    else if (sg == "," || sg == ".")
                        if (!useddot) { useddot = true; result = result + "."; }

                }
                try
                {
                    Value = GlobalFunctions.ConvertStringToDecimal(result);
                } catch (Exception ex)
                {
                    errors = new List<string>() { ex.Message }.ToArray();
                }
                await Screen.Jsh.SetInputValue(Id, result);
            }
            else
            {
                if (args.Value is string s)
                {
                    // Removes every blocked character before the text is stored. Example:
                    // BlockedChars ';' turns "a;b" into "ab".
                    if (BlockedChars?.Any()==true)
                    {
                        foreach (char c in BlockedChars)
                        {
                            if (s?.Contains(c)==true) s = s.Replace(c.ToString(), "");

                        }
                    }
                    Value = s;
                   await Screen.Jsh.SetInputValue(Id, s);
                }
                else Value = args.Value;
            }
        }
       
        /// <summary>
        /// True while ItemChanged is committing; it is the re-entry guard.
        /// </summary>
        bool valueischanging = false;
        /// <summary>
        /// Leaving the field is the usual commit point for typed values.
        /// </summary>
        public async void OnFocusOut(FocusEventArgs args)
        {
            await ItemChanged();

        }

       

       


        /// <summary>
        /// Decimal text is shown without spaces while editing, then the whole text is selected.
        /// </summary>
        public async void OnFocusIn(FocusEventArgs args)
        {
            if (mc?.InputType == MyControl.TypeOfInput.decimalType)
                await FormatDecimal(GetDecimalValue(Value), true);
            await Screen.Jsh.SelectElement(Id);
        }

        /// <summary>
        /// Undoes every subscription and the focus registration made in OnInitialized. Clearing mc
        /// makes a pending delayed background reset skip its second step.
        /// </summary>
        public void Dispose()
        {
            if (Screen != null)
            {
                if (ScreenFocusDesign != null) Screen.RemoveFocusRegistration(ScreenFocusDesign);
                Screen.OnShowValidationMessage -= OnShowValidationMessage;
                Screen.OnElementKeydown -= Screen_OnElementKeydown;
            }
            if (EditFormContext != null)
            {
                EditFormContext.OnFieldChanged -= EditFormContext_OnFieldChanged;
               
            }

            if (FilterParams != null) FilterParams.OnParamsChange -= FilterParams_OnParamsChange;
            mc = null;
            GC.SuppressFinalize(this);
        }

        protected override void BuildRenderTree(RenderTreeBuilder builder)
        {
            // In scanner EAN mode only a MyButton is rendered: with a value it is "Zrusit" and
            // clears via InsertValue(null), otherwise "Skenovat" raises ScannerButtonTab.
            if (HasScanner && IsEAN)
            {
                builder.OpenComponent<MyButton>(0);
                builder.AddComponentParameter(1, "TypeButton", MyButton.ButtonType.scan);
                if (Value != null)
                {
                    builder.AddComponentParameter(2, "Title", "Zrusit");
                    builder.AddComponentParameter(3, "OnClickButton", EventCallback.Factory.Create(this, () => InsertValue(null)));
                }
                else
                {
                    builder.AddComponentParameter(4, "Title", "Skenovat");
                    builder.AddComponentParameter(5, "OnClickButton", EventCallback.Factory.Create(this, () => ScannerButtonTab.InvokeAsync(this)));
                }
                builder.CloseComponent();
                return;
            }

            // Normal layout is a p holding an optional label, the tooltip that wraps the input
            // group, and the validation list.
            builder.OpenElement(10, "p");
            if (!NoLabel)
            {
                builder.OpenElement(11, "label");
                builder.AddAttribute(12, "for", GroupId);
                builder.AddAttribute(13, "class", "lb-sm");
                builder.AddAttribute(14, "style", "margin-bottom:0px");
                builder.AddContent(15, Screen.Locate(Caption, NotLocalizeCaption, false));
                builder.CloseElement();
                plholder = "";
            }
            else plholder = Screen.Locate(Caption, NotLocalizeCaption, false);

            builder.OpenComponent<MyTooltip>(16);
            builder.AddComponentParameter(17, "Tooltip", Screen.Locate(Caption, false, false));
            builder.AddComponentParameter(18, "MarginTop", "2px");
            // The tooltip is active only when NoLabel is set and HideToolTip is not.
            builder.AddComponentParameter(19, "Disabled", !NoLabel || HideToolTip);
            // The fragment ignores its context argument and renders the input group.
            builder.AddComponentParameter(20, "Content", (RenderFragment<MyScreenData>)(context => RenderInputGroup));
            builder.CloseComponent();
            builder.AddMarkupContent(21, "\n");
            builder.OpenComponent<MyControlValidation>(22);
            builder.AddComponentParameter(23, "Errors", errors);
            builder.AddComponentParameter(24, "Mc", mc);
            builder.CloseComponent();
            builder.CloseElement();
        }

        /// <summary>
        /// A search button is drawn only when OnSearchClick is bound and plus/minus are hidden, on
        /// the left or, with RightSearchButton, on the right. Plus sits left and minus right. Each
        /// piece gets its own sequence number so diffing stays stable.
        /// </summary>
        private void RenderInputGroup(RenderTreeBuilder builder)
        {
            builder.OpenElement(0, "div");
            builder.AddAttribute(1, "id", GroupId);
            builder.AddAttribute(2, "class", "input-group");
            if (OnSearchClick.HasDelegate && !ButtonsVisible && !RightSearchButton)
                RenderInputButton(builder, 3, "input-group-prepend", LeftButtonId, "Search", "oi-magnifying-glass", EventCallback.Factory.Create<MouseEventArgs>(this, SearchButtonClick));
            if (ButtonsVisible)
                RenderInputButton(builder, 4, "input-group-prepend", LeftButtonId, "Plus", "oi-plus", EventCallback.Factory.Create<MouseEventArgs>(this, () => ChangeQuantity(true)));
            RenderTextField(builder, 5);
            if (ButtonsVisible)
                RenderInputButton(builder, 6, "input-group-append", RightButtonId, "Minus", "oi-minus", EventCallback.Factory.Create<MouseEventArgs>(this, () => ChangeQuantity(false)));
            if (OnSearchClick.HasDelegate && !ButtonsVisible && RightSearchButton)
                RenderInputButton(builder, 7, "input-group-append", RightButtonId, "Search", "oi-magnifying-glass", EventCallback.Factory.Create<MouseEventArgs>(this, SearchButtonClick));
            builder.CloseElement();
        }

        private void RenderTextField(RenderTreeBuilder builder, int sequence)
        {
            // The region gives the field its own sequence numbering starting at 0.
            builder.OpenRegion(sequence);
            // Rows above zero switch to a textarea; otherwise an input carrying the filter id is
            // drawn.
            if (Rows > 0)
            {
                builder.OpenElement(0, "textarea");
                builder.AddAttribute(1, "rows", Rows);
                builder.AddAttribute(2, "data-textarea", "1");
            }
            else
            {
                builder.OpenElement(3, "input");
                builder.AddAttribute(4, "data-myfilter", Filter?.Id);
            }
            builder.AddAttribute(5, "id", Id);
            builder.AddAttribute(6, "class", "form-control form-control-sm");
            builder.AddAttribute(7, "style", mc?.BackGroundColorStyle);
            builder.AddAttribute(8, "placeholder", plholder);
            // Bound to DefaultValue, not Value; typed and committed text reaches the browser
            // through JavaScript writes instead.
            builder.AddAttribute(9, "value", DefaultValue);
            builder.AddAttribute(10, "tabindex", TabIndex);
            builder.AddAttribute(11, "aria-label", "input");
            builder.AddAttribute(12, "width", Width + ";");
            // Disabled state comes from mc.IsReadOnlyDialog, not from the Disabled parameter.
            builder.AddAttribute(13, "disabled", mc.IsReadOnlyDialog);
            builder.AddAttribute(14, "type", InputTypeString);
            builder.AddAttribute(15, "data-dialogId", MyDialogId);
            builder.AddAttribute(16, "onfocusout", EventCallback.Factory.Create<FocusEventArgs>(this, OnFocusOut));
            builder.AddAttribute(17, "onfocusin", EventCallback.Factory.Create<FocusEventArgs>(this, OnFocusIn));
            builder.AddAttribute(18, "oninput", EventCallback.Factory.Create<ChangeEventArgs>(this, OnValueChange));
            builder.CloseElement();
            builder.CloseRegion();
        }

        /// <summary>
        /// Buttons have tabindex -1, so Tab skips them; the OnHome and OnEnd keys focus them by id.
        /// </summary>
        private void RenderInputButton(RenderTreeBuilder builder, int sequence, string wrapperClass, string buttonId, string title, string iconClass, EventCallback<MouseEventArgs> onClick)
        {
            builder.OpenRegion(sequence);
            builder.OpenElement(0, "div");
            builder.AddAttribute(1, "class", wrapperClass);
            builder.OpenElement(2, "button");
            builder.AddAttribute(3, "id", buttonId);
            builder.AddAttribute(4, "tabindex", "-1");
            builder.AddAttribute(5, "class", "btn btn-sm");
            builder.AddAttribute(6, "type", "button");
            builder.AddAttribute(7, "aria-haspopup", "true");
            builder.AddAttribute(8, "aria-expanded", "false");
            builder.AddAttribute(9, "style", "background-color:#e6e6e6");
            builder.AddAttribute(10, "title", title);
            builder.AddAttribute(11, "disabled", mc.IsReadOnlyDialog);
            builder.AddAttribute(12, "onclick", onClick);
            builder.AddMarkupContent(13, "<span class=\"oi " + iconClass + "\"></span>");
            builder.CloseElement();
            builder.CloseElement();
            builder.CloseRegion();
        }

        /// <summary>
        /// Passes the current, possibly uncommitted, Value to the parent, then returns focus to the
        /// input.
        /// </summary>
        private async Task SearchButtonClick()
        {
            await OnSearchClick.InvokeAsync(Value);
            await Screen.Jsh.FocusElement(Id);
        }
        
    }
}
