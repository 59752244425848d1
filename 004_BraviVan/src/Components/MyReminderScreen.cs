/*
 * Shows reminder text as HTML in a large dialog with no buttons. OnShown reads a ReminderType from
 * its first argument and builds a query in the "Reminder" namespace. The query is either
 * "Troubles", or "Versions" with a Version value taken from the second argument. OnShown then
 * loads the first matching ApiData record and stores its Summary in HtmlString, which the content
 * renders through ComponentFromString. A failure at any step, including an empty result, is
 * reported through Screen.ShowError and leaves HtmlString unchanged.
 */
using PridaTra;
using BraviVan.Models;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Rendering;
using System;
using System.Linq;
using System.Threading.Tasks;

namespace BraviVan.Components
{
    public class MyReminderScreen : ComponentBase
    {
        public enum ReminderType { version, troubles };

        [CascadingParameter(Name = "Screen")]
        public MyScreenData Screen { get; set; }

        /// <summary>
        /// Null until OnShown succeeds, so the content fragment first renders with a null string.
        /// </summary>
        private string HtmlString { get; set; }

        protected override void BuildRenderTree(RenderTreeBuilder builder)
        {
            builder.OpenComponent<MyScreenDialog>(0);
            builder.AddComponentParameter(1, "DialogScreen", this);
            builder.AddComponentParameter(2, "OnShown", EventCallback.Factory.Create<object[]>(this, OnShown));
            builder.AddComponentParameter(3, "Width", MyDialog.WidthType.large);
            builder.AddAttribute(4, "DialogContent", (RenderFragment<MyScreenData>)(screen => content =>
            {
                content.OpenComponent<ComponentFromString>(5);
                content.AddComponentParameter(6, "ContentString", HtmlString);
                content.CloseComponent();
            }));
            builder.AddAttribute(7, "DialogButtons", (RenderFragment<MyScreenData>)(context => buttons => { }));
            builder.CloseComponent();
        }

        public async Task OnShown(object[] paramArray)
        {
            try
            {
                if (paramArray == null)
                {
                    throw new ArgumentNullException("ParamArray");
                }

                if (paramArray[0] == null)
                {
                    throw new Exception("Type of reminder is missing");
                }

                // The cast unboxes the argument. A value of an incompatible type throws and is
                // reported by the catch below.
                ReminderType reminderType = (ReminderType)paramArray[0];

                ParamsHelper queryParams = null;

                if (reminderType == ReminderType.troubles)
                {
                    queryParams = ParamsHelper.CreateQueryParams("Troubles");
                }
                // A version reminder needs a second element holding a string. An array of one
                // element fails on the index and is reported like any other error.
                if (reminderType == ReminderType.version)
                {
                    if (paramArray[1] == null)
                    {
                        throw new Exception("App version is missing");
                    }

                    string version = (string)paramArray[1];

                    queryParams = ParamsHelper.CreateQueryParams("Versions");
                    queryParams.AddValue("Version", version);
                }

                // Reached only for an enum value outside the two named ones, for example
                // (ReminderType)5, since neither branch above runs for it.
                if (queryParams == null)
                {
                    throw new Exception("Invalid reminder type");
                }

                // The namespace is set on whichever query was built, and LoadData is called before
                // the query is passed to GetDataAsync.
                queryParams.QueryNamespace = "Reminder";
                queryParams.LoadData();
                

                // Only the first returned record is used. An empty result gives null, which the
                // check below turns into a MyException.
                ApiData notifyItem = (await Screen.ApiDataSource.GetDataAsync<ApiData>(queryParams)).FirstOrDefault();
                if (notifyItem == null)
                {
                    throw new MyException("No data");
                }

                HtmlString = notifyItem.Summary;
            }
            catch (Exception x)
            {
                Screen.ShowError(x);
            }
        }
    }
}
