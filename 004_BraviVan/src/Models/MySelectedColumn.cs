/*
 * Describes one column to display: the property it shows, its caption, a relative width of 1 by
 * default, and a full date-time format by default. The constructor rejects a null property name or
 * caption.
 */
namespace BraviVan.Models {

    using System;

    public class MySelectedColumn {

        public MySelectedColumn(string p_PropertyName, string p_Caption, int p_Width = 1,
            MyDataFormating.DateTimeForm p_FormatString = MyDataFormating.DateTimeForm.full) {
            this.PropertyName = p_PropertyName ?? throw new ArgumentNullException(nameof(p_PropertyName));
            this.Caption = p_Caption ?? throw new ArgumentNullException(nameof(p_Caption));
            this.Width = p_Width;
            this.FormatString = p_FormatString;
        }

        public string PropertyName { get; set; }

        public string Caption { get; set; }

        public MyDataFormating.DateTimeForm FormatString { get; set; }

        /// <summary>
        /// The constructor always assigns Width, so this initializer is overwritten.
        /// </summary>
        public int Width { get; set; } = 1;

    }
}
