/*
 * A grid column declared in markup that holds display settings and adds itself to a column list
 * cascaded from an enclosing grid, so the grid can read each column's parameters and the CSS
 * strings derived from them. Initialization checks that the list exists, fills default values,
 * then appends the column, so columns appear in the list in the order they are initialized.
 */
using PridaTra;
using BraviVan.Models;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Rendering;
using Microsoft.JSInterop;
using System;
using System.Collections.Generic;


namespace BraviVan.Components;
public class MyColumn: ComponentBase
{
    /// <summary>
    /// Null means no ancestor cascades a List&lt;MyColumn&gt;, which OnInitialized rejects with an
    /// exception.
    /// </summary>
    [CascadingParameter] private List<MyColumn> ColumnsDefinition { get; set; }
    [Parameter] public string PropertyName { get; set; }
    [Parameter] public MyGrid.TextAlignType TextAlign { get; set; } = MyGrid.TextAlignType.none;
    /// <summary>
    /// Maps the alignment enum to a CSS text-align value: right and center map to their own
    /// keywords, and any other value, including none, yields unset.
    /// </summary>
    public string TextAlignString
    {
        get
        {
            switch (TextAlign)
            {
                case MyGrid.TextAlignType.right: return "right";
                case MyGrid.TextAlignType.center: return "center";
                default: return "unset";
            }
        }
    }
    [Parameter] public string Caption { get; set; }
    [Parameter] public int Width { get; set; } = 100;
    [Parameter] public bool IsBold { get; set; } = false;
    public string BoldString
    {
        get
        {
            return (IsBold) ? "bold" : "normal";
        }
    }
    [Parameter] public int? Decimals { get; set; } = null;
    [Parameter] public bool TextNoWrap { get; set; } = false;
    [Parameter] public string BoolTrue { get; set; }
    public string NoWrapString
    {
        get
        {
#pragma warning disable BL0005
            return (TextNoWrap) ? "white-space:nowrap;overflow:hidden;" : "";
#pragma warning restore BL0005
        }
    }
    /// <summary>
    /// A fixed 50px width used only in no-wrap mode, independent of the Width parameter.
    /// </summary>
    public string NoWrapWidth
    {
        get
        {
#pragma warning disable BL0005
            return (TextNoWrap) ? "width:50px;" : "";
#pragma warning restore BL0005
        }
    }
    [Parameter] public string? Background { get; set; }
    [Parameter] public string ButtonImage { get; set; }
    [Parameter] public MyDataFormating.DateTimeForm DateFormat { get; set; } = MyDataFormating.DateTimeForm.minutes;
    [Parameter] public MyGrid.Control ControlType { get; set; } = MyGrid.Control.bytype;
    /// <summary>
    /// Not a parameter, so the sort order is set by code that holds the column rather than by
    /// markup.
    /// </summary>
    public MyGrid.OrderType Order { get; set; } = MyGrid.OrderType.none;
    [Parameter] public EventCallback<object> OnClick { get; set; }
    [Parameter] public bool ColumnIsVisible { get; set; } = true;
    [Parameter] public RenderFragment<object> Content { get; set; }
    [Parameter] public RenderFragment<MyGridColumnDetail> Detail { get; set; }
    [Parameter] public RenderFragment<object> SelectedPopup { get; set; }
   
    protected override void OnInitialized()
    {
        if (ColumnsDefinition == null) throw new Exception("Colum has to be with in grid");
        // Caption gets its default before the button rule below, so a button column with neither
        // Caption nor PropertyName ends with PropertyName "Id" but Caption still null.
        if (Caption == null) Caption = PropertyName;

        if (ControlType == MyGrid.Control.button && PropertyName == null) PropertyName = "Id";

        ColumnsDefinition.Add(this);
        base.OnInitialized();
    }
}
