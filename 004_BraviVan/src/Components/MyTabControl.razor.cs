/*
 * Renders a row of tab header buttons above its child content and cascades itself, so nested tab
 * pages can register through AddPage and get TabNumbers from 1 in the order they register. Inside
 * a dialog (MyDialogId cascaded), the dialog's stored SelectedTab picks the active page. Otherwise
 * DefaultSelectedTab picks it, falling back to the first page added. Every change of selection
 * goes through ActivatePage, which keeps ActivePage, SelectedTab and the dialog's stored tab in
 * step and raises SelectedTabChanged. Unless DisableKeys is set, the control subscribes to
 * Screen.OnKeydown for arrow-key paging in OnInitialized and unsubscribes in Dispose.
 */
using PridaTra;
using BraviVan.Models;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Rendering;
using Microsoft.AspNetCore.Components.Web;
using Microsoft.JSInterop;

namespace BraviVan.Components
{
	public class MyTabControl : ComponentBase, System.IDisposable
	{
		[Parameter]
		public RenderFragment ChildContent { get; set; }

		[CascadingParameter(Name = "MyDialogId")]
		public string MyDialogId { get; set; }

		[Parameter]
		public bool IsWizard { get; set; } = false;

		[Parameter]
		public int? DefaultSelectedTab { get; set; } = null;
		[Parameter]
		public int SelectedTab { get; set; } = 0;

        protected override void OnParametersSet()
        {
            // When the parent passes a SelectedTab that differs from the active page, the page
            // with that number is activated; a number with no page, such as 0 before any page
            // registers, leaves the selection as it is.
            if (SelectedTab != ActivePage?.TabNumber)
			{
				var requiredPage = Pages.Where(e => e.TabNumber == SelectedTab).OrderBy(e => e.TabNumber).FirstOrDefault();
				if (requiredPage != null)
				{
					ActivatePage(requiredPage);
				}
			}
        }

        /// <summary>
        /// Called without awaiting from the header click handler, after the page is activated; it
        /// awaits Screen.Jsh.BlurElement with a null argument.
        /// </summary>
        private async void Focus()
		{
			await Screen.Jsh.BlurElement(null);
		}

		[Parameter]
		public EventCallback<int> SelectedTabChanged { get; set; }
		[Parameter]
		public bool DisableKeys { get; set; } = false;

		[CascadingParameter(Name = "Screen")]
        public MyScreenData Screen { get; set; }

        /// <summary>
        /// Kept in registration order, so index n holds the page whose TabNumber is n+1.
        /// </summary>
        private readonly List<MyTabPage> Pages = new List<MyTabPage>();
        /// <summary>
        /// Key passed to Screen.ChangeTabControl when this control registers on init and
        /// unregisters on dispose.
        /// </summary>
        private readonly string id = Guid.NewGuid().ToString();
        public MyTabPage ActivePage { get; set; }

        public int PagesCount
		{
			get
			{
				return Pages.Count;
			}
		}

        internal void AddPage(MyTabPage tabPage)
        {
			// Numbering uses the count before the add, so the third page to register gets
			// TabNumber 3.
			tabPage.TabNumber = Pages.Count() + 1;
            Pages.Add(tabPage);

			if (MyDialogId != null)
			{
				var dialog = Screen.GetDialog(MyDialogId);
				// A null stored tab activates the first page, and ActivatePage then stores 1, so
				// pages 2, 3 and on no longer match; a stored 2 switches to page 2 when it
				// registers.
				if (dialog.SelectedTab == null || dialog.SelectedTab == tabPage.TabNumber)
				{
					ActivatePage(tabPage);
				}
			}
			else
			{
				// With DefaultSelectedTab = 3, page 1 becomes active first because ActivePage is
				// null, then page 3 replaces it when it registers.
				if (DefaultSelectedTab != null && DefaultSelectedTab == tabPage.TabNumber)
				{
					ActivatePage(tabPage);
				}
				else
				{
					if (ActivePage == null)
					{
						ActivatePage(tabPage);
					}
				}
			}

			// Re-renders so the header button for the new page appears.
			StateHasChanged();
        }

        /// <summary>
        /// Prefix for every header button class; it is set to "badge" during rendering when
        /// IsWizard is true.
        /// </summary>
        private string topclass = "";

        /// <summary>
        /// Wizard steps are coloured by position: the active page is primary, earlier pages light,
        /// later pages secondary. Outside wizard mode no class is added and GetButtonColor does the
        /// shading.
        /// </summary>
        private string GetButtonClass(MyTabPage page)
		{
			if (IsWizard)
			{
				if (ActivePage == page)
				{
					return "btn-primary";
				}
				else if (page.TabNumber < ActivePage.TabNumber)
				{
					return "btn-light";
				}
				else
				{
					return "btn-secondary";
				}
			}
			return "";
        }

		private string GetButtonColor(MyTabPage page)
		{
            if (IsWizard)
            {
				return "";
            }
			string color = page == ActivePage ? "#d9d9d9" : "#f6f6f6";
            return $"background-color:{color};";
        }

