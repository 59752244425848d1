/*
 * Blazor component that shows one BlobFile and lets the user replace, save, delete or download it
 * through the cascaded MyScreenData. OnParametersSet takes DefaultFile as the current file and
 * rebuilds the extra input attributes, while the File setter picks the edit state and the
 * file-type filter. LoadFile reads a picked file into NewFile, a copy that carries the current
 * record's identity fields, and Save later copies NewFile onto File and submits it. In import mode
 * LoadFile copies the upload onto File at once and leaves nothing pending for Save.
 */
using PridaTra;
using BraviVan.Models;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Forms;
using Microsoft.AspNetCore.Components.Web;
using Microsoft.JSInterop;

namespace BraviVan.Components
{
    /// <summary>
    /// component can work in grid or dialog. Model - BlobFile
    /// </summary>
    public partial class MyFileBox : ComponentBase, IDisposable
    {
        /// <summary>
        /// Extra attributes for the rendered input. OnParametersSet removes "accept" and
        /// "data-dialogId" before adding them again, so Add never meets a duplicate key on a
        /// re-render.
        /// </summary>
        private Dictionary<string, object> AddAtrib = new Dictionary<string, object>();

        private BlobFile? _File;
        public BlobFile? File
        {
            get
            {
                return _File;
            }
            set
            {
                // Only a different reference resets the edit flag and the filter, so assigning the
                // same object again keeps the current edit state.
                if (_File != value)
                {
                    _File = value;
                    if (_File?.IsNew == true)
                    {
                        ShowEdit = true;
                    }
                    else
                    {
                        ShowEdit = false;
                    }
                    // The filter changes only for image or certificate files; otherwise the
                    // previous value stays. If both flags are true, the certificate list wins
                    // because it is assigned last.
                    if (_File?.IsImage == true)
                    {
                        FileFilterString = ".jpeg,.jpg,.png,.bmp";
                    }
                    if (_File?.IsCertificate == true)
                    {
                        FileFilterString = ".p12,.pfx,.pkcs12";
                    }
                }
            }
        }

        [Parameter] public string Id { get; set; } = Guid.NewGuid().ToString();

        [Parameter] public string ImageHeight { get; set; } = "400px";
        [Parameter] public string ImageWidth { get; set; } = "400px";

        [Parameter] public bool ShowDownloadSample { get; set; } = true;

        [CascadingParameter(Name = "MyDialogId")] public string MyDialogId { get; set; }

        [CascadingParameter(Name = "Screen")] public MyScreenData Screen { get; set; }

        public string? FileContentString { get { return _File?.GetContentString(); } }

        private bool m_ShowEdit;

        private bool ShowEdit
        {
            get
            {
                // A read-only dialog hides the editor whatever m_ShowEdit holds, so neither
                // OnClick nor a new file can open it there.
                if (Screen.IsReadOnlyDialog(MyDialogId) == true)
                {
                    return false;
                }
                return m_ShowEdit;
            }
            set
            {
                m_ShowEdit = value;
            }
        }


        private bool CanDelete
        {
            get
            {
                if (File == null)
                {
                    return false;
                }
                // Without a cascaded dialog id, any loaded file may be deleted. Inside a dialog,
                // that dialog's CanDelete decides.
                if (MyDialogId == null)
                {
                    return true;
                }
                var tmp = Screen.GetDialog(MyDialogId);
                if (tmp.CanDelete == false)
                {
                    return false;
                }
                return true;
            }
        }
        [Parameter] public string? FileFilterString { get; set; }

        private bool CanSave
        {
            get
            {
                // Saving needs a picked file with content. LoadFile sets FileContent only after
                // the stream is copied, so CanSave stays false until the bytes are in place.
                if (NewFile?.FileContent == null)
                {
                    return false;
                }
                if (MyDialogId == null)
                {
                    return true;
                }
                var tmp = Screen.GetDialog(MyDialogId);
                if (tmp.IsReadOnly == true)
                {
                    return false;
                }
                return true;
            }
        }

        [Parameter] public object? DefaultFile { get; set; }
        [Parameter] public EventCallback OnDownloadSample { get; set; }

        [Parameter] public FileBoxMode ModeOfFileBox { get; set; }
        public enum FileBoxMode
        {
            grid,
            import
        }


        protected override void OnParametersSet()
        {
            // Every parameter pass replaces File with DefaultFile, so the parent's value wins over
            // any earlier assignment.
            File = (BlobFile?)DefaultFile;
            if (AddAtrib.ContainsKey("accept") == true)
            {
                AddAtrib.Remove("accept");
            }
            if (FileFilterString != null)
            {
                // ",.zip" is added only once. The Contains check stops it from growing on each
                // pass, so ".csv" becomes ".csv,.zip" and stays that way.
                if (ModeOfFileBox == FileBoxMode.import && FileFilterString.Contains("zip") == false)
                {
                    FileFilterString += ",.zip";
                }
                AddAtrib.Add("accept", FileFilterString);
            }
            if (AddAtrib.ContainsKey("data-dialogId") == true)
            {
                AddAtrib.Remove("data-dialogId");
            }
            if (MyDialogId != null)
            {
                AddAtrib.Add("data-dialogId", MyDialogId);
            }
        }

