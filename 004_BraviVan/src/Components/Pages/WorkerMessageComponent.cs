/*
 * Renders one worker request: header fields, a status or progress area while it is unfinished,
 * and, once complete, its messages. OnParametersSet notices a new Request reference and starts
 * LoadData. LoadData fetches messages through Screen only for completed requests, then reports a
 * submission index through OnIsSubmissionChecked. While rendering messages, the first attached
 * blob file is reported once through OnFoundBlobFile, and clicks on a file go to
 * OnDownloadBlobFile. Screen supplies localized text, data loading and error display, so much of
 * the component does nothing until it is cascaded.
 */
using PridaTra;
using BraviVan.Models;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Forms;
using Microsoft.AspNetCore.Components.Web;
using Microsoft.Extensions.Primitives;

namespace BraviVan.Components.Pages;

public class WorkerMessageComponent : ComponentBase
{
    [CascadingParameter(Name = "Screen")]
    public MyScreenData Screen { get; set; }
    [Parameter]
    public ApiWorkerRequest Request { get; set; }
    [Parameter]
    public EventCallback<int?> OnIsSubmissionChecked { get; set; }
    [Parameter]
    public EventCallback<BlobFile> OnFoundBlobFile { get; set; }
    [Parameter]
    public EventCallback<BlobFile> OnDownloadBlobFile { get; set; }
    /// <summary>
    /// Null until LoadData first assigns it, so rendering must tolerate null.
    /// </summary>
    IEnumerable<ApiWorkerMessage> Data { get; set; }
    /// <summary>
    /// Last Request that LoadData was started for; compared by reference to detect a new request.
    /// </summary>
    ApiWorkerRequest m_Request;

    /// <summary>
    /// Sequence numbers are constants tied to each position so the renderer can diff frames between
    /// renders; alternative branches use distinct numbers.
    /// </summary>
    protected override void BuildRenderTree(Microsoft.AspNetCore.Components.Rendering.RenderTreeBuilder __builder)
    {
        if (Request != null)
        {
            __builder.OpenElement(0, "div");
            __builder.AddAttribute(1, "class", "d-flex flex-row");
            __builder.AddAttribute(2, "style", "margin-top:-10px;");
            __builder.OpenComponent<MyTextbox>(3);
            __builder.AddComponentParameter(4, "Entity", Request);
            __builder.AddComponentParameter(5, "PropertyName", "WorkerTaskName");
            __builder.CloseComponent();
            __builder.AddMarkupContent(6, "\r\n        ");
            __builder.OpenComponent<MyTextbox>(7);
            __builder.AddComponentParameter(8, "Entity", Request);
            __builder.AddComponentParameter(9, "PropertyName", "UserName");
            __builder.CloseComponent();
            // Before the request has started, the request date is shown in place of the start
            // date.
            if (!Request.StartDate.HasValue)
            {
                __builder.OpenComponent<MyTextbox>(10);
                __builder.AddComponentParameter(11, "Entity", Request);
                __builder.AddComponentParameter(12, "PropertyName", "RequestDate");
                __builder.CloseComponent();
            }
            else
            {
                __builder.OpenComponent<MyTextbox>(13);
                __builder.AddComponentParameter(14, "Entity", Request);
                __builder.AddComponentParameter(15, "PropertyName", "StartDate");
                __builder.CloseComponent();
            }
            __builder.CloseElement();
            __builder.AddMarkupContent(16, "\r\n    ");
            __builder.OpenElement(17, "div");
            // CompletedColor is inserted into the style as given, so it must be a valid CSS colour
            // value.
            __builder.AddAttribute(18, "style", "width:100%;height:1px;background-color:" + Request.CompletedColor + ";margin-top:-10px;margin-bottom:10px;");
            __builder.CloseElement();
            // This status area appears only while CompleteDate is unset; completed requests show
            // only their loaded messages below.
            if (!Request.CompleteDate.HasValue)
            {
                if (!Request.StartDate.HasValue)
                {
                    __builder.OpenElement(19, "h4");
                    __builder.AddContent(20, Screen.Locate("Ceka"));
                    __builder.CloseElement();
                }
                else
                {
                    __builder.OpenElement(21, "div");
                    __builder.AddAttribute(22, "class", "progress mb-1");
                    __builder.AddAttribute(23, "style", "height:5px;");
                    __builder.OpenElement(24, "div");
                    __builder.AddAttribute(25, "class", "progress-bar");
                    __builder.AddAttribute(26, "role", "progressbar");
                    // Progress is concatenated as given, so it must carry its own CSS unit, such
                    // as a percent sign.
                    __builder.AddAttribute(27, "style", "width: " + Request.Progress + ";");
                    __builder.AddAttribute(28, "aria-valuenow", "0");
                    __builder.AddAttribute(29, "aria-valuemin", "0");
                    __builder.AddAttribute(30, "aria-valuemax", "100");
                    __builder.CloseElement();
                    __builder.CloseElement();
                    foreach (string logItem in Request.GetStatusLogs())
                    {
                        __builder.OpenElement(31, "div");
                        __builder.AddAttribute(32, "class", "d-flex flex-row");
                        __builder.AddMarkupContent(33, "<div class=\"ms-2\"></div>");
                        // The entry equal to the current Status is shown bold with a loader image;
                        // every other entry is dimmed with a check mark.
                        if (logItem == Request.Status)
                        {
                            __builder.OpenElement(34, "span");
                            __builder.AddAttribute(35, "style", "font-weight:bold;");
                            __builder.AddContent(36, $"{Screen.Locate(logItem)}...");
                            __builder.CloseElement();
                            __builder.AddMarkupContent(37, "\r\n                        <img src=\"_content/BraviVan/content/msls-loader-light.gif\" style=\"height:20px; width:20px;\" title=\"Processing...\">");
                        }
                        else
                        {
                            __builder.OpenElement(38, "span");
                            __builder.AddAttribute(39, "style", "opacity:50%;");
                            __builder.AddContent(40, $"{Screen.Locate(logItem)} ✓");
                            __builder.CloseElement();
                        }
                        __builder.CloseElement();
                    }
                }
            }
        }
        // Skips rendering while Data is still null or holds no messages.
        if (Data?.Any() ?? false)
        {
            foreach (ApiWorkerMessage dataItem in Data ?? new List<ApiWorkerMessage>())
            {
                __builder.OpenElement(41, "div");
                __builder.AddAttribute(42, "style", "margin-bottom:10px;");
                __builder.OpenElement(43, "div");
                __builder.AddAttribute(44, "class", "d-flex flex-row");
                __builder.AddAttribute(45, "style", "font-size:.85rem; width:95%;");
                __builder.OpenElement(46, "div");
                __builder.AddAttribute(47, "style", "width:20px;height:.80rem;border:1px solid #000; margin-top:3px; background:" + dataItem.LevelColor + ";");
                __builder.CloseElement();
                __builder.AddMarkupContent(48, "\r\n                ");
                __builder.OpenComponent<ComponentFromString>(49);
                // Only Environment.NewLine sequences become line breaks; other line endings stay
                // as they are.
                __builder.AddComponentParameter(50, "ContentString", dataItem.Message.Replace(Environment.NewLine, "<br>"));
                __builder.CloseComponent();
                __builder.CloseElement();
                if (!dataItem.BlobFileString.IsNullString())
                {
                    // The JSON is deserialized again on every render, giving a new BlobFile object
                    // each time.
                    BlobFile blobFile = Newtonsoft.Json.JsonConvert.DeserializeObject<BlobFile>(dataItem.BlobFileString);
                    // Called on each render, but BlobFound lets only the first file reach the
                    // parent.
                    FoundBlobFile(blobFile);
                    __builder.OpenElement(51, "div");
                    __builder.AddAttribute(52, "class", "mt-3 mb-3 ms-4 d-flex flex-row");
                    __builder.AddAttribute(53, "onmouseover", "this.style.cursor = 'pointer';");
                    // The lambda captures this iteration's blobFile, so each file row downloads
                    // its own file.
                    __builder.AddAttribute(54, "onclick", EventCallback.Factory.Create(this, () => { DownloadFile(blobFile); }));
                    __builder.OpenComponent<MyFileImage>(55);
                    __builder.AddComponentParameter(56, "File", blobFile);
                    __builder.CloseComponent();
                    __builder.AddMarkupContent(57, "\r\n                    ");
                    __builder.OpenElement(58, "span");
                    __builder.AddAttribute(59, "class", "ms-1");
                    __builder.AddAttribute(60, "style", "font-weight:bold;");
                    __builder.AddContent(61, blobFile.FileName);
                    __builder.CloseElement();
                    __builder.CloseElement();
                }
                __builder.OpenElement(62, "span");
                __builder.AddAttribute(63, "style", "font-size:x-small;opacity:50%;");
                __builder.AddContent(64, $"- {Screen.Locate("Trvani")}: {BlazorFunctions.ShowDecimal(dataItem.Duration)} s");
                __builder.CloseElement();
                __builder.CloseElement();
            }
        }
    }

