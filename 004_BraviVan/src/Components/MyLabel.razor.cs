/*
 * Renders a paragraph holding a caption label and a div that wraps the child content, linked by a
 * per-instance GUID so the label's for attribute points at the div's id. The caption text is the
 * Caption parameter passed through the cascaded Screen's Locate method.
 */
using PridaTra;
using BraviVan.Models;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Rendering;
using System;

namespace BraviVan.Components;

public class MyLabel : ComponentBase
{
    [CascadingParameter(Name = "Screen")]
    private MyScreenData Screen { get; set; }

    [Parameter] public RenderFragment Content { get; set; }

    [Parameter] public string Caption { get; set; }

    /// <summary>
    /// A new GUID per component instance, so several labels on one page never share an id.
    /// </summary>
    private string Id { get; set; } = Guid.NewGuid().ToString();

    protected override void BuildRenderTree(RenderTreeBuilder builder)
    {
        builder.OpenElement(0, "p");

        builder.OpenElement(1, "label");
        builder.AddAttribute(2, "for", Id);
        builder.AddAttribute(3, "style", "margin-bottom:0px;opacity:50%;");
        builder.AddAttribute(4, "class", "lb-sm");
        builder.AddContent(5, Screen.Locate(Caption, false, false));
        builder.CloseElement();

        // Whitespace markup between the label and the div.
        builder.AddMarkupContent(6, "\r\n    ");

        builder.OpenElement(7, "div");
        builder.AddAttribute(8, "id", Id);
        builder.AddContent(9, Content);
        builder.CloseElement();

        builder.CloseElement();
    }
}
