/*
 * Backs an edit dialog that uploads one BlobFile, optionally with import parameters and a
 * sample-file download. MyEditDialog calls OnShownWithParam with the item and a positional array:
 * query params or null, the sample flag, the title, and then an optional blob-type filter,
 * file-filter override and hide-header flag. When the params' QueryName is ImportQuery, the dialog
 * also shows combos for the update and error actions. SubmitChanges stores a copy in
 * Screen.LastImportedFile, serializes the params into the blob and commits through the dialog.
 * OnDownloadSample fetches a sample file matching the current query and file type.
 */
using PridaTra;
using BraviVan.Models;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Rendering;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;

namespace BraviVan.Components
{
    public class MyImportDialog : ComponentBase
    {
        [CascadingParameter(Name = "Screen")] public MyScreenData Screen { get; set; }

        /// <summary>
        /// The setter discards any value, so the header always comes from the cascading Screen and
        /// is null when Screen is missing.
        /// </summary>
        public RenderFragment ImportHeader { get => Screen?.TaskParamsHeader; set { } }
        public MyQueryParams Params { get; set; }
        public string FileFilterString { get; set; }
        public string ImportChangedParamName { get; private set; }
        private string Title { get; set; }
        private bool HideHeader { get; set; }
        /// <summary>
        /// A null Params gives a null QueryName, so the dialog then falls back to the plain
        /// file-upload layout.
        /// </summary>
        private bool IsDataImport => ((ParamsHelper)Params)?.QueryName == nameof(ImportQuery);
        private ParamsHelper BlobTypeCombo;
        private ParamsHelper InsertCombo;
        private ParamsHelper ErrorCombo;
        public bool DownloadSample { get; set; } = true;
        public BlobFile Value { get; set; }
        public bool ShowBlobTypeCombo { get; set; }
        public void OnShownWithParam(MyEditDialog.OpenArgs args)
        {
            try
            {
                Value = (BlobFile)args.ItemToEdit;
                // A blob that arrives without a type must get one from the user. Otherwise
                // SubmitChanges rejects it, so the type combo is shown only in that case.
                if (Value.TypeOfBlob == BlobFile.BlobType.none)
                {
                    ShowBlobTypeCombo = true;
                }
                else
                {
                    ShowBlobTypeCombo = false;
                }

                if (args.ParamsArray[0] != null)
                {
                    Params = (MyQueryParams)args.ParamsArray[0];
                    // The default filter is the params' FileType with a leading dot, for example
                    // FileType "xlsx" gives ".xlsx". Element 4 of the array may replace it later.
                    // Removing the handler before adding it means that reopening the dialog with
                    // the same params object leaves one subscription and not two.
                    FileFilterString = "." + ((ParamsHelper)Params).FileType;
                    ((ParamsHelper)Params).OnParamsChange -= Params_OnParamsChange;
                    ((ParamsHelper)Params).OnParamsChange += Params_OnParamsChange;
                }
                else
                {
                    Params = null;
                    FileFilterString = null;
                }

                // Elements 1 and 2 are required. A short array or a null flag throws here, and the
                // catch reports the error.
                DownloadSample = (bool)args.ParamsArray[1];
                Title = (string)args.ParamsArray[2];

                // Without a type filter in element 3, no types are added to the query, so the
                // combo lists whatever BlobTypes returns for an empty query.
                BlobFileQuery blobQry = new();
                if (args.ParamsArray.Length > 3)
                {
                    BlobFile.BlobType[] filter = (BlobFile.BlobType[])args.ParamsArray[3];
                    if (filter != null)
                    {
                        foreach (var item in filter)
                        {
                            blobQry.AddType(item);
                        }
                    }
                }

                if (args.ParamsArray.Length > 4)
                {
                    string fileFilter = (string)args.ParamsArray[4];
                    if (fileFilter != null)
                    {
                        FileFilterString = fileFilter;
                    }
                }

                // When the array has no element 5, HideHeader is reset, so the header is shown
                // again after an earlier opening hid it.
                if (args.ParamsArray.Length > 5)
                {
                    HideHeader = (bool)args.ParamsArray[5];
                }
                else
                {
                    HideHeader = false;
                }

                BlobTypeCombo = ParamsHelper.CreateComboParams<ApiData>(blobQry);
                BlobTypeCombo.QueryNamespace = "BlobTypes";

                // Summary receives the dialog title, so the title is carried into the parameter
                // string that SubmitChanges writes.
                if (IsDataImport)
                {
                    // Both combos list ImportAction values: insert handling allows only "1" and
                    // "2", error handling only "3" and "4".
                    InsertCombo = ParamsHelper.CreateComboEnumParams(GlobalFunctions.BlazorEnum.ImportAction);
                    InsertCombo.SetAllowed(new List<string>() { "1", "2" });
                    ErrorCombo = ParamsHelper.CreateComboEnumParams(GlobalFunctions.BlazorEnum.ImportAction);
                    ErrorCombo.SetAllowed(new List<string>() { "3", "4" });
                    ((ParamsHelper)Params).AddValue("Summary", Title);
                }
            }
            catch (Exception ex)
            {
                Screen.ShowError(ex, false);
            }
        }

