using PridaTra;

namespace BraviVan.Models
{
    /// <summary>
    /// Facts about the app that hosts the components, shared by every screen. The host sets them
    /// once at start; the defaults fit a web host.
    /// </summary>
    public class MyAppData
    {
        public static MyAppData Instance { get; set; } = new();
        /// <summary>
        /// False means a desktop host: downloads get a unique name and are opened with the shell.
        /// </summary>
        public bool IsInBrowser { get; set; } = true;
        public bool IsAndroid { get; set; }
        public Localizator Localizator { get; set; } = new();
        /// <summary>
        /// Keyboard shortcuts of buttons, keyed by the button's icon name.
        /// </summary>
        public Dictionary<string, MyAppKey> AppKeys { get; set; } = [];
        public MyAppKey GetAppKey(string image)
        {
            if (image != null && AppKeys.TryGetValue(image, out MyAppKey key))
                return key;
            return null;
        }
        /// <summary>
        /// An Android host shows and prints PDFs natively through these.
        /// </summary>
        public Action<BlobFile, MyScreenData> AndroidPdfHandler { get; set; }
        public Action<BlobFile, MyScreenData> AndroidPrintHandler { get; set; }
        public void AndroidOpenPdf(BlobFile file, MyScreenData screen)
            => (AndroidPdfHandler ?? throw new MyException("The host cannot open PDF files")).Invoke(file, screen);
        public void AndroidOpenPrint(BlobFile file, MyScreenData screen)
            => (AndroidPrintHandler ?? throw new MyException("The host cannot print files")).Invoke(file, screen);
    }
    /// <summary>
    /// A key that presses a button, and its text in the screen's key help.
    /// </summary>
    public class MyAppKey
    {
        public string Key { get; set; }
        public string Help { get; set; }
    }
}
