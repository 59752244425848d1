using System;
using System.Threading.Tasks;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Web;
using Microsoft.JSInterop;
using BraviVan.Models;

namespace BraviVan.Components
{
    /// <summary>
    /// Dialog
    /// </summary>
    public partial class MyDialog : ComponentBase , IDisposable
    {
        /// <summary>
        /// Hlavni obrazovka
        /// </summary>
        [CascadingParameter(Name ="Screen")]
        public MyScreenData Screen { get; set; }
        
        /// <summary>
        /// Vyvola se pri kliknuti na close
        /// </summary>
        [Parameter]
        public EventCallback<MouseEventArgs> OnCloseClick { get; set; }
        /// <summary>
        /// Nadpis
        /// </summary>
        [Parameter]
        public string Title { get; set; }
        ///<summary>
        ///Jestli se nema zobrazovat spodni cast s tlacitky
        ///</summary>
        [Parameter]
        public bool HideBottom { get; set; }

        void OnScroll()
        {
           
            // Only the full-height layout wires the body's scroll event to this method.
            Screen.DialogScroll(this);
            
        }

        bool IsDown { get; set; }
        /// <summary>
        /// This is the caret icon suffix. It points up while the dialog is down and down otherwise.
        /// </summary>
        string IsDownIMG { get { if (IsDown) { return "top"; } return "bottom";  } }
        /// <summary>
        /// An 80vh top margin pushes the dialog down towards the bottom of the screen, leaving the
        /// header row with its toggle and close buttons to bring it back.
        /// </summary>
        string IsDownSring { get { if (IsDown) { return "margin-top:80vh;"; } return ""; } }
        /// <summary>
        /// These are resource keys passed to Screen.Locate for the tooltip, not the shown text.
        /// </summary>
        string IsDownButton { get { if (IsDown) { return "Nahoru"; } return "Dolu"; } }
        void IsDownClick(MouseEventArgs e)
        {
            if (IsDown)
            {
                IsDown = false;
            }
            else
            {
                IsDown = true;
            }
            StateHasChanged();
        }

        /// <summary>
        /// Jestli je dialog skryty
        /// </summary>
        [Parameter]
        public bool Hidden { get; set; }
        /// <summary>
        /// Jestli je dialog aktivni
        /// </summary>
        [Parameter]
        public bool IsActive { get;set; }
        /// <summary>
        /// Vyvola se pri zmene IsActive
        /// </summary>
        [Parameter]
        public EventCallback<bool> IsActiveChanged { get; set; }

        /// <summary>
        /// Zobrazi se podle hidden
        /// </summary>
        public string DisplayString { 
            // Hidden only switches CSS display, so the component and its subscriptions stay alive
            // while hidden.
            get 
            { 
                if (Hidden)
                    return "none";
                return "block";
            } 
        }


        /// <summary>
        /// Typ sirky dialogu
        /// </summary>
        public enum WidthType
        {
            /// <summary>
            /// default
            /// </summary>
            none,
            /// <summary>
            /// pod 350px
            /// </summary>
            small,
            /// <summary>
            /// 450px
            /// </summary>
            large,
            /// <summary>
            /// extra velky 
            /// </summary>
            extraLarge,
            /// <summary>
            /// jeste vetsi
            /// </summary>
            xxl
        }
        /// <summary>
        /// Jakou pouzit sirku okna
        /// </summary>
        [Parameter]
        public WidthType Width { get; set; }

        /// <summary>
        /// In the compact layout the result goes into an inline width style, so it is a pixel size.
        /// Otherwise it is a CSS class on the dialog. For example, Height small with Width large
        /// renders "width:450px;", and Height full with Width large adds class "modal-lg".
        /// </summary>
        string WidthString {
            get {
                // The compact layout has no case for xxl, so it falls through to the empty string.
                if (Height==HeightType.small) {
                    switch (Width)
                    {
                        case WidthType.small:
                            return "350px";                          
                        case WidthType.large:
                            return "450px";                           
                        case WidthType.extraLarge:
                            return "550px";                           
                        case WidthType.none:
                            return "350px";                      
                    }
                }
                else{
                    switch (Width)
                    {
                        case WidthType.small:
                            return "modal-sm";
                           
                        case WidthType.large:
                            return "modal-lg";
                           
                        case WidthType.extraLarge:
                            return "modal-xl";
                           
                        case WidthType.xxl:
                            return "modal-xl-wider";
                           
                        // An empty value adds no class and leaves the default dialog width.
                        case WidthType.none:
                            return "";                       
                    }
                }
                return "";
            } 
        }

        /// <summary>
        /// Typ vysky
        /// </summary>
        public enum HeightType
        {
            /// <summary>
            /// Cela obrazovka
            /// </summary>
            full,
            /// <summary>
            /// Posunuto dolu beze zbytku
            /// </summary>
            small
        }
        /// <summary>
        /// Jaka je vyska
        /// </summary>
        [Parameter]
        public HeightType Height { get; set; }

        /// <summary>
        /// Vyvla se pri initu
        /// </summary>
        [Parameter]
        public EventCallback<MyDialog> OnShown { get; set; }
        /// <summary>
        /// Obsah dialogu
        /// </summary>
        [Parameter] 
        public RenderFragment DialogContent { get; set; }

