/*
 * Renders a MyEditDialog for the current user's email settings, with fields chosen by the send
 * mode parsed from the edited item's SendByMenu. The dialog first calls OnShown, which stores the
 * edited CurrentUserEmail and the dialog itself and subscribes to Screen's Microsoft-login event.
 * After that, the content and button fragments read that stored state on every render. Field edits
 * set ModeChanged, which SubmitChanges checks after a commit. The Microsoft sign-in button only
 * sets request flags on Screen, and RefreshOffice clears them again.
 */
using PridaTra;
using BraviVan.Components;
using BraviVan.Models;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Forms;
using Microsoft.AspNetCore.Components.Rendering;
using System;
using System.Threading.Tasks;
using static PridaTra.GlobalFunctions;

namespace BraviVan.Login
{
    public class EditEmail : ComponentBase
    {
        [CascadingParameter(Name = "Screen")]
        public MyScreenData Screen { get; set; }
        /// <summary>
        /// Stays null until OnShown assigns it. Until then, EmailMode falls back to the basic mode.
        /// </summary>
        public CurrentUserEmail Value { get; set; }

        protected override void BuildRenderTree(RenderTreeBuilder builder)
        {
            builder.OpenComponent<MyEditDialog>(0);
            builder.AddComponentParameter(1, "EditScreen", this);
            // OnShown must run before the fragments below depend on Value and edia.
            builder.AddComponentParameter(2, "OnShownWithParam", EventCallback.Factory.Create<MyEditDialog.OpenArgs>(this, OnShown));
            builder.AddComponentParameter(3, "OnEditContextChanged", EventCallback.Factory.Create<FieldChangedEventArgs>(this, OnEditContextChanged));
            builder.AddComponentParameter(4, "SubmitChanges", EventCallback.Factory.Create<MyEditDialog>(this, SubmitChanges));
            builder.AddComponentParameter(5, "HideDelete", true);
            builder.AddComponentParameter(6, "HideLog", true);
            builder.AddComponentParameter(7, "HideDialogAfterCommit", false);
            // Both fragments are invoked again on each dialog render. Changing SendByMenu
            // therefore swaps the visible field set without any extra code, because EmailMode is
            // recomputed from Value.
            builder.AddComponentParameter(8, "DialogContent", (RenderFragment<MyScreenData>)(screen => content =>
            {
                content.OpenElement(9, "div");
                content.AddAttribute(10, "class", "row");
                content.OpenComponent<MyCombobox>(11);
                content.AddComponentParameter(12, "Params", menucombo);
                content.AddComponentParameter(13, "PropertyName", "SendByMenu");
                content.CloseComponent();
                content.CloseElement();

                if (EmailMode == SendByEnum.Office_365)
                {
                    // The account logo and name appear only when a Microsoft account is linked.
                    // The login/logout button below is shown in either case.
                    if (screen.Token.CurrentUser.MSAccount != null)
                    {
                        content.OpenElement(14, "div");
                        content.AddAttribute(15, "class", "mt-3 mb-1 d-flex flex-row");
                        content.OpenElement(16, "img");
                        content.AddAttribute(17, "src", "_content/BraviVan/content/ms-logo.png");
                        content.AddAttribute(18, "title", Screen.Token.CurrentUser.MSAccount);
                        content.CloseElement();
                        content.OpenElement(20, "span");
                        content.AddAttribute(21, "class", "ms-2");
                        content.AddAttribute(22, "style", "font-size:large;");
                        content.AddContent(23, screen.Token.CurrentUser.MSAccount);
                        content.CloseElement();
                        content.CloseElement();
                    }
                    content.OpenElement(24, "div");
                    content.AddAttribute(25, "class", "row ms-2 mt-2");
                    content.AddAttribute(26, "style", "width:100px;");
                    content.OpenComponent<MyButton>(27);
                    content.AddComponentParameter(28, "Title", MSLoginCaption);
                    // MSLoginCaption and MSLoginDisabled follow the same MSAccount check, so the
                    // caption and the enabled state match the action OnMSLogin will request.
                    content.AddComponentParameter(29, "OnClickButton", EventCallback.Factory.Create(this, OnMSLogin));
                    content.AddComponentParameter(30, "TypeButton", MyButton.ButtonType.screen);
                    content.AddComponentParameter(31, "IsDisabled", MSLoginDisabled);
                    content.CloseComponent();
                    content.CloseElement();
                }

                // These editors are shown only in SMTP mode. Port and UseSSL share one row as two
                // columns, and the password box is rendered with IsPassword set.
                if (EmailMode == SendByEnum.SMTP_server)
                {
                    content.OpenElement(32, "div");
                    content.AddAttribute(33, "class", "row");
                    content.OpenComponent<MyInputBox>(34);
                    content.AddComponentParameter(35, "PropertyName", "UserEmail");
                    content.CloseComponent();
                    content.CloseElement();

                    content.OpenElement(36, "div");
                    content.AddAttribute(37, "class", "row");
                    content.OpenComponent<MyInputBox>(38);
                    content.AddComponentParameter(39, "PropertyName", "SMTPServer");
                    content.CloseComponent();
                    content.CloseElement();

                    content.OpenElement(40, "div");
                    content.AddAttribute(41, "class", "row");
                    content.OpenElement(42, "div");
                    content.AddAttribute(43, "class", "col");
                    content.OpenComponent<MyInputBox>(44);
                    content.AddComponentParameter(45, "PropertyName", "Port");
                    content.CloseComponent();
                    content.CloseElement();
                    content.OpenElement(47, "div");
                    content.AddAttribute(48, "class", "col");
                    content.OpenComponent<MyCheckBox>(49);
                    content.AddComponentParameter(50, "PropertyName", "UseSSL");
                    content.CloseComponent();
                    content.CloseElement();
                    content.CloseElement();

                    content.OpenElement(51, "div");
                    content.AddAttribute(52, "class", "row");
                    content.OpenComponent<MyInputBox>(53);
                    content.AddComponentParameter(54, "PropertyName", "SmtpUserName");
                    content.CloseComponent();
                    content.CloseElement();

                    content.OpenElement(56, "div");
                    content.AddAttribute(57, "class", "row");
                    content.OpenComponent<MyInputBox>(58);
                    content.AddComponentParameter(59, "PropertyName", "Password");
                    content.AddComponentParameter(60, "IsPassword", true);
                    content.CloseComponent();
                    content.CloseElement();
                }
            }));
            builder.AddComponentParameter(61, "AddedButtons", (RenderFragment<MyScreenData>)(context => buttons =>
            {
                // Refresh appears only in Office 365 mode. Test is added in every mode.
                if (EmailMode == SendByEnum.Office_365)
                {
                    buttons.OpenComponent<MyButton>(62);
                    buttons.AddComponentParameter(63, "Title", "Refresh");
                    buttons.AddComponentParameter(64, "Image", "loop-circular");
                    buttons.AddComponentParameter(65, "OnClickButton", EventCallback.Factory.Create(this, RefreshOffice));
                    buttons.CloseComponent();
                }
                buttons.OpenComponent<MyButton>(66);
                buttons.AddComponentParameter(67, "Title", "Test");
                buttons.AddComponentParameter(68, "Image", "envelope-closed");
                buttons.AddComponentParameter(69, "OnClickButton", EventCallback.Factory.Create(this, OnSMTPTest));
                buttons.AddComponentParameter(70, "IsDisabled", TestDisabled);
                buttons.CloseComponent();
            }));
            builder.CloseComponent();
        }

