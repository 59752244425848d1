namespace BraviVan.Models
{
    /// <summary>
    /// One entry of a MyButton dropdown menu
    /// </summary>
    public class MyButtonDropdown
    {
        /// <summary>
        /// Caption (localization key) or help text
        /// </summary>
        public string DropdownCaption { get; set; }
        /// <summary>
        /// Entry can't be selected
        /// </summary>
        public bool IsDisabled { get; set; }
        /// <summary>
        /// Entry is a splitter
        /// </summary>
        public bool IsSplitter { get; set; }
        /// <summary>
        /// Entry is a help text
        /// </summary>
        public bool IsHelp { get; set; }
        /// <summary>
        /// Entry id handed to the click handler
        /// </summary>
        public string Id { get; set; }
        /// <summary>
        /// Position in the menu
        /// </summary>
        public int Index { get; set; }
    }
}
