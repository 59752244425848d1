/*
 * Shows an edit dialog for the current user's profile by building the render tree by hand around
 * MyEditDialog. The component passes itself in as EditScreen and supplies the OnShown and
 * SubmitChanges callbacks. When the dialog opens, OnShown stores the edited item and prepares the
 * accounting-period combo. The content is a grid of input boxes and comboboxes, each identified by
 * a property-name string. On submit, changes are committed through the dialog, and only a
 * successful commit refreshes the current user and reloads the page. Delete and next-entry actions
 * are hidden.
 */
using PridaTra;
using BraviVan.Components;
using BraviVan.Models;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Rendering;

namespace BraviVan.Login;

public class EditCurrentUser : ComponentBase
{
	[Inject] private NavigationManager Nav { get; set; }
    [CascadingParameter(Name = "Screen")] public MyScreenData Screen { get; set; }
    /// <summary>
    /// Stays null until OnShown assigns it. The dialog content reads its flags without a null
    /// check, so rendering the content assumes OnShown has already run with a CurrentUser.
    /// </summary>
    public CurrentUser Value { get; set; }
    /// <summary>
    /// The UI language and print language comboboxes each get their own ParamsHelper instance,
    /// though both are built from the same Language enum.
    /// </summary>
    private ParamsHelper languageParam = ParamsHelper.CreateComboEnumParams(GlobalFunctions.BlazorEnum.Language);
	private ParamsHelper printLanguageParam = ParamsHelper.CreateComboEnumParams(GlobalFunctions.BlazorEnum.Language);
	private ParamsHelper colorParam = ParamsHelper.CreateComboEnumParams(GlobalFunctions.BlazorEnum.UIColor);
	private ParamsHelper menucombo = ParamsHelper.CreateComboEnumParams(GlobalFunctions.BlazorEnum.FolderMenu);
    /// <summary>
    /// Null until OnShown creates it. It is only passed to a combobox when the user's
    /// ShowAccountingPeriod flag is set.
    /// </summary>
    private ParamsHelper? acparam;

