/*
 * Shows one selected submission record (Vybrany) as a Blazor component built in code: a PDF or XML
 * view of its content, a grid of its items, and a toolbar of actions. When the parent passes a
 * different Vybrany, OnParametersSetAsync resets the view state and loads per-submission settings.
 * Those settings decide the correction entry, the certificate name and flag, and whether a PDF
 * attachment exists. BuildRenderTree uses DetailType and ShowType to pick a layout, and the button
 * and menu callbacks change those two fields or call the cascaded Screen. Status, Dotaz, Create
 * and the certificate send all go through PodaniExe, which sends a DotazNaPodaniQuery carrying an
 * action code and shows any error through Screen.ShowError instead of rethrowing it.
 */
using System;
using System.Linq;
using System.Threading.Tasks;
using PridaTra;
using BraviVan.Models;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Rendering;
using System.Text;

namespace BraviVan.Components
{
    public class PodaniComponent : ComponentBase
    {
        /// <summary>
        /// Cascaded by the name "Screen"; every data load, dialog, download, localisation and error
        /// display in this component goes through it, so it must be supplied before parameters are
        /// set.
        /// </summary>
        [CascadingParameter(Name = "Screen")]
        public MyScreenData Screen { get; set; }


        #region public zone

        /// <summary>
        /// Height passed to MyXMLDisplay: 40vh when Vybrany.MaPolozky is true, because the items
        /// grid is rendered below the XML in that case, and 60vh otherwise.
        /// </summary>
        private string xmlh
        {
            get
            {
                if (Vybrany.MaPolozky == true)
                {
                    return "40vh";
                }
                else
                {
                    return "60vh";
                }
            }
        }

        [Parameter]
        public PodaniBlazor Vybrany { get; set; }

        [Parameter]
        public string EntityId { get; set; }

        [Parameter]
        public string EntityName { get; set; }

        /// <summary>
        /// Last Vybrany instance seen by OnParametersSetAsync; comparing against it limits the
        /// settings reload and state reset to changes of the reference, not every parameter update.
        /// </summary>
        private PodaniBlazor m_Vybrany;

        /// <summary>
        /// Taken from the settings Summary; when non-null the Oprava button is rendered and Repair
        /// may proceed, and it becomes the EnumId of the correction header.
        /// </summary>
        private int? CorrectionEnumId;

        /// <summary>
        /// PDF attachment named by the settings Inf value; when set, the PDF layout, the Tisk
        /// button and the PDF/XML toggle are available.
        /// </summary>
        private BlobFile Attachment;

        /// <summary>
        /// Shown in the bottom navbar when Vybrany.uiOdeslat is true; it stays null when the
        /// settings RowVersion is null or the literal "no".
        /// </summary>
        private string CertName;

        /// <summary>
        /// True only when the settings Res equals 10; SetSend passes !HasCert for the "cert" send
        /// item.
        /// </summary>
        private bool HasCert;

        /// <summary>
        /// Does its work only when the Vybrany reference differs from m_Vybrany. Any exception is
        /// shown through Screen.ShowError, and because DetailType was already reset, the loading
        /// heading then remains.
        /// </summary>
        protected override async Task OnParametersSetAsync()
        {
            try
            {
                if (m_Vybrany != Vybrany)
                {
                    // Setting DetailType to None first makes BuildRenderTree show the loading
                    // heading until the settings below decide between PDF and XML.
                    DetailType = DetailTypeEnum.None;
                    ShowType = ShowTypeEnum.none;
                    itemsmultiselect = false;
                    m_Vybrany = Vybrany;
                    // Puts the new submission Id into the grid's Param under "Podani", so LoadData
                    // fetches the items of this submission.
                    Param.ChangeValue("Podani", Vybrany?.Id);
                    PodaniSettingsQuery query = new PodaniSettingsQuery();
                    query.AddValue("EnumId", Vybrany?.DruhEnumId);
                    query.AddValue("TypPodani", Vybrany?.Typ);
                    query.AddValue("GetCorrection", true);
                    query.AddValue("PodaniId", Vybrany?.Id);
                    // Only the first returned ApiData row is used; with no rows, setting is null
                    // and every value below falls back to null, false or the XML mode.
                    ApiData setting = (await Screen.LoadDataAsync<ApiData>(query)).FirstOrDefault();
                    CorrectionEnumId = GlobalFunctions.ConvertToInt(setting?.Summary);
                    CertName = null;
                    if (setting?.RowVersion != null && setting?.RowVersion != "no")
                    {
                        CertName = setting.RowVersion;
                    }

                    HasCert = setting?.Res == 10;
                    // A non-empty Inf means a PDF attachment exists: it is fetched, PDF mode is
                    // chosen and a toggle action titled by DetailTitle is created. Otherwise XML
                    // mode has no toggle.
                    if (GlobalFunctions.IsNullString(setting?.Inf) == false)
                    {
                        BlobFile file = await Screen.ApiDataSource.GetOneAsync<BlobFile>(setting?.Inf);
                        Attachment = file;
                        DetailType = DetailTypeEnum.PDF;
                        broacts = MyBrowserAction.CreateArray("loop-square", DetailTitle, this, ChangeDetail, "x", true, "změna zobrazení tisk - věta");
                    }
                    else
                    {
                        Attachment = null;
                        DetailType = DetailTypeEnum.XML;
                        broacts = null;
                    }
                }
            }
            catch (Exception ex)
            {
                Screen.ShowError(ex, false);
            }
        }