        private void Params_OnParamsChange(object sender, ParamsChangedEventArgs e)
        {
            // The changed name is stored before the screen is notified, so
            // Screen.ImportParamsChanged can read ImportChangedParamName from this dialog.
            ImportChangedParamName = e.ParamName;
            Screen.ImportParamsChanged(this, e);
        }

        public async Task SubmitChanges(MyEditDialog dialog)
        {
            // LastImportedFile gets a new instance that is synced from Value, with FileContent
            // assigned separately afterwards.
            Screen.LastImportedFile = new BlobFile();
            GlobalFunctions.SyncEntity<BlobFile>(Value, Screen.LastImportedFile);
            Screen.LastImportedFile.FileContent = Value.FileContent;
            // LastImportedFile and ParamString are both written before the type check below, so
            // they are already updated even when validation stops the submit.
            if (Params != null)
            {
                Value.ParamString = ((ParamsHelper)Params).CreateParamString();
                Screen.ValueHasChanged(this, false, null);
            }

            if (Value.TypeOfBlob == BlobFile.BlobType.none)
            {
                await Screen.ShowValidationMessage("BlobFile", new Dictionary<string, string[]>() { { "TypeOfBlobId", new string[] { "Typ přílohy je povinný" } } }, null);
                return;
            }

            // The dialog closes only when the commit reports success. On failure it stays open
            // with the user's entries.
            if (await dialog.CommitChanges<BlobFile>([Value]))
            {
                dialog.HideDialog();
            }
        }

        public async Task OnDownloadSample()
        {
            try
            {
                // A dialog opened without params cannot ask for a sample, and the error is shown
                // instead of downloaded.
                if (Params == null) throw new Exception("MyQueryParams is missing");
                ParamsHelper qryParams;
                // A data import asks for the sample by entity name through an ImportQuery. Any
                // other import reuses the caller's query name on generic params.
                if (IsDataImport)
                {
                    qryParams = new ImportQuery();
                    qryParams.AddValue("BlazorEntityName", ((ParamsHelper)Params).GetString("BlazorEntityName"));
                }
                else
                {
                    qryParams = ParamsHelper.CreateQueryParams();
                    qryParams.QueryName = ((ParamsHelper)Params).QueryName;
                }
                qryParams.FileType = ((ParamsHelper)Params).FileType;
                qryParams.QueryNamespace = "SampleImportFiles";
                // Only the first returned file is downloaded, and an empty result is reported as
                // an error.
                BlobFile result = (await Screen.LoadDataAsync<BlobFile>(qryParams)).FirstOrDefault();
                if (result == null) throw new Exception("No sample data");
                await Screen.DownloadFileFromStream(result);
            }
            catch (Exception ex)
            {
                Screen.ShowError(ex, false);
            }
        }

