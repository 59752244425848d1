namespace BraviVan.Models
{
    /// <summary>
    /// The my quick ad item.
    /// </summary>
    public class MyQuickAddItem
    {
        /// <summary>
        /// Gets or sets the new item.
        /// </summary>
        public object NewItem { get; set; }
    }
}