        [Parameter]
        public string DataTypeToBrowse { get; set; }


        #endregion

        #region Events

        private enum ShowTypeEnum
        {
            none,
            edit,
            change,
            repair
        }

        /// <summary>
        /// Overlay mode: none shows the normal content, change shows the state combo, repair shows
        /// item selection for a correction; edit is not set anywhere in this component.
        /// </summary>
        private ShowTypeEnum ShowType { get; set; }

        private enum DetailTypeEnum { None, PDF, XML }

        /// <summary>
        /// None while settings load, then PDF or XML; ChangeDetail flips between the two only when
        /// an attachment exists.
        /// </summary>
        private DetailTypeEnum DetailType { get; set; }

        /// <summary>
        /// Title of the toggle action, naming the view the user would switch to: "Náhled PDF" while
        /// in XML mode, "Věta XML" while in PDF mode, empty while None.
        /// </summary>
        private string DetailTitle
        {
            get
            {
                string result = string.Empty;
                if (DetailType == DetailTypeEnum.XML)
                {
                    result = Screen.Locate("Náhled PDF");
                }
                else if (DetailType == DetailTypeEnum.PDF)
                {
                    result = Screen.Locate("Věta XML");
                }
                return result;
            }
        }

        [Parameter]
        public EventCallback OnCloseTap { get; set; }

        [Parameter]
        public EventCallback<string> OnRefreshTap { get; set; }

        [Parameter]
        public EventCallback OnDeleted { get; set; }

        #endregion

        #region Procedures

        /// <summary>
        /// Grid callback; the grid fetches PodaniPolozkaBlazor rows, and it was given Param, whose
        /// Podani value OnParametersSetAsync sets.
        /// </summary>
        public async Task LoadData(MyGrid Grid)
        {
            await Grid.GetData<PodaniPolozkaBlazor>();
        }

        /// <summary>
        /// Hands the current submission Id to the parent through OnRefreshTap; no reload happens
        /// inside this component.
        /// </summary>
        public void RefreshTap()
        {
            OnRefreshTap.InvokeAsync(Vybrany.Id);
        }

        /// <summary>
        /// While true, BuildRenderTree omits MyPdfViewer, so the viewer is removed and created anew
        /// once the attachment has been reloaded.
        /// </summary>
        private bool RefreshPdf;

        /// <summary>
        /// With an attachment, forces PDF mode, drops the viewer, refreshes the attachment through
        /// Screen.RefreshEntity and puts the viewer back; RefreshPdf is cleared even when the
        /// refresh fails. Without one, it switches DetailType through None and back to the saved
        /// value, with a StateHasChanged after each step.
        /// </summary>
        public async void Refresh()
        {
            if (Attachment != null)
            {
                if (DetailType != DetailTypeEnum.PDF)
                {
                    DetailType = DetailTypeEnum.PDF;
                }

                RefreshPdf = true;
                StateHasChanged();
                try
                {
                    await Screen.RefreshEntity(Attachment);
                }
                catch (Exception ex)
                {
                    Screen.ShowError(ex, false);
                }
                RefreshPdf = false;
                StateHasChanged();
            }
            else
            {
                DetailTypeEnum dt = DetailType;
                DetailType = DetailTypeEnum.None;
                StateHasChanged();
                DetailType = dt;
                StateHasChanged();
            }
        }

        public async void Close()
        {
            await OnCloseTap.InvokeAsync();
        }

        #endregion

        #region Status

        /// <summary>
        /// Combo parameters built from the ZmenitStavPodani enum; the change panel renders this
        /// combo and Status reads its selection.
        /// </summary>
        private ParamsHelper chstcombo = ParamsHelper.CreateComboEnumParams(GlobalFunctions.BlazorEnum.ZmenitStavPodani);

