/*
 * Groups several MyCombobox components so that only one holds a selection at a time. It cascades
 * itself as "multibox" around its Items content, and AddItem registers combos. When ComboSelected
 * reports a choice, every other combo with a SelectedId is cleared and all combos are re-rendered.
 */
using BraviVan.Models;

using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Rendering;


namespace BraviVan.Components
{
    public class MyMultiBox : ComponentBase
    {
        private List<MyCombobox> m_ItemsDef = new();

        [CascadingParameter(Name = "Screen")] public MyScreenData Screen { get; set; }
        [Parameter] public RenderFragment? Items { get; set; }
        public MyCombobox? SelectedItem { get; set; }

        public List<MyCombobox>? ItemsDef
        {
            get => m_ItemsDef;
            // The setter stores a copy of the assigned list, or null, so later changes to the
            // caller's list do not affect registration.
            set => m_ItemsDef = value?.ToList();
        }

        public void AddItem(MyCombobox item)
        {
            m_ItemsDef.Add(item);
            // The first combo registered becomes the default selection.
            if (SelectedItem == null) SelectedItem = item;
        }

        public void ComboSelected(MyCombobox item)
        {
            SelectedItem = item;
            foreach (var combo in ItemsDef)
            {
                if (combo != item && combo.SelectedId != null) combo.ClearParameter();
                combo.Render();
            }
        }

        protected override void BuildRenderTree(RenderTreeBuilder builder)
        {
            builder.OpenComponent<CascadingValue<MyMultiBox>>(0);
            builder.AddComponentParameter(1, "Value", this);
            builder.AddComponentParameter(2, "Name", "multibox");
            builder.AddComponentParameter(3, "ChildContent", (RenderFragment)(content => content.AddContent(4, Items)));
            builder.CloseComponent();
        }
    }
}
