/*
 * Binds one form field to a property of an EditContext model, found by name through reflection,
 * and optionally to a dialog on a MyScreenData screen. The constructor works out the input kind
 * from the property's type name. When the dialog is editable and not read-only, it also registers
 * a MyQuickAddSetting with that screen's editable dialog. Reads go through GetDefaultValue and its
 * string and DateTimeOffset wrappers. Writes go through SetValue, which converts a few type pairs,
 * then counts the change on the screen and notifies the EditContext. Validation messages keyed by
 * entity and field are matched, localized and compared with the errors already shown, and
 * ConvertValueToString formats values for display.
 */
namespace BraviVan.Models
{
    using PridaTra;
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Reflection;
    using BraviVan.Components;
    using Microsoft.AspNetCore.Components.Forms;

    /// <summary>
    /// Riadiaci element obsluhujuci dialog
    /// </summary>
    public class MyControl
    {
        /// <summary>
        /// Dialog looked up on the screen by id in the constructor; it stays null when no dialog id
        /// is given, and the members below read that as having no dialog rather than as an error.
        /// </summary>
        private readonly IMyDialog _Dialog;
        private readonly EditContext _Context;
        private readonly MyScreenData _Screen;
        /// <summary>
        /// Combo parameters that are only handed on to the MyQuickAddSetting registered in the
        /// constructor; FilterParams is the separate set used to match validation messages.
        /// </summary>
        private readonly ParamsHelper _ComboParams;

        /// <summary>
        /// Dialog je aktivny
        /// </summary>
        public bool IsActive
        {
            // Without a dialog the control counts as active. On an editable screen with an active
            // dialog, the getter throws if the EditContext or its Model is missing. In every other
            // case it returns the dialog's own IsActive.
            get
            {
                if (this._Dialog == null)
                {
                    return true;
                }

                if (this.IsEditableScreen && this._Dialog.IsActive)
                {
                    if (this._Context == null)
                    {
                        throw new Exception("Editable context is missing");
                    }

                    if (this._Context.Model == null)
                    {
                        throw new Exception("Editable context model is missing");
                    }
                }
                else
                {
                    return this._Dialog.IsActive;
                }

                return this._Dialog.IsActive;
            }
        }

        /// <summary>
        /// Poradove cislo User editacie
        /// </summary>
        public int QuickSerialNumber { get; private set; }

        /// <summary>
        /// Je to editbavatelna obrazovka?
        /// </summary>
        public bool IsEditableScreen { get; private set; }

        /// <summary>
        /// Parameter v query parametroch URL ktory sa bude plnit danou hodnotou (napr Id)
        /// </summary>
        public string ParameterName { get; private set; }


        /// <summary>
        /// Zoznam parametrov pre volbu zaznamlo v poliach
        /// </summary>
        public ParamsHelper FilterParams { get; private set; }

        /// <summary>
        /// Nazov Property v modely ktora sa bude nastavovat
        /// </summary>
        public string PropertyName { get; private set; }

        /// <summary>
        /// Nazov typu v modali
        /// </summary>
        public string PropertyTypeName { get; private set; }

        /// <summary>
        /// Typ dat v controle
        /// </summary>
        public TypeOfInput InputType { get; private set; }

        /// <summary>
        /// The values are explicit as 0, 1 and 3. The constructor may replace the value passed in
        /// with one taken from the model property's type name.
        /// </summary>
        public enum TypeOfInput
        {
            stringType = 0,
            longType = 1,
            decimalType = 3
        }

        /// <summary>
        /// Caption 
        /// </summary>
        public string Caption { get; private set; }

        /// <summary>
        /// Pole je nastavene ako disabled
        /// </summary>
        public bool Disabled { get; set; } = false;

        /// <summary>
        /// Tato valica je akutuálne readonly
        /// </summary>
        public bool IsReadOnlyDialog
        {
            // Disabled wins over everything. Without a dialog or a bound property the control is
            // never read-only; otherwise it is read-only only when the dialog is both editable and
            // read-only.
            get
            {
                if (this.Disabled)
                {
                    return true;
                }

                if (this._Dialog == null)
                {
                    return false;
                }

                if (this.PropertyName == null)
                {
                    return false;
                }

                return this._Dialog.IsEditable && this._Dialog.IsReadOnly;
            }
        }

        /// <summary>
        /// Prístup k dialogu
        /// </summary>
        public IMyDialog Dialog => this._Dialog;


        /// <summary>
        /// Initial text forwarded to the quick-add setting registered in the constructor; nothing
        /// else in this class reads it.
        /// </summary>
        private string DefaultStringValue { get; set; }

