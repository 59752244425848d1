/*
 * Lists the blob files of one entity and keeps a BlobFileQuery in step with the component's
 * parameters. OnParametersSet compares each parameter with a private copy, writes changes into
 * Params through AddValue or AddType, and then calls LoadData. Row actions open an import dialog
 * through the cascaded Screen, download a file, or show a detail view. Closing the detail view
 * raises OnEdit.
 */
using PridaTra;
using BraviVan.Models;
using Microsoft.AspNetCore.Components;

namespace BraviVan.Components
{
    public partial class MyFileGrid : ComponentBase
    {
        [CascadingParameter(Name = "Screen")]
        public MyScreenData Screen { get; set; }
        /// <summary>
        /// Last EntityId written into Params. It starts at 0, so a first EntityId of 0 never counts
        /// as a change.
        /// </summary>
        private long m_entityId;
        [Parameter]
        public long EntityId { get; set; }
        private string m_entityIdString;
        [Parameter]
        public string EntityIdString { get; set; }
        [Parameter]
        public string Caption { get; set; }

        [Parameter]
        public string GrID { get; set; } = Guid.NewGuid().ToString();

        private BlobFile.BlobType m_typeOfBlob;
        [Parameter]
        public BlobFile.BlobType TypeOfBlob { get; set; }
        /// <summary>
        /// Both flags must be true before a changed value triggers LoadData, so the query is not
        /// loaded with half its filters.
        /// </summary>
        private bool entitySet = false;
        private bool typeOfBlobSet = false;
        private BlobFile.BlobType[] m_AddedTypes = null;

        protected override void OnParametersSet()
        {
            bool valueChanged = false;
            // On the first pass typeOfBlobSet is false, so TypeOfBlob is written even when it
            // equals the default.
            if (!typeOfBlobSet || m_typeOfBlob != TypeOfBlob)
            {
                m_typeOfBlob = TypeOfBlob;
                if (Params == null)
                    Params = new BlobFileQuery();
                typeOfBlobSet = true;
                // valueChanged is set only when AddValue returns true.
                if (Params.AddValue("BlobType", TypeOfBlob))
                    valueChanged = true;
            }
            // A changed EntityIdString overrides EntityId. For example, "42" sets EntityId to 42,
            // and an unparseable string sets it to a fixed constant.
            if (m_entityIdString !=  EntityIdString)
            {
                m_entityIdString = EntityIdString;
                if (long.TryParse(m_entityIdString, out long value))
                    EntityId = value;
                else
                    EntityId = 9223372036854000000L;
            }
            // With EntityId 0 and no EntityIdString, entitySet stays false and the load at the end
            // is skipped.
            if (m_entityId != EntityId)
            {
                m_entityId = EntityId;
                entitySet = true;
                if (Params == null)
                    Params = new BlobFileQuery();
                if (Params.AddValue("EntityId", EntityId))
                    valueChanged = true;
            }
            // This compares array references, so changing items inside the same array is not
            // detected.
            if(m_AddedTypes != AddedTypes)
            {
                m_AddedTypes = AddedTypes;
                if (Params == null)
                    Params = new BlobFileQuery();
                // A null or empty array clears the AddedTypesString value instead of adding types.
                if (AddedTypes?.Length >0)
                {
                    foreach (BlobFile.BlobType item in AddedTypes)
                    {
                        Params.AddType(item);
                    }
                }
                else
                    Params.AddValue("AddedTypesString", null);
                // The query loads here only when nothing earlier changed. This keeps it from
                // loading twice in one pass.
                if(valueChanged==false)
                    Params.LoadData();

            }
            if (valueChanged && typeOfBlobSet && entitySet)
                Params.LoadData();

        }

        [Parameter]
        public BlobFile.BlobType[] AddedTypes { get; set; }
        [Parameter]
        public bool ShowBlobType { get; set; }

