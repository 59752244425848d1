/*
 * Wraps a caller-supplied HTML string in a scrollable container. The string is inserted as raw
 * markup inside an inner div, and the outer div limits the height to 60% of the viewport and wraps
 * long words.
 */
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Rendering;
using Microsoft.AspNetCore.Components.Web;

namespace BraviVan.Components;
public class ComponentFromString : ComponentBase
{
    [Parameter]
    public string? ContentString { get; set; }

    private RenderFragment? DynamicFragment;

    protected override void OnInitialized()
    {
        // The lambda reads ContentString each time it renders, not once at initialization, so
        // later parameter updates still appear. As a fragment, it has its own sequence-number
        // scope separate from BuildRenderTree's.
        DynamicFragment = (RenderTreeBuilder builder) =>
        {
            builder.OpenElement(1, "div");
            builder.AddMarkupContent(2, ContentString);
            builder.CloseElement();
        };

        base.OnInitialized();
    }

    protected override void BuildRenderTree(RenderTreeBuilder builder)
    {
        builder.OpenElement(0, "div");
        builder.AddAttribute(1, "class", "container-fluid overflow-auto");
        builder.AddAttribute(2, "style", "max-height: 60vh; word-wrap: break-word;");
        builder.AddContent(3, DynamicFragment);
        builder.CloseElement();
    }
}