        /// <summary>
        /// GCS on chstcombo gives the chosen state; a null result raises MyException, shown as an
        /// error. Because PodaniExe catches its own errors, Hide runs after it returns, whether or
        /// not the action succeeded.
        /// </summary>
        public async Task Status()
        {
            try
            {
                ApiData stavpodani = MyScreenData.GCS<ApiData>(chstcombo);
                if (stavpodani == null)
                {
                    throw new MyException("Vyberte stav");
                }

                await PodaniExe(GlobalFunctions.AkcePodaniEnum.ZmenitStav, stavpodani.Id);
                Hide();
            }
            catch (Exception ex)
            {
                Screen.ShowError(ex, false);
            }
        }

        /// <summary>
        /// Returns to the normal view by clearing ShowType; used by Status and by the Zrušit link.
        /// </summary>
        private void Hide()
        {
            ShowType = ShowTypeEnum.none;
            StateHasChanged();
        }

        #endregion


        #region Dropdown

        /// <summary>
        /// Fills the Další dropdown. The boolean is the same kind of flag that DisablePodani
        /// supplies to IsDisabled on the buttons: zs when uiZmenaStavu isn't true, xml when
        /// uiUlozitJako isn't true, del when the permission is missing; lg always gets false. The
        /// last argument is the Id that OpenMenu switches on.
        /// </summary>
        public void MenuSet(MyDropdownMenu menu)
        {
            menu.Add("Změnit stav", Vybrany.uiZmenaStavu != true, "zs");
            menu.AddSpitter();
            menu.Add("Stáhnout XML", Vybrany.uiUlozitJako != true, "xml");
            menu.Add("Log", false, "lg");
            menu.AddSpitter();
            menu.Add("Odstranit podání", DisablePodani, "del");
        }

        /// <summary>
        /// Dispatches a Další menu pick by its Id; nothing happens when no submission is selected.
        /// </summary>
        public async Task OpenMenu(MyButtonDropdown dd)
        {
            if (Vybrany != null)
            {
                switch (dd.Id)
                {
                    case "zs":
                        // Only switches the overlay; the state change itself is sent by Status
                        // when the Uložit link is clicked.
                        ShowType = ShowTypeEnum.change;
                        StateHasChanged();
                        break;
                    case "xml":
                        await Download();
                        break;
                    case "lg":
                        await Screen.OpenDialog("MyLogScreen", Vybrany.Id);
                        break;
                    case "del":
                        await Delete();
                        break;
                }
            }
        }

        #endregion

        #region Procedures 

        /// <summary>
        /// Navigates to a fixed external page and then downloads the submission XML; EPortal and
        /// the "ds" send option follow the same pattern.
        /// </summary>
        public async Task EPO()
        {
            await Screen.Jsh.GoToUrl("https://adisspr.mfcr.cz/pmd/epo/formulare?nacteni=1");
            await Download();
        }

        public async Task EPortal()
        {
            await Screen.Jsh.GoToUrl("https://eportal.cssz.cz/web/portal/fasBridge?formID=LoadForm.fo");
            await Download();
        }

        /// <summary>
        /// Reloads Vybrany through Screen.RefreshEntity so XmlString is current, then downloads it
        /// as UTF-8 bytes. For example, Id "42" gives the file name "Podani_42.xml"; EntityId is
        /// set to the current user's Id.
        /// </summary>
        public async Task Download()
        {
            if (Vybrany != null)
            {
                await Screen.RefreshEntity(Vybrany);
                if (Vybrany != null)
                {
                    BlobFile blobfile = new BlobFile() { FileName = "Podani_" + Vybrany.Id + ".xml", FileContent = System.Text.Encoding.UTF8.GetBytes(Vybrany.XmlString), TypeOfBlob = BlobFile.BlobType.EPPDF, EntityId = Screen.Token.CurrentUser.UserId };
                    await Screen.DownloadFileFromStream(blobfile);
                }
            }
        }

        /// <summary>
        /// The parent is notified and the component closed only when DeleteEntity returns true; a
        /// false result leaves everything as it is.
        /// </summary>
        public async Task Delete()
        {
            try
            {
                if (await Screen.DeleteEntity(Vybrany))
                {
                    await OnDeleted.InvokeAsync();//pokud jsme co smazali tak udelame zde
                    Close();
                }
            }
            catch (Exception ex)
            {
                Screen.ShowError(ex, false);
            }
        }
        #endregion

        /// <summary>
        /// The argument is not used; the call only sends the Dotaz action for the current
        /// submission.
        /// </summary>
        public async Task Dotaz(object itm)
        {
            await PodaniExe(GlobalFunctions.AkcePodaniEnum.Dotaz, null);
        }

        /// <summary>
        /// The argument is not used; the call only sends the Vytvorit action for the current
        /// submission.
        /// </summary>
        public async Task Create(object itm)
        {
            await PodaniExe(GlobalFunctions.AkcePodaniEnum.Vytvorit, null);
        }