	protected override void BuildRenderTree(RenderTreeBuilder builder)
	{
		// Sequence numbers are fixed constants so Blazor can diff renders. The rows inside the
		// conditional blocks keep their own numbers whether or not those blocks are emitted.
		builder.OpenComponent<MyEditDialog>(0);
		// Passes this component itself, so the dialog can reach back into this edit screen.
		builder.AddComponentParameter(1, "EditScreen", this);
		builder.AddComponentParameter(2, "OnShown", EventCallback.Factory.Create<object>(this, OnShown));
		builder.AddComponentParameter(3, "SubmitChanges", EventCallback.Factory.Create<MyEditDialog>(this, SubmitChanges));
		builder.AddComponentParameter(4, "HideDelete", true);
		builder.AddComponentParameter(5, "HideNextEntry", true);
		// The dialog supplies a MyScreenData to this fragment. That screen object is used below to
		// look up the localized warning texts.
		builder.AddAttribute(6, "DialogContent", (RenderFragment<MyScreenData>)(screen => content =>
		{
			content.OpenElement(7, "h4");
			content.AddContent(8, Value?.FullName);
			content.CloseElement();
			content.AddMarkupContent(9, "\r\n\r\n        ");

			content.OpenElement(10, "div");
			content.AddAttribute(11, "class", "row");
			content.OpenElement(12, "div");
			content.AddAttribute(13, "class", "col");
			content.OpenComponent<MyInputBox>(14);
			content.AddComponentParameter(15, "Caption", "Email");
			content.AddComponentParameter(16, "PropertyName", "Email");
			content.CloseComponent();
			content.CloseElement();
			content.AddMarkupContent(17, "\r\n            ");
			content.OpenElement(18, "div");
			content.AddAttribute(19, "class", "col");
			content.OpenComponent<MyInputBox>(20);
			content.AddComponentParameter(21, "Caption", "Telefon");
			content.AddComponentParameter(22, "PropertyName", "PhoneNumber");
			content.CloseComponent();
			content.CloseElement();
			content.CloseElement();
			content.AddMarkupContent(23, "\r\n        ");

			content.OpenElement(24, "div");
			content.AddAttribute(25, "class", "row");
			content.OpenElement(26, "div");
			content.AddAttribute(27, "class", "col");
			content.OpenComponent<MyCombobox>(28);
			content.AddComponentParameter(29, "Caption", "Jazyk");
			content.AddComponentParameter(30, "Params", languageParam);
			content.AddComponentParameter(31, "PropertyName", "Language");
			content.CloseComponent();
			content.CloseElement();
			content.AddMarkupContent(32, "\r\n             ");
			content.OpenElement(33, "div");
			content.AddAttribute(34, "class", "col");
			content.OpenComponent<MyCombobox>(35);
			content.AddComponentParameter(36, "Caption", "JazykTisku");
			content.AddComponentParameter(37, "Params", printLanguageParam);
			content.AddComponentParameter(38, "PropertyName", "PrintLanguage");
			content.CloseComponent();
			content.CloseElement();
			content.CloseElement();
			content.AddMarkupContent(39, "\r\n        ");

			content.OpenElement(40, "div");
			content.AddAttribute(41, "class", "row");
			content.OpenElement(42, "div");
			content.AddAttribute(43, "class", "col");
			content.OpenComponent<MyCombobox>(44);
			content.AddComponentParameter(45, "Caption", "Barva");
			content.AddComponentParameter(46, "Params", colorParam);
			content.AddComponentParameter(47, "PropertyName", "UIColor");
			content.CloseComponent();
			content.CloseElement();
			content.AddMarkupContent(48, "\r\n             ");
			content.OpenElement(49, "div");
			content.AddAttribute(50, "class", "col");
			content.OpenComponent<MyCombobox>(51);
			content.AddComponentParameter(52, "Caption", "Menu");
			content.AddComponentParameter(53, "Params", menucombo);
			content.AddComponentParameter(54, "PropertyName", "FolderMenu");
			content.CloseComponent();
			content.CloseElement();
			content.CloseElement();
			content.AddMarkupContent(55, "\r\n        ");

			content.OpenElement(56, "div");
			content.AddAttribute(57, "class", "row");
			content.OpenElement(58, "div");
			content.AddAttribute(59, "class", "col");
			content.OpenComponent<MyInputBox>(60);
			content.AddComponentParameter(61, "Caption", "Ulice");
			content.AddComponentParameter(62, "PropertyName", "Street");
			content.CloseComponent();
			content.CloseElement();
			content.CloseElement();
			content.AddMarkupContent(63, "\r\n        ");

			content.OpenElement(64, "div");
			content.AddAttribute(65, "class", "row");
			content.OpenElement(66, "div");
			content.AddAttribute(67, "class", "col");
			content.OpenComponent<MyInputBox>(68);
			content.AddComponentParameter(69, "Caption", "Mesto");
			content.AddComponentParameter(70, "PropertyName", "City");
			content.CloseComponent();
			content.CloseElement();
			content.AddMarkupContent(71, "\r\n            ");
			content.OpenElement(72, "div");
			content.AddAttribute(73, "class", "col");
			content.OpenComponent<MyInputBox>(74);
			content.AddComponentParameter(75, "Caption", "PSC");
			content.AddComponentParameter(76, "PropertyName", "PostalCode");
			content.CloseComponent();
			content.CloseElement();
			content.CloseElement();

			// The accounting-period row is emitted only for users with this flag. Its combobox
			// uses acparam, which OnShown builds fresh each time the dialog opens.
			if (Value.ShowAccountingPeriod)
			{
				content.OpenElement(77, "div");
				content.AddAttribute(78, "class", "row");
				content.OpenComponent<MyCombobox>(79);
				content.AddComponentParameter(80, "Caption", "UcetniObdobi");
				content.AddComponentParameter(81, "Params", acparam);
				content.AddComponentParameter(82, "PropertyName", "AccountingPeriod");
				content.CloseComponent();
				content.CloseElement();
			}

			// Worker users get a dark red note whose text comes from screen.Locate with the
			// "IsWorkerUser" key.
			if (Value.WorkerUser)
			{
				content.AddMarkupContent(83, "<div class=\"mt-auto\"></div>\r\n            ");
				content.OpenElement(84, "p");
				content.OpenElement(85, "span");
				content.AddAttribute(86, "style", "color:darkred");
				content.AddContent(87, screen.Locate("IsWorkerUser", false, false));
				content.CloseElement();
				content.CloseElement();
			}

			// Uses the same note layout as the worker block, with the "IsServiceCertificate" key.
			// Both notes appear if both flags are set.
			if (Value.ServiceCertificate)
			{
				content.AddMarkupContent(88, "<div class=\"mt-auto\"></div>\r\n            ");
				content.OpenElement(89, "p");
				content.OpenElement(90, "span");
				content.AddAttribute(91, "style", "color:darkred");
				content.AddContent(92, screen.Locate("IsServiceCertificate", false, false));
				content.CloseElement();
				content.CloseElement();
			}
		}));
		builder.CloseComponent();
	}

	public void OnShown(object ItemToEdit)
    {
        // Rebuilt on every show, so each opening starts with a new combo configuration querying
        // the "AccountingPeriods" namespace.
        acparam = ParamsHelper.CreateComboParams<ApiData>(nameof(GlobalFunctions.BlazorData.All));
        acparam.QueryNamespace = "AccountingPeriods";
		// The as cast yields null if the dialog hands over anything other than a CurrentUser.
		// Value then stays null for the content render.
		Value = ItemToEdit as CurrentUser;
	}

    public async Task SubmitChanges(MyEditDialog dialog)
    {
		// Commits the edited CurrentUser through the dialog, passing null as the argument. Nothing
		// further happens when the returned flag is false.
		var IsSuccess = await dialog.CommitChanges<CurrentUser>(null);
        if (IsSuccess)
        {
			// The current user is refreshed before navigating, so the reload that follows starts
			// from the updated user data.
			await Screen.ApiDataSource.RefreshCurrentUser();
            // Passing true for forceLoad bypasses client-side routing and reloads the page at its
            // current URI instead of only re-rendering.
            Nav.NavigateTo(Nav.Uri, true);
		}
    }
}
