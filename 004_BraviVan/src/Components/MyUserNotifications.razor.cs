/*
 * Shows a bell with the current user's notification count and a dropdown of notifications, and
 * renders nothing while the count is zero and the dropdown is closed. Clicking the bell runs Open,
 * which loads items from the "UserNotifications" query namespace and deserializes each item's
 * Summary JSON into an ApiNotification. Clicking outside closes the dropdown and resets the count
 * to zero. Clicking a notification's message row loads its worker request and opens
 * MyRequestCompletedDialog. Failed loads are passed to Screen.ShowError.
 */
using PridaTra;
using BraviVan.Models;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Rendering;
using Microsoft.AspNetCore.Components.Web;
using Microsoft.JSInterop;
using Newtonsoft.Json;
using System.Threading.Tasks;

namespace BraviVan.Components
{
	public class MyUserNotifications : ComponentBase, System.IDisposable
	{
		[CascadingParameter(Name = "Screen")]
		public MyScreenData Screen { get; set; }

		private bool ShowDropdown {  get; set; } = false;

		/// <summary>
		/// An open dropdown stays visible even after the count is cleared; once it closes with a
		/// count of zero, the next render hides the whole component.
		/// </summary>
		public bool IsShown
		{
			get
			{
				if (ShowDropdown)
				{
					return true;
				}
				return Screen.Token.CurrentUser.NotificationCount > 0;
			}
		}

		private bool Loading { get; set; } = false;


		/// <summary>
		/// Loads only when the dropdown is closed, so a second click while it is open does nothing.
		/// Loading is set and a render is forced before the await, so the loading row shows during
		/// the fetch.
		/// </summary>
		public async Task Open(MouseEventArgs e)
		{
			if (!ShowDropdown)
			{
				ShowDropdown = true;
				Loading = true;
				StateHasChanged();

				var query = ParamsHelper.CreateQueryParams();
				query.QueryNamespace = "UserNotifications";

				var data = new List<ApiNotification>();
				try
				{
					foreach (var item in await Screen.LoadDataAsync<ApiData>(query))
					{
						// Each ApiData item carries one notification as JSON in its Summary.
						data.Add(JsonConvert.DeserializeObject<ApiNotification>(item.Summary));
					}

					// Data is replaced only after every item parses. On any failure the previous
					// list stays and the error is shown, while Loading is still cleared below.
					Data = data;
				}
				catch (Exception ex)
				{
					Screen.ShowError(ex);
				}
				Loading = false;
				StateHasChanged();
			}	
		}

		/// <summary>
		/// Notifications without a RequestId are ignored. If the request lookup fails or returns
		/// nothing, no dialog opens.
		/// </summary>
		public async Task OpenRequest(ApiNotification n)
		{
			if (n?.RequestId != null)
			{
				var workerRequestQuery = new WorkerRequestQuery();
				workerRequestQuery.AddValue("RequestId", n.RequestId);
				ApiWorkerRequest request = null;
				try
				{
					request = (await Screen.LoadDataAsync<ApiWorkerRequest>(workerRequestQuery)).FirstOrDefault();
				}
				catch (Exception ex)
				{
					Screen.ShowError(ex);
				}

				if (request != null)
				{
					// The dialog title joins the localized "Request" label with the id; the
					// argument array passes false followed by the loaded request.
					await Screen.OpenDialog(nameof(MyRequestCompletedDialog),
							$"{Screen.Locate("Request")} - {n.RequestId}",
							[false,
							request], false);
				}
			}
		}

		public IEnumerable<ApiNotification> Data { get; set; } = new List<ApiNotification>();


		public void Dispose()
		{
			// Clearing Data after dispose means any later render would fail on Data.Any().
			Data = null;

			System.GC.SuppressFinalize(this);
		}

