/*
 * Describes one tab for MyTabHeader: its number, a Name key for Locate, an optional border Color
 * and an Item.
 */
namespace BraviVan.Components
{
    public class TabHeaderItem
    {
        public int TabNr { get; set; }
        public string Name { get; set; }
        public string Color { get; set; }
        public object Item { get; set; }
    }
}