        /// <summary>
        /// Removing the handler before adding it keeps exactly one subscription when the dialog is
        /// shown more than once. Otherwise each showing would add another StateHasChanged call per
        /// login event.
        /// </summary>
        public void OnShown(MyEditDialog.OpenArgs args)
        {
            Value = args.ItemToEdit as CurrentUserEmail;
            edia = args.EditDialog;
            Screen.OnMSLoginCompleted -= OnMSLoginCompleted;
            Screen.OnMSLoginCompleted += OnMSLoginCompleted;
        }

        /// <summary>
        /// True while the dialog reports unsaved changes. Before OnShown, edia is null, so the
        /// value is false.
        /// </summary>
        bool TestDisabled  {  get 
            {
                return edia?.HasBeenChanged ?? false;
            }
        } 
        MyEditDialog edia;
        /// <summary>
        /// Set when SendByMenu is edited, and cleared only after a successful commit followed by a
        /// user refresh.
        /// </summary>
        bool ModeChanged;

        public SendByEnum EmailMode
        {
            get
            {
                // SendByMenu holds the mode as a numeric string, for example "1" becomes
                // (SendByEnum)1. A null Value, an empty string or non-numeric text gives
                // the basic mode. A number outside the enum is still cast without a check.
                if (int.TryParse(Value?.SendByMenu, out int v))
                {
                    return (SendByEnum)v;
                }
                return SendByEnum.Zakladni;
            }
        }

