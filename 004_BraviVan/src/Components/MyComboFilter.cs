/*
 * Component that registers itself with the cascaded screen's ComboFilters on initialization and
 * removes itself on disposal, carrying filter item content, parameters and the enclosing dialog
 * id.
 */
using BraviVan.Models;
using PridaTra;
using BraviVan.Components;

using Microsoft.AspNetCore.Components;
using System;

namespace BraviVan.Components;

public class MyComboFilter: ComponentBase, IDisposable
{
    [Parameter]
    public RenderFragment FilterItems { get; set; }

    [Parameter]
    public ParamsHelper Params { get; set; }

    [CascadingParameter(Name = "Screen")]
    public MyScreenData Screen { get; set; }

    /// <summary>
    /// Each instance gets a fresh GUID, because this property is not a parameter.
    /// </summary>
    public string Id { get; set; } = Guid.NewGuid().ToString();


    [CascadingParameter(Name = "MyDialogId")]
    public string MyDialogId { get; set; }

    protected override void OnInitialized()
    {
        // Requires a cascaded Screen.
        Screen.ComboFilters.AddFilter(this);
    }

    public void Dispose()
    {
        Screen?.ComboFilters.RemoveFilter(this);
        GC.SuppressFinalize(this);
    }
}
