namespace BraviVan.Models
{
    using PridaTra;
    using System.Collections.Generic;
    using System.Linq;

    /// <summary>
    /// The export dialog options.
    /// </summary>
    public class MyExportDialogOptions
    {
        /// <summary>
        /// Gets or sets the title.
        /// </summary>
        public string Title { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether this is an export.
        /// </summary>
        public bool IsExport { get; set; }

        public bool ShowLanguage { get; set; }
        public bool ShowFileType { get; set; }

        public bool DownloadPDF { get; set; }

        /// <summary>
        /// Gets the allowed file types.
        /// </summary>
        public string[] AllowedFileTypes => this._allowedFileTypes.ToArray();

        public string Language { get; set; }

        /// <summary>
        /// The first allowed type added is the default file type; with none added it is null.
        /// </summary>
        public string FileType => this.AllowedFileTypes.FirstOrDefault();

        public void AddFileType(ParamsHelper.FileTypeEnum fileType)
        {
            // Types are stored by their enum string, and duplicates are skipped, so adding PDF
            // twice keeps one entry.
            string Value = fileType.GetEnumString();

            if (!this.AllowedFileTypes.Contains(Value))
            {
                _allowedFileTypes.Add(Value);
            }
        }

        /// <summary>
        /// The allowed file types
        /// </summary>
        private readonly List<string> _allowedFileTypes = new List<string>();
        public MyExportDialogOptions() { }

    }
}
