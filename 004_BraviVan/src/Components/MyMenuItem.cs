/*
 * Renders one menu entry as a grid row: an optional image column, then a column holding
 * caller-supplied header and link fragments. Each instance gets its own GUID and cascades it to
 * its content as "MyMenuItemId". It compares that id with the selected item of the shared
 * Screen.ScreenMenu and dims itself when a different entry is selected. It re-renders on every
 * OnChange of that menu and unsubscribes when disposed.
 */
using PridaTra;
using BraviVan.Models;


using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Rendering;


namespace BraviVan.Components
{
    public class MyMenuItem : ComponentBase, IDisposable
    {
        /// <summary>
        /// A new GUID for each instance gives every rendered item a distinct id, which the
        /// selection check and the cascaded value both rely on. It is not a parameter, so markup
        /// cannot set it.
        /// </summary>
        private string Id { get; set; } = Guid.NewGuid().ToString();

        /// <summary>
        /// An ancestor must supply this; OnInitialized and Opacity dereference it without a null
        /// check.
        /// </summary>
        [CascadingParameter(Name = "Screen")] private MyScreenData Screen { get; set; }

        /// <summary>
        /// This is empty when nothing is selected or when this item is the selected one. It is half
        /// opacity only when some other id is selected; for example, if the selected id is another
        /// item's GUID, the result is "opacity:50%;".
        /// </summary>
        private string Opacity
        {
            get
            {
                if (Screen.ScreenMenu.SelectedMenuItem != null && Screen.ScreenMenu.SelectedMenuItem != Id)
                    return "opacity:50%;";
                return "";
            }
        }

        [Parameter] public string ImageSource { get; set; }
        [Parameter] public RenderFragment? Header { get; set; }

        [Parameter] public RenderFragment? Links { get; set; }

        protected override void OnInitialized()
        {
            // Removing the handler before adding it means it is never attached twice.
            Screen.ScreenMenu.OnChange -= ScreenMenu_OnChange;
            Screen.ScreenMenu.OnChange += ScreenMenu_OnChange;
        }

        private void ScreenMenu_OnChange(object? sender, MenuEventArgs e)
        {
            // Selection changes come from the shared menu, not from this component's parameters,
            // so a re-render must be requested here for Opacity to be recomputed.
            StateHasChanged();
        }

        public void Dispose()
        {
            // The null check lets disposal succeed when no Screen cascaded. Unsubscribing stops
            // the shared menu from holding a reference to this component and calling
            // StateHasChanged on it after removal.
            if (Screen != null) Screen.ScreenMenu.OnChange -= ScreenMenu_OnChange;
            ImageSource = null;
            Links = null;
            Header = null;
            GC.SuppressFinalize(this);
        }

        protected override void BuildRenderTree(RenderTreeBuilder builder)
        {
            builder.OpenElement(0, "div");
            builder.AddAttribute(1, "class", "pb-3 row");
            builder.AddAttribute(2, "id", Id);
            builder.AddAttribute(3, "style", Opacity);
            // IsFixed tells Blazor the cascaded id never changes, so descendants are not tracked
            // for updates to it.
            builder.OpenComponent<CascadingValue<string>>(4);
            builder.AddComponentParameter(5, "Value", Id);
            builder.AddComponentParameter(6, "Name", "MyMenuItemId");
            builder.AddComponentParameter(7, "IsFixed", true);
            builder.AddComponentParameter(8, "ChildContent", (RenderFragment)BuildItemContent);
            builder.CloseComponent();
            builder.CloseElement();
        }

        private void BuildItemContent(RenderTreeBuilder builder)
        {
            builder.OpenElement(0, "div");
            builder.AddAttribute(1, "class", "col");
            builder.AddAttribute(2, "style", "max-width:90px");
            // The 90px column is always emitted; the img inside it appears only when
            // GlobalFunctions.IsNullString rejects ImageSource.
            if (!GlobalFunctions.IsNullString(ImageSource))
            {
                builder.OpenElement(3, "img");
                builder.AddAttribute(4, "src", ImageSource);
                builder.AddAttribute(5, "title", "MenuItem");
                builder.AddAttribute(6, "style", "max-width:60px");
                builder.CloseElement();
            }
            builder.CloseElement();

            // The second column is emitted even when Header or Links is null, leaving empty divs
            // in place.
            builder.OpenElement(7, "div");
            builder.AddAttribute(8, "class", "col");
            builder.OpenElement(9, "div");
            builder.AddAttribute(10, "class", "row");

            builder.OpenElement(11, "div");
            builder.AddAttribute(12, "style", "font-size:large");
            if (Header != null) builder.AddContent(13, Header);
            builder.CloseElement();

            builder.OpenElement(14, "div");
            builder.AddAttribute(15, "class", "col");
            if (Links != null) builder.AddContent(16, Links);
            builder.CloseElement();

            builder.CloseElement();
            builder.CloseElement();
        }
    }
}