        /// <summary>
        /// Typ nastavenia User Add prvku
        /// </summary>
        public MyQuickAddSetting.SettingType QuickAddSettingType { get; private set; } = MyQuickAddSetting.SettingType.none;

        /// <summary>
        /// The _myControl
        /// </summary>
        public MyControl(MyScreenData screen, string dialogId, EditContext editContext, string propertyName,
            string parameterName, string caption, MyQuickAddSetting.SettingType QuickAddType, int quickSerialNumber, ParamsHelper filterParams, ParamsHelper Params = null, string StringValue = null, TypeOfInput p_InputType = TypeOfInput.stringType, bool disabled = false)
        {
            // Only the screen is required. Context, property name and dialog id may be null, and
            // the members below check for each of them.
            this._Screen = screen ?? throw new ArgumentNullException(nameof(screen));
            this._Context = editContext;
            this.PropertyName = propertyName;
            this.Disabled = disabled;
            this.DefaultStringValue = StringValue;
            this.ParameterName = parameterName;
            this.FilterParams = filterParams;
            this._ComboParams = Params;
            this.InputType = p_InputType;

            // The type is chosen by comparing lower-cased FullName text, and decimal is tested
            // before int. So System.Decimal gives decimalType, System.Int32 or System.Int64 gives
            // longType, and any other type keeps p_InputType. A property name the model lacks also
            // keeps p_InputType. The lookup reads _Context.Model, so a context passed here needs
            // its Model set.
            if (this._Context != null)
            {
                PropertyInfo propertyInfo = this._Context.Model.GetType().GetProperties().Where(e => e.Name == this.PropertyName).FirstOrDefault();
                if (propertyInfo != (System.Reflection.PropertyInfo)null)
                {
                    this.PropertyTypeName = propertyInfo.PropertyType.FullName;
                    if (this.PropertyTypeName.ToLower().Contains("decimal"))
                    {
                        this.InputType = TypeOfInput.decimalType;
                    }
                    else
                    if (this.PropertyTypeName.ToLower()?.Contains("int") == true)
                    {
                        this.InputType = TypeOfInput.longType;
                    }
                }
            }

            this.Caption = caption;

            // Definovanie User-Add elementu
            if (quickSerialNumber > -1)
            {
                // A serial number of -1 or lower leaves QuickSerialNumber at 0 and the setting
                // type at none. Otherwise an explicit QuickAddType is kept, and none is replaced
                // according to InputType: longType becomes longValue, decimalType becomes
                // decimalValue, and anything else becomes value.
                this.QuickSerialNumber = quickSerialNumber;
                this.QuickAddSettingType = QuickAddType;
                if (this.QuickAddSettingType == MyQuickAddSetting.SettingType.none)
                {
                    this.QuickAddSettingType = this.InputType switch
                    {
                        MyControl.TypeOfInput.longType => MyQuickAddSetting.SettingType.longValue,
                        MyControl.TypeOfInput.decimalType => MyQuickAddSetting.SettingType.decimalValue,
                        _ => MyQuickAddSetting.SettingType.value,
                    };
                }
            }

            // Prepojenie na dialog ak je definovany Id
            if (dialogId != null)
            {
                // The dialog must be assigned before IsReadOnlyDialog is read below. PropertyName
                // and Disabled must also already be set, because that getter depends on all three.
                this._Dialog = screen.GetDialog(dialogId);
                this.IsEditableScreen = this._Dialog.IsEditable;

                if (this._Dialog.IsEditable && this.IsReadOnlyDialog == false)
                {
                    // Each writable field on an editable dialog registers one quick-add setting,
                    // on the editable dialog whose id comes from the wrapped Dialog. A control
                    // without a quick serial number still registers, with type none and serial
                    // number 0.
                    this._Screen.GetEditableDialogById(this._Dialog.Dialog?.MyDialogId).AddQuickAddSetting(new MyQuickAddSetting(
                               this.QuickAddSettingType, this.PropertyName, this._ComboParams, this.Caption, this.QuickSerialNumber, this.DefaultStringValue));
                }
            }
        }


        /// <summary>
        /// Zašle sa na renderovnie do browsera
        /// </summary>
        public void OnRender()
        {
        }

