using PridaTra;
using BraviVan.Components;

namespace BraviVan.Models
{
    /// <summary>
    /// The bottom-navbar content of one dialog (or of the screen, when MyDialogId is null) changed.
    /// </summary>
    public class NavbarEventArgs : EventArgs
    {
        public NavbarEventArgs(string myDialogId)
        {
            MyDialogId = myDialogId;
        }
        public string MyDialogId { get; }
    }
    /// <summary>
    /// A message box to show. Message is HTML, with line breaks already turned into "br".
    /// </summary>
    public class MessageboxEventArgs : EventArgs
    {
        public MyMessagebox.MessageBoxButtons Buttons { get; set; }
        public string Message { get; set; }
        public string Title { get; set; }
        public bool ShowClose { get; set; }
    }
    /// <summary>
    /// Caption is a localization key, e.g. "Nacitani".
    /// </summary>
    public class ProgressbarEventArgs : EventArgs
    {
        public string Caption { get; set; }
    }
    public class MultiSelectEventArgs : EventArgs
    {
        public object Item { get; set; }
    }
    /// <summary>
    /// Messages are keyed by property name; a "WRN|" prefix marks a warning. EntityString holds the
    /// server's entity JSON after a concurrency conflict.
    /// </summary>
    public class ValidationMessageEventArgs : EventArgs
    {
        public string EntityName { get; set; }
        public Dictionary<string, string[]> Messages { get; set; }
        public string EntityString { get; set; }
    }
    /// <summary>
    /// A key action (e.g. "OnArrowUp", "Confirmed") on the element with the given DOM id.
    /// </summary>
    public class MyElementKeyEventArgs : EventArgs
    {
        public string ElementId { get; set; }
        public string ActionName { get; set; }
    }
    public class RequestCompletedEventArgs : EventArgs
    {
        public ApiWorkerRequest Request { get; set; }
    }
    /// <summary>
    /// Open is true only when the selected link is to be run (Enter).
    /// </summary>
    public class MenuEventArgs : EventArgs
    {
        public string Link { get; set; }
        public string MenuItem { get; set; }
        public bool Open { get; set; }
    }
}
