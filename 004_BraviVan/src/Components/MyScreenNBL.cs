using BraviVan.Models;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Rendering;

namespace BraviVan.Components
{
    /// <summary>
    /// One side of a bottom navbar (of a dialog, or of the screen when there is no dialog): the
    /// BottomNavbarLefts of every MyNavbarsLefts placed in that dialog when IsFooter is true, their
    /// ComponentButtons otherwise. It redraws when that dialog's navbar content changes.
    /// </summary>
    public class MyScreenNBL : ComponentBase, IDisposable
    {
        [CascadingParameter(Name = "Screen")]
        public MyScreenData Screen { get; set; }
        [CascadingParameter(Name = "MyDialogId")]
        public string MyDialogId { get; set; }
        [Parameter]
        public bool IsFooter { get; set; }

        protected override void OnInitialized()
        {
            Screen.OnNavbarContentChanged += Screen_OnNavbarContentChanged;
        }

        private void Screen_OnNavbarContentChanged(object sender, NavbarEventArgs e)
        {
            if (e.MyDialogId == MyDialogId)
                InvokeAsync(StateHasChanged);
        }

        protected override void BuildRenderTree(RenderTreeBuilder builder)
        {
            foreach (var content in Screen.GetNavbarContent(MyDialogId))
            {
                var fragment = IsFooter ? content.BottomNavbarLefts : content.ComponentButtons;
                if (fragment != null)
                    builder.AddContent(0, fragment(Screen));
            }
        }

        public void Dispose()
        {
            Screen.OnNavbarContentChanged -= Screen_OnNavbarContentChanged;
            GC.SuppressFinalize(this);
        }
    }
}
