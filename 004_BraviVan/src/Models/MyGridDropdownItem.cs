namespace BraviVan.Models
{
    using System;

    /// <summary>
    /// Popis riadku prvku Dropdownu napr Link
    /// </summary>
    public class MyGridDropdownItem
    {
        /// <summary>
        /// Pre poradove cislo v gride
        /// </summary>

        public int SerialNr { get; set; }

        /// <summary>Caption
        /// Default GridColumn.Caption, the name of enum
        /// </summary>
        public string Caption => this.ItemCaption ?? this.Item?.Definition?.Caption ?? this.Type.ToString();

        /// <summary>
        /// Nie je naplnene v definicii, musi to byt definovane tu
        /// Caption je nastavenie len v urcity pripadoch napr Enum
        /// </summary>
        public string ItemCaption { get; set; }

        public enum ItemType
        {
            None,
            Link,

            Button,

            Multiselect,

            Delete,

            Log
        }

        /// <summary>
        /// Typ prvku Linku, Buttonlu
        /// </summary>
        public ItemType Type { get; set; }


        /// <summary>
        /// Odkaz na prvok z grida
        /// </summary>
        public MyGridItem Item { get; set; }
    }
}
