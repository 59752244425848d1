/*
 * Drives a keyboard menu in which each item owns an ordered list of links, stored in a dictionary
 * from item to links. OnKeyUp moves the current item and link in response to key names. Every
 * change to either selection raises OnChange with Open false. Enter raises it once with Open true
 * for the current selection, then clears the selection. Callers fill the menu through AddLink and
 * RemoveLink, and keys do nothing while it is empty.
 */
namespace BraviVan.Models
{
    using PridaTra;
    using System;
    using System.Collections.Generic;
    using System.Linq;

    /// <summary>
    /// Riadenie ovladaneho menu
    /// </summary>
    public class MyMenu
    {
        /// <summary>
        /// Zoznam pre kazde Menu budu navodzovate
        /// </summary>
        public event EventHandler<MenuEventArgs> OnChange;

        private string _selectedMenuItem;

        /// <summary>
        /// Aktuálne vybrané Menu
        /// </summary>
        public string SelectedMenuItem
        {

            get
            {
                return this._selectedMenuItem;
            }
            set
            {
                // Assigning the same value again raises nothing. Setting the item and then the
                // link, as the key handlers do, can raise two events, and the first still carries
                // the old link.
                if (value != this._selectedMenuItem)
                {
                    this._selectedMenuItem = value;
                    this.FireChange(false);
                }
            }
        }


        private string _selectedLink;

        /// <summary>
        /// Akutálne vybraný link
        /// </summary>
        public string SelectedLink
        {

            get
            {
                return this._selectedLink;
            }
            set
            {
                if (value != this._selectedLink)
                {
                    this._selectedLink = value;
                    this.FireChange(false);
                }
            }
        }

        /// <summary>
        /// Zoznam MenuItem a LinkMap
        /// </summary>
        private readonly Dictionary<string, List<string>> Items = new();

        /// <summary>
        /// Linky sa pridavajú v kontruktore
        /// </summary>
        public void AddLink(string myMenuItem, string myLink)
        {
            // A repeated link under the same item is ignored, so each list holds distinct links in
            // the order they were first added.
            if (this.Items.ContainsKey(myMenuItem))
            {
                if (!this.Items[myMenuItem].Contains(myLink))
                {
                    this.Items[myMenuItem].Add(myLink);
                }
                else
                {
                    return;
                }
            }
            else
            {
                this.Items.Add(myMenuItem, new List<string> { myLink });
            }
        }

        /// <summary>
        /// Odstaranie linku z daného Menu
        /// </summary>
        public void RemoveLink(string myMenuItem, string myMyLink)
        {
            // An item whose last link is removed is dropped entirely. So no item keeps an empty
            // link list, and HasItems turns false once all links are gone. Unknown items or links
            // are ignored.
            if (this.Items.ContainsKey(myMenuItem))
            {
                this.Items[myMenuItem].Remove(myMyLink);
                if (!this.Items[myMenuItem].Any())
                {
                    this.Items.Remove(myMenuItem);
                }
            }
        }

        /// <summary>
        /// Je menu vyplnene?
        /// </summary>
        public bool HasItems => this.Items.Any();

        /// <summary>
        /// Informuje matku o zmenach (zvolenie linku alebo ESC)
        /// </summary>
        private void FireChange(bool open)
        {
            // Reports the selection as it stands after the setter stored the new value; Open is
            // true only when Enter is pressed.
            this.OnChange?.Invoke(this, new MenuEventArgs()
            {
                Link = this.SelectedLink,
                MenuItem = this.SelectedMenuItem,
                Open = open
            });
        }

        /// <summary>
        /// Zvolenie prveho PlainMenu
        /// </summary>
        private void SelectFirst()
        {
            // Called only when items exist, because First throws on an empty dictionary. The
            // item's first link becomes the selected link.
            this.SelectedMenuItem = this.Items.First().Key;
            this.SelectedLink = this.Items[this.SelectedMenuItem].FirstOrDefault();
        }

        /// <summary>
        /// Nic nieje vybrané
        /// </summary>
        private void UnSelect()
        {
            this.SelectedMenuItem = null;
            this.SelectedLink = null;

        }