        protected override void BuildRenderTree(RenderTreeBuilder builder)
        {
            builder.OpenComponent<MyEditDialog>(0);
            builder.AddComponentParameter(1, "EditScreen", this);
            builder.AddComponentParameter(2, "OnShownWithParam", EventCallback.Factory.Create<MyEditDialog.OpenArgs>(this, OnShownWithParam));
            builder.AddComponentParameter(3, "SubmitChanges", EventCallback.Factory.Create<MyEditDialog>(this, SubmitChanges));
            builder.AddComponentParameter(4, "Height", MyDialog.HeightType.small);
            builder.AddComponentParameter(5, "HideDelete", true);
            builder.AddComponentParameter(6, "CloseConfirmDisabled", true);
            builder.AddAttribute(7, "DialogContent", (RenderFragment<MyScreenData>)(screen => content =>
            {
                content.OpenElement(8, "div");
                content.AddAttribute(9, "style", "min-height:350px;");
                // The title span renders only when the caller passed a title in element 2.
                if (Title != null)
                {
                    content.OpenElement(10, "span");
                    content.AddAttribute(11, "style", "font-size:medium;");
                    content.AddContent(12, Title);
                    content.CloseElement();
                }

                // Both action combos write UpdateAction and ErrorAction into the shared Params, so
                // their values end up in the ParamString built on submit.
                if (IsDataImport)
                {
                    content.OpenElement(13, "div");
                    content.AddAttribute(14, "class", "row");
                    content.AddAttribute(15, "style", "margin-top:10px;");
                    content.OpenComponent<MyFilter>(16);
                    content.AddComponentParameter(17, "Params", (ParamsHelper)Params);
                    content.AddAttribute(18, "Items", (RenderFragment)(items =>
                    {
                        items.OpenComponent<MyFilterItem>(19);
                        items.AddComponentParameter(20, "ControlType", MyFilter.Control.combobox);
                        items.AddComponentParameter(21, "ParamName", "UpdateAction");
                        items.AddComponentParameter(22, "ComboParams", InsertCombo);
                        items.CloseComponent();
                        items.OpenComponent<MyFilterItem>(24);
                        items.AddComponentParameter(25, "ControlType", MyFilter.Control.combobox);
                        items.AddComponentParameter(26, "ParamName", "ErrorAction");
                        items.AddComponentParameter(27, "ComboParams", ErrorCombo);
                        items.CloseComponent();
                    }));
                    content.CloseComponent();
                    content.CloseElement();
                }

                if (ImportHeader != null || ShowBlobTypeCombo)
                {
                    // HideHeader suppresses only the task header. The blob type combo and the file
                    // box still render in this branch.
                    if (ImportHeader != null && !HideHeader)
                    {
                        content.OpenElement(28, "div");
                        content.AddAttribute(29, "class", "row");
                        content.AddAttribute(30, "style", "margin-top:10px;");
                        content.AddContent(31, ImportHeader);
                        content.CloseElement();
                    }

                    if (ShowBlobTypeCombo)
                    {
                        content.OpenElement(32, "div");
                        content.AddAttribute(33, "class", "row");
                        content.AddAttribute(34, "style", "margin-top:10px;");
                        content.OpenComponent<MyCombobox>(35);
                        content.AddComponentParameter(36, "PropertyName", "TypeOfBlobId");
                        content.AddComponentParameter(37, "Params", BlobTypeCombo);
                        content.CloseComponent();
                        content.CloseElement();
                    }

                    content.OpenElement(38, "div");
                    content.AddAttribute(39, "class", "row");
                    content.AddAttribute(40, "style", "margin-left:-26px;margin-top:10px;");
                    content.OpenComponent<MyFileBox>(41);
                    content.AddComponentParameter(42, "DefaultFile", Value);
                    content.AddComponentParameter(43, "FileFilterString", FileFilterString);
                    content.AddComponentParameter(44, "ShowDownloadSample", DownloadSample);
                    content.AddComponentParameter(45, "ModeOfFileBox", MyFileBox.FileBoxMode.import);
                    content.AddComponentParameter(46, "OnDownloadSample", EventCallback.Factory.Create(this, OnDownloadSample));
                    content.CloseComponent();
                    content.CloseElement();
                }
                else
                {
                    // This branch renders the same file box but without the top and negative left
                    // margins used above.
                    content.OpenElement(47, "div");
                    content.AddAttribute(48, "class", "row");
                    content.OpenComponent<MyFileBox>(49);
                    content.AddComponentParameter(50, "DefaultFile", Value);
                    content.AddComponentParameter(51, "FileFilterString", FileFilterString);
                    content.AddComponentParameter(52, "ShowDownloadSample", DownloadSample);
                    content.AddComponentParameter(53, "ModeOfFileBox", MyFileBox.FileBoxMode.import);
                    content.AddComponentParameter(54, "OnDownloadSample", EventCallback.Factory.Create(this, OnDownloadSample));
                    content.CloseComponent();
                    content.CloseElement();
                }

                content.CloseElement();
            }));
            builder.CloseComponent();
        }
    }
}
