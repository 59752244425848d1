/*
 * A filter field declared in markup that registers itself with an enclosing MyFilter received as a
 * cascading parameter. OnInitialized gives it a fresh Id, settles the control type and its
 * defaults, then calls Parent.AddItem. Value, MultiboxSet and SerialNr are not parameters and are
 * set by other code.
 */
using PridaTra;
using BraviVan.Models;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Rendering;
using Microsoft.AspNetCore.Components.Web;
using Newtonsoft.Json;
using System;
using System.Web;

namespace BraviVan.Components;

public class MyFilterItem : ComponentBase
{
    [CascadingParameter] private MyFilter Parent { get; set; }
    [Parameter] public string ParamName { get; set; }
    [Parameter] public string? Width { get; set; }
    [Parameter] public bool IsHidden { get; set; } = false;
    [Parameter] public bool IsEAN { get; set; } = false;
    [Parameter] public bool HasScanner { get; set; } = false;
    [Parameter] public bool ComboAutoFill { get; set; } = true;
    [Parameter] public EventCallback<MyInputBox> ScannerButtonTab { get; set; }
    [Parameter] public string? Caption { get; set; }
    [Parameter] public bool Focus { get; set; }
    [Parameter] public bool ShowComboDetail { get; set; }
    [Parameter] public string? ScreenFocusDesign { get; set; }
    public string Id { get; set; }
    public object Value { get; set; }

    [Parameter] public MyFilter.Control ControlType { get; set; }
    [Parameter] public ParamsHelper? ComboParams { get; set; }
    [Parameter] public int MultiboxNumber { get; set; }
    public bool MultiboxSet { get; set; }
    public int SerialNr { get; set; }

    protected override void OnInitialized()
    {
        Id = Guid.NewGuid().ToString();
        // Forcing combobox here, before the width defaults run, means a multibox item with no
        // Width gets 180px.
        if (MultiboxNumber > 0)
        {
            ControlType = MyFilter.Control.combobox;
        }

        // The search types overwrite ParamName, Caption and Width even when markup supplied them.
        if (ControlType == MyFilter.Control.search)
        {
            ParamName = "ComboSummary";
            Caption = "Hledat";
            Width = "100px";
        }
        if (ControlType == MyFilter.Control.search_query)
        {
            ParamName = "Search";
            Caption = "Hledat";
            Width = "100px";
        }
        // Only the five listed control types get a default; any other type with no Width keeps
        // null.
        if (Width == null)
        {
            if (ControlType == MyFilter.Control.combobox) Width = "180px";
            if (ControlType == MyFilter.Control.textbox) Width = "100px";
            if (ControlType == MyFilter.Control.decimalvalue) Width = "100px";
            if (ControlType == MyFilter.Control.date) Width = "10rem";
            if (ControlType == MyFilter.Control.datetime) Width = "15rem";
        }
        // Runs after the search overrides, so an unset caption falls back to the final ParamName.
        if (Caption == null) Caption = ParamName;

        // The parent check comes after the defaults, so they are applied even when this throws.
        if (Parent == null) throw new ArgumentNullException(nameof(Parent), "Filter item must exist within a Filter");
        Parent.AddItem(this);

    }
}