        /// <summary>
        /// A null page is ignored, and a page with the same TabNumber as the active one changes
        /// nothing, so SelectedTabChanged fires only on a real change.
        /// </summary>
        private void ActivatePage(MyTabPage page)
		{
			if (page == null) 
			{
				return;
			}
			if (ActivePage?.TabNumber != page?.TabNumber)
			{
				ActivePage = page;
				if (MyDialogId != null)
				{
					// Storing the tab on the dialog makes later AddPage calls in that dialog
					// select this page.
					Screen.GetDialog(MyDialogId).SelectedTab = page.TabNumber;
				}
                SelectedTab = ActivePage.TabNumber;
                SelectedTabChanged.InvokeAsync(ActivePage.TabNumber);
            }
		}

        /// <summary>
        /// Position of the button being rendered; it is reset to 1 before the header loop and
        /// advanced after each button, and GetM reads it.
        /// </summary>
        private int i = 1;
        /// <summary>
        /// Gives the first button a left margin class and the last one a right margin class; with a
        /// single page the first rule wins, so only "ml-1" is returned.
        /// </summary>
        public string GetM()
		{
			if (i == 1)
			{	
				return "ml-1";
			}
			else if (i == Pages.Count())
			{
				return "mr-1";
			}
			return "";
		}

        protected override void OnInitialized()
		{
			if (!DisableKeys)
			{
                // Removing before adding leaves at most one subscription from this instance.
                Screen.OnKeydown -= Screen_OnKeydown;
                Screen.OnKeydown += Screen_OnKeydown;
                Screen.ChangeTabControl(id, true);
            }
        }

        /// <summary>
        /// Arrow keys move one tab at a time within 1..PagesCount. They only act when
        /// Screen.CheckDialogKeyDown(MyDialogId) passes and no message box is open, so ArrowRight
        /// on tab 3 of 3 does nothing. The OnParametersSet call then activates the new number.
        /// </summary>
        private void Screen_OnKeydown(object sender, KeyboardEventArgs e)
        {
            if (!DisableKeys)
            {
                if (e.Key == "ArrowLeft" || e.Key == "ArrowRight")
                {
					if (Screen.CheckDialogKeyDown(MyDialogId) && !Screen.MessageBoxIsOpen)
					{
						if (e.Key == "ArrowLeft" && SelectedTab > 1)
						{
							SelectedTab -= 1;
							OnParametersSet();
                        }
                        if (e.Key == "ArrowRight" && SelectedTab < PagesCount)
                        {
                            SelectedTab += 1;
                            OnParametersSet();
                        }
                        StateHasChanged();
                    }
                }
            }
        }

        /// <summary>
        /// Uses the same Screen and DisableKeys guard as OnInitialized, so only a subscription that
        /// was made gets undone.
        /// </summary>
        public void Dispose()
		{
			if (Screen != null && !DisableKeys)
			{
				Screen.OnKeydown -= Screen_OnKeydown;
				Screen.ChangeTabControl(id, false);
			}
			System.GC.SuppressFinalize(this);
		}

        protected override void BuildRenderTree(RenderTreeBuilder __builder)
        {
            // Cascading this instance is what lets nested tab pages reach AddPage.
            __builder.OpenComponent<CascadingValue<MyTabControl>>(0);
            __builder.AddComponentParameter(1, "Value", this);
            __builder.AddComponentParameter(2, "ChildContent", (RenderFragment)(content =>
            {
                i = 1;
                if (IsWizard)
                {
                    topclass = "badge";
                }

                content.OpenElement(3, "div");
                content.AddAttribute(4, "class", "btn-group my-1 ml-1");
                content.AddAttribute(5, "role", "group");
                content.AddAttribute(6, "style", "display: inline-block;overflow: auto; width:100%;");

                foreach (var page in Pages)
                {
                    var tabPage = page;

                    content.OpenElement(7, "button");
                    content.AddAttribute(8, "type", "button");
                    // A tabindex of -1 keeps header buttons out of keyboard tab order, leaving
                    // arrow keys for paging.
                    content.AddAttribute(9, "tabindex", "-1");
                    // In wizard mode every header button is disabled, so pages change only through
                    // SelectedTab or the arrow keys.
                    content.AddAttribute(10, "disabled", IsWizard || tabPage.Disabled);
                    content.AddAttribute(11, "class", topclass + " btn " + GetButtonClass(tabPage) + " my-1 mx-1 " + GetM());
                    content.AddAttribute(12, "onclick", EventCallback.Factory.Create<MouseEventArgs>(this, () =>
                    {
                        ActivatePage(tabPage);
                        Focus();
                    }));
                    content.AddAttribute(13, "style", GetButtonColor(tabPage));
                    // Header text is passed through Screen.Locate before display.
                    content.AddContent(14, Screen.Locate(tabPage.Header));
                    content.CloseElement();
                    i++;
                }

                content.CloseElement();
                content.AddMarkupContent(15, "\r\n\r\n    ");
                content.AddContent(16, ChildContent);
            }));
            __builder.CloseComponent();
        }
	}
}