        /// <summary>
        /// Klavesnica sa meni
        /// </summary>
        public void OnKeyUp(string key)
        {
            #region Menové Keys

            // Key names are compared case-sensitively, so "M" does not toggle the menu.
            if (this.HasItems)
            {
                //Aktivacia menu
                if (key == "m")
                {
                    // "m" toggles: with an item selected it clears both selections, otherwise it
                    // selects the first item and its first link.
                    if (this.SelectedMenuItem != null)
                    {
                        this.UnSelect();
                    }
                    else
                    {
                        this.SelectFirst();
                    }
                }
                //Vypnutie menu
                if (key == "Escape")
                {
                    this.UnSelect();
                }

                //Vyber z menu
                if (key == "Enter")
                {
                    // The Open event must come before UnSelect, because after it the event would
                    // report a null item and link.
                    this.FireChange(true);
                    this.UnSelect();
                }

                //Pohyb MenuItem
                if (key?.Contains("Arrow") == true)
                {
                    if (key?.Contains("Up") == true || key?.Contains("Down") == true)
                    {
                        //Pohyb na vertikalnej osy Items
                        List<string> Keys = this.Items.Keys.ToList();
                        // With nothing selected, IndexOf gives -1. So ArrowUp wraps to the last
                        // item (-1 - 1 < 0) and ArrowDown lands on the first (-1 + 1 = 0). With
                        // three items at index 2, ArrowDown wraps to 0. The item moved to has its
                        // first link selected.
                        int currentID = Keys.IndexOf(this.SelectedMenuItem);
                        if (key == "ArrowUp")
                        {
                            if (currentID - 1 < 0)
                            {
                                currentID = Keys.Count - 1;
                            }
                            else
                            {
                                currentID--;
                            }
                        }

                        if (key == "ArrowDown")
                        {
                            if (currentID + 1 >= Keys.Count)
                            {
                                currentID = 0;
                            }
                            else
                            {
                                currentID++;
                            }
                        }

                        this.SelectedMenuItem = Keys.ElementAt(currentID);
                        this.SelectedLink = this.Items[this.SelectedMenuItem].FirstOrDefault();
                    }
                    else
                    if (key?.Contains("Left") == true || key?.Contains("Right") == true)
                    {
                        //Pohyb na horizontalnej osz MenuItem
                        if (this.SelectedMenuItem != null && this.Items.ContainsKey(this.SelectedMenuItem))
                        {
                            List<string> LinkMap = this.Items[this.SelectedMenuItem];

                            if (this.SelectedLink != null)
                            {
                                // Links wrap both ways: with three links, ArrowRight from index 2
                                // goes to 0 and ArrowLeft from 0 goes to 2. A link not found in
                                // the list gives -1, which ArrowLeft turns into the last index and
                                // ArrowRight into 0.
                                int ID = LinkMap.IndexOf(this.SelectedLink);
                                if (key == "ArrowLeft")
                                {
                                    if (ID - 1 < 0)
                                    {
                                        ID = LinkMap.Count - 1;
                                    }
                                    else
                                    {
                                        ID--;
                                    }
                                }

                                if (key == "ArrowRight")
                                {
                                    if (ID + 1 >= LinkMap.Count)
                                    {
                                        ID = 0;
                                    }
                                    else
                                    {
                                        ID++;
                                    }
                                }
                                this.SelectedLink = LinkMap.ElementAt(ID);
                            }
                            else
                            {
                                // With an item but no link, ArrowLeft picks the last link and
                                // ArrowRight the first.
                                if (key == "ArrowLeft")
                                {
                                    this.SelectedLink = LinkMap.LastOrDefault();
                                }

                                if (key == "ArrowRight")
                                {
                                    this.SelectedLink = LinkMap.FirstOrDefault();
                                }
                            }
                        }
                        else
                        {
                            // If no item is selected, or the selected one has since been removed,
                            // a horizontal arrow selects the first item instead.
                            this.SelectFirst();
                        }
                    }
                }
            }

            #endregion Menové Keys

        }
    }

}
