using PridaTra;
using BraviVan.Components;
using Microsoft.AspNetCore.Components;

namespace BraviVan.Models
{
    /// <summary>
    /// The extra filters (MyComboFilter) of the screen's comboboxes; a combobox finds its own by its
    /// Params.
    /// </summary>
    public class MyComboFilters
    {
        private readonly List<MyComboFilter> m_Filters = [];
        /// <summary>
        /// True while a combobox's filter panel is open.
        /// </summary>
        public bool IsOpen { get; set; }
        public void AddFilter(MyComboFilter filter)
        {
            if (filter != null && !m_Filters.Contains(filter))
                m_Filters.Add(filter);
        }
        public void RemoveFilter(MyComboFilter filter)
        {
            m_Filters.Remove(filter);
        }
        public RenderFragment GetFilter(ParamsHelper p)
        {
            return m_Filters.Where(e => e.Params == p).LastOrDefault()?.FilterItems;
        }
    }
}