        /// <summary>
        /// Items of the Odeslat dropdown: "cert" takes !HasCert as its flag and "ds" takes false;
        /// Send switches on the Ids "cert" and "ds".
        /// </summary>
        public void SetSend(MyDropdownMenu menu)
        {
            menu.Add("Podepsat certifikátem a odeslat", !HasCert, "cert");
            menu.Add("Odeslat datovou schránkou", false, "ds");
        }

        /// <summary>
        /// "cert" runs the Odeslat action on the server; "ds" navigates to an external page and
        /// then downloads the XML, with no server action.
        /// </summary>
        public async Task Send(MyButtonDropdown dd)
        {
            switch (dd.Id)
            {
                case "cert":
                    await PodaniExe(GlobalFunctions.AkcePodaniEnum.Odeslat, null);
                    break;
                case "ds":
                    await Screen.Jsh.GoToUrl("https://info.mojedatovaschranka.cz");
                    await Download();
                    break;

            }
        }


        /// <summary>
        /// True when the current user lacks the Podani permission; it disables Oprava, Vytvořit,
        /// Dotázat, Odeslat and the delete menu item.
        /// </summary>
        private bool DisablePodani
        {
            get
            {
                return !Screen.Token.CurrentUser.HasPermission("LightSwitchApplication:Podani");
            }
        }

        /// <summary>
        /// Builds the action query from Vybrany.Id and Summary, names the keys holding the id and
        /// the name, and adds the action code as an int. ZmenitStav also needs novyStavPodani, and
        /// a null value stops the call with MyException. Errors are only shown, so callers can't
        /// detect a failure.
        /// </summary>
        public async Task PodaniExe(GlobalFunctions.AkcePodaniEnum akce, string novyStavPodani)
        {
            try
            {
                DotazNaPodaniQuery query = new DotazNaPodaniQuery();
                query.AddValue("PodaniId", Vybrany.Id);
                query.AddValue("PodaniName", Vybrany.Summary);
                query.AddValue("EIPN", "PodaniId");//..to jsou sloupce bez _, PodaniId a PodaniName
                query.AddValue("ENPN", "PodaniName");
                query.AddValue("Akce", (int)akce);
                if (akce == GlobalFunctions.AkcePodaniEnum.ZmenitStav)
                {
                    if (novyStavPodani == null)
                    {
                        throw new MyException("Vyberte nový stav");
                    }
                    else
                    {
                        query.AddValue("NovyStavPodani", novyStavPodani);
                    }
                }

                await Screen.ExecTask(query, false);
            }
            catch (Exception ex)
            {
                Screen.ShowError(ex, false);
            }
        }

        /// <summary>
        /// Works in two passes when the submission has items: with MaPolozky true and nothing
        /// selected, it only enters repair mode with multi-select enabled. Once items are selected
        /// and Oprava is pressed again, it builds a PodaniCreator and opens CreatePodaniDialog.
        /// Without items, it opens the dialog at once.
        /// </summary>
        public async Task Repair()
        {
            try
            {
                if (CorrectionEnumId == null)
                {
                    throw new MyException("Toto podání se nedá opravovat");
                }

                var pol = Screen.GetAllSelected<PodaniPolozkaBlazor>();
                if (Vybrany.MaPolozky == true && pol.Count() == 0)
                {
                    ShowType = ShowTypeEnum.repair;
                    itemsmultiselect = true;
                    StateHasChanged();
                }
                else
                {
                    // Vybrany.Typ is cast straight to TypPodaniEnum, so it must hold a valid value
                    // of that enum.
                    PodaniCreator Creator = new PodaniCreator((GlobalFunctions.TypPodaniEnum)Vybrany.Typ);
                    Creator.CorrectionHeader = new PodaniCreatorItem() { EnumId = CorrectionEnumId, ValueDef = "PuvodniPodaniId;" };
                    Creator.PodaniKOprave = Vybrany;
                    Creator.Summary = "Podání - " + Vybrany.Id;
                    Creator.EntityId = EntityId;
                    Creator.EntityName = EntityName;
                    Creator.WaitForIt = true;
                    // The selected items go to the creator, and their Zamestnanec values are
                    // appended to Summary, capped at ten names. For 12 selected items, items 1–10
                    // are listed, item 11 becomes "..." and item 12 is skipped.
                    if (Vybrany.MaPolozky == true)
                    {
                        Creator.PolozkyKOprave = pol.ToArray();
                        StringBuilder sb = new StringBuilder();
                        int c = 1;
                        foreach (var p in Creator.PolozkyKOprave)
                        {
                            if (c < 11)
                            {
                                sb.AppendLine(p.Zamestnanec);
                            }

                            if (c == 11)
                            {
                                sb.AppendLine("...");
                            }

                            c++;
                        }
                        Creator.Summary += Environment.NewLine + sb.ToString();
                        // Clears the selection and leaves repair mode before the dialog opens, so
                        // the grid returns to single selection.
                        await Screen.RemoveAllSelected<PodaniPolozkaBlazor>();
                        itemsmultiselect = false;
                        ShowType= ShowTypeEnum.none;
                        StateHasChanged();
                    }

                    await Screen.OpenDialog("CreatePodaniDialog", Creator);
                }
            }
            catch (Exception ex)
            {
                Screen.ShowError(ex, false);
            }
        }