    protected override void OnParametersSet()
    {
        base.OnParametersSet();
        // Runs only when Screen is cascaded; if Screen is null, m_Request stays unchanged and
        // loading is retried on a later parameter set.
        if (m_Request != Request && Screen != null)
        {
            m_Request = Request;
            LoadData();
        }
    }

    /// <summary>
    /// Not awaited by OnParametersSet, so the first render sees the old or null Data;
    /// StateHasChanged re-renders once the list is assigned.
    /// </summary>
    async void LoadData()
    {
        try
        {
            // Only completed requests have messages fetched; any other request gets an empty list,
            // which also clears earlier messages.
            if (m_Request?.CompleteDate != null && Screen != null)
            {
                IEnumerable<ApiWorkerMessage> data = await Screen.LoadDataAsync<ApiWorkerMessage>(new WorkerRequestMessageQuery { RequestId = Convert.ToInt32(m_Request!.Id) });
                Data = data.ToList();
            }
            else
            {
                Data = new List<ApiWorkerMessage>();
            }
            int? index = null;
            // Uses the first message that carries an EntityId; later ones are ignored.
            ApiWorkerMessage? messageSubmission = Data.Where(e => e.EntityId.HasValue).FirstOrDefault();
            if (messageSubmission != null && m_Request!.IsSubmission)
            {
                // Example: a submission request whose first such message has EntityId 42 reports
                // index 42. In every other case index stays null.
                if (int.TryParse(messageSubmission.EntityId.ToString(), out var val)) index = val;
            }
            StateHasChanged();
            // The parent is notified even when index is null.
            await OnIsSubmissionChecked.InvokeAsync(index);
        }
        catch (Exception ex)
        {
            // Errors from loading or from the parent's callback are shown through Screen rather
            // than rethrown.
            Screen.ShowError(ex);
        }
    }

    /// <summary>
    /// Set at most once and never reset, even when Request changes.
    /// </summary>
    bool BlobFound = false;
    void FoundBlobFile(BlobFile blob)
    {
        if (blob == null) return;
        if (!BlobFound)
        {
            BlobFound = true;
            // Not awaited, so the handler's outcome does not affect rendering.
            OnFoundBlobFile.InvokeAsync(blob);
        }
    }

    void DownloadFile(BlobFile blob)
    {
        // Forwards the click to the parent without awaiting it.
        OnDownloadBlobFile.InvokeAsync(blob);
    }
}