		protected override void BuildRenderTree(RenderTreeBuilder __builder)
		{
			// Returning before opening any component removes the bell entirely, not just the
			// dropdown.
			if (!IsShown)
			{
				return;
			}

			__builder.OpenComponent<OutsideHandleContainer>(0);
			__builder.AddComponentParameter(1, "OnClickOutside", new System.Action(() =>
			{
				// Only closing an open dropdown resets the count to zero; an outside click while
				// closed just re-renders.
				if (ShowDropdown)
				{
					ShowDropdown = false;
					Screen.Token.CurrentUser.NotificationCount = 0;
				}
				StateHasChanged();
			}));
			__builder.AddAttribute(2, "ChildContent", (RenderFragment)(content =>
			{
				content.OpenElement(3, "div");
				content.AddAttribute(4, "class", "d-flex flex-row");
				content.AddAttribute(5, "style", "padding-top:3px;padding-right:10px;");
				content.AddAttribute(6, "onmouseover", "this.style.cursor = 'pointer';");
				content.AddAttribute(7, "onclick", EventCallback.Factory.Create<MouseEventArgs>(this, Open));

				content.OpenElement(8, "span");
				content.AddAttribute(9, "class", "oi oi-bell");
				content.AddAttribute(10, "title", Screen.Locate("Oznameni"));
				content.AddAttribute(11, "style", "height:19px;width:19px;padding-top:3px;padding-right:1px;");
				content.CloseElement();

				content.AddMarkupContent(12, "\r\n            ");

				content.OpenElement(13, "span");
				content.AddAttribute(14, "style", "font-weight:bolder;");
				content.AddContent(15, Screen.Token.CurrentUser.NotificationCount);
				content.CloseElement();

				content.CloseElement();

				content.AddMarkupContent(16, "\r\n        \r\n        ");

				content.OpenElement(17, "div");
				content.AddAttribute(18, "class", "dropdown-menu " + (ShowDropdown ? "show" : ""));
				content.AddAttribute(19, "onmouseover", "this.style.cursor = 'pointer';");
				content.AddAttribute(20, "style", "position:absolute;right:2px;padding-left: 10px; font-size: smaller;");
				content.OpenElement(21, "div");
				content.OpenElement(22, "table");
				content.AddAttribute(23, "width", "350px");
				content.OpenElement(24, "tbody");

				// The table body shows one of three states: a localized loading row, two rows per
				// notification, or a localized empty message.
				if (Loading)
				{
					content.OpenElement(25, "tr");
					content.OpenElement(26, "td");
					content.AddContent(27, Screen.Locate("Nacitani"));
					content.CloseElement();
					content.CloseElement();
				}
				else if (Data.Any())
				{
					foreach (var notification in Data)
					{
						var h = notification;

						content.OpenElement(28, "tr");
						content.OpenElement(29, "td");
						content.AddAttribute(30, "class", "fw-bold");
						content.AddContent(31, BlazorFunctions.ShowDate(h.RequestDate, MyDataFormating.DateTimeForm.full));
						content.CloseElement();
						content.AddMarkupContent(32, "\r\n                                        ");
						content.OpenElement(33, "td");
						content.AddAttribute(34, "style", "text-align: end;padding-right: 10px;opacity: 40%;");
						content.AddContent(35, h.WorkerTaskName);
						content.CloseElement();
						content.CloseElement();

						content.AddMarkupContent(36, "\r\n                                    ");

						content.OpenElement(37, "tr");
						// Each notification's Color draws the top border of its message row.
						content.AddAttribute(38, "style", " border-top:solid;border-top-width:1px;border-top-color: " + h.Color + ";");
						// Clicking the message row, not the date row, opens the related request.
						content.AddAttribute(39, "onclick", new System.Func<Task>(async () => await OpenRequest(h)));
						content.OpenElement(40, "td");
						content.AddAttribute(41, "colspan", "2");
						content.AddAttribute(42, "style", "white-space: pre-wrap;");
						content.AddContent(43, h.Message);
						content.CloseElement();
						content.CloseElement();
					}
				}
				else
				{
					content.OpenElement(44, "tr");
					content.OpenElement(45, "td");
					content.AddContent(46, Screen.Locate("ZadnaData"));
					content.CloseElement();
					content.CloseElement();
				}

				content.CloseElement();
				content.CloseElement();
				content.CloseElement();
				content.CloseElement();
			}));
			__builder.CloseComponent();
		}
	}
}