        #region PDF-XML

        /// <summary>
        /// Actions given to MyDetailBrowser; null when no attachment exists, which also makes
        /// ChangeDetail do nothing.
        /// </summary>
        private MyBrowserAction[] broacts;

        /// <summary>
        /// Flips between PDF and XML and rebuilds the action array, so the toggle's title
        /// (DetailTitle) names the other view again.
        /// </summary>
        public void ChangeDetail()
        {
            if (broacts != null)
            {
                if (DetailType == DetailTypeEnum.XML)
                {
                    DetailType = DetailTypeEnum.PDF;
                }
                else if (DetailType == DetailTypeEnum.PDF)
                {
                    DetailType = DetailTypeEnum.XML;
                }

                broacts = MyBrowserAction.CreateArray("loop-square", DetailTitle, this, ChangeDetail, "x", true, "změna zobrazení tisk - věta");
            }
        }

        /// <summary>
        /// Opens the attachment through Screen.ShowPDF; does nothing without an attachment, and the
        /// Tisk button is rendered only when one exists.
        /// </summary>
        public void Print()
        {
            try
            {
                if (Attachment == null) { return; }
                Screen.ShowPDF(Attachment);
            }
            catch (Exception ex)
            {
                Screen.ShowError(ex, false);
            }
        }
        #endregion
        /// <summary>
        /// Item-grid parameters, typed as ParamsHelper but created as a PolozkaPodaniQuery;
        /// OnParametersSetAsync changes its Podani value for each new submission.
        /// </summary>
        private ParamsHelper Param = new PolozkaPodaniQuery();

        /// <summary>
        /// Multi-select flag for the item grid; true only between entering repair mode and opening
        /// the correction dialog.
        /// </summary>
        private bool itemsmultiselect;

        #region Layout

        /// <summary>
        /// Renders one MyTextbox bound to a property of Vybrany and uses up to five sequence
        /// numbers, so callers step by five. For example, AddTextbox(builder, 34,
        /// "TestovaciString", true, true) uses 34 to open, 35 for Entity, 36 for PropertyName, 37
        /// for NoLabel and 38 for HideWhenNull.
        /// </summary>
        private void AddTextbox(RenderTreeBuilder builder, int sequence, string propertyName, bool noLabel, bool hideWhenNull)
        {
            builder.OpenComponent<MyTextbox>(sequence);
            builder.AddAttribute(sequence + 1, "Entity", Vybrany);
            builder.AddAttribute(sequence + 2, "PropertyName", propertyName);
            int next = sequence + 3;
            if (noLabel)
            {
                // next moves on only after NoLabel, so with noLabel false, HideWhenNull takes
                // sequence + 3.
                builder.AddAttribute(next++, "NoLabel", true);
            }

            if (hideWhenNull)
            {
                builder.AddAttribute(next, "HideWhenNull", true);
            }
            builder.CloseComponent();
        }

        /// <summary>
        /// Colour of the separator line comes from Vybrany.Barva.
        /// </summary>
        private string HrStyle
        {
            get
            {
                return "opacity:60%;margin-top:1px;color:" + Vybrany.Barva + ";margin-bottom:3px;height:2px;";
            }
        }

