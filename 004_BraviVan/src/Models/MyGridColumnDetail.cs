/*
 * Wraps one grid cell's value, cast to ApiDataBase, with its column number, visibility and CSS
 * style string; Create marks the cell visible.
 */
namespace BraviVan.Models
{
    using PridaTra;

    /// <summary>
    /// Detail column for drydown menu
    /// </summary>
    public class MyGridColumnDetail
    {

        public ApiDataBase Value { get; set; }

        public string ColumnStyleString { get; set; } = "";
        public bool IsVisible { get; set; }

        public int ColumnNr { get; set; }

        /// <summary>
        /// The cast throws InvalidCastException for any non-null value that is not an ApiDataBase.
        /// </summary>
        public static MyGridColumnDetail Create(object value, int columnNr)
        {
            return new MyGridColumnDetail()
            {
                Value = (ApiDataBase)value,
                IsVisible = true,
                ColumnNr = columnNr
            };
        }

    }



}
