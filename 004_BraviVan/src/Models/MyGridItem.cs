namespace BraviVan.Models
{
    using BraviVan.Components;
    using System.Reflection;

    /// <summary>
    /// The my grid item.
    /// </summary>
    public class MyGridItem
    {

        /// <summary>
        /// Initializes a new instance of the <see cref="MyGridItem"/> class.
        /// </summary>
        public MyGridItem() { }

        /// <summary>
        /// PoradoveCislo
        /// </summary>
        public int ItemNr { get; set; }

        /// <summary>
        /// Gets or sets the property.
        /// </summary>
        public PropertyInfo Property { get; set; }

        /// <summary>
        /// Gets or sets the definition.
        /// </summary>
        public MyColumn Definition { get; set; }

        /// <summary>
        /// Gets or sets the percent width value
        /// </summary>
        public int ProcWidth { get; set; }

        /// <summary>
        /// Gets the value with % post string
        /// </summary>
        public string ProcWidthString => this.ProcWidth.ToString() + "%";
    }
}
