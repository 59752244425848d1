using Microsoft.AspNetCore.Components;

namespace BraviVan.Models
{
    /// <summary>
    /// Content for the bottom navbar of the dialog it sits in (or of the screen): it renders nothing
    /// in place, but hands its fragments to the screen, whose navbar (MyScreenNBL) draws
    /// BottomNavbarLefts on the left and ComponentButtons beside the dialog buttons.
    /// </summary>
    public class MyNavbarsLefts : ComponentBase, IDisposable
    {
        [CascadingParameter(Name = "Screen")]
        public MyScreenData Screen { get; set; }
        [CascadingParameter(Name = "MyDialogId")]
        public string MyDialogId { get; set; }
        [Parameter]
        public RenderFragment<MyScreenData> BottomNavbarLefts { get; set; }
        [Parameter]
        public RenderFragment<MyScreenData> ComponentButtons { get; set; }
        public string Id { get; } = Guid.NewGuid().ToString();
        protected override void OnParametersSet()
        {
            Screen?.SetNavbarContent(this);
        }
        public void Dispose()
        {
            Screen?.DeleteNavbarContent(this);
            GC.SuppressFinalize(this);
        }
    }
}