        /// <summary>
        /// Reads the bound value and turns it into a DateTimeOffset. When the value is null, the
        /// errors from GetDefaultValue pass through unchanged. A value of any other type replaces
        /// them with a single type error and returns null.
        /// </summary>
        public DateTimeOffset? GetDefaultDatetimeOffset(out string[] errors)
        {
            object Value = this.GetDefaultValue(out errors);
            if (Value == null)
            {
                return null;
            }

            // DateTimeOffset must be tested first, because its type name also contains "datetime".
            if (Value.GetType().FullName.ToLower().Contains("datetimeoffset"))
            {
                return (DateTimeOffset?)Value;
            }

            if (Value.GetType().FullName.ToLower().Contains("datetime"))
            {
                // A DateTime keeps its clock ticks and is given the machine's current local
                // offset. So a stored 10:00 becomes 10:00 at the present UTC offset, whatever its
                // Kind.
                return new DateTimeOffset(((DateTime)Value).Ticks, DateTimeOffset.Now.Offset);
            }

            errors = new string[] { "Invlalid property type" };
            return null;
        }


        /// <summary>
        /// Pokus o prevod do stringu
        /// </summary>
        public string GetDefaultString(out string[] errors)
        {
            // Same lookup as GetDefaultValue, so an empty string in the model comes back as null,
            // not as an empty string.
            object Value = this.GetDefaultValue(out errors);
            if (Value == null)
            {
                return null;
            }

            return Value.ToString();
        }


        /// <summary>
        /// Value z Modelu do stringu
        /// </summary>
        public object GetDefaultValue(out string[] errors)
        {
            // With no context or no property name it returns null, with errors null. With a name
            // the model type does not have, it returns null with one error. An empty string
            // property is reported as null, so callers see a cleared text field and an unset one
            // alike.
            errors = null;
            object Value = null;
            if (this._Context != null && this.PropertyName != null)
            {
                if (this._Context.Model.GetType().GetProperties().Where(e => e.Name == this.PropertyName).Any())
                {
                    object Test = this._Context.Model.GetType().GetProperty(this.PropertyName).GetValue(this._Context.Model);
                    if (Test is string Data)
                    {
                        if (Data != string.Empty)
                        {
                            Value = Test;
                        }
                    }
                    else
                    {
                        Value = Test;
                    }
                }
                else
                {
                    errors = new string[] { "Invalid property name" };
                }
            }

            return Value;
        }

        /// <summary>
        /// Style pre zmenu background color
        /// </summary>
        public string BackGroundColorStyle
        {

            get
            {
                // After ChangeBackGround(true) this yields "background-color:lightgray;". When
                // IsNullString holds for the stored value, no style text is emitted.
                if (GlobalFunctions.IsNullString(this.BackGround))
                {
                    return "";
                }
                return "background-color:" + this.BackGround + ";";
            }
        }


        private string BackGround { get; set; }

        /// <summary>
        /// Dark theme change background
        /// </summary>
        public void ChangeBackGround(bool dark)
        {
            // true stores the light gray background; false stores an empty string back into
            // BackGround.
            if (dark)
            {
                this.BackGround = "lightgray";
            }
            else
            {
                this.BackGround = "";
            }
        }



        /// <summary>
        /// Default value ide z Modelu, tato hodnota sa tak nemeni z Modelu
        /// </summary>

        public bool MyChange { get; private set; } = false;

