/*
 * Shows a dialog's validation errors as a list, with an optional link that asks the host to reload
 * the record. The screen raises OnShowValidationMessage. A "Show" request makes the handler set
 * Hide to false, wait, and then call ShowValidation. ShowValidation gathers errors for the
 * dialog's entity, skips properties listed in ValidationConfirmed, and turns known database
 * messages into localized text through LocateDeleteValidation. The result is stored in errors and
 * drawn by BuildRenderTree. A "Clear" request, or an event with no summary entry, empties the
 * list.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using BraviVan.Models;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Rendering;
using Microsoft.AspNetCore.Components.Web;

namespace BraviVan.Components
{
    /// <summary>
    /// Summary control for dialog
    /// </summary>
    public class MyValidationSummary : ComponentBase, IDisposable
    {
        /// <summary>
        /// Dialog reference
        /// </summary>
        [CascadingParameter(Name = "Screen")]
        public MyScreenData Screen { get; set; } = null;
        /// <summary>
        /// Dialog Id
        /// </summary>
        [CascadingParameter(Name = "MyDialogId")]
        public string MyDialogId { get; set; }
        /// <summary>
        /// Entity string
        /// </summary>
        public string EntityString { get; set; }
        /// <summary>
        /// On hide summary
        /// </summary>
        [Parameter]
        public EventCallback<bool> HideChanged { get; set; }
        /// <summary>
        /// On reaload button clicked
        /// </summary>
        [Parameter]
        public EventCallback<string> ReloadClick { get; set; }
        /// <summary>
        /// Hide on first rview
        /// </summary>
        private bool Hide = true;
        /// <summary>
        /// Initializator
        /// </summary>
        protected override void OnInitialized()
        {
            // Removing the handler before adding it keeps it attached only once, even if this runs
            // again against the same screen.
            this.Screen.OnShowValidationMessage -= this.OnShowValidationMessage;
            this.Screen.OnShowValidationMessage += this.OnShowValidationMessage;
            base.OnInitialized();
        }
        /// <summary>
        /// Parameters set
        /// </summary>
        /// <returns></returns>
        protected override async Task OnParametersSetAsync()
        {
            // This only has an effect after a "Show" request has set Hide to false. Otherwise
            // ShowValidation returns at once.
            this.ShowValidation();
            await base.OnParametersSetAsync();
        }
        /// <summary>
        /// Show validation
        /// </summary>
        private void ShowValidation()
        {
            if (!this.Hide)
            {
                // Hide goes back to true first, so one "Show" request leads to at most one rebuild
                // of the list.
                this.Hide = true;
                // If no dialog is registered under MyDialogId, the list stays as it was.
                if (!this.Screen.TryGetDialog(this.MyDialogId, out IMyDialog diag)) return;
                List<MyValidationMessage> resvm = this.Screen.ValidationMessages.Where((w) => w.EntityName == diag.EntityName).ToList();
                List<string> strIgnore = new List<string>();
                // Property names already confirmed for this entity are skipped when errors are
                // collected.
                if (this.Screen.ValidationConfirmed.ContainsKey(diag.EntityName)) strIgnore = this.Screen.ValidationConfirmed[diag.EntityName];
                List<string> allErrors = new List<string>();
                foreach (MyValidationMessage f in resvm)
                {
                    if (!strIgnore.Contains(f.PropertyName)) allErrors.AddRange(f.Errors.ToList());
                }
                if (allErrors.Any())
                {
                    // The raw messages are rewritten before they are stored. StateHasChanged is
                    // needed because the call may come from the event handler rather than from a
                    // render cycle.
                    this.errors = this.LocateDeleteValidation(allErrors.ToArray());
                    this.StateHasChanged();
                }
                else
                {
                    // Re-rendering happens only if there was a list to remove.
                    if (this.errors != null)
                    {
                        this.errors = null;
                        this.StateHasChanged();
                    }
                }
            }
        }
        /// <summary>
        /// Data for render validation result
        /// </summary>
        string[] errors;
        /// <summary>
        /// Adjust errors array
        /// </summary>
        /// <param name="newErrors">errors in string array</param>
        /// <returns></returns>
        private string[] LocateDeleteValidation(string[] newErrors)
        {
            // Null input gives null and empty input is returned unchanged. Null entries in the
            // array are dropped from the result.
            if (newErrors == null) return null;
            if (newErrors.Length == 0) return newErrors;
            List<string> res = new List<string>();
            foreach (string f in newErrors)
            {
                if (f != null)
                {
                    // A foreign-key delete error becomes the localized "cannot delete" text, with
                    // the table name added in brackets when one can be found.
                    if (f.ToLower().Contains("the delete statement") && f.ToLower().Contains("reference constraint"))
                    {
                        string add = "";
                        List<string> parts = f.Split(' ').ToList();
                        // The message is split on spaces and the word that follows "table" is
                        // taken. Example: "...occurred in database \"db\", table \"dbo.Items\",
                        // column 'Id'." gives the word "\"dbo.Items\",". Once the commas and
                        // quotes are removed, this becomes " (dbo.Items)".
                        int nf = parts.IndexOf(parts.Where((e) => e == "table").FirstOrDefault());
                        if (nf > -1)
                        {
                            add = " (" + parts.ToArray()[nf + 1]?.Replace(",", "")?.Replace("\"", "") + ")";
                        }
                        res.Add(this.Screen.Locate("ZaznamNelzeSmazat",false,false) + add);
                    }
                    else if (f.ToLower().Contains("cannot insert duplicate key row") && f.ToLower().Contains("with unique index"))
                    {
                        try
                        {
                            string fsub = "";
                            // When the message contains "is (", the text after its first '(' up to
                            // the next ')' is used. Example: "...with unique index 'IX_T'. The
                            // duplicate key value is (42)." gives "42".
                            if (f.Contains("is ("))
                            {
                                fsub = f.Split('(').ToList()[1];
                                if (fsub.Contains(')'))
                                {
                                    fsub = fsub.Split(')')[0];
                                }
                                else
                                {
                                    fsub = "";
                                }
                            }
                            // If no value was extracted, the original message is kept as it is.
                            if (fsub != "")
                            {
                                res.Add(this.Screen.Locate("DuplicitaIndexError", false, false) + "(" + fsub + ")");
                            }
                            else
                            {
                                res.Add(f);
                            }
                        }
                        catch (Exception ex)
                        {
                            // A parsing failure keeps the original message and adds the exception
                            // text as a second entry.
                            res.Add(f);
                            res.Add("Parsing error: " + ex.Message);
                        }
                    }
                    else if (f.ToLower().Contains("record you attempted to edit was modifed"))
                    {
                        // The match looks for the spelling "modifed" in the lower-cased message.
                        res.Add(this.Screen.Locate("ConcurencyErrorMessage", false, false));
                    }
                    else
                    {
                        res.Add(f);
                    }
                }
            }
            return res.ToArray();
        }
        /// <summary>
        /// Show validation in summary
        /// </summary>
        /// <param name="sender"></param>
        /// <param name="e"></param>
        public async void OnShowValidationMessage(object sender, ValidationMessageEventArgs e)
        {
            // Events for other entities are ignored. The dialog is looked up again on every event.
            if (this.Screen.GetDialog(this.MyDialogId).EntityName == e.EntityName)
            {
                string summs = "Clear";
                if (e.Messages != null && e.Messages.ContainsKey("ValidationSummary"))
                {
                    // Only the first string under the "ValidationSummary" key decides the action.
                    // Any value other than "Show" or "Clear" leaves the list unchanged.
                    summs = e.Messages["ValidationSummary"][0];
                    if (summs == "Show")
                    {
                        this.Hide = false;
                        // The handler waits one second before collecting errors, so messages added
                        // during that time are included. After that it removes the entity's
                        // messages from the screen.
                        await Task.Delay(1000);
                        this.ShowValidation();
                        this.Screen.RemoveValidationMessages(e.EntityName, "dialog");
                    }
                }
                // summs keeps its initial value "Clear" when Messages is null or has no summary
                // key, so such an event clears the list.
                if (summs == "Clear" && this.errors != null)
                {
                    this.errors = null;
                    this.StateHasChanged();
                }
                // The entity string is updated separately from the errors. It decides whether the
                // reload link is drawn.
                if(this.EntityString!=e.EntityString)
                {
                    this.EntityString = e.EntityString;
                    this.StateHasChanged();
                }
            }
        }
        /// <summary>
        /// Dispose 
        /// </summary>
        public void Dispose()
        {
            // Detaching the handler stops the screen from calling into this component after it is
            // disposed.
            this.Screen.OnShowValidationMessage -= this.OnShowValidationMessage;
            GC.SuppressFinalize(this);
            
        }
        /// <summary>
        /// Render list of errors and reload link
        /// </summary>
        /// <param name="builder"></param>
        protected override void BuildRenderTree(RenderTreeBuilder builder)
        {
            // Nothing is rendered at all until errors holds a list.
            if (this.errors == null) return;
            builder.OpenElement(0, "p");
            builder.OpenElement(1, "ul");
            builder.AddAttribute(2, "style", "font-size:smaller;");
            // Each pair from GetErrors is drawn as one list item. A true value gets a yellow
            // colour and a false value gets red.
            foreach (KeyValuePair<string, bool> err in BlazorFunctions.GetErrors(this.errors))
            {
                if (err.Value)
                {
                    builder.OpenElement(3, "li");
                    builder.AddAttribute(4, "style", "color:#b3b300;");
                    builder.AddContent(5, err.Key);
                    builder.CloseElement();
                }
                else
                {
                    builder.OpenElement(6, "li");
                    builder.AddAttribute(7, "style", "color:red;");
                    builder.AddContent(8, err.Key);
                    builder.CloseElement();
                }
            }
            builder.CloseElement();
            // The reload link appears only when the last event supplied an entity string.
            if (this.EntityString != null)
            {
                builder.OpenComponent<MyLink>(9);
                builder.AddComponentParameter(10, "Content", this.Screen.Locate("Znovu načíst záznam", false, false));
                // The click passes the current EntityString to ReloadClick.
                builder.AddComponentParameter(11, "OnClick", EventCallback.Factory.Create<MouseEventArgs>(this, async () =>
                {
                    await this.ReloadClick.InvokeAsync(this.EntityString);
                }));
                builder.CloseComponent();
            }
            builder.CloseElement();
        }
    }
}
