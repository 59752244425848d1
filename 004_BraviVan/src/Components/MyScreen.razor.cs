using BraviVan.Login;
using BraviVan.Models;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Authorization;
using Microsoft.AspNetCore.Components.Web;
using Microsoft.JSInterop;
using System.Threading;

namespace BraviVan.Components
{
    /// <summary>
    /// The page shell. Once the user is signed in and known to the API it creates the page's
    /// MyScreenData, cascades it as "Screen" and renders Content; until then it renders
    /// NotAuthorized, or, when the page gives none, sends the user to connect and back. It shows
    /// the screen's message box and progress indicator, holds the dialogs MyScreenData opens by
    /// name, keeps BrowserWidth current and passes the keyboard on to the screen.
    /// </summary>
    public partial class MyScreen : ComponentBase, IDisposable
    {
        [CascadingParameter]
        private Task<AuthenticationState> AuthenticationStateTask { get; set; }
        [Inject]
        private NavigationManager Nav { get; set; }
        [Inject]
        private IJSRuntime JSRuntime { get; set; }

        [Parameter]
        public string ScreenTitle { get; set; }
        [Parameter]
        public EventCallback<MyScreenData> OnInit { get; set; }
        [Parameter]
        public RenderFragment<MyScreenData> Content { get; set; }
        [Parameter]
        public RenderFragment NotAuthorized { get; set; }

        public MyScreenData Screen { get; private set; }
        private bool Checked;
        private bool ShowKeyHelp;
        private bool MessageShown;
        private MessageboxEventArgs Message;
        private string Progress;
        private bool HasNavbar;
        private bool MSLoginRunning;
        private DotNetObjectReference<MyScreen> selfRef;
        private readonly CancellationTokenSource cts = new();

        protected override async Task OnParametersSetAsync()
        {
            if (Screen != null)
            {
                Screen.ScreenTitle = ScreenTitle;
                return;
            }
            var state = await AuthenticationStateTask;
            UserToken token = null;
            if (state.User.Identity?.IsAuthenticated == true)
            {
                try
                {
                    token = await ValidTokens.ObtainToken(state, JSRuntime);
                }
                catch (Exception)
                {
                    token = null;
                }
            }
            // MyScreenData needs a token with its API user (Locate, the worker hub and the
            // heartbeat read it), so the screen is made only once connect has done its work.
            if (token?.AccessToken == null || token.CurrentUser == null)
            {
                Checked = true;
                if (NotAuthorized == null)
                {
                    var page = Nav.ToBaseRelativePath(Nav.Uri);
                    Nav.NavigateTo(page == "" ? "connect" : "connect/" + Uri.EscapeDataString(page));
                }
                return;
            }
            // A signed-in page without Content (connect) shows only NotAuthorized and gets no
            // screen: its requests would go to connect with the connect page as the return page.
            if (Content == null)
            {
                Checked = true;
                return;
            }
            var screen = new MyScreenData(Nav, JSRuntime, state)
            {
                PageUri = Nav.ToBaseRelativePath(Nav.Uri),
                ScreenTitle = ScreenTitle
            };
            // The width is known before Screen is set, so Content never renders with width 0
            // (mobile): MyPdfViewer decides on inline display once, when it starts.
            selfRef = DotNetObjectReference.Create(this);
            screen.BrowserWidth = await JSRuntime.InvokeAsync<int>("bravivan.screen.attach", selfRef);
            Screen = screen;
            Screen.OnShowMessageBox += Screen_OnShowMessageBox;
            Screen.OnShowProgressbar += Screen_OnShowProgressbar;
            Screen.OnHideProgressbar += Screen_OnHideProgressbar;
            Screen.OnScreenRender += Screen_OnScreenRender;
            Screen.OnNavbarContentChanged += Screen_OnNavbarContentChanged;
            Screen.OnLogOut += Screen_OnLogOut;
            Checked = true;
            WatchMSLogin();
            await OnInit.InvokeAsync(Screen);
        }

        private void Screen_OnShowMessageBox(object sender, MessageboxEventArgs e)
        {
            Message = e;
            MessageShown = true;
            InvokeAsync(StateHasChanged);
        }

        /// <summary>
        /// The box is hidden before the result is set, because ShowMessageBoxWithResult resumes
        /// as soon as the result is there and may show the next box.
        /// </summary>
        private void MessageClick(MyMessagebox.MessageBoxResults result)
        {
            MessageShown = false;
            Screen.MessageBoxResult = result;
        }

        private void Screen_OnShowProgressbar(object sender, ProgressbarEventArgs e)
        {
            Progress = e.Caption ?? "";
            InvokeAsync(StateHasChanged);
        }

        private void Screen_OnHideProgressbar(object sender, EventArgs e)
        {
            if (Progress == null)
                return;
            Progress = null;
            InvokeAsync(StateHasChanged);
        }