        /// <summary>
        /// Jestli ma dialog nejake tlacitka
        /// </summary>
        public bool HasButtons { get; private set; }

        /// <summary>
        /// Tlacitka levy spodni
        /// </summary>
        [Parameter]
        public RenderFragment LeftFooter  { get; set; }
        /// <summary>
        /// Tlacitka pravy spodni
        /// </summary>
        [Parameter]
        public RenderFragment Buttons { get; set; }
        private bool m_IsActive;
        private DotNetObjectReference<MyDialog> m_FocusInRef;

        protected override void OnParametersSet()
        {
            base.OnParametersSet();
            // m_IsActive keeps the last IsActive seen, so IsActiveChanged fires only when the
            // value really changes and not on every parent render.
            if (m_IsActive != IsActive)
            {
                // The focus handler is registered only on the switch from inactive to active.
                // Because m_IsActive starts false, a first render with IsActive true also counts
                // as that switch.
                if (!m_IsActive)
                    SetFocusHandler();
                m_IsActive = IsActive;
                IsActiveChanged.InvokeAsync(IsActive);               
            }
        }

        /// <summary>
        /// Zavreni dialogu
        /// </summary>
        /// <returns></returns>
        public async Task CloseDialog(MouseEventArgs args)
        {
            await OnCloseClick.InvokeAsync(args);
        }

       

        protected override async Task OnInitializedAsync()
        {
            
            // OnShown receives this instance before the JavaScript handlers are registered.
            await OnShown.InvokeAsync(this);
            await Screen.Jsh.JSRuntime.InvokeAsync<object>("window.modalFocusHandler.addEvent", Id);
            // The focus-in callback is registered only on Android. JavaScript then calls
            // FocusOnInput and NoFocusOnInput to hide or show the footer.
            if (MyAppData.Instance.IsAndroid)
               await Screen.Jsh.JSRuntime.InvokeAsync<object>("window.windowFocusIn.addEvent", m_FocusInRef = DotNetObjectReference.Create(this));
            // Removing before adding keeps at most one subscription of this instance on the shared
            // Screen event.
            Screen.OnKeydown -=Screen_OnKeydown;
            Screen.OnKeydown += Screen_OnKeydown;
        }

        private async void Screen_OnKeydown(object sender,KeyboardEventArgs args)
        {
            
            // Screen.OnKeydown reaches every dialog subscribed to the screen, so only the active
            // one reacts. Escape closes it, and other keys go to OnKeyDown.
            if (IsActive)
            {
                if (args.Key == "Escape")
                {
                    // Focus moves to the dialog root element before the close callback runs.
                    await Screen.Jsh.FocusElement(Id);
                    await CloseDialog(new MouseEventArgs());
                }
                else
                {
                    await OnKeyDown.InvokeAsync(args);
                }
            }
        }
        /// <summary>
        /// Klavesa dole
        /// </summary>
        [Parameter] 
        public EventCallback<KeyboardEventArgs> OnKeyDown { get; set; }

        /// <summary>
        /// Interni id elemnetu
        /// </summary>
        public string BottomElement { get; set; } = Guid.NewGuid().ToString();
        /// <summary>
        /// Interni id elemnetu
        /// </summary>
        public string LeftElement { get; set; } = Guid.NewGuid().ToString();
        /// <summary>
        /// Interni id elemnetu
        /// </summary>
        public string BodyId { get; set; } = Guid.NewGuid().ToString();
        /// <summary>
        /// Interni id elemnetu
        /// </summary>
        public string MyDialogId { get; } = Guid.NewGuid().ToString(); 
        /// <summary>
        /// Interni id elemnetu
        /// </summary>
        public string Id { get; } = Guid.NewGuid().ToString();

        /// <summary>
        /// Zindex dialogu
        /// </summary>
        [Parameter]
        public int Zindex { get; set; }=1050;

        /// <summary>
        /// Provola javascript, kdyz je focus v inputu
        /// </summary>
        [JSInvokable]
        public void FocusOnInput() 
        {
            // This overwrites the HideBottom parameter locally. The next parameter update from the
            // parent replaces it again.
            HideBottom = true;
            StateHasChanged();
        }
        /// <summary>
        /// Provola javascript, kdyz neni focus v inputu
        /// </summary>
        [JSInvokable]
        public void NoFocusOnInput() 
        {
            HideBottom = false;
            StateHasChanged();
        }
        /// <summary>
        /// Prida na focus input handler
        /// </summary>
        public async void SetFocusHandler()
        {
            if (Screen!=null)
                await Screen.Jsh.JSRuntime.InvokeAsync<object>("window.modalFocusHandler.addEvent", Id);
        }

        /// <summary>
        /// Uvolneni
        /// </summary>
        public void Dispose()
        {
            // Screen can be null when no cascading "Screen" value is supplied, so unsubscribing is
            // skipped.
            if (Screen != null)
                Screen.OnKeydown -= Screen_OnKeydown;
            m_FocusInRef?.Dispose();
            // The class has no finalizer; this only suppresses finalization for the object.
            GC.SuppressFinalize(this);
        }
    }
}
