/*
 * Lets the user send a file by email from a dialog. OnShown takes the file from the first
 * parameter and builds the editable Email: from the file's stored EmailString JSON if it has one,
 * otherwise as a blank ApiEmail. The dialog content renders only while Email is non-null, so
 * OnShown must run before the fields appear. AddEmail appends contacts picked in the grid to the
 * comma-separated EmailTo, and SendByEmail validates it and hands Email and File to
 * Screen.SendEmail. Errors from every handler go to Screen.ShowError instead of propagating.
 */
using System;
using System.Threading.Tasks;
using Microsoft.AspNetCore.Components;
using BraviVan.Models;
using PridaTra;
using System.Linq;
using System.Collections.Generic;
using Newtonsoft.Json;

namespace BraviVan.Components
{
    public partial class MySendEmailDialog : ComponentBase
    {
        [CascadingParameter(Name = "Screen")]
        public MyScreenData Screen { get; set; }
        BlobFile File { get; set; }
        ApiEmail Email { get; set; }
        bool EmailAddingShown { get; set; }

        public void OnShown(object[] paramArray)
        {
            try
            {
                // A null first element leads to a blank ApiEmail, while an empty array or a
                // non-BlobFile value throws and is reported through ShowError.
                File = (BlobFile)paramArray[0];
                if (File?.EmailString != null)
                {
                    Email = JsonConvert.DeserializeObject<ApiEmail>(File.EmailString);
                    // Runs right after deserializing, before the editor bound to MessageText
                    // renders the stored message.
                    Email.ConvertMessageToHtml();
                }
                else
                {
                    Email = new ApiEmail();
                }
            }
            catch (Exception ex)
            {
                Screen.ShowError(ex);
            }
        }

        public async Task SendByEmail()
        {

            try
            {
                if (GlobalFunctions.IsNullString(Email.EmailTo))
                    throw new Models.MyException("Chybí adresa");
                else if (!Email.EmailTo.Contains("@") || !Email.EmailTo.Contains("."))
                    throw new Models.MyException("Adresa v chybném formátu");

                var retc = await Screen.SendEmail(Email, File);

                // On a false result the dialog stays open with the user's input intact.
                if (retc)
                {
                    Screen.CloseDialog(this, MyScreenDialog.DiagResult.ok);
                }
            }

            catch (Exception ex)
            {
                Screen.ShowError(ex);
            }
        }

        public void AddEmail(object sel)
        {
            try
            {
                var contact = (ApiData)sel;
                if (GlobalFunctions.IsNullString(Email.EmailTo))
                {
                    Email.EmailTo = contact.Id;
                }
                else
                {
                    List<string> lines = Email.EmailTo.Split(",").ToList();
                    lines.Add(contact.Id);
                    string result = "";
                    foreach (var ln in lines)
                    {
                        if (!GlobalFunctions.IsNullString(ln))
                        {
                            if (result == "")
                            {
                                result = ln;
                            }
                            else
                            {
                                result = result + "," + ln;
                            }
                        }
                    }

                    Email.EmailTo = result;
                }

                // Re-renders so the EmailTo input box shows the appended address.
                StateHasChanged();
            }
            catch (Exception ex)
            {
                Screen.ShowError(ex);
            }
        }

        /// <summary>
        /// Nacitani dat
        /// </summary>
        /// <param name="Grid"></param>
        /// <returns></returns>
        public async Task LoadData(MyGrid Grid)
        {
            // Loads ApiData rows into the contact grid. The Id of each row is the address that
            // AddEmail appends.
            await Grid.GetData<ApiData>();
        }

        private ParamsHelper Params = new ContactsQuery();

    }
}
