/*
 * Collects the settings for a selection: the source object, the candidate items, the columns to
 * show and the columns whose values change. Every column name added is checked by reflection
 * against the public properties of Value, so Value must be set before any column is added.
 * Captions for shown columns are passed through Screen.Locate, which requires Screen to be set.
 */
namespace BraviVan.Models {

    using System;
    using System.Linq;
    using System.Collections.Generic;

    public class MySelectedSettings {
        List<MySelectedColumn> m_Defs;
        List<string> m_Ch;

        public MySelectedSettings(MyScreenData screen, object value) {
            this.Screen = screen;
            this.Value = value;
            this.Items = new List<object>();
            this.m_Defs = new List<MySelectedColumn>();
            this.m_Ch = new List<string>();
        }

        public MyScreenData Screen { get; set; }

        public string Summary { get; set; }

        public object Value { get; set; }

        public IEnumerable<object> Items { get; set; }

        /// <summary>
        /// The setters copy the given sequence into a new list, so the Add methods still work after
        /// a replacement, and assigning null throws.
        /// </summary>
        public IEnumerable<MySelectedColumn> ColumnsToShow { get => this.m_Defs; set => this.m_Defs = value.ToList(); }

        public IEnumerable<string> ColumnsToChange { get => this.m_Ch; set => this.m_Ch = value.ToList(); }

        public void AddColumnToShow(string p_PropertyName, string p_Caption, int p_Width = 1,
            MyDataFormating.DateTimeForm p_FormatString = MyDataFormating.DateTimeForm.full) {
            PropertyCheck(p_PropertyName);
            this.m_Defs.Add(new MySelectedColumn(p_PropertyName, this.Screen.Locate(p_Caption), p_Width, p_FormatString));
        }

        public void AddColumnToChange(string p_PropertyName) {
            PropertyCheck(p_PropertyName);
            this.m_Ch.Add(p_PropertyName);
        }

        /// <summary>
        /// The name match is case-sensitive, so "name" is rejected when the property is called
        /// "Name".
        /// </summary>
        private void PropertyCheck(string p_PropertyName) {
            if (p_PropertyName == null) {
                throw new ArgumentNullException(nameof(p_PropertyName));
            }
            if (this.Value == null) {
                throw new Exception("SourceValue is missing");
            }
            if (!this.Value.GetType().GetProperties().Where(x => x.Name == p_PropertyName).Any()) {
                throw new Exception("Invalid property name: " + p_PropertyName);
            }
        }

    }
}
