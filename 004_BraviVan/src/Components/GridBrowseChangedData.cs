namespace BraviVan.Components
{
    /// <summary>
    /// Grid selection moved by browsing
    /// </summary>
    public class GridBrowseChangedData
    {
        /// <summary>
        /// Selected item
        /// </summary>
        public object Item { get; set; }
        /// <summary>
        /// Selection moved up
        /// </summary>
        public bool UpChange { get; set; }
    }
}
