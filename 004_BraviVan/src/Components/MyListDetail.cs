/*
 * Switches between a loading block, a detail fragment and a list fragment, driven by the
 * two-way-bound Changing and HideList flags. OnParametersSet compares incoming values with private
 * copies, so the change callbacks fire only on real changes. A HideList change also clears any
 * loading state and asks the cascaded Screen to redraw its grids. The list is always in the render
 * tree and only hidden through CSS, so it is not rebuilt when toggled.
 */
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Rendering;
using BraviVan.Models;

namespace BraviVan.Components;

public class MyListDetail : ComponentBase
{
    [Parameter]
    public bool HideList { get; set; }

    [Parameter] // Return value
    public EventCallback<bool> HideListChanged { get; set; }

    /// <summary>
    /// Includes the trailing semicolon for the style attribute; for example HideList false with
    /// Changing true gives "none;", so the list is hidden while loading.
    /// </summary>
    public string DisplayString
    {
        get
        {
            if (HideList || Changing)
                return "none;";
            return "block;";
        }
    }

    [CascadingParameter(Name = "Screen")]
    public MyScreenData? Screen { get; set; }

    /// <summary>
    /// Last seen parameter values, used to detect actual changes between parameter sets.
    /// </summary>
    private bool m_HideList;
    private bool m_Changing;

    [Parameter]
    public bool Changing { get; set; }

    [Parameter]
    public EventCallback<bool> ChangingChanged { get; set; }

    [Parameter]
    public RenderFragment? Detail { get; set; }

    [Parameter]
    public RenderFragment? List { get; set; }

    protected override void OnParametersSet()
    {
        base.OnParametersSet();
        if (m_Changing != Changing)
        {
            m_Changing = Changing;
            ChangingChanged.InvokeAsync(Changing);
        }
        if (m_HideList != HideList)
        {
            // Switching views ends any loading state, so the new view is not masked by the loader.
            if (Changing)
            {
                Changing = false;
                m_Changing = false;
                ChangingChanged.InvokeAsync(false);
            }
            m_HideList = HideList;
            Screen!.RenderGrids();
            HideListChanged.InvokeAsync(HideList);
        }
    }

    protected override void BuildRenderTree(RenderTreeBuilder builder)
    {
        if (Changing)
        {
            builder.OpenElement(0, "div");
            builder.AddAttribute(1, "class", "ms-2 mt-2");
            builder.OpenElement(2, "h6");
            builder.AddContent(3, Screen!.Locate("Nacitani", false, false));
            builder.CloseElement();
            builder.AddMarkupContent(4, "\r\n        <img src=\"_content/BraviVan/content/msls-loader-light.gif\" title=\"loader\">");
            builder.CloseElement();
        }
        else if (HideList)
        {
            builder.AddContent(5, Detail);
        }

        builder.OpenElement(6, "div");
        builder.AddAttribute(7, "style", "display:" + DisplayString);
        builder.AddContent(8, List);
        builder.CloseElement();
    }
}
