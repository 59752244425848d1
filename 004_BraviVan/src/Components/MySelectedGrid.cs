/*
 * Renders a table of arbitrary objects whose columns (caption, relative width, property name) come
 * from MySelectedColumn definitions and are read by reflection. It highlights the row whose Id
 * matches the current selection and can add a trash icon to each row. ShouldRender blocks drawing
 * unless Render briefly lifts StopRender, so the table redraws only on new parameters, a changed
 * selection or a delete click. A row click runs ChangeSelected, which raises SelectedItemChange
 * only when the row's Id differs from the stored one. The trash icon raises DeleteSelectedClick.
 */
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Rendering;
using Microsoft.AspNetCore.Components.Web;
using BraviVan.Models;

namespace BraviVan.Components;

public class MySelectedGrid : ComponentBase
{
    /// <summary>
    /// Returning false also blocks the re-render Blazor queues after each event handler.
    /// </summary>
    protected override bool ShouldRender() => !StopRender;

    /// <summary>
    /// StateHasChanged consults ShouldRender at the moment of the call, so lowering StopRender just
    /// around it lets this one render through and locks again afterwards.
    /// </summary>
    private void Render()
    {
        StopRender = false;
        StateHasChanged();
        StopRender = true;
    }

    protected override void OnParametersSet()
    {
        Render();
        base.OnParametersSet();
    }
    #region parameters

    [Parameter]
    public string? Caption { get; set; }

    [Parameter]
    public bool ShowRemove { get; set; }

    [Parameter]
    public IEnumerable<MySelectedColumn>? ItemDefs { get; set; }

    [Parameter]
    public IEnumerable<object>? Items { get; set; }

    [Parameter] // Return parameter
    public EventCallback<object?> SelectedItemChange { get; set; }

    [Parameter]
    public EventCallback<object?> DeleteSelectedClick { get; set; }

    #endregion

    #region selected grid methods
    private string? SelectedItemId { get; set; }

    private bool StopRender = true;

    /// <summary>
    /// A null value clears the selection and notifies only if something was selected. The render
    /// flag lets a caller update the selection without redrawing.
    /// </summary>
    private async Task ChangeSelected(object? val, bool render)
    {
        if (val is null)
        {
            if (SelectedItemId != null)
            {
                SelectedItemId = null;
                await SelectedItemChange.InvokeAsync(val);
                if (render)
                    Render();
            }
            return;
        }
        // Items without an Id property are ignored, so the selection stays as it was and no event
        // fires.
        var idProp = val.GetType().GetProperties().Where(e => e.Name == "Id").FirstOrDefault();
        if (idProp != null)
        {
            // Ids are compared as strings, for example int 5 and string "5" both become "5".
            string id = Convert.ToString(idProp.GetValue(val))!;
            if (SelectedItemId != id)
            {
                SelectedItemId = id;
                await SelectedItemChange.InvokeAsync(val);
                if (render)
                    Render();
            }
        }
    }

    private async Task DeleteSelected(object val)
    {
        await DeleteSelectedClick.InvokeAsync(val);
        // Redraws after the parent's handler completes, whether or not it passed new parameters.
        Render();
    }
    #endregion

    #region rendering
    protected override void BuildRenderTree(RenderTreeBuilder builder)
    {
        // Without column definitions nothing is drawn, not even an empty table.
        if (ItemDefs == null)
            return;

        builder.OpenElement(0, "table");
        builder.AddAttribute(1, "class", "table table-sm overflow-auto table-condensed");

        builder.OpenElement(2, "thead");
        builder.OpenElement(3, "tr");
        builder.AddAttribute(4, "class", "bg-light");
        // Widths are relative shares. For widths 1, 2, 1 the sum is 4, the unit is 0.04, and the
        // columns get 25%, 50%, 25%. For 1, 1, 1 each column gets 33%, so the total can fall short
        // of 100.
        decimal percentUnit = Convert.ToDecimal(ItemDefs.Sum(c => c.Width)) / 100m;
        foreach (var column in ItemDefs)
        {
            string width = Convert.ToInt32(Convert.ToDecimal(column.Width) / percentUnit).ToString() + "%";
            builder.OpenElement(5, "th");
            builder.AddAttribute(6, "width", width);
            builder.AddContent(7, column.Caption);
            builder.CloseElement();
        }
        if (ShowRemove)
            builder.AddMarkupContent(8, "<th width=\"30px\"></th>");
        builder.CloseElement();
        builder.CloseElement();

        builder.AddMarkupContent(9, "\r\n        ");

        builder.OpenElement(10, "tbody");
        foreach (var item in Items!)
        {
            // Every item must expose an Id property; its string form is matched against the stored
            // selection.
            string rowClass = Convert.ToString(item.GetType().GetProperty("Id")!.GetValue(item)) == SelectedItemId
                ? "bg-highlight"
                : "bg-white";

            builder.OpenElement(11, "tr");
            // The lambda captures this row's item, so the click selects that row.
            builder.AddAttribute(12, "onclick", EventCallback.Factory.Create<MouseEventArgs>(this, () => ChangeSelected(item, true)));
            builder.AddAttribute(13, "class", rowClass);
            foreach (var column in ItemDefs)
            {
                builder.OpenElement(14, "td");
                // Each cell looks its property up by name; a null value leaves the cell empty.
                object? value = item.GetType().GetProperty(column.PropertyName)!.GetValue(item);
                if (value != null)
                    builder.AddContent(15, value);
                builder.CloseElement();
            }
            if (ShowRemove)
            {
                builder.OpenElement(16, "td");
                builder.OpenElement(17, "span");
                builder.AddAttribute(18, "class", "oi oi-trash");
                builder.AddAttribute(19, "aria-hidden", "true");
                // These are plain inline script attributes run by the browser, not Blazor event
                // handlers.
                builder.AddAttribute(20, "onmouseover", "this.style.cursor = 'pointer'; this.style.fontWeight = 'bold';");
                builder.AddAttribute(21, "onmouseout", "this.style.fontWeight = 'normal';");
                builder.AddAttribute(22, "data-toggle", "tooltip");
                builder.AddAttribute(23, "data-placement", "top");
                builder.AddAttribute(24, "title", "Remove item");
                builder.AddAttribute(25, "onclick", EventCallback.Factory.Create<MouseEventArgs>(this, () => DeleteSelected(item)));
                builder.CloseElement();
                builder.CloseElement();
            }
            builder.CloseElement();
        }
        builder.CloseElement();

        builder.CloseElement();
    }
    #endregion
}
