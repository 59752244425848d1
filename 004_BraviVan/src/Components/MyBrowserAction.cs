using System;
using Microsoft.AspNetCore.Components;

namespace BraviVan.Components
{
    /// <summary>
    /// Action icon of MyDetailBrowser
    /// </summary>
    public class MyBrowserAction
    {
        /// <summary>
        /// Action run on click or key
        /// </summary>
        public EventCallback OnClick { get; set; }
        /// <summary>
        /// Open Iconic icon name
        /// </summary>
        public string Image { get; set; }
        /// <summary>
        /// Title (localization key)
        /// </summary>
        public string Title { get; set; }
        /// <summary>
        /// Key that runs the action
        /// </summary>
        public string KeyUp { get; set; }
        /// <summary>
        /// Help text of the key
        /// </summary>
        public string KeyHelp { get; set; }
        /// <summary>
        /// The key runs the action only when true
        /// </summary>
        public bool KeyUpCondition { get; set; }
        /// <summary>
        /// Array with one action
        /// </summary>
        public static MyBrowserAction[] CreateArray(string image, string title, object receiver, Action onClick, string keyUp, bool keyUpCondition, string keyHelp)
        {
            return [new MyBrowserAction()
            {
                OnClick = EventCallback.Factory.Create(receiver, onClick),
                Image = image,
                Title = title,
                KeyUp = keyUp,
                KeyUpCondition = keyUpCondition,
                KeyHelp = keyHelp
            }];
        }
    }
}
