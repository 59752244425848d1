/*
 * Tab page that registers itself with the cascaded MyTabControl during initialization. It renders
 * its ChildContent only while that control reports it as the ActivePage.
 */
using BraviVan.Models;
using Microsoft.AspNetCore.Components;
using System;

namespace BraviVan.Components
{
    public class MyTabPage : ComponentBase
    {

        /// <summary>
        /// Pořadové číslo stránky.
        /// </summary>
        public int TabNumber { get; set; }

        [CascadingParameter] private MyTabControl? Parent { get; set; }

        [Parameter] public bool Disabled { get; set; }

        [CascadingParameter(Name = "Screen")] public MyScreenData? Screen { get; set; }

        [Parameter] public RenderFragment? ChildContent { get; set; }

        [Parameter] public string? Header { get; set; }

        protected override void OnInitialized()
        {
            try
            {
                // Without a parent, the error is shown on the screen instead of thrown, and
                // initialization continues.
                if (Parent == null)
                    throw new ArgumentNullException("Parent", "TabPage must exist within a TabControl");
                Parent.AddPage(this);
            }
            catch (Exception e)
            {
                Screen.ShowError(e);
            }
            base.OnInitialized();
        }

        protected override void BuildRenderTree(Microsoft.AspNetCore.Components.Rendering.RenderTreeBuilder __builder)
        {
            if (Parent.ActivePage == this)
                __builder.AddContent(0, ChildContent);
        }
    }
}