        private void Screen_OnScreenRender(object sender, EventArgs e) => InvokeAsync(StateHasChanged);

        /// <summary>
        /// Only the screen's own bar (no dialog id) is drawn here, and only its appearing or
        /// going away needs a render; the bar's content is redrawn by MyScreenNBL.
        /// </summary>
        private void Screen_OnNavbarContentChanged(object sender, NavbarEventArgs e)
        {
            if (e.MyDialogId != null)
                return;
            var has = Screen.HasNavbarContent(null);
            if (has != HasNavbar)
            {
                HasNavbar = has;
                InvokeAsync(StateHasChanged);
            }
        }

        private void Screen_OnLogOut(object sender, EventArgs e) => Nav.NavigateTo("logout");

        /// <summary>
        /// EditEmail and CheckEmailLogin ask for the Microsoft-account sign-in (or sign-out) by
        /// setting a flag on the screen; the page the API names for it is opened in a new tab,
        /// once per request. While the request is open the user is reloaded every 2 s; once its
        /// account has changed the flags are cleared, which raises OnMSLoginCompleted.
        /// </summary>
        private async void WatchMSLogin()
        {
            try
            {
                string account = null;
                int tick = 0;
                while (!cts.IsCancellationRequested)
                {
                    await Task.Delay(500, cts.Token);
                    var asked = Screen.LoginToMSAccount || Screen.LogoutFromMSAccount;
                    if (asked && !MSLoginRunning)
                    {
                        MSLoginRunning = true;
                        account = Screen.Token.CurrentUser?.MSAccount;
                        var uri = await Screen.ApiDataSource.GetMSLoginUri();
                        if (uri != null)
                            await Screen.Jsh.GoToUrl(uri);
                    }
                    else if (asked && ++tick % 4 == 0)
                    {
                        await Screen.ApiDataSource.RefreshCurrentUser();
                        if (Screen.Token.CurrentUser?.MSAccount != account)
                        {
                            MSLoginRunning = false;
                            Screen.LoginToMSAccount = false;
                            Screen.LogoutFromMSAccount = false;
                        }
                    }
                    else if (!asked)
                        MSLoginRunning = false;
                }
            }
            catch (TaskCanceledException)
            {
            }
            catch (Exception ex)
            {
                // An error of the user's reload ends the watch in a message, not in the async void.
                Screen.ShowError(ex);
            }
        }

        [JSInvokable]
        public void BrowserResized(int width)
        {
            if (Screen == null || Screen.BrowserWidth == width)
                return;
            var size = Screen.ScreenSize;
            Screen.BrowserWidth = width;
            if (size != Screen.ScreenSize)
                StateHasChanged();
        }

        [JSInvokable]
        public void ScreenKeyDown(KeyboardEventArgs key)
        {
            // While a message box is open its keys are its own (MyMessagebox handles them): an
            // Escape that closed the dialog behind it asked the same question again.
            if (Screen == null || Screen.MessageBoxIsOpen)
                return;
            if (key.Key == "Escape" && Screen.ComboFilters.IsOpen)
                Screen.ComboFilterClose();
            else
                Screen.KeyDown(key);
        }

        [JSInvokable]
        public void ElementKey(string elementId, string actionName)
        {
            Screen?.ElementKey(new MyElementKeyEventArgs { ElementId = elementId, ActionName = actionName });
        }

        [JSInvokable]
        public void MenuKey(string key)
        {
            // The arrows and Enter are the menu's only once "m" has started it; until then they
            // are the grid's.
            if (key != "m" && key != "Escape" && Screen?.ScreenMenu.SelectedMenuItem == null)
                return;
            Screen?.ScreenMenu.OnKeyUp(key);
        }

        public void Dispose()
        {
            cts.Cancel();
            if (Screen != null)
            {
                Screen.OnShowMessageBox -= Screen_OnShowMessageBox;
                Screen.OnShowProgressbar -= Screen_OnShowProgressbar;
                Screen.OnHideProgressbar -= Screen_OnHideProgressbar;
                Screen.OnScreenRender -= Screen_OnScreenRender;
                Screen.OnNavbarContentChanged -= Screen_OnNavbarContentChanged;
                // A left page posts no more heartbeats, and OnLogOut stays: an answer to the
                // last one still signs the user out.
                Screen.RunCheck = false;
            }
            if (selfRef != null)
            {
                _ = DetachAsync(selfRef);
            }
            GC.SuppressFinalize(this);
        }

        private async Task DetachAsync(DotNetObjectReference<MyScreen> reference)
        {
            try
            {
                await JSRuntime.InvokeVoidAsync("bravivan.screen.detach", reference);
            }
            catch (JSDisconnectedException)
            {
            }
            reference.Dispose();
        }
    }
}