        [Parameter]
        public bool ShowRemove { get; set; } = true;
        [Parameter]
        public BlobFileQuery Params { get; set; }
        [Parameter]
        public bool ShowDefaultAdd { get; set; }
        [Parameter]
        public EventCallback<BlobFile> OnSelectedItemChanged { get; set; }
        [Parameter]
        public string FilterString { get; set; }
        [Parameter]
        public EventCallback OnEdit { get; set; }

        private bool ShowDetail { get; set; } = false;

        async Task LoadFiles(MyGrid Grid)
        {
            await Grid.GetData<BlobFile>();
        }
        /// <summary>
        /// Throws InvalidCastException for items that are not BlobFile. The callback is started but
        /// not awaited.
        /// </summary>
        public void SelectedItemChange(object item)
        {
            SelectedItem = (BlobFile)item;
            OnSelectedItemChanged.InvokeAsync(SelectedItem);
        }

       
        /// <summary>
        /// Otevře importní dialog pro přidání souboru (MyImportDialog)
        /// </summary>
        public async Task AddFile(string Caption = "PridatSoubor", BlobFile.BlobType blobType = default, string filerString = null)
        {
            try
            {
                // Value throws if Params has no BlobType. The catch below shows that error.
                BlobFile.BlobType type = (BlobFile.BlobType)Params.GetInt("BlobType").Value;
                // The caller's blobType replaces the query's type only when other types are
                // offered or the type is shown.
                if (AddedTypes?.Length > 0 || ShowBlobType)
                {
                    type = blobType;
                }
                if (GlobalFunctions.IsNullString(filerString) == false)
                    FilterString = filerString;

                // The dialog's allowed types start with TypeOfBlob. For example, TypeOfBlob A with
                // AddedTypes [B, C] gives [A, B, C].
                var TypeArray = new List<BlobFile.BlobType> { TypeOfBlob };
                if (AddedTypes?.Length > 0)
                    TypeArray.AddRange(AddedTypes.ToList());
                Params.GetLong("EntityId");
                BlobFile otherData = new BlobFile
                {
                    TypeOfBlob = type,
                    TypeOfBlobName = Screen.Locate("Soubor", false, false),
                    EntityId = Convert.ToInt64(EntityId),
                    GrID = GrID
                };
                // OnEdit is raised only after the dialog call completes.
                await Screen.OpenEdit(otherData, "MyImportDialog", Screen.Locate(Caption, false, false), new object[] { null, false, null, TypeArray.ToArray(), FilterString, true });
                await OnEdit.InvokeAsync();
            }
            catch (Exception e)
            {
                Screen.ShowError(e);
            }
        }

        /// <summary>
        /// Načte data vybraného souboru a stáhne ho
        /// </summary>
        async Task Download(object obj)
        {
            try
            {
                // The file is reloaded by its Id, and the first record returned is streamed to the
                // browser.
                if (obj is PridaTra.BlobFile BLOB)
                {
                    Screen.ShowProgressbar("ProbihaStahovani");
                    var P = ParamsHelper.CreateOne(BLOB.Id);
                    var file = await Screen.LoadDataAsync<BlobFile>(P, true);
                    await Screen.DownloadFileFromStream(file.FirstOrDefault());
                    Screen.HideProgressbar();
                }
                else
                    throw new Exception("Invalid object type");
            }
            catch (Exception e)
            {
                Screen.ShowError(e);
            }
        }


        BlobFile SelectedItem;

        /// <summary>
        /// Throws InvalidCastException for items that are not BlobFile.
        /// </summary>
        public void OpenDetail(object item)
        {
            SelectedItem = (BlobFile)item;
            ShowDetail = true;
        }
        /// <summary>
        /// The deleted flag is not read. OnEdit is raised without being awaited.
        /// </summary>
        public void OnCloseDetail(bool deleted)
        {
            ShowDetail = false;
            OnEdit.InvokeAsync();
        }
    }
}
