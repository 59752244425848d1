namespace BraviVan.Models
{
    using System;

    /// <summary>
    /// Typ definicie odkazu pre Quick Add
    /// </summary>
    public class MyQuickAddSetting
    {
        /// <summary>
        /// Gets or sets the id.
        /// </summary>
        public string Id { get; set; }

        /// <summary>
        /// Gets or sets the serial number.
        /// </summary>
        public int SerialNumber { get; set; }

        /// <summary>
        /// Gets or sets the property name.
        /// </summary>
        public string PropertyName { get; set; }

        /// <summary>
        /// Gets or sets the string value.
        /// </summary>
        public string StringValue { get; set; }

        /// <summary>
        /// Gets or sets the property caption.
        /// </summary>
        public string PropertyCaption { get; set; }

        /// <summary>
        /// Gets or sets the params.
        /// </summary>
        public PridaTra.ParamsHelper Params { get; set; }

        /// <summary>
        /// Gets or sets the type setting.
        /// </summary>
        public SettingType TypeSetting { get; set; }

        /// <summary>
        /// The SettingType
        /// </summary>
        public enum SettingType
        {
            /// <summary>
            /// The none
            /// </summary>
            none = -1,

            /// <summary>
            /// The value
            /// </summary>
            value = 0,

            /// <summary>
            /// The combo
            /// </summary>
            combo = 1,

            /// <summary>
            /// The date
            /// </summary>
            date = 2,

            /// <summary>
            /// The summary
            /// </summary>
            summary = 3,

            /// <summary>
            /// The checkbox
            /// </summary>
            checkbox = 4,

            /// <summary>
            /// The datetime
            /// </summary>
            datetime = 5,

            /// <summary>
            /// Time typ
            /// </summary>
            time = 6,

            /// <summary>
            /// Chosen by MyControl when no type is given and the bound property is an integer type.
            /// </summary>
            longValue = 7,
            decimalValue = 8
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="MyQuickAddSetting"/> class.
        /// </summary>
        public MyQuickAddSetting(SettingType p_Type, string p_PropertyName, PridaTra.ParamsHelper p_Params, string p_PropertyCaption, int p_SerialNumber, string p_stringValue)
        {
            // Every setting gets a new GUID, so two settings for the same property still have
            // distinct Ids.
            this.Id = Guid.NewGuid().ToString();
            this.PropertyName = p_PropertyName;
            this.PropertyCaption = p_PropertyCaption;
            this.Params = p_Params;
            this.TypeSetting = p_Type;
            this.SerialNumber = p_SerialNumber;
            this.StringValue = p_stringValue;
        }
    }
}