        /// <summary>
        /// Nastavenie value do controlu
        /// </summary>
        public void SetValue(object Value, out string[] errors)
        {
            // The log starts with a general pairing message and collects both type names. So the
            // errors for a pair with no conversion show what was tried, for example Value type
            // System.Int64 against Model type System.Decimal.
            List<string> Log = new List<string>()
            {
                "Blazor entity pairing error"
            };

            // Without a property name or a context the call does nothing: errors stays null and no
            // change is signalled.
            errors = null;
            if (this.PropertyName != null && this._Context != null)
            {
                if (this._Context.Model.GetType().GetProperties().Where(e => e.Name == this.PropertyName).Any())
                {
                    PropertyInfo property = this._Context.Model.GetType().GetProperty(this.PropertyName);

                    // Null and the empty string both write null into the property before the
                    // change is signalled.
                    if (Value == null)
                    {
                        property.SetValue(this._Context.Model, null);
                    }
                    else
                    {
                        if (Value is string Test && Test == string.Empty)
                        {
                            property.SetValue(this._Context.Model, null);
                        }
                        else
                        {
                            string ModelType = property.PropertyType.FullName;
                            string ValueType = Value.GetType().FullName;
                            Log.Add("Value type: " + ValueType);
                            Log.Add("Model type: " + ModelType);
                            try
                            {
                                // Conversions are tried in this order. First, identical type
                                // names. Second, a model type name that contains the value's; a
                                // nullable Int32 property accepts a boxed Int32 because its
                                // FullName embeds "System.Int32". Third, a DateTimeOffset into a
                                // DateTime property. Fourth, an Int64 narrowed to Int16 or Int32,
                                // or stored as Int64. Any other pair leaves the model untouched
                                // and returns the log as errors.
                                if (ValueType == ModelType)
                                {
                                    property.SetValue(this._Context.Model, Value);
                                }
                                else
                                {
                                    if (ModelType.ToLower().Contains(ValueType.ToLower()))
                                    {
                                        property.SetValue(this._Context.Model, Value);
                                    }
                                    else
                                    if (ModelType.ToLower().Contains("datetime") && ValueType.ToLower().Contains("datetimeoffset"))
                                    {
                                        DateTimeOffset NewValue = (DateTimeOffset)Value;
                                        // The DateTimeOffset's clock ticks are kept and its offset
                                        // is dropped, so the DateTime shows the same wall-clock
                                        // time with an unspecified Kind.
                                        property.SetValue(this._Context.Model, new DateTime(NewValue.Ticks));
                                    }
                                    else
                                    if (ValueType.ToLower().Contains("int64") == true)
                                    {
                                        if (ModelType.ToLower().Contains("int16") == true)
                                        {
                                            // Convert.ToInt16 throws OverflowException outside
                                            // -32768..32767. The catch below turns that into a
                                            // single "Error:" message, and the property keeps its
                                            // old value.
                                            property.SetValue(this._Context.Model, Convert.ToInt16(Value));
                                        }
                                        else
                                            if (ModelType.ToLower().Contains("int32") == true)
                                        {
                                            property.SetValue(this._Context.Model, Convert.ToInt32(Value));
                                        }
                                        else
                                            if (ModelType.ToLower().Contains("int64") == true)
                                        {
                                            property.SetValue(this._Context.Model, Value);
                                        }
                                        else
                                        {
                                            errors = Log.ToArray();
                                        }
                                    }
                                    else
                                    {
                                        errors = Log.ToArray();
                                    }
                                }
                            }
                            catch (Exception e)
                            {
                                // Any reflection or conversion failure replaces the collected log
                                // with just the exception message.
                                errors = new string[] { "Error: " + e.Message };
                            }
                        }
                    }

                }
                else
                {
                    Log.Add("Invalid property name: " + this.PropertyName);
                    errors = Log.ToArray();
                }

                // Only a write that raised no error is counted on the screen and announced.
                // MyChange is true only while NotifyFieldChanged runs, so handlers it invokes
                // synchronously can tell the change came from this control.
                if (errors == null)
                {
                    if (this._Context != null)
                    {
                        this.MyChange = true;
                        this._Screen.PocetZmen++;
                        this._Context.NotifyFieldChanged(this._Context.Field(this.PropertyName));

                        this.MyChange = false;
                    }
                }
            }
        }

        /// <summary>
        /// Prisla chyba z URI, dakedy mi zodpovidala na takýto parameter
        /// </summary>
        public bool OnShowValidationMessage(ValidationMessageEventArgs e, string[] errors, out string[] NewErrors)
        {
            // Messages are matched first by query parameter, when the filter's QueryName names the
            // message's entity. Only otherwise are they matched by model property against the
            // dialog's entity. The result is true when the errors to display changed, with
            // NewErrors holding what to show. Without a match the current errors pass through and
            // false is returned.
            if (this.ParameterName != null)
            {
                if (this.FilterParams != null)
                {
                    if (this.FilterParams?.QueryName == e.EntityName)
                    {
                        return this.ShowValidationMessage(this.ParameterName, e, errors, out NewErrors);
                    }
                }
            }

            if (this.PropertyName != null)
            {
                if (this._Dialog?.EntityName == e.EntityName)
                {
                    return this.ShowValidationMessage(this.PropertyName, e, errors, out NewErrors);
                }
            }

            NewErrors = errors;
            return false;
        }

