namespace BraviVan.Models
{
    using System;

    /// <summary>
    /// TabControl
    /// </summary>
    public class MyGridPage
    {
        /// <summary>
        /// Poradove cislo Tabu
        /// </summary>
        public int SerialNr { get; set; }

        /// <summary>
        /// Gets or sets ItemId
        /// </summary>
        public string ItemId { get; set; }

        /// <summary>
        /// Je tento Tag zobrazeny?
        /// </summary>
        public bool IsOn { get; set; }

        /// <summary>
        /// MojId
        /// </summary>
        public string ElementId { get; set; } = Guid.NewGuid().ToString();
    }
}
