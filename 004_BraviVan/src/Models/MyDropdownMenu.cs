/*
 * Keeps the entries of a dropdown button's menu in a dictionary keyed by caption. Splitters and
 * help lines are keyed by a fresh GUID, so they never replace a caption entry. GetDropdowns merges
 * the passed captions and DropdownsArray into it and returns one entry per distinct caption; Reset
 * empties it.
 */
namespace BraviVan.Models
{
    using System;
    using System.Collections.Generic;
    using System.Linq;

    /// <summary>
    /// Riadenie menu pre WDropDownButton dropdown
    /// </summary>
    public class MyDropdownMenu
    {
        /// <summary>
        /// Index records the entry count at insertion, so the third entry added gets 2. Entries are
        /// never renumbered, not even after Reset refills the dictionary.
        /// </summary>
        private Dictionary<string, MyButtonDropdown> ButtonDropdowns { get; set; } = new();

        /// <summary>
        /// Parameter vstvaneho dropdown listu, menia sa a pridavaju
        /// </summary>
        public string[] DropdownsArray { get; set; } = Array.Empty<string>();

        /// <summary>
        /// Zoznam pre drop dawnka
        /// </summary>
        public IEnumerable<MyButtonDropdown> GetDropdowns(string[] array)
        {
            // Each caption here goes through Add with Disabled false. So an entry earlier added as
            // disabled is enabled again when its caption appears in either array.
            if (array != null)
            {
                foreach (string item in array)
                {
                    this.Add(item);
                }
            }

            foreach (string item in this.DropdownsArray)
            {
                this.Add(item);
            }
            // Grouping by DropdownCaption keeps the first entry per caption. So a help line whose
            // message equals an existing caption collapses into one entry.
            return this.ButtonDropdowns.GroupBy(e => e.Value.DropdownCaption).Select(k => k.FirstOrDefault().Value).ToList();
        }

        /// <summary>
        /// Reset
        /// </summary>
        public void Reset()
        {
            this.ButtonDropdowns = new Dictionary<string, MyButtonDropdown>();
        }

        /// <summary>
        /// Rozdeľvaci znak
        /// </summary>
        public void AddSpitter()
        {
            string Guid = System.Guid.NewGuid().ToString();
            this.ButtonDropdowns.Add(Guid, new MyButtonDropdown()
            {
                DropdownCaption = Guid,
                IsDisabled = true,
                IsSplitter = true,
                Id = Guid,
                Index = this.ButtonDropdowns.Count
            });
        }
        /// <summary>
        /// Napoveda
        /// </summary>
        public void AddHelp(string Message, bool Visible)
        {
            if (Visible && PridaTra.GlobalFunctions.IsNullString(Message) == false)
            {
                string Guid = System.Guid.NewGuid().ToString();
                this.ButtonDropdowns.Add(Guid, new MyButtonDropdown()
                {
                    DropdownCaption = Message,
                    IsDisabled = true,
                    IsHelp = true,
                    Id = Guid,
                    Index = this.ButtonDropdowns.Count
                });
            }
        }

        /// <summary>
        /// Pridanie parametru, disable a caption
        /// </summary>
        /// <param name="Caption"></param>
        /// <param name="Disabled"></param>
        public void Add(string Caption, bool Disabled = false, string Id = null)
        {
            if (PridaTra.GlobalFunctions.IsNullString(Caption))
            {
                return;
            }

            // For an existing caption only the disabled flag is updated; the Id passed in now is
            // ignored.
            if (ButtonDropdowns.ContainsKey(Caption))
            {
                this.ButtonDropdowns[Caption].IsDisabled = Disabled;
            }
            else
            {
                this.ButtonDropdowns.Add(Caption, new MyButtonDropdown()
                {
                    DropdownCaption = Caption,
                    IsDisabled = Disabled,
                    Id = Id,
                    Index = this.ButtonDropdowns.Count
                });
            }

        }

    }
}