        /// <summary>
        /// Kotrola errorov, verify kontorla
        /// </summary>
        private bool ShowValidationMessage(string key, ValidationMessageEventArgs e, string[] errors, out string[] NewErrors)
        {
            // When the key is in the messages: no shown errors plus new ones gives the new ones;
            // shown errors and no new ones clears them. When both exist, the new ones replace the
            // shown ones unless Equals holds, and for arrays Equals compares references. So a
            // non-empty list rebuilt by LocateRequiredValidation always counts as a change. A
            // missing key or a null Messages dictionary clears whatever is shown.
            if (key == null)
            {
                throw new ArgumentNullException(nameof(key));
            }

            if (e == null)
            {
                throw new ArgumentNullException(nameof(e));
            }

            if (e.Messages != null)
            {
                if (e.Messages.ContainsKey(key))
                {
                    string[] NewValues = this.LocateRequiredValidation(e.Messages[key]);

                    if (errors == null && NewValues != null)
                    {
                        NewErrors = NewValues;
                        return true;
                    }

                    if (errors != null && NewValues == null)
                    {
                        NewErrors = null;
                        return true;
                    }

                    if (errors != null && NewValues != null)
                    {
                        if (!errors.Equals(NewValues))
                        {
                            NewErrors = NewValues;
                            return true;
                        }
                    }

                    NewErrors = errors;
                    return false;
                }
                else
                {
                    if (errors != null)
                    {
                        NewErrors = null;
                        return true;
                    }

                    NewErrors = errors;
                    return false;
                }
            }

            if (errors != null)
            {
                NewErrors = null;
                return true;
            }

            NewErrors = errors;
            return false;
        }


        /// <summary>
        /// Lokalizacia chyby
        /// </summary>
        private string[] LocateRequiredValidation(string[] newErrors)
        {
            // Null stays null, and an empty array is returned as it is. Null items are dropped. A
            // message whose first word is "The" and third word is "field", ignoring case, is
            // rewritten. For example, "The Name field is required." becomes the screen's localized
            // "PovinnePole" text, then ": ", then the localized "Name". A two-word field such as
            // "The Unit Price field ..." puts "Price" third, so it is kept word for word like
            // every other message.
            if (newErrors == null)
            {
                return null;
            }

            if (newErrors.Length == 0)
            {
                return newErrors;
            }

            List<string> NewArray = new();
            foreach (string item in newErrors)
            {
                bool Found = false;
                if (item != null)
                {
                    if (item.Contains(' '))
                    {
                        string[] Values = item.Split(' ');
                        if (Values.Length > 2 && Values[0].ToLower() == "the" && Values[2].ToLower() == "field")
                        {
                            NewArray.Add(this._Screen.Locate("PovinnePole", false) + ": " + this._Screen.Locate(Values[1], false));
                            Found = true;
                        }
                    }

                    if (!Found)
                    {
                        NewArray.Add(item);
                    }
                }
            }

            return NewArray.ToArray();
        }

        /// <summary>
        /// Informuje o uspesnej kontrole prisluchajucej k controlu
        /// </summary>
        public void ConfirmValidationShown()
        {
            // Marks the validation for this field as shown on the screen, keyed by the model's
            // short type name and the property name. Without a context or property it does
            // nothing.
            if (this._Context != null && this.PropertyName != null)
            {
                this._Screen.SetValidationShown(this._Context.Model.GetType().Name, this.PropertyName, true);
            }
        }





        /// <summary>
        /// Zmena value do stringu
        /// </summary>
        public static string ConvertValueToString(object Value, MyDataFormating.DateTimeForm DateFormat, string BoolTrue, out bool Nowrap)
        {
            // Nowrap is set only for decimals, which are rendered through
            // BlazorFunctions.ShowDecimal. Null gives an empty string.
            Nowrap = false;
            if (Value == null)
            {
                return string.Empty;
            }

            System.Type ValueType = Value.GetType();

            // The "datetime" substring matches both DateTime and DateTimeOffset, and a
            // DateTimeOffset is shown in local time. With DateTimeForm.minutes the format string
            // used is "{0:d.M.yyyy H:mm}".
            if (ValueType.FullName.ToLower().Contains("datetime"))
            {
                string Format = MyDataFormating.GetFormatString(DateFormat);
                if (Value is DateTimeOffset)
                {
                    DateTimeOffset MyValue = (DateTimeOffset)Value;
                    return string.Format(Format, MyValue.LocalDateTime);
                }
                else
                    if (Value is DateTime)
                {
                    DateTime MyValue = (DateTime)Value;
                    return string.Format(Format, MyValue);
                }

                return Value.ToString();
            }
            else if (ValueType.FullName.ToLower().Contains("decimal"))
            {
                Nowrap = true;
                return BlazorFunctions.ShowDecimal(Convert.ToDecimal(Value), null);
            }
            else if (ValueType.FullName.ToLower().Contains("bool"))
            {
                // true prints BoolTrue, or "X" when IsNullString holds for it. false prints
                // nothing, so only set flags are visible.
                if ((bool)Value)
                {
                    if (GlobalFunctions.IsNullString(BoolTrue))
                    {
                        return "X";
                    }
                    else
                    {
                        return BoolTrue;
                    }
                }
                else
                {
                    return string.Empty;
                }
            }

            return Value.ToString();
        }


    }
}