        private BlobFile NewFile;

        public void OnClick(MouseEventArgs args)
        {
            ShowEdit = true;
            StateHasChanged();
        }

        public async void Save(MouseEventArgs args)
        {
            try
            {
                if (CanSave == false)
                {
                    return;
                }
                if (Screen.IsReadOnlyDialog(MyDialogId) == true)
                {
                    throw new Exception("AccessDenied");
                }
                if (NewFile == null)
                {
                    throw new MyException("File is missing");
                }
                // Order of the save: show the progress bar, copy NewFile onto File with
                // SyncEntity, submit File, then clear NewFile so CanSave turns false again.
                Screen.ShowProgressbar("Ukladani");
                await Task.Delay(800);
                MyScreenData.SyncEntity(NewFile, File);


                await Screen.SubmitChanges(File, "Ukladani");
                await Task.Delay(300);
                NewFile = null;
                Screen.HideProgressbar();
                await Task.Delay(300);
                ShowEdit = false;
                StateHasChanged();
            }
            catch (Exception err)
            {
                Screen.ShowError(err, false);
            }

        }

        public void CancelImport(MouseEventArgs args)
        {
            NewFile = null;
            // Import mode has already copied the upload onto File, so cancelling also clears the
            // name and content there, not only NewFile.
            File.FileContent = null;
            File.FileName = null;
            StateHasChanged();
        }
        public void Cancel(MouseEventArgs args)
        {
            NewFile = null;
            ShowEdit = false;
            StateHasChanged();
        }

        public async void Delete(MouseEventArgs args)
        {
            try
            {
                if (CanDelete == false)
                {
                    return;
                }
                await Screen.DeleteEntity(File, false);
            }
            catch (Exception err)
            {
                Screen.ShowError(err, false);
            }

        }

        public async void DownloadFile(MouseEventArgs args)
        {
            try
            {
                Screen.ShowProgressbar("ProbihaStahovani");
                // The record is loaded again by File.Id through LoadDataAsync, and the first
                // result is streamed to the browser.
                var prms = ParamsHelper.CreateOne(File.Id);
                var myFiles = await Screen.LoadDataAsync<BlobFile>(prms, false, true);
                var myFile = myFiles.FirstOrDefault();
                await Screen.DownloadFileFromStream(myFile);
                Screen.HideProgressbar();
            }
            catch (Exception err)
            {
                Screen.ShowError(err, false);
            }

        }

        public async Task LoadFile(InputFileChangeEventArgs args)
        {
            try
            {
                NewFile = new BlobFile();
                using (var sourceStream = new MemoryStream())
                {
                    // The limit is 8120000 bytes. A larger file makes OpenReadStream throw, and
                    // the catch below clears NewFile and shows the error.
                    await args.File.OpenReadStream(maxAllowedSize: 8120000).CopyToAsync(sourceStream);
                    NewFile.FileName = args.File.Name;
                    NewFile.Created = DateTimeOffset.Now;
                    // Id, EntityId, RowVersion and the type fields come from the current File, so
                    // the replacement carries the same record identity into SyncEntity and
                    // SubmitChanges.
                    NewFile.EntityId = File.EntityId;
                    NewFile.TypeOfBlob = File.TypeOfBlob;
                    NewFile.TypeOfBlobName = File.TypeOfBlobName;
                    NewFile.RowVersion = File.RowVersion;
                    NewFile.GrID = File.GrID;
                    NewFile.Id = File.Id;
                    // This render happens before FileContent is set, so CanSave is still false
                    // while the bytes are assigned.
                    StateHasChanged();
                    await Task.Delay(100);
                    NewFile.FileContent = sourceStream.ToArray();
                    // Size is the byte count of the copied content.
                    NewFile.Size = NewFile.FileContent.Length;
                    //pokud je to import tak se signalizuje pouze nahrani noveho souboru
                    if (ModeOfFileBox == FileBoxMode.import)
                    {
                        NewFile.UserName = Screen.Token.UserName;
                        MyScreenData.SyncEntity(NewFile, File);
                        NewFile = null;
                    }
                    StateHasChanged();
                }
            }
            catch (Exception err)
            {
                NewFile = null;
                StateHasChanged();
                Screen.ShowError(err, false);
            }

        }

        public void Dispose()
        {
            // Clearing File goes through the setter, which also resets ShowEdit.
            File = null;
            NewFile = null;
            GC.SuppressFinalize(this);
        }

        public void DownloadSample(MouseEventArgs args)
        {
            // InvokeAsync is not awaited, so the parent's handler runs without this method waiting
            // for it.
            OnDownloadSample.InvokeAsync();
        }
    }
}