        public void OnEditContextChanged(FieldChangedEventArgs args)
        {
            if (args.FieldIdentifier.FieldName == "SendByMenu")
            {
                ModeChanged = true;
            }
        }

        /// <summary>
        /// The &amp;&amp; short-circuits, so a failed commit skips the refresh and leaves
        /// ModeChanged set, and the next successful submit still refreshes. A commit without a mode
        /// change saves without reloading the current user.
        /// </summary>
        public async Task SubmitChanges(MyEditDialog dialog)
        {
            if ((await dialog.CommitChanges<CurrentUserEmail>())
                && ModeChanged)
            {
                await Screen.ApiDataSource.RefreshCurrentUser();
                ModeChanged = false;
            }
        }
        [Inject]
        NavigationManager Nav { get; set; }

        /// <summary>
        /// Only sets a request flag on Screen and performs no login itself. For example, with no
        /// linked account, LoginToMSAccount becomes true, and MSLoginDisabled then disables the
        /// button until RefreshOffice clears the flag.
        /// </summary>
        public void OnMSLogin()
        { 
           
            if (Screen.Token.CurrentUser.MSAccount != null)
            {
                Screen.LogoutFromMSAccount = true;
            }
            else
            {
                Screen.LoginToMSAccount = true;
            }
        }

        private string MSLoginCaption => Screen.Token.CurrentUser.MSAccount==null ? "Prihlasit" : "Odhlasit";
        /// <summary>
        /// Disabled while the pending request matches the current state: linked with a logout
        /// requested, or unlinked with a login requested. For example, MSAccount set and
        /// LogoutFromMSAccount true gives true, while MSAccount set and only LoginToMSAccount true
        /// gives false.
        /// </summary>
        private bool MSLoginDisabled => 
            (Screen.Token.CurrentUser.MSAccount != null && Screen.LogoutFromMSAccount) ||
            (Screen.Token.CurrentUser.MSAccount == null && Screen.LoginToMSAccount) ? true : false;

        /// <summary>
        /// Repeats the TestDisabled check, so a test is never sent while the dialog holds unsaved
        /// changes. The message goes to the token's email address. Any exception from building or
        /// sending it is reported through Screen.ShowError rather than thrown to the button.
        /// </summary>
        public async Task OnSMTPTest()
        {
            try
            {
                if (TestDisabled)
                {
                    return;
                }
                ApiEmail email = new()
                {
                    EmailTo = Screen.Token.Email,
                    Subject = "Tellania email test",
                    MessageText = Screen.Locate("TestovaciEmailPozdrav") + "\r\n" +
                                  Screen.Locate("TestovaciEmailObsah") + "\r\n\r\nTellania s.r.o."

                };

                await Screen.SendEmail(email);
            }
            catch (Exception e)
            {
                Screen.ShowError(e);
            }
        }

        /// <summary>
        /// Built once per component instance from the EmailMode enum and shared by every render of
        /// the mode combobox.
        /// </summary>
        ParamsHelper menucombo = ParamsHelper.CreateComboEnumParams(BlazorEnum.EmailMode);
        /// <summary>
        /// Re-renders so the account name, caption and disabled state reflect the login result.
        /// Screen raises this event, and OnShown subscribes to it.
        /// </summary>
        void OnMSLoginCompleted(object sender, EventArgs args)
        {
            this.StateHasChanged();
        }

        /// <summary>
        /// The current user is reloaded before the flags are cleared, so the next render computes
        /// MSLoginCaption and MSLoginDisabled from the fresh MSAccount. Both this component and the
        /// whole screen are then asked to re-render.
        /// </summary>
        private async Task RefreshOffice()
        {
            await Screen.ApiDataSource.RefreshCurrentUser();
            Screen.LoginToMSAccount = false;
            Screen.LogoutFromMSAccount = false;
            StateHasChanged();
            Screen.ScreenRender();
        }
    }

}