        /// <summary>
        /// Chooses one of three layouts: the loading heading when DetailType is None, the
        /// side-by-side PDF layout only when DetailType is PDF and ShowType is none, and otherwise
        /// the XML layout. Because of the else branch, opening the state-change panel while in PDF
        /// mode switches to the XML layout to show the combo. The bottom navbar is rendered in
        /// every case.
        /// </summary>
        protected override void BuildRenderTree(RenderTreeBuilder builder)
        {
            if (DetailType == DetailTypeEnum.None)
            {
                builder.OpenElement(0, "h5");
                builder.AddContent(1, Screen.Locate("Nacitani"));
                builder.CloseElement();
            }
            else if (DetailType == DetailTypeEnum.PDF && ShowType == ShowTypeEnum.none)
            {
                builder.OpenElement(2, "div");
                builder.AddAttribute(3, "class", "d-flex flex-row");
                builder.AddAttribute(4, "style", "height:100%;");

                builder.OpenElement(5, "div");
                builder.AddAttribute(6, "style", "width:95%;");
                // The viewer is left out while RefreshPdf is true, so Refresh can replace it with
                // a fresh instance.
                if (!RefreshPdf)
                {
                    builder.OpenComponent<MyPdfViewer>(7);
                    builder.AddAttribute(8, "File", Attachment);
                    builder.CloseComponent();
                }
                builder.CloseElement();

                builder.OpenElement(10, "div");
                builder.AddAttribute(11, "style", "width:22%;");

                builder.OpenComponent<MyDetailBrowser>(12);
                builder.AddAttribute(13, "DataType", DataTypeToBrowse);
                builder.AddAttribute(14, "OnCloseClick", EventCallback.Factory.Create(this, Close));
                builder.AddAttribute(15, "BrowserActions", broacts);
                // The detail browser's content shows only the Id field, without a label.
                builder.AddAttribute(16, "Content", (RenderFragment)(content => AddTextbox(content, 17, "Id", true, false)));
                builder.CloseComponent();

                builder.OpenElement(22, "div");
                builder.AddAttribute(23, "style", "margin-left:20px");

                builder.OpenElement(24, "hr");
                builder.AddAttribute(25, "style", HrStyle);
                builder.CloseElement();

                builder.OpenElement(27, "div");
                builder.AddAttribute(28, "style", "font-weight:bold;margin-bottom:15px;");
                AddTextbox(builder, 29, "StavOznaceni", true, false);
                AddTextbox(builder, 34, "TestovaciString", true, true);
                builder.CloseElement();

                AddTextbox(builder, 40, "DatumVytvoreni", false, true);
                AddTextbox(builder, 45, "UzivatelNazev", false, true);
                AddTextbox(builder, 50, "CilNazev", false, true);
                AddTextbox(builder, 55, "DruhNazev", false, true);
                AddTextbox(builder, 60, "DatumString", false, true);
                AddTextbox(builder, 65, "EmailString", false, true);
                AddTextbox(builder, 70, "PodepsanoCertifikatem", false, true);
                AddTextbox(builder, 75, "PuvodniPodani", false, true);

                builder.CloseElement();
                builder.CloseElement();
                builder.CloseElement();
            }
            else
            {
                builder.OpenElement(79, "div");
                builder.AddAttribute(80, "class", "d-flex flex-row");

                builder.OpenElement(81, "div");
                builder.AddAttribute(82, "class", "d-flex flex-row");
                AddTextbox(builder, 83, "DruhNazev", false, true);
                AddTextbox(builder, 88, "DatumString", false, true);
                AddTextbox(builder, 93, "CilNazev", false, true);
                AddTextbox(builder, 98, "EmailString", false, true);
                AddTextbox(builder, 103, "DatumVytvoreni", false, true);
                AddTextbox(builder, 108, "UzivatelNazev", false, true);
                AddTextbox(builder, 113, "PodepsanoCertifikatem", false, true);
                AddTextbox(builder, 118, "PuvodniPodani", false, true);
                builder.CloseElement();

                builder.AddMarkupContent(122, "<div class=\"ms-auto\"></div>");

                builder.OpenComponent<MyDetailBrowser>(123);
                builder.AddAttribute(124, "DataType", DataTypeToBrowse);
                builder.AddAttribute(125, "OnCloseClick", EventCallback.Factory.Create(this, Close));
                builder.AddAttribute(126, "BrowserActions", broacts);
                builder.AddAttribute(127, "Content", (RenderFragment)(content => AddTextbox(content, 128, "Id", true, false)));
                builder.CloseComponent();
                builder.CloseElement();

                builder.OpenElement(132, "hr");
                builder.AddAttribute(133, "style", HrStyle);
                builder.CloseElement();

                builder.OpenElement(134, "div");
                builder.AddAttribute(135, "class", "d-flex flex-row mb-1");
                builder.AddAttribute(136, "style", "font-weight:bold;");
                AddTextbox(builder, 137, "TestovaciString", true, false);
                builder.AddMarkupContent(141, "<div class=\"ms-auto\"></div>");
                AddTextbox(builder, 142, "StavOznaceni", true, false);
                builder.CloseElement();

                // The XML display and the change panel are alternatives; in repair mode only the
                // instruction heading appears above the grid.
                if (ShowType == ShowTypeEnum.none)
                {
                    builder.OpenElement(146, "div");
                    builder.AddAttribute(147, "class", "row");
                    builder.OpenComponent<MyXMLDisplay>(148);
                    builder.AddAttribute(149, "XMLValue", Vybrany.XmlString);
                    builder.AddAttribute(150, "Height", xmlh);
                    builder.CloseComponent();
                    builder.CloseElement();
                }

                if (ShowType == ShowTypeEnum.change)
                {
                    builder.OpenElement(151, "div");
                    builder.AddAttribute(152, "style", "max-width:200px;");

                    builder.OpenElement(153, "div");
                    builder.AddAttribute(154, "class", "row");
                    builder.OpenComponent<MyCombobox>(155);
                    builder.AddAttribute(156, "Caption", "Stav");
                    builder.AddAttribute(157, "Params", chstcombo);
                    builder.CloseComponent();
                    builder.CloseElement();

                    builder.OpenElement(159, "div");
                    builder.AddAttribute(160, "class", "d-flex flex-row");
                    builder.OpenComponent<MyLink>(161);
                    builder.AddAttribute(162, "Content", "Uložit");
                    builder.AddAttribute(163, "OnClickLink", EventCallback.Factory.Create(this, Status));
                    builder.CloseComponent();
                    builder.AddMarkupContent(164, "<div class=\"ms-auto\"></div>");
                    builder.OpenComponent<MyLink>(165);
                    builder.AddAttribute(166, "Content", "Zrušit");
                    builder.AddAttribute(167, "OnClickLink", EventCallback.Factory.Create(this, Hide));
                    builder.CloseComponent();
                    builder.CloseElement();

                    builder.CloseElement();
                }
                else if (ShowType == ShowTypeEnum.repair)
                {
                    builder.OpenElement(168, "h5");
                    builder.AddContent(169, Screen.Locate("Vybrete prosím položky k opravě"));
                    builder.CloseElement();
                    builder.AddMarkupContent(170, "<div style=\"margin-top:20px;\"></div>");
                }

                // The item grid appears for submissions with items in both the normal and the
                // repair views, and shows multi-select only while itemsmultiselect is set.
                if (Vybrany.MaPolozky == true && (ShowType == ShowTypeEnum.repair || ShowType == ShowTypeEnum.none))
                {
                    builder.OpenElement(171, "div");
                    builder.AddAttribute(172, "class", "row");
                    builder.OpenComponent<MyGrid>(173);
                    builder.AddAttribute(174, "Params", Param);
                    builder.AddAttribute(175, "LoadData", EventCallback.Factory.Create<MyGrid>(this, LoadData));
                    builder.AddAttribute(176, "ShowRemove", false);
                    builder.AddAttribute(177, "ShowUnselect", false);
                    builder.AddAttribute(178, "ShowLog", false);
                    builder.AddAttribute(179, "ShowMultiSelect", itemsmultiselect);
                    builder.AddAttribute(180, "Columns", (RenderFragment)(columns =>
                    {
                        columns.OpenComponent<MyColumn>(181);
                        columns.AddAttribute(182, "PropertyName", "Zamestnanec");
                        columns.AddAttribute(183, "Width", 150);
                        columns.CloseComponent();

                        columns.OpenComponent<MyColumn>(185);
                        columns.AddAttribute(186, "PropertyName", "PPZ");
                        columns.AddAttribute(187, "Width", 50);
                        columns.CloseComponent();

                        columns.OpenComponent<MyColumn>(189);
                        columns.AddAttribute(190, "PropertyName", "Nazev");
                        columns.AddAttribute(191, "Caption", "Popis");
                        columns.AddAttribute(192, "Width", 150);
                        columns.CloseComponent();

                        columns.OpenComponent<MyColumn>(194);
                        columns.AddAttribute(195, "PropertyName", "DatumZalohyDS");
                        columns.AddAttribute(196, "Caption", "Datum");
                        columns.AddAttribute(197, "DateFormat", MyDataFormating.DateTimeForm.onlydate);
                        columns.CloseComponent();

                        columns.OpenComponent<MyColumn>(199);
                        columns.AddAttribute(200, "PropertyName", "ZalohaDS");
                        columns.AddAttribute(201, "Caption", "Záloha");
                        columns.CloseComponent();
                    }));
                    builder.CloseComponent();
                    builder.CloseElement();
                }
            }

            builder.OpenComponent<MyNavbarsLefts>(202);
            builder.AddAttribute(203, "BottomNavbarLefts", (RenderFragment<MyScreenData>)(context => lefts =>
            {
                // CertName is shown only for submissions that can be sent; it may be null, and
                // then the span is empty.
                if (Vybrany.uiOdeslat == true)
                {
                    lefts.OpenElement(204, "span");
                    lefts.AddAttribute(205, "style", "font-size:x-small;opacity:70%;");
                    lefts.AddContent(206, CertName);
                    lefts.CloseElement();
                }
            }));
            builder.AddAttribute(207, "ComponentButtons", (RenderFragment<MyScreenData>)(context => buttons =>
            {
                buttons.OpenComponent<MyButton>(208);
                buttons.AddAttribute(209, "Title", "Refresh");
                buttons.AddAttribute(210, "Image", "reload");
                buttons.AddAttribute(211, "OnClickButton", EventCallback.Factory.Create(this, RefreshTap));
                buttons.CloseComponent();

                // Oprava appears only when the settings supplied a correction entry; its enabled
                // state still depends on the Podani permission.
                if (CorrectionEnumId != null)
                {
                    buttons.OpenComponent<MyButton>(212);
                    buttons.AddAttribute(213, "Title", "Oprava");
                    buttons.AddAttribute(214, "Image", "plus");
                    buttons.AddAttribute(215, "OnClickButton", EventCallback.Factory.Create(this, Repair));
                    buttons.AddAttribute(216, "IsDisabled", DisablePodani);
                    buttons.CloseComponent();
                }

                // In repair mode only Refresh and Oprava stay, so the user can only confirm the
                // item selection.
                if (ShowType != ShowTypeEnum.repair)
                {
                    if (Vybrany.uiVytvorit == true)
                    {
                        buttons.OpenComponent<MyButton>(217);
                        buttons.AddAttribute(218, "Title", "Vytvořit");
                        buttons.AddAttribute(219, "Image", "cog");
                        buttons.AddAttribute(220, "OnClickButton", EventCallback.Factory.Create(this, Create));
                        buttons.AddAttribute(221, "IsDisabled", DisablePodani);
                        buttons.CloseComponent();
                    }

                    if (Vybrany.uiUlozitJako == true)
                    {
                        // GetValueOrDefault turns a null Cil into 0, so neither target button
                        // appears; Cil 1 gives the EPO button and Cil 2 the EPortal button.
                        if (Vybrany.Cil.GetValueOrDefault() == 1)
                        {
                            buttons.OpenComponent<MyButton>(222);
                            buttons.AddAttribute(223, "Title", "EPO");
                            buttons.AddAttribute(224, "Image", "target");
                            buttons.AddAttribute(225, "OnClickButton", EventCallback.Factory.Create(this, EPO));
                            buttons.CloseComponent();
                        }

                        if (Vybrany.Cil.GetValueOrDefault() == 2)
                        {
                            buttons.OpenComponent<MyButton>(226);
                            buttons.AddAttribute(227, "Title", "ePortál");
                            buttons.AddAttribute(228, "Image", "target");
                            buttons.AddAttribute(229, "OnClickButton", EventCallback.Factory.Create(this, EPortal));
                            buttons.CloseComponent();
                        }
                    }

                    if (Attachment != null)
                    {
                        buttons.OpenComponent<MyButton>(230);
                        buttons.AddAttribute(231, "Title", "Tisk");
                        buttons.AddAttribute(232, "Image", "text");
                        buttons.AddAttribute(233, "OnClickButton", EventCallback.Factory.Create(this, Print));
                        buttons.CloseComponent();
                    }

                    if (Vybrany.uiDotazNaPodani == true)
                    {
                        buttons.OpenComponent<MyButton>(234);
                        buttons.AddAttribute(235, "Title", "Dotázat");
                        buttons.AddAttribute(236, "Image", "question-mark");
                        buttons.AddAttribute(237, "OnClickButton", EventCallback.Factory.Create(this, Dotaz));
                        buttons.AddAttribute(238, "IsDisabled", DisablePodani);
                        buttons.CloseComponent();
                    }

                    if (Vybrany.uiOdeslat == true)
                    {
                        buttons.OpenComponent<MyButton>(239);
                        buttons.AddAttribute(240, "Title", "Odeslat");
                        buttons.AddAttribute(241, "Image", "arrow-thick-right");
                        buttons.AddAttribute(242, "OnClickDropdown", EventCallback.Factory.Create<MyButtonDropdown>(this, Send));
                        buttons.AddAttribute(243, "DropdownsSet", EventCallback.Factory.Create<MyDropdownMenu>(this, SetSend));
                        buttons.AddAttribute(244, "PositionOfDropDown", MyButton.DropDownPosition.right);
                        buttons.AddAttribute(245, "IsDisabled", DisablePodani);
                        buttons.CloseComponent();
                    }

                    // Další is always shown outside repair mode; its items and their flags come
                    // from MenuSet and clicks go to OpenMenu.
                    buttons.OpenComponent<MyButton>(246);
                    buttons.AddAttribute(247, "Title", "Další");
                    buttons.AddAttribute(248, "Image", "ellipses");
                    buttons.AddAttribute(249, "OnClickDropdown", EventCallback.Factory.Create<MyButtonDropdown>(this, OpenMenu));
                    buttons.AddAttribute(250, "DropdownsSet", EventCallback.Factory.Create<MyDropdownMenu>(this, MenuSet));
                    buttons.CloseComponent();
                }
            }));
            builder.CloseComponent();
        }

        #endregion
    }
}
