/*
 * Shows a searchable list of application versions in a dialog. On first show for a client flagged
 * as new, it submits a ClientIsKnown action and then reloads the current user. The filter and the
 * grid share the same Verze params, so the filter's search applies to the rows the grid loads.
 * Rows that have a Link get a left border in the user's UI colour, and tapping one navigates to
 * that link.
 */
using System;
using System.Threading.Tasks;
using Microsoft.AspNetCore.Components;
using BraviVan.Components;
using static BraviVan.Components.MyGrid;
using Microsoft.JSInterop;
using Microsoft.Extensions.Primitives;
using BraviVan.Models;
using PridaTra;

namespace BraviVan.Components
{
    public partial class MyVersionHistoryScreen : ComponentBase
    {
        [CascadingParameter(Name = "Screen")]
        public MyScreenData Screen { get; set; }

        #region events/functions

        /// <summary>
        /// Inicializace dialogu pri spusteni
        /// </summary>
        /// <param name="paramArray"></param>
        /// <returns></returns>
        public async Task OnShown(object[] paramArray)
        {
            if (Screen.Token.CurrentUser.ClientIsNew)
            {
                // The submit is awaited before the refresh so that the reload happens after the
                // change has been saved.
                await Screen.SubmitChanges(new CurrentUser()
                {
                    Action = CurrentUser.ActionEnum.ClientIsKnown
                },
                 "Ukladani");
                await Screen.ApiDataSource.RefreshCurrentUser();
            }
        }

        /// <summary>
        /// Nacitani dat
        /// </summary>
        /// <param name="Grid"></param>
        /// <returns></returns>
        public async Task LoadData(MyGrid Grid)
        {
            await Grid.GetData<ApiVerzeAplikace>();
        }

        /// <summary>
        /// Vzhled radku
        /// </summary>
        /// <param name="row"></param>
        private void RowRender(MyGridRowRender row)
        {
            var item = (ApiVerzeAplikace)row.Item;
            // Uses the same test as OnTap, so only rows that navigate when tapped get the border.
            if (!GlobalFunctions.IsNullString(item.Link))
            {
                row.LeftBorder = "4px";
                row.LeftColor = Screen.Token.CurrentUser.UIColor;
            }
        }

        /// <summary>
        /// Navigace na polozku
        /// </summary>
        /// <param name="item"></param>
        private void OnTap(object item)
        {
            var row = (ApiVerzeAplikace)item;
            if (!GlobalFunctions.IsNullString(row.Link))
            {
                Screen.Navigate(null, true, row.Link);
            }
        }

        #endregion

        /// <summary>
        /// Passed both to MyFilter and to MyGrid.
        /// </summary>
        private ParamsHelper Verze = ParamsHelper.CreateQueryParams();

    }
}
