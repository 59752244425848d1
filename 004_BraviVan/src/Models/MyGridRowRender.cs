/*
 * Collects per-row display overrides for one grid record: colors, bold text, a left border, a
 * trailing mark, a hidden detail button and hidden named buttons. Every setter and HideButton
 * raises RowRenderSet, and nothing in the class clears it. So the flag means some override was
 * touched, not that a value differs from its default.
 */
namespace BraviVan.Models
{
    using System;
    using System.Collections.Generic;

    public class MyGridRowRender
    {
        /// <summary>
        /// Link na object zaznamu v grize
        /// </summary>
        public object Item { get; set; }

        private string m_BackgroundColor;
        public string BackgroundColor
        {
            get
            {
                return m_BackgroundColor;
            }
            set
            {
                this.m_BackgroundColor = value;
                // Assigning any value, including null or the color already set, marks the row as
                // customised.
                this.RowRenderSet = true;
            }
        }

        /// <summary>
        /// Text bude vo forme bold
        /// </summary>
        private bool m_IsBold;
        public bool IsBold
        {
            get
            {
                return this.m_IsBold;
            }
            set
            {
                this.m_IsBold = value;
                this.RowRenderSet = true;
            }
        }
        private string m_Color;
        /// <summary>
        /// Farba textu
        /// </summary>
        public string Color
        {
            get
            {
                return this.m_Color;
            }
            set
            {
                this.m_Color = value;
                this.RowRenderSet = true;
            }
        }

        private string m_LeftBorder;

        /// <summary>
        /// Ľavy okraj jej sirka
        /// </summary>
        public string LeftBorder
        {
            get
            {
                return this.m_LeftBorder;
            }
            set
            {
                this.m_LeftBorder = value;
                this.RowRenderSet = true;
            }
        }

        private string m_LeftColor;

        /// <summary>
        /// Farba ľavého okraju
        /// </summary>
        public string LeftColor
        {
            get
            {
                return this.m_LeftColor;
            }
            set
            {
                this.m_LeftColor = value;
                this.RowRenderSet = true;
            }
        }

        private string m_MarkColor;

        /// <summary>
        /// Farba bodky za textom
        /// </summary>
        public string MarkColor
        {
            get
            {
                return this.m_MarkColor;
            }
            set
            {
                this.m_MarkColor = value;
                this.RowRenderSet = true;
            }
        }


        private string m_MarkSize;

        /// <summary>
        /// Sirka bodky za textom v procentach
        /// </summary>
        public string MarkSize
        {
            get
            {
                return this.m_MarkSize;
            }
            set
            {
                this.m_MarkSize = value;
                this.RowRenderSet = true;
            }
        }

        /// <summary>
        /// Netreba stranka s detilality, nasa sa jedna o jednoduche selecty
        /// </summary>
        private bool m_HideDetailButton;

        public bool HideDetailButton
        {
            get
            {
                return this.m_HideDetailButton;
            }
            set
            {
                this.m_HideDetailButton = value;
                this.RowRenderSet = true;
            }
        }

        /// <summary>
        /// Výrendrenovat riadok, boH bol zmenený
        /// </summary>
        public bool RowRenderSet { get; private set; } = false;

        /// <summary>
        /// Button names hidden for this row. HideButton adds each name once, and IsButtonHidden
        /// compares names with ordinal, case-sensitive string equality.
        /// </summary>
        private List<string> HiddenButtons { get; set; } = new List<string>();

        /// <summary>
        /// The record is stored as given; every override starts unset and RowRenderSet starts
        /// false.
        /// </summary>
        public MyGridRowRender(object p_Item)
        {
            this.Item = p_Item;
        }

        public void HideButton(string propertyName)
        {
            // The flag is raised even when the name was already hidden.
            this.RowRenderSet = true;
            if (this.HiddenButtons.Contains(propertyName) == false)
            {
                this.HiddenButtons.Add(propertyName);
            }
        }

        public bool IsButtonHidden(string propertyName)
        {
            return HiddenButtons.Contains(propertyName);
        }

    }
}
