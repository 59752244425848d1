using PridaTra;
using BraviVan.Models;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Rendering;
using Microsoft.AspNetCore.Components.Web;
using Microsoft.JSInterop;
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading.Tasks;
using static BraviVan.BlazorFunctions;

namespace BraviVan.Components
{
    /// <summary>
    /// The markup is built by hand in BuildRenderTree instead of from a template, so every element
    /// carries a fixed sequence number that the renderer uses to diff one render against the next.
    /// IDisposable is used to detach from the Screen keydown event and the params change event, and
    /// to release the reference handed to the JavaScript resize handler.
    /// </summary>
    public class MyGrid : ComponentBase, IDisposable
    {
        /// <summary>
        /// The outer frame is emitted in a fixed order: optional caption, optional search box, an
        /// empty marker div, the scrolling container with the grid body, and in table mode an
        /// optional record-count footer. SetHeight measures the marker div and sizes the container,
        /// so both ids must stay the same between renders.
        /// </summary>
        protected override void BuildRenderTree(RenderTreeBuilder builder)
        {
            if (!string.IsNullOrEmpty(Caption))
            {
                builder.OpenElement(0, "h6");
                // The caption goes through Screen.Locate, so it is treated as a localization key.
                builder.AddContent(1, Screen.Locate(Caption));
                builder.CloseElement();
            }

            // searchIsShown starts true when OpenSearch is set and is toggled by SearchTap. The
            // box is bound through ComboSearch, whose setter reloads data only when the text
            // really changes.
            if (searchIsShown)
            {
                builder.OpenComponent<MyInputBox>(2);
                builder.AddComponentParameter(3, "Id", SearchInputId);
                builder.AddComponentParameter(4, "Caption", "Hledat");
                builder.AddComponentParameter(5, "NoLabel", true);
                builder.AddComponentParameter(6, "Focus", true);
                builder.AddComponentParameter(7, "StringItem", ComboSearch);
                // Assigning ComboSearch writes Params.ComboSummary and calls Params.LoadData, so
                // each accepted change of the search text starts a new load.
                builder.AddComponentParameter(8, "StringItemChanged", EventCallback.Factory.Create<string>(this, (string value) => { ComboSearch = value; }));
                builder.CloseComponent();
            }

            builder.OpenElement(9, "div");
            // This empty div exists only to be measured: SetHeight reads its top coordinate to
            // work out how much vertical room the scrolling container may take.
            builder.AddAttribute(10, "id", TopElement);
            builder.AddAttribute(11, "style", ListTopMargin);
            builder.CloseElement();

            // This is the scroll container. Its height comes from OriginalHeight, which SetHeight
            // computes. Its onscroll handler drives both the automatic Load more and the moving
            // render window. When IsEnabled is false, IsEnabledString turns off pointer events and
            // dims the grid.
            builder.OpenElement(13, "div");
            builder.AddAttribute(14, "id", GridId);
            builder.AddAttribute(15, "class", "overflow-auto");
            builder.AddAttribute(16, "onscroll", EventCallback.Factory.Create<EventArgs>(this, () => OnScroll()));
            builder.AddAttribute(17, "style", "height:" + OriginalHeight + "; " + IsEnabledString);
            // ColumnsDefinition is passed down as a cascading value around RenderGridContent. That
            // method ends by rendering the Columns fragment, so the column definitions stay inside
            // this cascade even while the loader is shown.
            builder.OpenComponent<CascadingValue<List<MyColumn>>>(18);
            builder.AddComponentParameter(19, "Value", ColumnsDefinition);
            builder.AddComponentParameter(20, "ChildContent", (RenderFragment)RenderGridContent);
            builder.CloseComponent();
            builder.CloseElement();

            // The footer shows DataCount, which counts the whole cache even when ShowOnlySelected
            // filters the rows. SetHeight reserves 20 extra pixels under the same condition.
            if (TypeOfGrid == GridType.table && ShowDataCount)
            {
                builder.OpenElement(310, "div");
                builder.AddAttribute(311, "class", "row");
                builder.AddAttribute(312, "style", "height:20px; margin-right:5px;");
                builder.OpenElement(313, "span");
                builder.AddAttribute(314, "style", "font-size:x-small; font-weight:bold;");
                builder.AddContent(315, $"{Screen.Locate("Načteno záznamů")}: {DataCount()}");
                builder.CloseElement();
                builder.CloseElement();
            }
        }

        /// <summary>
        /// This is the body of the cascade. A null GridItems means FillItems has not run yet, so
        /// only the loader is shown. Otherwise the list/tile or table layout is drawn, then the
        /// Load more button, and in every case the Columns fragment last.
        /// </summary>
        private void RenderGridContent(RenderTreeBuilder builder)
        {
            if (GridItems != null)
            {
                if (TypeOfGrid == GridType.tile || TypeOfGrid == GridType.list)
                {
                    // SelId is cleared on every render and set to the element id of the
                    // highlighted card. ChangeSelected and the keyboard handler later use it to
                    // scroll to and position around that element. When several cards qualify, the
                    // last one rendered wins.
                    SelId = "";
                    var cellwidth = "";
                    // Tile mode uses a Bootstrap col class from TileColumnWidthString and caps
                    // each card at 400px; list mode gives cards the full row.
                    var columnwidth = "auto";
                    if (TypeOfGrid == GridType.tile)
                    {
                        cellwidth = TileColumnWidthString;
                        columnwidth = "400px";
                    }
                    // Reading Data is not a plain read: it sorts m_Data, rebuilds m_DataRender and
                    // Pages, calls OnRowRender for every item and may filter to selected items. It
                    // is therefore read once into a local here.
                    var data = Data;
                    // A null result means no data has arrived yet. An empty result shows
                    // access-denied text only when Permissions exists and forbids reading; a null
                    // Permissions counts as readable.
                    if (data == null)
                    {
                        builder.OpenElement(21, "span");
                        builder.AddAttribute(22, "style", "font-size:smaller;");
                        builder.AddContent(23, Screen.Locate("Nacitani"));
                        builder.CloseElement();
                    }
                    else if (!data.Any())
                    {
                        if (Permissions != null && !Permissions.CanRead)
                        {
                            builder.OpenElement(24, "span");
                            builder.AddAttribute(25, "style", "color:red;font-size:smaller;");
                            builder.AddContent(26, Screen.Locate("PristupOdepren"));
                            builder.CloseElement();
                        }
                        else
                        {
                            builder.OpenElement(27, "span");
                            builder.AddAttribute(28, "style", "font-size:smaller;");
                            builder.AddContent(29, Screen.Locate("ZadnaData"));
                            builder.CloseElement();
                        }
                    }
                    else
                    {
                        builder.OpenElement(30, "div");
                        builder.AddAttribute(31, "class", "row ms-0");
                        builder.AddAttribute(32, "style", "width:98%;");

                        foreach (var item in data)
                        {
                            // GetItemId throws if the item's type name differs from DataTypeName,
                            // so every item in the cache must be of the type set by FillItems.
                            var myd = GetItemId(item);
                            var selected = IsSelected(item);
                            // The element id joins the type name and the item id: type "Invoice"
                            // with id "15" gives "Invoice_15". SetRowHeight, the scroll helpers
                            // and the page markers look elements up by this same string.
                            var elid = DataTypeName + "_" + myd;

                            // m_DataRender holds an entry only for items whose OnRowRender handler
                            // set RowRenderSet; all other rows use the default colors below.
                            MyGridRowRender? rd = null;
                            if (m_DataRender.ContainsKey(myd))
                            {
                                rd = m_DataRender[myd];
                            }

                            var BackColor = "white";
                            var rightcolor = "lightgray";
                            var weight = "normal";
                            var textcolor = "black";
                            var leftborder = "1px";
                            var rightborder = "1px";
                            var paddingright = "10px";
                            var leftcolor = "lightgray";

                            // The focused item gets a 5px right border and its right padding drops
                            // from 10px to 6px, so border plus padding stays 11px and the card
                            // keeps its width. The border is green when the item is also
                            // multi-selected and blue otherwise. An item that is only
                            // multi-selected gets the same green border.
                            if (myd == SelectedItemId)
                            {
                                if (ShowMultiSelect & selected)
                                {
                                    rightcolor = "#cffcb6";
                                }
                                else
                                {
                                    rightcolor = "#b2d2fc";
                                }
                                rightborder = "5px";
                                paddingright = "6px";
                                SelId = elid;
                            }
                            else
                            {
                                if (ShowMultiSelect & selected)
                                {
                                    rightcolor = "#cffcb6";
                                    rightborder = "5px";
                                    paddingright = "6px";
                                    SelId = elid;
                                }
                            }
                            // Row-render overrides are applied after the selection styling, but
                            // they cover only background, weight, text color and the left border.
                            // The right border therefore keeps signalling selection.
                            if (rd != null)
                            {
                                if (rd.BackgroundColor != null) { BackColor = rd.BackgroundColor; }
                                if (rd.IsBold) { weight = "bold"; }
                                if (rd.Color != null) { textcolor = rd.Color; }
                                if (rd.LeftColor != null) { leftcolor = rd.LeftColor; }
                                if (rd.LeftBorder != null) { leftborder = rd.LeftBorder; }
                            }

                            // Tile and list modes render the whole card through the Content of the
                            // first column item; the other columns add nothing to a card.
                            var mf = GridItems.FirstOrDefault();
                            builder.OpenElement(33, "div");
                            builder.AddAttribute(34, "id", elid);
                            builder.AddAttribute(35, "class", cellwidth + " ms-0 me-0 mt-2");
                            // In this mode IsSelectedForKeysString returns a bare color name,
                            // which is placed directly into border-top-color to show keyboard
                            // focus.
                            builder.AddAttribute(36, "style", "padding-left:10px;padding-top:10px;padding-bottom:10px;border-style:solid;padding-right:" + paddingright + "; " +
                                "border-left-width:" + leftborder + ";border-right-width:" + rightborder + ";border-top-width:1px;border-bottom-width:1px; " +
                                "border-left-color:" + leftcolor + ";border-right-color:" + rightcolor + ";border-top-color:" + IsSelectedForKeysString + ";border-bottom-color:" + rightcolor + "; " +
                                "border-radius:4px;max-width:" + columnwidth + ";background-color:" + BackColor + "; font-weight:" + weight + "; color:" + textcolor);
                            // On hover the top and bottom borders grow from 1px to 3px while the
                            // padding shrinks from 10px to 8px, so the card's height does not
                            // jump.
                            builder.AddAttribute(37, "onmouseover", "this.style.cursor = 'pointer';this.style.borderTopWidth = '3px';this.style.borderBottomWidth = '3px'; this.style.paddingTop = '8px';this.style.paddingBottom = '8px';");
                            builder.AddAttribute(38, "onmouseout", "this.style.borderTopWidth = '1px';this.style.borderBottomWidth = '1px'; this.style.paddingTop = '10px';this.style.paddingBottom = '10px';");
                            // A click first runs ChangeSelected with rendering, which in
                            // multi-select mode toggles the item's membership, and then raises
                            // OnItemTap with the item.
                            builder.AddAttribute(39, "onclick", EventCallback.Factory.Create<MouseEventArgs>(this, async () =>
                            {
                                await ChangeSelected(item, true);
                                await OnItemTap.InvokeAsync(item);
                            }));
                            if (mf != null && mf.Definition?.Content != null)
                            {
                                builder.AddContent(40, mf.Definition.Content(item));
                            }
                            else
                            {
                                builder.AddContent(41, "[content definition is missing]");
                            }
                            builder.CloseElement();

                            // SelectedPopup, if the first column defines one, is drawn as an extra
                            // block right after the focused card.
                            if (myd == SelectedItemId && mf?.Definition.SelectedPopup != null)
                            {
                                builder.OpenElement(42, "div");
                                builder.AddContent(43, mf.Definition.SelectedPopup(item));
                                builder.CloseElement();
                            }
                        }

                        builder.CloseElement();
                    }
                }

                // SelId and DropDowns are rebuilt on every table render. Dropdown entries are
                // collected only for the row whose element id equals SelId, which is the focused
                // row.
                if (TypeOfGrid == GridType.table)
                {
                    SelId = "";
                    var HeadStyle = "bg-light";
                    // The header cells stick to the top of the scroll container, so they stay
                    // visible while rows scroll underneath.
                    var thStyle = "position:sticky;top:0;z-index:1;top:0;z-index:1";
                    DropDowns = new List<MyGridDropdownItem>();

                    // OrderByWarning is raised by GetData when the server response contained
                    // marker rows with "*OrderBy*" in their Id, and is cleared by SortDataBy and
                    // at the start of GetData.
                    if (OrderByWarning)
                    {
                        builder.OpenElement(44, "span");
                        builder.AddAttribute(45, "style", "font-size:smaller;opacity:50%;color:red;");
                        builder.AddContent(46, Screen.Locate("GridOrderByWarning"));
                        builder.CloseElement();
                    }

                    builder.OpenElement(47, "table");
                    builder.AddAttribute(48, "class", "table table-sm overflow-auto table-condensed");
                    builder.AddAttribute(49, "style", IsSelectedForKeysString);
                    builder.OpenElement(50, "thead");
                    builder.AddAttribute(51, "style", IsSelectedForKeyHeader);
                    builder.OpenElement(52, "tr");
                    builder.AddAttribute(53, "class", "bg-light");

                    // The select-all icon shows pin or task according to MultiSelectAllStatus, a
                    // flag flipped only by MultiSelectAll and not read back from the Screen
                    // selection.
                    if (ShowMultiSelect)
                    {
                        var mp = "pin";
                        if (MultiSelectAllStatus)
                        {
                            mp = "task";
                        }

                        builder.OpenElement(54, "th");
                        builder.AddAttribute(55, "class", HeadStyle);
                        builder.AddAttribute(56, "style", thStyle + ";");
                        builder.AddAttribute(57, "width", "30px");
                        builder.OpenElement(58, "span");
                        builder.AddAttribute(59, "class", "oi oi-" + mp);
                        builder.AddAttribute(60, "aria-hidden", "true");
                        builder.AddAttribute(61, "onmouseover", "this.style.cursor = 'pointer'; this.style.fontWeight = 'bold';");
                        builder.AddAttribute(62, "onmouseout", "this.style.fontWeight = 'normal';");
                        builder.AddAttribute(63, "data-toggle", "tooltip");
                        builder.AddAttribute(64, "data-placement", "top");
                        builder.AddAttribute(65, "title", Screen.Locate("VybratVse"));
                        builder.AddAttribute(66, "onclick", EventCallback.Factory.Create<MouseEventArgs>(this, () => MultiSelectAll()));
                        builder.CloseElement();
                        builder.CloseElement();
                    }

                    // One header cell is made for each visible column. Button columns get a fixed
                    // 30px empty cell. The other columns take their percentage width from
                    // ProcWidthString and are right-aligned when the property's type name contains
                    // "decimal", which also matches nullable decimals because the generic argument
                    // is part of FullName.
                    foreach (var c in GridItems)
                    {
                        if (c.Definition.ColumnIsVisible)
                        {
                            if (c.Definition.ControlType == Control.button)
                            {
                                builder.OpenElement(67, "th");
                                builder.AddAttribute(68, "class", HeadStyle);
                                builder.AddAttribute(69, "style", thStyle + ";");
                                builder.AddAttribute(70, "width", "30px");
                                builder.CloseElement();
                            }
                            else
                            {
                                var alignstring = c.Definition.TextAlignString;
                                if (c.Property != null && c.Property.PropertyType.FullName.ToLower().Contains("decimal"))
                                {
                                    alignstring = "right";
                                }
                                builder.OpenElement(71, "th");
                                builder.AddAttribute(72, "class", HeadStyle);
                                builder.AddAttribute(73, "style", thStyle + ";width:" + c.ProcWidthString + ";text-align:" + alignstring);
                                // ItemNr is numbered from 1 across all defined columns, hidden
                                // ones included. The refresh, selection and search icons appear in
                                // the header of the first defined column, and are not drawn when
                                // that column is hidden.
                                if (c.ItemNr == 1)
                                {
                                    builder.OpenElement(74, "span");
                                    builder.AddAttribute(75, "class", "oi oi-reload");
                                    builder.AddAttribute(76, "aria-hidden", "true");
                                    builder.AddAttribute(77, "onmouseover", "this.style.cursor = 'pointer'; this.style.fontWeight = 'bold';");
                                    builder.AddAttribute(78, "onmouseout", "this.style.fontWeight = 'normal';");
                                    builder.AddAttribute(79, "data-toggle", "tooltip");
                                    builder.AddAttribute(80, "data-placement", "top");
                                    builder.AddAttribute(81, "title", $"Refresh ({Screen.Locate("Načteno")}: {DataCount()})");
                                    builder.AddAttribute(82, "style", "padding-right:2px;");
                                    // Refresh calls SortDataBy(null), which sets every column's
                                    // order back to none, then resets paging and asks Params to
                                    // reload.
                                    builder.AddAttribute(83, "onclick", EventCallback.Factory.Create<MouseEventArgs>(this, () =>
                                    {
                                        SortDataBy(null);
                                        Params.ResetPage();
                                        Params.LoadData();
                                    }));
                                    builder.CloseElement();

                                    // The show-only-selected toggle appears while multi-selected
                                    // items exist or while the filter is already on, with a ban
                                    // icon in the latter case. Only otherwise is the
                                    // single-selection clear icon offered, when ShowUnselect is
                                    // set and something is focused.
                                    if ((ShowMultiSelect && HasMultiSelected()) || ShowOnlySelected)
                                    {
                                        var im = "circle-check";
                                        if (ShowOnlySelected)
                                        {
                                            im = "ban";
                                        }
                                        builder.OpenElement(84, "span");
                                        builder.AddAttribute(85, "class", "oi oi-" + im);
                                        builder.AddAttribute(86, "aria-hidden", "true");
                                        builder.AddAttribute(87, "onmouseover", "this.style.cursor = 'pointer'; this.style.fontWeight = 'bold';");
                                        builder.AddAttribute(88, "onmouseout", "this.style.fontWeight = 'normal';");
                                        builder.AddAttribute(89, "data-toggle", "tooltip");
                                        builder.AddAttribute(90, "data-placement", "top");
                                        builder.AddAttribute(91, "title", Screen.Locate("ZobrazitVybrane"));
                                        builder.AddAttribute(92, "style", "padding-right:2px;");
                                        builder.AddAttribute(93, "onclick", EventCallback.Factory.Create<MouseEventArgs>(this, () =>
                                        {
                                            SetShowOnlySelected();
                                        }));
                                        builder.CloseElement();
                                    }
                                    else if (ShowUnselect && SelectedItemId != null)
                                    {
                                        builder.OpenElement(94, "span");
                                        builder.AddAttribute(95, "class", "oi oi-x");
                                        builder.AddAttribute(96, "aria-hidden", "true");
                                        builder.AddAttribute(97, "onmouseover", "this.style.cursor = 'pointer'; this.style.fontWeight = 'bold';");
                                        builder.AddAttribute(98, "onmouseout", "this.style.fontWeight = 'normal';");
                                        builder.AddAttribute(99, "data-toggle", "tooltip");
                                        builder.AddAttribute(100, "data-placement", "top");
                                        builder.AddAttribute(101, "title", Screen.Locate("ZrusitVyber"));
                                        builder.AddAttribute(102, "style", "padding-right:2px;");
                                        builder.AddAttribute(103, "onclick", EventCallback.Factory.Create<MouseEventArgs>(this, async () =>
                                        {
                                            await ChangeSelected(null, true);
                                        }));
                                        builder.CloseElement();
                                    }

                                    if (ShowSearch)
                                    {
                                        builder.OpenElement(104, "span");
                                        builder.AddAttribute(105, "class", "oi oi-magnifying-glass");
                                        builder.AddAttribute(106, "aria-hidden", "true");
                                        builder.AddAttribute(107, "onmouseover", "this.style.cursor = 'pointer'; this.style.fontWeight = 'bold';");
                                        builder.AddAttribute(108, "onmouseout", "this.style.fontWeight = 'normal';");
                                        builder.AddAttribute(109, "data-toggle", "tooltip");
                                        builder.AddAttribute(110, "data-placement", "top");
                                        builder.AddAttribute(111, "title", Screen.Locate("Hledat"));
                                        builder.AddAttribute(112, "style", "padding-right:2px;");
                                        builder.AddAttribute(113, "onclick", EventCallback.Factory.Create<MouseEventArgs>(this, () => SearchTap()));
                                        builder.CloseElement();
                                    }
                                }

                                // Clicking the caption sorts by this column through SortDataBy. An
                                // arrow after the caption shows the column's current order: bottom
                                // arrow for ascending, top arrow for descending.
                                builder.OpenElement(114, "span");
                                builder.AddAttribute(115, "onclick", EventCallback.Factory.Create<MouseEventArgs>(this, () =>
                                {
                                    SortDataBy(c);
                                }));
                                builder.AddAttribute(116, "onmouseover", "this.style.cursor = 'pointer'; this.style.fontWeight = 'bold';");
                                builder.AddContent(117, Screen.Locate(c.Definition.Caption));
                                builder.CloseElement();
                                if (c.Definition.Order == OrderType.asc)
                                {
                                    builder.AddMarkupContent(118, "<span class=\"oi oi-arrow-bottom\" aria-hidden=\"true\"></span>");
                                }
                                if (c.Definition.Order == OrderType.desc)
                                {
                                    builder.AddMarkupContent(119, "<span class=\"oi oi-arrow-top\" aria-hidden=\"true\"></span>");
                                }
                                builder.CloseElement();
                            }
                        }
                    }

                    // The trailing header cells line up above the action cells of each row. The
                    // export button goes into the detail header cell when the grid has no log
                    // column, no remove column and exportable properties; otherwise that cell
                    // stays empty.
                    if (ShowDetail && TypeOfDetail == DetailType.button)
                    {
                        if (!CanShowLog && !ShowRemove && Exportable)
                        {
                            builder.OpenElement(120, "th");
                            builder.AddAttribute(121, "class", HeadStyle);
                            builder.AddAttribute(122, "style", thStyle + ";");
                            builder.AddAttribute(123, "width", "30px");
                            builder.OpenComponent<MyGridExportButton>(124);
                            // This is the lifted & on two bool? values: a false on either side
                            // gives false, and if neither side is false but one is null, the
                            // result is null.
                            builder.AddComponentParameter(125, "CanExport", Permissions?.CanExport & m_Data?.Any());
                            builder.AddComponentParameter(126, "ExportTap", EventCallback.Factory.Create(this, ExportTap));
                            builder.CloseComponent();
                            builder.CloseElement();
                        }
                        else
                        {
                            builder.OpenElement(127, "th");
                            builder.AddAttribute(128, "class", HeadStyle);
                            builder.AddAttribute(129, "style", thStyle + ";");
                            builder.AddAttribute(130, "width", "30px");
                            builder.CloseElement();
                        }
                    }
                    // With no detail button column, or with details always shown, the export
                    // button gets a header cell of its own under the same no-log, no-remove
                    // condition.
                    if (!CanShowLog && !ShowRemove && Exportable)
                    {
                        if (!ShowDetail || this.TypeOfDetail == DetailType.shown)
                        {
                            builder.OpenElement(131, "th");
                            builder.AddAttribute(132, "class", HeadStyle);
                            builder.AddAttribute(133, "style", thStyle + ";");
                            builder.AddAttribute(134, "width", "30px");
                            builder.OpenComponent<MyGridExportButton>(135);
                            builder.AddComponentParameter(136, "CanExport", Permissions?.CanExport & m_Data?.Any());
                            builder.AddComponentParameter(137, "ExportTap", EventCallback.Factory.Create(this, ExportTap));
                            builder.CloseComponent();
                            builder.CloseElement();
                        }
                    }
                    // When log is available, the log column's header holds the export button if
                    // the grid is exportable and either multi-select is on or removal is off;
                    // otherwise it is left empty.
                    if (CanShowLog)
                    {
                        if ((ShowMultiSelect || !ShowRemove) && Exportable)
                        {
                            builder.OpenElement(138, "th");
                            builder.AddAttribute(139, "class", HeadStyle);
                            builder.AddAttribute(140, "style", thStyle + ";");
                            builder.AddAttribute(141, "width", "30px");
                            builder.OpenComponent<MyGridExportButton>(142);
                            builder.AddComponentParameter(143, "CanExport", Permissions?.CanExport & m_Data?.Any());
                            builder.AddComponentParameter(144, "ExportTap", EventCallback.Factory.Create(this, ExportTap));
                            builder.CloseComponent();
                            builder.CloseElement();
                        }
                        else
                        {
                            builder.OpenElement(145, "th");
                            builder.AddAttribute(146, "class", HeadStyle);
                            builder.AddAttribute(147, "style", thStyle + ";");
                            builder.AddAttribute(148, "width", "30px");
                            builder.CloseElement();
                        }
                    }
                    // With ShowRemove, the last header cell is a delete-all trash icon in
                    // multi-select mode. In single-select mode it holds the export button if
                    // exportable, or stays empty.
                    if (ShowRemove)
                    {
                        if (ShowMultiSelect)
                        {
                            builder.OpenElement(149, "th");
                            builder.AddAttribute(150, "class", HeadStyle);
                            builder.AddAttribute(151, "style", thStyle + ";");
                            builder.AddAttribute(152, "width", "30px");
                            builder.OpenElement(153, "span");
                            builder.AddAttribute(154, "class", "oi oi-trash");
                            builder.AddAttribute(155, "aria-hidden", "true");
                            builder.AddAttribute(156, "onmouseover", "this.style.cursor = 'pointer'; this.style.fontWeight = 'bold';");
                            builder.AddAttribute(157, "onmouseout", "this.style.fontWeight = 'normal';");
                            builder.AddAttribute(158, "data-toggle", "tooltip");
                            builder.AddAttribute(159, "data-placement", "top");
                            builder.AddAttribute(160, "title", Screen.Locate("OdstranitVybrane"));
                            // The bulk delete runs only when CanDelete allows it for the hosting
                            // dialog; otherwise the click does nothing.
                            builder.AddAttribute(161, "onclick", EventCallback.Factory.Create<MouseEventArgs>(this, async () =>
                            {
                                if (CanDelete)
                                {
                                    await DeleteAll();
                                }
                            }));
                            builder.CloseElement();
                            builder.CloseElement();
                        }
                        else if (Exportable)
                        {
                            builder.OpenElement(162, "th");
                            builder.AddAttribute(163, "class", HeadStyle);
                            builder.AddAttribute(164, "style", thStyle + ";");
                            builder.AddAttribute(165, "width", "30px");
                            builder.OpenComponent<MyGridExportButton>(166);
                            // Unlike the other export cells, this one does not require loaded data
                            // to enable the button; ExportTap still checks for data itself.
                            builder.AddComponentParameter(167, "CanExport", Permissions?.CanExport);
                            builder.AddComponentParameter(168, "ExportTap", EventCallback.Factory.Create(this, ExportTap));
                            builder.CloseComponent();
                            builder.CloseElement();
                        }
                        else
                        {
                            builder.OpenElement(169, "th");
                            builder.AddAttribute(170, "class", HeadStyle);
                            builder.AddAttribute(171, "style", thStyle + ";");
                            builder.AddAttribute(172, "width", "30px");
                            builder.CloseElement();
                        }
                    }

                    builder.CloseElement();
                    builder.CloseElement();

                    builder.OpenElement(174, "tbody");
                    builder.AddAttribute(175, "class", "overflow-auto");

                    // ToList makes a snapshot, so IndexOf below works on the same (possibly
                    // filtered) sequence that is being rendered.
                    var data = Data?.ToList();
                    if (data == null)
                    {
                        builder.AddContent(176, Screen.Locate("Nacitani"));
                    }
                    else if (!data.Any())
                    {
                        if (Permissions != null && !Permissions.CanRead)
                        {
                            builder.OpenElement(177, "span");
                            builder.AddAttribute(178, "style", "color:red;");
                            builder.AddContent(179, Screen.Locate("PristupOdepren"));
                            builder.CloseElement();
                        }
                        else
                        {
                            builder.OpenElement(180, "span");
                            builder.AddContent(181, Screen.Locate("ZadnaData"));
                            builder.CloseElement();
                        }
                    }
                    else
                    {
                        foreach (var item in data)
                        {
                            var myd = GetItemId(item);
                            var elid = DataTypeName + "_" + myd;

                            // Page markers are created by the Data getter with a random ElementId.
                            // Here each marker gets the real row id, so OnScroll can test whether
                            // that row is on screen. This happens before the window check, so
                            // placeholder rows count too.
                            var mppage = Pages.Where(e => e.ItemId == myd).FirstOrDefault();
                            if (mppage != null)
                            {
                                mppage.ElementId = elid;
                            }

                            var itemnr = data.IndexOf(item) + 1;

                            // itemnr is 1-based. With FirstToRender 1 the window is rows 1 to 81,
                            // since LastToRender is FirstToRender + 80. Rows outside it become
                            // faint placeholders whose height comes from GetRowHeight, which keeps
                            // the scroll height close to the real one.
                            if ((itemnr < FirstToRender || itemnr > LastToRender))
                            {
                                builder.OpenElement(182, "tr");
                                builder.AddAttribute(183, "id", elid);
                                builder.AddAttribute(184, "style", "opacity:10%;height:" + GetRowHeight(myd) + "px;");
                                builder.AddContent(185, "-");
                                builder.CloseElement();
                            }
                            else
                            {
                                var selected = IsSelected(item);
                                var p = "pin";
                                if (ShowMultiSelect & selected)
                                {
                                    p = "task";
                                }
                                MyGridRowRender? rd = null;
                                if (m_DataRender.ContainsKey(myd))
                                {
                                    rd = m_DataRender[myd];
                                }

                                // Background priority: the focused row is blue, then a
                                // multi-selected row is green, and only then does a row-render
                                // background apply.
                                var BackColor = "white";
                                if (myd == SelectedItemId)
                                {
                                    BackColor = "#b2d2fc";
                                    SelId = elid;
                                }
                                else
                                {
                                    if (ShowMultiSelect & selected)
                                    {
                                        BackColor = "#cffcb6";
                                    }
                                    else
                                    {
                                        if (rd != null)
                                        {
                                            if (rd.BackgroundColor != null) { BackColor = rd.BackgroundColor; }
                                        }
                                    }
                                }

                                // rownr counts the cells emitted so far in this row, including the
                                // multi-select cell, and keys each column's detail fragment by its
                                // position. dropnr counts trailing action cells for padding the
                                // detail row. allnr numbers dropdown entries from 1 in the order
                                // they are added.
                                var details = new Dictionary<int, RenderFragment<MyGridColumnDetail>>();
                                var rownr = 0;
                                var dropnr = 0;
                                var allnr = 0;
                                var nodetail = rd?.HideDetailButton ?? false;
                                var weight = "normal";
                                var textcolor = "black";
                                if (rd != null)
                                {
                                    if (rd.IsBold) { weight = "bold"; }
                                    if (rd.Color != null) { textcolor = rd.Color; }
                                }

                                builder.OpenElement(186, "tr");
                                builder.AddAttribute(187, "id", elid);
                                // Clicking anywhere in the row focuses it with a render. Icon
                                // clicks inside the row also bubble here, since no propagation is
                                // stopped.
                                builder.AddAttribute(188, "onclick", EventCallback.Factory.Create<MouseEventArgs>(this, async () =>
                                {
                                    await ChangeSelected(item, true);
                                }));
                                // The 29px row height matches the default in GetRowHeight and the
                                // value SetRowHeight skips when caching measured heights.
                                builder.AddAttribute(189, "style", "background-color:" + BackColor + "; font-weight:" + weight + "; height:29px;color:" + textcolor);

                                if (ShowMultiSelect)
                                {
                                    rownr++;
                                    allnr++;

                                    // Dropdown entries are collected only for the focused row.
                                    // SelId was set to this row's id a few lines above when it is
                                    // the focused item.
                                    if (SelId == elid)
                                    {
                                        DropDowns.Add(new()
                                        {
                                            Type = MyGridDropdownItem.ItemType.Multiselect,
                                            SerialNr = allnr,
                                            ItemCaption = "Vybrat"
                                        });
                                    }

                                    builder.OpenElement(190, "td");
                                    builder.OpenElement(191, "span");
                                    builder.AddAttribute(192, "class", "oi oi-" + p);
                                    builder.AddAttribute(193, "aria-hidden", "true");
                                    builder.AddAttribute(194, "onmouseover", "this.style.cursor = 'pointer'; this.style.fontWeight = 'bold';");
                                    builder.AddAttribute(195, "onmouseout", "this.style.fontWeight = 'normal';");
                                    builder.AddAttribute(196, "data-toggle", "tooltip");
                                    builder.AddAttribute(197, "data-placement", "top");
                                    builder.AddAttribute(198, "title", Screen.Locate("Vybrat"));
                                    builder.AddAttribute(199, "onclick", EventCallback.Factory.Create<MouseEventArgs>(this, () =>
                                    {
                                        MultiSelectItem(item);
                                    }));
                                    builder.CloseElement();
                                    builder.CloseElement();
                                }

                                foreach (var c in GridItems)
                                {
                                    if (c.Definition.ColumnIsVisible)
                                    {
                                        rownr++;
                                        // A detail fragment is keyed by the column's position in
                                        // the row. That position later becomes the detail's
                                        // ColumnNr and drives the colspan arithmetic.
                                        if (c.Definition.Detail != null)
                                        {
                                            details.Add(rownr, c.Definition.Detail);
                                        }

                                        var nobutton = false;
                                        if (rd != null)
                                        {
                                            // A row override can hide the button of a named
                                            // property for this row only; the cell is still
                                            // emitted, so columns stay aligned.
                                            nobutton = rd.IsButtonHidden(c.Definition.PropertyName);
                                        }

                                        var alignstring = c.Definition.TextAlignString;
                                        if ((c.Property != null) && c.Property.PropertyType.FullName.ToLower().Contains("decimal"))
                                        {
                                            alignstring = "right";
                                        }
                                        builder.OpenElement(200, "td");
                                        builder.AddAttribute(201, "style", "padding-left:7px;" + c.Definition.NoWrapString + " text-align:" + alignstring);
                                        // Custom columns hand the whole cell to Content. Other
                                        // columns render only when the property exists and its
                                        // value is not null; otherwise the cell stays empty.
                                        if (c.Definition?.ControlType == Control.custom)
                                        {
                                            if (c.Definition.Content != null)
                                            {
                                                builder.AddContent(202, c.Definition.Content(item));
                                            }
                                        }
                                        else if (c.Property != null && c.Property.GetValue(item) != null)
                                        {
                                            builder.OpenElement(203, "div");
                                            builder.AddAttribute(204, "class", "d-flex flex-row");
                                            builder.AddAttribute(205, "style", c.Definition.NoWrapWidth);
                                            // The colored mark square is drawn only in the first
                                            // defined column, and only when a row override
                                            // supplies MarkColor.
                                            if (c.ItemNr == 1 && rd != null && rd.MarkColor != null)
                                            {
                                                if (rd.MarkSize == null)
                                                {
                                                    // The default size is written back into the row
                                                    // override, which lives in m_DataRender until the
                                                    // next Data read rebuilds it.
                                                    rd.MarkSize = "13px";
                                                }

                                                builder.OpenElement(206, "div");
                                                builder.AddAttribute(207, "class", "me-1");
                                                builder.AddAttribute(208, "style", "display:inline-block;width:" + rd.MarkSize + ";height:.80rem;border:1px solid #000; margin-top:3px; background:" + rd.MarkColor + ";");
                                                builder.CloseElement();
                                            }

                                            if (c.Definition.ControlType == Control.button)
                                            {
                                                if (!nobutton)
                                                {
                                                    builder.OpenElement(209, "span");
                                                    builder.AddAttribute(210, "class", "oi oi-" + c.Definition.ButtonImage);
                                                    builder.AddAttribute(211, "aria-hidden", "true");
                                                    builder.AddAttribute(212, "onmouseover", "this.style.cursor = 'pointer'; this.style.fontWeight = 'bold';");
                                                    builder.AddAttribute(213, "onmouseout", "this.style.fontWeight = 'normal';");
                                                    builder.AddAttribute(214, "data-toggle", "tooltip");
                                                    builder.AddAttribute(215, "data-placement", "top");
                                                    builder.AddAttribute(216, "title", Screen.Locate(c.Definition.Caption));
                                                    builder.AddAttribute(217, "onclick", EventCallback.Factory.Create<MouseEventArgs>(this, async () =>
                                                    {
                                                        await ButtonClick(c, item);
                                                    }));
                                                    builder.CloseElement();

                                                    // allnr grows only for a button that is actually
                                                    // shown, so the dropdown serial numbers stay
                                                    // contiguous from 1, which OnArrow's wrap-around
                                                    // depends on.
                                                    allnr++;
                                                    if (SelId == elid)
                                                    {
                                                        DropDowns.Add(new()
                                                        {
                                                            Type = MyGridDropdownItem.ItemType.Button,
                                                            Item = c,
                                                            SerialNr = allnr
                                                        });
                                                    }
                                                }
                                            }
                                            else
                                            {
                                                // For columns that are not links these three strings
                                                // stay empty, so the cell gets no hover behavior or
                                                // link color.
                                                var mos = "";
                                                var movf = "";
                                                var mouf = "";

                                                if (c.Definition.ControlType == Control.link)
                                                {
                                                    mos = "this.style.cursor = 'pointer'; this.style.textDecoration = 'underline';";
                                                    movf = "this.style.textDecoration = 'unset';";
                                                    mouf = $"color:{Screen.Token.CurrentUser.UIColor};";
                                                    allnr++;
                                                    if (SelId == elid)
                                                    {
                                                        DropDowns.Add(new()
                                                        {
                                                            Type = MyGridDropdownItem.ItemType.Link,
                                                            Item = c,
                                                            SerialNr = allnr
                                                        });
                                                    }
                                                }

                                                builder.OpenElement(218, "div");
                                                builder.AddAttribute(219, "class", "flex-fill");
                                                builder.AddAttribute(220, "style", mouf);
                                                builder.AddAttribute(221, "onmouseover", mos);
                                                builder.AddAttribute(222, "onmouseout", movf);
                                                // Every non-custom value cell calls OnLinkClick on
                                                // click, but that method acts only for link columns.
                                                builder.AddAttribute(223, "onclick", (Func<Task>)(async () =>
                                                {
                                                    await OnLinkClick(item, c);
                                                }));
                                                // The type test is a substring match on the full
                                                // type name, so DateTimeOffset also lands here and
                                                // is shown as local time. Both pass through the
                                                // format string that GetFormatString returns for the
                                                // column's DateFormat.
                                                if (c.Property.PropertyType.FullName.Contains("DateTime"))
                                                {
                                                    var f = Models.MyDataFormating.GetFormatString(c.Definition.DateFormat);
                                                    var val = c.Property.GetValue(item);
                                                    if (val != null)
                                                    {
                                                        if (val is DateTimeOffset)
                                                        {
                                                            builder.OpenElement(224, "span");
                                                            builder.AddAttribute(225, "style", "font-weight:" + c.Definition.BoldString);
                                                            builder.AddContent(226, string.Format(f, ((DateTimeOffset)val).LocalDateTime));
                                                            builder.CloseElement();
                                                        }
                                                        if (val is DateTime)
                                                        {
                                                            builder.OpenElement(227, "span");
                                                            builder.AddAttribute(228, "style", "font-weight:" + c.Definition.BoldString);
                                                            builder.AddContent(229, string.Format(f, (DateTime)val));
                                                            builder.CloseElement();
                                                        }
                                                    }
                                                }
                                                else if (c.Property.PropertyType.FullName.ToLower().Contains("decimal"))
                                                {
                                                    builder.OpenElement(230, "span");
                                                    builder.AddAttribute(231, "class", "text-nowrap");
                                                    builder.AddAttribute(232, "style", "font-weight:" + c.Definition.BoldString + ";");
                                                    builder.AddContent(233, BlazorFunctions.ShowDecimal(Convert.ToDecimal(c.Property.GetValue(item)), c.Definition.Decimals));
                                                    builder.CloseElement();
                                                }
                                                else if (c.Property.PropertyType.FullName.ToLower().Contains("bool"))
                                                {
                                                    if ((bool)c.Property.GetValue(item))
                                                    {
                                                        if (GlobalFunctions.IsNullString(c.Definition.BoolTrue))
                                                        {
                                                            builder.AddMarkupContent(234, "<span style=\"font-weight:bold\">X</span>");
                                                        }
                                                        else
                                                        {
                                                            builder.OpenElement(235, "span");
                                                            builder.AddAttribute(236, "style", "font-weight:bold");
                                                            builder.AddContent(237, Screen.Locate(c.Definition.BoolTrue));
                                                            builder.CloseElement();
                                                        }
                                                    }
                                                }
                                                else
                                                {
                                                    // All other types fall back to ToString of the
                                                    // property value.
                                                    builder.OpenElement(238, "span");
                                                    builder.AddAttribute(239, "style", "text-overflow:ellipsis;font-weight:" + c.Definition.BoldString + ";");
                                                    builder.AddContent(240, c.Property.GetValue(item).ToString());
                                                    builder.CloseElement();
                                                }
                                                builder.CloseElement();
                                            }
                                            builder.CloseElement();
                                        }
                                        builder.CloseElement();
                                    }
                                }

                                // dropnr is counted even when the detail button is hidden for this
                                // row, and an empty cell is emitted instead, so the columns stay
                                // aligned.
                                if (ShowDetail && TypeOfDetail == DetailType.button)
                                {
                                    dropnr++;

                                    if (nodetail)
                                    {
                                        builder.AddMarkupContent(241, "<td style=\"width:30px;\"></td>");
                                    }
                                    else
                                    {
                                        var mycaret = "caret-bottom";
                                        // The caret points up while this row's detail is expanded,
                                        // that is, while its id is in DetailShown.
                                        if (IsDetailShown(myd))
                                        {
                                            mycaret = "caret-top";
                                        }

                                        builder.OpenElement(242, "td");
                                        builder.OpenElement(243, "span");
                                        builder.AddAttribute(244, "class", "oi oi-" + mycaret);
                                        builder.AddAttribute(245, "aria-hidden", "true");
                                        builder.AddAttribute(246, "onmouseover", "this.style.cursor = 'pointer'; this.style.fontWeight = 'bold';");
                                        builder.AddAttribute(247, "onmouseout", "this.style.fontWeight = 'normal';");
                                        builder.AddAttribute(248, "data-toggle", "tooltip");
                                        builder.AddAttribute(249, "data-placement", "top");
                                        builder.AddAttribute(250, "title", "Detail");
                                        builder.AddAttribute(251, "onclick", EventCallback.Factory.Create<MouseEventArgs>(this, () =>
                                        {
                                            ShowDetailExe(myd);
                                        }));
                                        builder.CloseElement();
                                        builder.CloseElement();
                                    }
                                }
                                // CanShowLog is set by the Data setter from the first loaded item,
                                // so the log cell appears either in every row or in none.
                                if (CanShowLog)
                                {
                                    dropnr++;
                                    allnr++;

                                    if (SelId == elid)
                                    {
                                        DropDowns.Add(new()
                                        {
                                            Type = MyGridDropdownItem.ItemType.Log,
                                            SerialNr = allnr
                                        });
                                    }

                                    builder.OpenElement(252, "td");
                                    builder.OpenElement(253, "span");
                                    builder.AddAttribute(254, "class", "oi oi-clock");
                                    builder.AddAttribute(255, "aria-hidden", "true");
                                    builder.AddAttribute(256, "onmouseover", "this.style.cursor = 'pointer'; this.style.fontWeight = 'bold';");
                                    builder.AddAttribute(257, "onmouseout", "this.style.fontWeight = 'normal';");
                                    builder.AddAttribute(258, "data-toggle", "tooltip");
                                    builder.AddAttribute(259, "data-placement", "top");
                                    builder.AddAttribute(260, "title", "Log");
                                    builder.AddAttribute(261, "onclick", EventCallback.Factory.Create<MouseEventArgs>(this, async () =>
                                    {
                                        await ShowLogScreen(item);
                                    }));
                                    builder.CloseElement();
                                    builder.CloseElement();
                                }
                                // The delete cell needs both ShowRemove and CanDelete; the header
                                // checks only ShowRemove.
                                if (ShowRemove && CanDelete)
                                {
                                    dropnr++;
                                    allnr++;

                                    if (SelId == elid)
                                    {
                                        DropDowns.Add(new()
                                        {
                                            Type = MyGridDropdownItem.ItemType.Delete,
                                            SerialNr = allnr,
                                            ItemCaption = "Odstranit"
                                        });
                                    }

                                    builder.OpenElement(262, "td");
                                    builder.OpenElement(263, "span");
                                    builder.AddAttribute(264, "class", "oi oi-trash");
                                    builder.AddAttribute(265, "aria-hidden", "true");
                                    builder.AddAttribute(266, "onmouseover", "this.style.cursor = 'pointer'; this.style.fontWeight = 'bold';");
                                    builder.AddAttribute(267, "onmouseout", "this.style.fontWeight = 'normal';");
                                    builder.AddAttribute(268, "data-toggle", "tooltip");
                                    builder.AddAttribute(269, "data-placement", "top");
                                    builder.AddAttribute(270, "title", Screen.Locate("OdstranitPolozku"));
                                    builder.AddAttribute(271, "onclick", EventCallback.Factory.Create<MouseEventArgs>(this, async () =>
                                    {
                                        await DeleteSelected(item);
                                    }));
                                    builder.CloseElement();
                                    builder.CloseElement();
                                }
                                builder.CloseElement();

                                // The action dropdown is rendered right after the focused row's
                                // tr. The show class is added only while ShowDropdown is true, and
                                // DDTop shifts it up by the grid's scroll offset.
                                if (SelId == elid)
                                {
                                    builder.OpenElement(272, "div");
                                    builder.AddAttribute(273, "class", "dropdown-menu " + (ShowDropdown ? "show" : ""));
                                    builder.AddAttribute(274, "aria-labelledby", "DD-" + elid);
                                    builder.AddAttribute(275, "onmouseover", "this.style.cursor = 'pointer';");
                                    builder.AddAttribute(276, "style", DropDownPositionString + ";" + DDTop);
                                    foreach (var it in DropDowns)
                                    {
                                        var m = "";
                                        string id = "";
                                        // The entry matching MarkedItem is highlighted and gets
                                        // SelectedElementId as its id; with no marked entry, the
                                        // null-conditional leaves every entry unmarked.
                                        if (it.SerialNr == MarkedItem?.SerialNr)
                                        {
                                            id = SelectedElementId;
                                            m = "active";
                                        }
                                        builder.OpenElement(277, "div");
                                        builder.AddAttribute(278, "id", id);
                                        builder.AddAttribute(279, "class", "dropdown-item " + m);
                                        builder.AddAttribute(280, "style", "padding-left:1rem;");
                                        builder.AddAttribute(281, "onclick", EventCallback.Factory.Create<MouseEventArgs>(this, async () =>
                                        {
                                            await ItemOnEnter(it);
                                        }));
                                        builder.AddContent(282, Screen.Locate(it.Caption));
                                        builder.CloseElement();
                                    }
                                    builder.CloseElement();
                                }

                                // Detail rows appear for every row when TypeOfDetail is shown, or
                                // for rows toggled open in button mode.
                                if (ShowDetail)
                                {
                                    var rd1 = new List<MyGridColumnDetail>();
                                    if (TypeOfDetail == DetailType.shown || IsDetailShown(myd))
                                    {
                                        builder.OpenElement(283, "tr");
                                        // This hidden row invokes every detail fragment once with
                                        // a fresh MyGridColumnDetail. Whatever the fragment sets
                                        // on that object during rendering, such as IsVisible, is
                                        // then available for the checks just below.
                                        builder.AddAttribute(284, "style", "display:none;");
                                        foreach (var det in details)
                                        {
                                            var mydd = MyGridColumnDetail.Create(item, det.Key);

                                            builder.OpenElement(285, "td");
                                            builder.AddContent(286, det.Value(mydd));
                                            builder.CloseElement();
                                            // In shown mode, only details that report IsVisible
                                            // take part in the visible detail row; in button mode
                                            // every detail is kept.
                                            if (TypeOfDetail == DetailType.shown)
                                            {
                                                if (mydd.IsVisible)
                                                {
                                                    rd1.Add(mydd);
                                                }
                                            }
                                            else
                                            {
                                                rd1.Add(mydd);
                                            }
                                        }
                                        builder.CloseElement();
                                    }
                                    if (rd1.Any())
                                    {
                                        var colnr = 0;
                                        // billnr is the highest column position among the kept
                                        // details; its cell is widened to reach the last data
                                        // column.
                                        var billnr = rd1.OrderByDescending(e => e.ColumnNr).Select(e => e.ColumnNr).First();
                                        builder.OpenElement(287, "tr");
                                        builder.AddAttribute(288, "style", "background-color:#f7f7f7;font-size:.85rem;");
                                        if (ShowMultiSelect)
                                        {
                                            colnr++;
                                            builder.AddMarkupContent(289, "<td></td>");
                                        }

                                        // Each detail cell spans from the previous detail's column
                                        // to its own. Example: multi-select on and four visible
                                        // columns give rownr 5. Details at positions 3 and 4 get
                                        // colspans 3-1=2 and 4-3=1, and the last is widened by
                                        // 5-4=1 to 2, so 1+2+2 = 5 cells are covered.
                                        foreach (var det in rd1)
                                        {
                                            /* Count col span */
                                            var cnr = det.ColumnNr - colnr;
                                            colnr = det.ColumnNr;
                                            if (det.ColumnNr == billnr)
                                            {
                                                cnr += rownr - billnr;
                                            }

                                            builder.OpenElement(290, "td");
                                            builder.AddAttribute(291, "colspan", cnr);
                                            builder.AddAttribute(292, "style", det.ColumnStyleString);
                                            builder.AddContent(293, details[det.ColumnNr](det));
                                            builder.CloseElement();
                                        }
                                        // One empty cell is added for each trailing action cell
                                        // counted in dropnr, so the detail row spans the full
                                        // table width.
                                        while (dropnr > 0)
                                        {
                                            dropnr--;
                                            builder.AddMarkupContent(294, "<td></td>");
                                        }
                                        builder.CloseElement();
                                    }
                                }
                            }
                        }
                    }
                    builder.CloseElement();
                    builder.CloseElement();
                }

                // The Load more button is disabled from ClickLoadMore until the next Data
                // assignment. tabindex -1 keeps it out of keyboard focus. OnScroll also presses it
                // when it scrolls into view.
                if (ShowLoadMore)
                {
                    builder.OpenElement(295, "button");
                    builder.AddAttribute(296, "id", LoadMoreId);
                    builder.AddAttribute(297, "tabindex", "-1");
                    builder.AddAttribute(298, "type", "button");
                    builder.AddAttribute(299, "disabled", ShowLoadMoreDisabled);
                    builder.AddAttribute(300, "class", "btn btn-light mx-3 mt-2");
                    builder.AddAttribute(301, "style", "font-size:.80rem");
                    builder.AddAttribute(302, "onclick", EventCallback.Factory.Create<MouseEventArgs>(this, () =>
                    {
                        ClickLoadMore();
                    }));
                    builder.AddContent(303, Screen.Locate("NacistDalsi"));
                    builder.CloseElement();
                }
            }
            else
            {
                // While GridItems is null the loader is shown. The Columns fragment is still
                // rendered after this branch, so the column definitions exist during the wait.
                builder.OpenElement(304, "div");
                builder.AddAttribute(305, "class", "ms-2 mt-2");
                builder.OpenElement(306, "h6");
                builder.AddContent(307, Screen.Locate("Nacitani"));
                builder.CloseElement();
                builder.AddMarkupContent(308, "<img src=\"_content/BraviVan/content/msls-loader-light.gif\" title=\"loader\">");
                builder.CloseElement();
            }
            // default content
            builder.AddContent(309, Columns);
        }

        /// <summary>
        /// While true, ShouldRender refuses renders, including those Blazor would start after event
        /// callbacks or parameter updates. The first render is not subject to ShouldRender.
        /// </summary>
        private bool StopRender = true;

        private string TopElement { get; set; } = Guid.NewGuid().ToString();
        /// <summary>
        /// Starts as a random id but is reset to an empty string whenever list, tile or table rows
        /// are rendered.
        /// </summary>
        private string SelId { get; set; } = Guid.NewGuid().ToString();

        protected override bool ShouldRender()
        {
            return !StopRender;
        }

        /// <summary>
        /// StateHasChanged asks ShouldRender when it is called and only queues the render, so the
        /// gate can be closed again right away. SetRowHeight then starts without being awaited and
        /// measures the rows through JavaScript.
        /// </summary>
        public void Render()
        {
            StopRender = false;
            this.StateHasChanged();
            StopRender = true;
            SetRowHeight();
        }

        /// <summary>
        /// Width of Grid tile column (1-12, 0 = auto) / Default: 4
        /// </summary>
        [Parameter]
        public int TileColumnWidth { get; set; } = 4;

        /// <summary>
        /// If true detail dropdown is not active / Default: true
        /// </summary>
        [Parameter]
        public bool DropdownDisabled { get; set; } = true;
        /// <summary>
        /// Removing button is not shown if false / Default: true
        /// </summary>
        [Parameter]
        public bool ShowRemove { get; set; } = true;
        /// <summary>
        /// Height of grid in table mode, can be "None" "Auto" or number definition, for example 100px
        /// </summary>
        [Parameter]
        public string Height { get; set; } = "None";

        /// <summary>
        /// Null when the grid is not inside a dialog. It then affects CanDelete, the height
        /// computation in SetHeight and the key routing checks.
        /// </summary>
        [CascadingParameter(Name = "MyDialogId")]
        public string? MyDialogId { get; set; }

        [Parameter]
        public bool IsEnabled { get; set; } = true;

        /// <summary>
        /// Columns definition
        /// </summary>
        private readonly List<MyColumn> ColumnsDefinition = new();

        /// <summary>
        /// Ids of rows whose detail was expanded with the caret. Being keyed by id, the set
        /// survives reloads and re-sorting.
        /// </summary>
        private List<string> DetailShown { get; set; } = new();

        /// <summary>
        /// Required: OnInitializedAsync throws if no delegate is attached. LoadDataExe invokes it
        /// with this grid as argument.
        /// </summary>
        [Parameter]
        public EventCallback<MyGrid> LoadData { get; set; }
        /// <summary>
        /// Grid id
        /// </summary>
        public string GridId { get; private set; } = Guid.NewGuid().ToString();

        /// <summary>
        /// Rebuilt from OnRowRender results each time the Data getter runs, keyed by item id.
        /// </summary>
        private Dictionary<string, MyGridRowRender> m_DataRender = new();

        /// <summary>
        /// Value of CascadingParametr Screen
        /// </summary>
        [CascadingParameter(Name = "Screen")]
        public MyScreenData Screen { get; set; }

        /// <summary>
        /// Content represented by columns definition
        /// </summary>
        [Parameter]
        public RenderFragment? Columns { get; set; }

        /// <summary>
        /// The id given to the highlighted dropdown entry.
        /// </summary>
        private string SelectedElementId { get; set; } = Guid.NewGuid().ToString();
        /// <summary>
        /// Type of grid
        /// </summary>
        [Parameter]
        public GridType TypeOfGrid { get; set; } = GridType.table;

        [Parameter]
        public DetailType TypeOfDetail { get; set; } = DetailType.button;

        /// <summary>
        /// Maps TileColumnWidth to a Bootstrap class: 0 gives "col", 4 gives "col-4", negative
        /// values become "col-1" and values over 12 become "col-12".
        /// </summary>
        private string TileColumnWidthString
        {
            get
            {
                var w = TileColumnWidth;
                if (w == 0) { return "col"; }
                if (w < 1) { w = 1; }
                if (w > 12) { w = 12; }

                return "col-" + w;
            }
        }

        [Parameter]
        public bool KeysDisabled { get; set; } = false;


        /// <summary>
        /// 1-based index of the first fully rendered table row; OnScroll moves it and the Data
        /// setter resets it to 1 when it runs past the new row count.
        /// </summary>
        private int FirstToRender { get; set; } = 1;
        private int LastToRender
        {
            get
            {
                return FirstToRender + RenderDataCount;
            }
        }
        /// <summary>
        /// Also sets the page marker spacing: the Data getter drops a marker on every 80/8 = 10th
        /// item.
        /// </summary>
        private const int RenderDataCount = 80;

        [Parameter]
        public EventCallback<object> SelectedItemChange { get; set; }
        [Parameter]
        public EventCallback<object> ItemDeleted { get; set; }
        [Parameter]
        public EventCallback<GridBrowseChangedData> SelectedItemBrowseChange { get; set; }
        [Parameter]
        public EventCallback<object> OnItemTap { get; set; }
        [Parameter]
        public EventCallback<object[]> MultiSelectedItemChange { get; set; }

        /// <summary>
        /// The Data getter calls this for every item on every read without awaiting it, so a
        /// handler's changes count only if made before its first await.
        /// </summary>
        [Parameter]
        public EventCallback<MyGridRowRender> OnRowRender { get; set; }
        [Parameter]
        public string? Caption { get; set; }
        [Parameter]
        public bool ShowMultiSelect { get; set; }
        [Parameter]
        public bool ShowDetail { get; set; }

        [Parameter]
        public bool ShowSearch { get; set; }

        [Parameter]
        public bool OpenSearch { get; set; }
        /// <summary>
        /// AddItemsObjects ignores ApiDataBase items whose GrID differs from this value, so several
        /// grids can share one stream of pushed items.
        /// </summary>
        [Parameter]
        public string? GrID { get; set; }

        #region things
        /// <summary>
        /// Holds the last seen ShowMultiSelect value; a change forces Render, because the
        /// ShouldRender gate otherwise swallows parameter-driven renders.
        /// </summary>
        private bool _ShowMultiSelect;
        protected override void OnParametersSet()
        {
            if (_ShowMultiSelect != ShowMultiSelect)
            {
                _ShowMultiSelect = ShowMultiSelect;
                Render();
            }

        }

        /// <summary>
        /// Always an empty style, so the marker div gets no margin.
        /// </summary>
        static private string ListTopMargin
        {
            get
            {
                return "";
            }
        }
        #endregion

        /// <summary>
        /// If true log will be displayed
        /// </summary>
        [Parameter]
        public bool ShowLog { get; set; }

        [Parameter]
        public bool ShowUnselect { get; set; }

        private string IsEnabledString
        {
            get
            {
                if (IsEnabled)
                {
                    return "";
                }
                else
                {
                    return "pointer-events:none; opacity: 0.6;";
                }
            }
        }


        /// <summary>
        /// Returns two different formats for two uses: in table mode a complete CSS declaration for
        /// the table style, in list or tile mode a bare color that goes into a card's
        /// border-top-color.
        /// </summary>
        private string IsSelectedForKeysString
        {
            get
            {
                if (TypeOfGrid == GridType.table)
                {
                    if (IsSelectedForKeys)
                    {
                        return "border-color:lightskyblue;";
                    }
                    else
                    {
                        return "";
                    }
                }
                else
                {
                    if (IsSelectedForKeys)
                    {
                        return "lightskyblue";
                    }
                    return "lightgray";
                }
            }
        }

        private string IsSelectedForKeyHeader
        {
            get
            {
                if (IsSelectedForKeys)
                {
                    return "border-left-color: lightskyblue;border-left-width: 5px;";
                }
                else
                {
                    return "";
                }
            }

        }


        /// <summary>
        /// Set to true by the Data setter when the first loaded item is an ILogItem that is not
        /// dependent; the shown code never sets it back to false.
        /// </summary>
        public bool CanShowLog { get; private set; }
        private bool ShowLoadMore { get; set; }
        private bool ShowLoadMoreDisabled { get; set; }
        private bool OrderByWarning { get; set; }
        /// <summary>
        /// Public and set from outside; it only switches the keyboard-focus border styles.
        /// </summary>
        public bool IsSelectedForKeys { get; set; }


        private readonly string SearchInputId = Guid.NewGuid().ToString();

        /// <summary>
        /// Starts at "0px", so the scroll container has no height until SetHeight runs after the
        /// first render and triggers a new one.
        /// </summary>
        private string OriginalHeight = "0px";

        /// <summary>
        /// Outside a dialog deleting is allowed; inside one, the dialog's CanDelete decides.
        /// </summary>
        private bool CanDelete
        {
            get
            {
                return (MyDialogId==null || Screen.GetDialog(MyDialogId).CanDelete);
            }
        }

        #region Definition
        /// <summary>
        /// DataTypeName and DataType are set by FillItems; until then GetItemId rejects every item
        /// and SetPermissions rejects settings naming an entity.
        /// </summary>
        public string? DataTypeName { get; set; }
        public Type? DataType { get; set; }
        /// <summary>
        /// Set to true by FillItems if any property of the data type carries the ToExport
        /// attribute; export buttons and ExportTap require it.
        /// </summary>
        public bool Exportable;
        #endregion

        /// <summary>
        /// With a zero WaitingTimeout, LoadData runs at once. Otherwise the grid subscribes to
        /// OnParamsAdded, unsubscribing first so it is never subscribed twice, and waits the full
        /// timeout; if parameters arrive, the handler loads and the count drops to zero. A timeout
        /// still non-zero after the wait is raised as an error and shown by Screen.ShowError.
        /// </summary>
        private async Task LoadDataExe()
        {
            try
            {
                var wt = Params.WaitingTimeout;
                if (wt == 0)
                {
                    await LoadData.InvokeAsync(this);
                }
                else
                {
                    Params.OnParamsAdded -= Params_OnParamsAdded;
                    Params.OnParamsAdded += Params_OnParamsAdded;
                }

                await Task.Delay(wt);
                Params.OnParamsAdded -= Params_OnParamsAdded;

                if (Params.WaitingTimeout != 0)
                {
                    throw new MyException("Parameters timed out");
                }
            }
            catch (Exception e)
            {
                Screen.ShowError(e);
            }
        }

        /// <summary>
        /// Runs on each OnParamsAdded while subscribed, but loads only once the parameters report a
        /// zero WaitingTimeout, then detaches itself so the load happens once.
        /// </summary>
        private async void Params_OnParamsAdded(object? sender, EventArgs e)
        {
            if (Params.WaitingTimeout == 0)
            {
                Params.OnParamsAdded -= Params_OnParamsAdded;
                await LoadData.InvokeAsync(this);
            }
        }

        #region Methods
        private int VisibleColumnsCount
        {
            get
            {
                return ColumnsDefinition.Where(e => e.ColumnIsVisible).Count();
            }
        }



        /// <summary>
        /// Toggles an id in DetailShown and re-renders; a null or empty id is ignored.
        /// </summary>
        private void ShowDetailExe(string? ItemId)
        {
            if (GlobalFunctions.IsNullString(ItemId)) { return; }

            if (DetailShown.Contains(ItemId))
            {
                DetailShown.Remove(ItemId);
            }
            else
            {
                DetailShown.Add(ItemId);
            }
            Render();
        }


        private bool IsDetailShown(string? ItemId)
        {
            if (DetailShown.Contains(ItemId))
            {
                return true;
            }
            else
            {
                return false;
            }
        }


        public string? LastChangedParam { get; set; }
        /// <summary>
        /// Server will be called if no data
        /// </summary>
        public async Task GetData<T>() where T : ApiDataBase
        {
            OrderByWarning = false;
            if (GridItems == null)
            {
                FillItems<T>();
                Screen.AddGrid(this);
                await SelectedItemChange.InvokeAsync();
                await SelectedItemBrowseChange.InvokeAsync();
                Render();
            }
            if (!Params.HasFilter && !Params.IsCompleted)
            {
                Params.IsCompleted = true;
            }

            if (Params.IsCompleted)
            {
                var ldata = (await Screen.ApiDataSource.GetDataAsync<T>(Params)).ToList();
                // Rows whose Id contains "*OrderBy*" are markers, not data: they are removed and
                // only raise the sort warning shown above the table.
                var tord = ldata.Where(e => e.Id.Contains("*OrderBy*")).ToList();
                if (tord.Count > 0)
                {
                    OrderByWarning = true;
                    foreach (var item in tord)
                    {
                        ldata.Remove(item);
                    }
                }

                var dt = new List<object>();
                foreach (var item in ldata)
                {
                    dt.Add(item);
                }
                // If the focused item is missing from the new rows, the selection is cleared
                // without a render, since the Data assignment below renders anyway.
                if (SelectedItemId != null && !dt.Where(s => Convert.ToString(s.GetType().GetProperty("Id").GetValue(s)) == SelectedItemId).Any())
                {
                    await ChangeSelected(null, false);
                }

                ShowLoadMore = false;
                if (dt.Count > 0)
                {
                    // With paging on, more rows than ItemsCount means more data exists: with
                    // ItemsCount 50 and 51 rows returned, 50 are kept and Load more is shown.
                    if (Params.Take > 0 && Params.ItemsCount < dt.Count)
                    {
                        ShowLoadMore = true;
                        dt = new List<object>(dt.Take(Params.ItemsCount));
                    }
                }

                // A new list always differs by reference from m_Data, so the setter's inequality
                // check passes and the grid re-renders.
                Data = new List<object>(dt);
            }

            Params.DataLoaded = true;
        }

        /// <summary>
        /// Rerturn item form collection
        /// </summary>
        public object? GetItem(string itemId)
        {
            // A linear search that compares each item's Id, read by reflection and turned into a
            // string, with itemId. SelectedItem is computed through it, so a cleared cache makes
            // SelectedItem null while SelectedItemId is kept.
            if (m_Data == null) { return null; }
            return m_Data.Where(f => f.GetType().GetProperty("Id").GetValue(f).ToString() == itemId).FirstOrDefault();
        }

        /// <summary>
        /// Add or replace items added to collection
        /// </summary>
        public void AddItems<T>(List<T> items)
        {
            // Boxes the typed list into objects for AddItemsObjects.
            var l = new List<object>();
            foreach (var item in items)
            {
                l.Add(item);
            }

            AddItemsObjects(l);
        }
        /// <summary>
        /// Add or replace items added to collection
        /// </summary>
        public void AddItemsObjects(List<object> items)
        {
            // Each item whose id is not yet cached is added at the front; an already cached item
            // is updated in place through SyncEntity. The first accepted item becomes the
            // selection. Example: cache [A, B] and items [C, B2] give [C, A, B] with B updated and
            // C selected. Items from another grid's GrID are skipped.
            if (items == null || items.Count == 0)
            {
                return;
            }

            var nm = new List<object>();

            string? mark = null;
            object? markobj = null;
            var added = false;

            foreach (object item in items)
            {
                if (item is ApiDataBase mb && mb.GrID != GrID)
                {
                    continue;
                }
                var itid = GetItemId(item);
                var ditem= GetItem(itid);
                if(ditem == null)
                {
                    nm.Add(item);
                }
                else
                {
                    MyScreenData.SyncEntity(item, ditem);
                }
                if (mark == null)
                {
                    mark = itid;
                    markobj = item;
                }
                added = true;
            }


            if (added)
            {
                SelectedItem = markobj;
                nm.AddRange(m_Data);
                Data = nm;
            }
        }
        /// <summary>
        /// Remove items from collection
        /// </summary>
        public void RemoveItems(List<string> items)
        {
            foreach (var item in items)
            {
                var m = m_Data.Where(s => Convert.ToString(s.GetType().GetProperty("Id").GetValue(s)) == item).FirstOrDefault();
                if (m != null)
                {
                    Screen.RemoveSelected(m);
                    m_Data.Remove(m);
                    if (item == SelectedItemId)
                    {
                        SelectedItem = null;
                    }
                }
            }
            Render();
        }

        /// <summary>
        /// Get item id, uses method MyScreenData.GetItemId(item)
        /// </summary>
        private string GetItemId(object item)
        {
            if (item == null)
            {
                throw new Exception("Invalid is missing");
            }
            if (item.GetType().Name != DataTypeName)
            {
                throw new Exception("Invalid item type");
            }
            return MyScreenData.GetItemId(item);
        }


        /// <summary>
        /// This item will be selected af data filling
        /// </summary>
        private bool SetSelectFirst { get; set; }


        /// <summary>
        /// Preferred id for SelectFirst; it is consumed and cleared by SetFirstItem.
        /// </summary>
        private string? FirstItemId;
        /// <summary>
        /// With no data yet, the selection is deferred until the Data setter sees SetSelectFirst;
        /// otherwise it happens now with a render.
        /// </summary>
        public void SelectFirst(string? id = null)
        {
            FirstItemId = id;
            if (m_Data==null)
            {
                SetSelectFirst = true;
                return;
            }
            renderAfterSelect = true;
            SetFirstItem();
        }

        /// <summary>
        /// Tries the preferred id first, casting items to ApiDataBase, and falls back to the first
        /// cached item only if nothing is selected afterwards. An existing selection therefore
        /// survives when no id is given.
        /// </summary>
        private void SetFirstItem()
        {
            if (!GlobalFunctions.IsNullString(FirstItemId))
            {
                SelectedItem = m_Data.Where(s => ((ApiDataBase)s).Id == FirstItemId).FirstOrDefault();
            }
            if (SelectedItem == null)
            {
                SelectedItem = m_Data.FirstOrDefault();
            }
            FirstItemId = null;
        }


        /// <summary>
        /// Counts the whole cache, not the ShowOnlySelected view; zero before any data arrives.
        /// </summary>
        public int DataCount()
        {
            return m_Data?.Count ?? 0;
        }


        /// <summary>
        /// Casts every cached item to T, so items of another type cause an InvalidCastException.
        /// </summary>
        public IEnumerable<T> GetAll<T>()
        {
            return m_Data.Select(e => (T)e).ToList();
        }

        #endregion

        /// <summary>
        /// Provede akci na tlačítku
        /// </summary>
        /// <param name="grit">Řádek gridu</param>
        /// <param name="item">Entita</param>
        /// <exception cref="ArgumentNullException"></exception>
        private async Task ButtonClick(MyGridItem grit, object item)
        {
            if (grit == null)
            {
                throw new ArgumentNullException(nameof(grit));
            }

            try
            {
                if (stop) { return; }
                stop = true;
                await ChangeSelected(item, true);
                await grit.Definition.OnClick.InvokeAsync(item);
                stop = false;
            }
            catch (Exception)
            {
                stop = false;
                throw;
            }

        }

        private bool stop;

        /// <summary>
        /// Show log screen for item
        /// </summary>
        /// <param name="item"></param>
        private async Task ShowLogScreen(object item)
        {
            if(item != null)
            {
                SelectedItem = item;
                await Screen.ShowLogScreen(item);
            }
        }
        /// <summary>
        /// Parmeters of request to server
        /// </summary> 
        [Parameter]
        public ParamsHelper? Params { get; set; }
        /// <summary>
        /// Data in grid - set by server request
        /// </summary>
        private IEnumerable<object>? Data
        {
            // Each read sorts m_Data by the first column with an order, replacing the cache with
            // the sorted list, and rebuilds m_DataRender and Pages while calling OnRowRender for
            // every item. Rendering reads it, so this work is repeated on every render.
            get
            {
                if(m_Data != null && m_Data.Any())
                {

                    // SortDataBy leaves at most one column with an order. Values are read by
                    // reflection through PropertyName and compared with the default comparer.
                    var ob = ColumnsDefinition.Where(e=> e.Order != OrderType.none).FirstOrDefault();
                    if(ob != null)
                    {
                        if(ob.Order == OrderType.desc)
                        {
                            m_Data = m_Data.OrderByDescending(s => s.GetType().GetProperty(ob.PropertyName).GetValue(s)).ToList();
                        }
                        else
                        {
                            m_Data = m_Data.OrderBy(s => s.GetType().GetProperty(ob.PropertyName).GetValue(s)).ToList();
                        }
                    }

                    StopRender = true;

                    // Inicializace zobrazeni
                    m_DataRender = new();
                    Pages = new();
                    var c = 0;
                    foreach (object item in m_Data)
                    {
                        c++;
                        // Drops a page marker on every 10th item. With 35 items, markers sit at
                        // indices 9, 19 and 29, and their SerialNr feeds OnScroll's window
                        // arithmetic.
                        if (c == RenderDataCount/8)
                        {
                            // stranky pro nacitani
                            Pages.Add(new()
                            {
                                ElementId = Guid.NewGuid().ToString(),
                                ItemId = GetItemId(item),
                                IsOn = false,
                                SerialNr = m_Data.IndexOf(item)
                            });
                            c = 0;
                        }
                        var rowrender = new MyGridRowRender(item);
                        OnRowRender.InvokeAsync(rowrender);

                        if (rowrender.RowRenderSet)
                        {
                            // Keyed by item id, so ids must be unique within the data, because
                            // Dictionary.Add throws on a repeated key.
                            m_DataRender.Add(GetItemId(item), rowrender);
                        }
                    }

                    // The filter uses the Screen selection and returns a new list; m_Data keeps
                    // every item, so DataCount and the select-all actions still see all rows.
                    if (ShowOnlySelected)
                    {
                        var ni = new List<object>();
                        foreach (object item in m_Data)
                        {
                            if (Screen.IsSelected(item))
                            {
                                ni.Add(item);
                            }
                        }
                        return ni;
                    }
                }

                return m_Data;
            }
            set
            {
                // Any assignment re-enables Load more, but real work happens only for a different
                // list reference: markers are reset, the value is copied, CanShowLog may be set
                // from the first item, a deferred SelectFirst runs, and the grid renders.
                ShowLoadMoreDisabled = false;
                if (m_Data != value)
                {
                    Pages = new();
                    if (value != null)
                    {
                        m_Data = value.ToList();
                        if (ShowLog)
                        {
                            var fi = m_Data.FirstOrDefault();
                            if (fi != null)
                            {
                                var attr = fi as ILogItem;
                                if (attr != null && !attr.IsDependent)
                                {
                                    CanShowLog = true;
                                }
                            }
                        }
                    }
                    else
                    {
                        m_Data = null;
                    }

                    if (SetSelectFirst)
                    {
                        SetFirstItem();
                        SetSelectFirst = false;
                    }

                    //  Reset pozice stránky, pokud nar default nactena
                    if (FirstToRender > 1)
                    {
                        if(m_Data != null)
                        {
                            if (FirstToRender > m_Data.Count) { FirstToRender = 1; }
                        }
                        else
                        {
                            FirstToRender = 1;
                        }
                    }
                    Render();
                }
            }
        }

        /// <summary>
        /// Local data cache
        /// </summary>
        private List<object>? m_Data;

        private List<MyGridPage>? Pages { get; set; } = new();

        #region Pomocne metody
        /// <summary>
        /// Records the data type, points Params.Path at the lower-cased type name and sets
        /// Exportable when any property has ToExport. It then turns the column widths into
        /// percentages of all visible non-button columns and stores one MyGridItem per column with
        /// its reflected property.
        /// </summary>
        private void FillItems<T>()
        {
            // Data type
            DataType = typeof(T);
            DataTypeName = DataType.Name;
            Params.Path = DataType.Name.ToLower();

            var properties = DataType.GetProperties();

            foreach (var item in properties)
            {
                if (item.GetCustomAttributes(typeof(ToExport), true).Length > 0)
                {
                    Exportable=true;
                }   
            }
            // Výpočet šířky sloupců
            decimal wsum = Convert.ToDecimal(ColumnsDefinition.Where(x => x.ControlType != Control.button && x.ColumnIsVisible).Sum(x => x.Width)) / 100;


            // Uložení definice sloupců do paměťové tabulky gridItemi
            var ngi = new List<MyGridItem>();
            int itnr = 1;
            foreach (var cd in ColumnsDefinition)
            {
                var mg = new MyGridItem
                {
                    Definition = cd,
                    ProcWidth = Convert.ToInt32(Convert.ToDecimal(cd.Width) / wsum),
                    ItemNr = itnr,
                    Property = properties.Where(e => e.Name == cd.PropertyName).FirstOrDefault()
                };

                ngi.Add(mg);
                itnr++;
            }
            GridItems = ngi;
            // The grid subscribes to parameter changes only here, on the first GetData call;
            // Dispose removes the handler.
            Params.OnParamsChange += OnParamsChange;
        }
        #endregion


        /// <summary>
        /// Null until FillItems runs; RenderGridContent shows only the loader while it is null.
        /// </summary>
        public IEnumerable<MyGridItem>? GridItems { get; set; }

        private DotNetObjectReference<MyGrid>? resizeRef;

        #region Render data defition


        /// <summary>
        /// The keydown handler is removed before it is added, so it is never attached twice. After
        /// the checks, ColumnsDefinition is polled every 50 ms, up to 100 times (about 5 seconds),
        /// and loading starts once the count is non-zero and unchanged between two polls. Counts 0,
        /// 3, 3 load on the third check. If the count never settles, nothing is loaded and no error
        /// is raised.
        /// </summary>
        protected override async Task OnInitializedAsync()
        {
            Screen.OnKeydown-= Screen_OnKeydown;
            Screen.OnKeydown += Screen_OnKeydown;
            try
            {
                if (!LoadData.HasDelegate)
                {
                    throw new Exception("Load data has not delegate");
                }
                if (Params == null)
                {
                    throw new Exception("Grid prarams are missing");
                }
                if(OpenSearch) { searchIsShown= true; }

                // Waiting to column defitinion, max 5 sec
                var ic = 0;
                var itemsc = 0;
                do
                {
                    if(itemsc == ColumnsDefinition.Count && itemsc>0)
                    {
                        await LoadDataExe();
                        break;
                    }
                    else
                    {
                        itemsc = ColumnsDefinition.Count; 
                    }
                    await Task.Delay(50);
                    ic++;
                } while (ic < 100);


                // Registers this component with the JavaScript resize handler, which calls
                // BrowserWindowResized.
                resizeRef = DotNetObjectReference.Create(this);
                await Screen.Jsh.JSRuntime.InvokeAsync<object>("windowResizeHandler.addEvent", resizeRef);

            }
            catch (Exception e)
            {
                Screen.ShowError(e);
            }
            await base.OnInitializedAsync();
        }


        /// <summary>
        /// Detaches the event handlers, removes the grid from Screen, drops the caches and releases
        /// the JavaScript object reference, so the grid no longer reacts to keys, parameter changes
        /// or resizes.
        /// </summary>
        public void Dispose()
        {
            if (Params != null)
            {
                Params.OnParamsChange -= OnParamsChange;
            }
            if (Screen != null)
            {

                Screen?.RemoveGrid(this);
                Screen.OnKeydown-= Screen_OnKeydown;
            }

            this.Pages = null;
            m_Data = null;
            this.RowHeight = null;
            resizeRef?.Dispose();
            resizeRef = null;

            GC.SuppressFinalize(this);
        }


        /// <summary>
        /// A page change keeps the loaded rows so further pages extend the list; any other change
        /// clears Data first, which shows the loading state. When keyboard browsing ran off the
        /// last row, SelectedIndex is set; with SelectedIndex 49 and 100 rows after loading, 50
        /// &lt; 99 holds and row 50 is focused. The progress bar is hidden in that case.
        /// </summary>
        private async void OnParamsChange(object? sender, ParamsChangedEventArgs args)
        {
            Params.DataLoaded = false;
            ShowLoadMore = false;
            LastChangedParam = args.ParamName;
            if (!args.PageChanged)
            {
                Data = null;
            }
            await LoadDataExe();

            if (SelectedIndex.HasValue)
            {
                if (SelectedIndex.Value+1<m_Data.Count-1)
                {
                    var nit = m_Data[SelectedIndex.Value + 1];
                    SelectedIndex = null;
                    if (nit != null)
                    {
                        await ChangeSelected(nit, true);
                    }
                }
                Screen.HideProgressbar();
            }
        }

        /// <summary>
        /// Set by ChangeSelectedItem when ArrowDown passes the last loaded row and more rows are
        /// requested.
        /// </summary>
        private int? SelectedIndex;
        #endregion

        #region Change Selected

        /// <summary>
        /// A one-shot request: the SelectedItem setter renders once when it changes the selection
        /// and then clears the flag.
        /// </summary>
        bool renderAfterSelect;
        /// <summary>
        /// Tells SelectedItemBrowseChange whether the change came from ArrowUp; it is cleared after
        /// every assignment.
        /// </summary>
        bool isUpBrowse;


        /// <summary>
        /// Get selected item
        /// </summary>
        private string? SelectedItemId
        {
            get;
            set;
        }
        public object? SelectedItem
        {
            get
            {
                return GetItem(SelectedItemId);
            }
            // Nothing happens when the id does not change. A new value is identified by its Id
            // property read by reflection; values without one are ignored. Both change events fire
            // without being awaited, and a render follows only if renderAfterSelect was requested.
            private set
            {

                if (value == null)
                {
                    if (SelectedItemId != null)
                    {
                        SelectedItemId = null;
                        SelectedItemChange.InvokeAsync();
                        SelectedItemBrowseChange.InvokeAsync();
                        if (renderAfterSelect)
                        {
                            Render();
                        }

                        renderAfterSelect = false;
                    }
                }
                else
                {
                    var prop = value.GetType().GetProperties().Where(e => e.Name == "Id").FirstOrDefault();
                    if (prop != null)
                    {
                        string? Id = Convert.ToString(prop.GetValue(value));
                        if (SelectedItemId != Id)
                        {
                            SelectedItemId = Id;
                            SelectedItemChange.InvokeAsync(value);
                            SelectedItemBrowseChange.InvokeAsync(new GridBrowseChangedData() { Item = value, UpChange = isUpBrowse });
                            if (renderAfterSelect)
                            {
                                Render();
                            }

                            renderAfterSelect = false;
                        }
                    }
                }

                isUpBrowse = false;
            }
        }

        /// <summary>
        /// Clears the focus and re-renders.
        /// </summary>
        public async Task UnSelect()
        {
            await ChangeSelected(null, true);
        }

        /// <summary>
        /// Closes the dropdown first. In list or tile mode with multi-select, a click toggles
        /// membership: an already selected item is removed and the focus cleared, an unselected one
        /// is added and focused. The 1 ms delay lets the queued render assign SelId before the
        /// focused element is scrolled into view.
        /// </summary>
        private async Task ChangeSelected(object? val, bool render)
        {
            if (ShowDropdown)
            {
                ShowDropdown = false;
            }
            if (MarkedItem != null)
            {
                MarkedItem = null;
            }

            if ((TypeOfGrid == GridType.list || TypeOfGrid == GridType.tile) && ShowMultiSelect && Screen != null && val != null)
            {
                if (Screen.IsSelected(val))
                {
                    Screen.RemoveSelected(val);
                    // When nothing is focused the setter would not render, so Render is called
                    // here to show the removed mark.
                    if (SelectedItem == null)
                    {
                        Render();
                    }
                    else
                    {
                        renderAfterSelect = true;
                        SelectedItem = null;
                    }
                }
                else
                {
                    renderAfterSelect = render;
                    SelectedItem = val;
                    Screen.AddSelected(val);
                }
            }
            else
            {
                renderAfterSelect = render;
                SelectedItem = val;
            }
            await Task.Delay(1);
            if (SelId != null)
            {
                await Screen.Jsh.ScrollElementToView(SelId);
            }
        }
        #endregion

        #region Akce na tlačítku

        [Parameter]
        public EventCallback<object> OnDeleteButtonClick { get; set; }

        /// <summary>
        /// Odstranění zaznamu
        /// </summary>
        /// <param name="val">Entita s jejim podkladem</param>
        private async Task DeleteSelected(object? val)
        {
            try
            {
                if (val == null)
                {
                    throw new Exception("Value is missing");
                }

                if (val.GetType().GetProperties().Where(e => e.Name == "Summary").FirstOrDefault() == null)
                {
                    throw new Exception("Summary property is missing");
                }

                await Screen.DeleteEntity(val, true);
                await ItemDeleted.InvokeAsync(val);
            }
            catch (Exception e)
            {
                Screen.ShowError(e);
            }

        }

        /// <summary>
        /// Deletes only cached items whose ids are in the Screen selection for this type. The
        /// confirmation title includes their count, and nothing happens unless the answer is yes.
        /// </summary>
        private async Task DeleteAll()
        {
            try
            {
                var dtids = Screen.GetSelectedIds(DataTypeName).ToList();
                var dt = m_Data.Where(e => dtids.Contains(e.GetType().GetProperty("Id").GetValue(e).ToString())).ToList();

                if (!dt.Any())
                {
                    throw new MyException("Select item to delete");
                }

                if (await Screen.ShowMessageBoxWithResult(Screen.Locate("OdstranitVybrane")+": "+dt.Count, Screen.Locate("OpravduOdstranitVybrane"), MyMessagebox.MessageBoxButtons.yesno) == MyMessagebox.MessageBoxResults.yes)
                {
                    await Screen.DeleteEntities(dt);
                }
            }
            catch(Exception e)
            {
                Screen.ShowError(e);
            }

        }
        #endregion

        #region Multiselect

        /// <summary>
        /// Show Multiselect drops
        /// </summary>
        private bool HasMultiSelected()
        {
            return Screen.HasSelected(DataTypeName!);
        }

        /// <summary>
        /// Adds the item to the Screen selection and raises MultiSelectedItemChange with the item
        /// and true.
        /// </summary>
        private void SelectItem(object item)
        {
            Screen.AddSelected(item);
            MultiSelectedItemChange.InvokeAsync(new object[] { item, true });
        }

        private bool IsSelected(object item)
        {
            return Screen.IsSelected(item);
        }

        /// <summary>
        /// Removes the item from the Screen selection and raises MultiSelectedItemChange with the
        /// item and false.
        /// </summary>
        public void RemoveSelectedItem(object item)
        {
            Screen.RemoveSelected(item, true);
            MultiSelectedItemChange.InvokeAsync(new object[] { item, false });
        }
        #endregion

        #region Show selected only
        /// <summary>
        /// Toggled by the header icon; the Data getter filters rows while it is true.
        /// </summary>
        private bool ShowOnlySelected { get; set; }
        public void SetShowOnlySelected()
        {
            if (ShowOnlySelected)
            {
                ShowOnlySelected = false;
            }
            else
            {
                ShowOnlySelected = true;
            }

            Render();
        }

        #endregion

        #region Multiselect all
        /// <summary>
        /// Works on all cached rows, not only the filtered view, and flips MultiSelectAllStatus.
        /// Each row raises its own change event.
        /// </summary>
        bool MultiSelectAllStatus;
        public void MultiSelectAll()
        {
            if (MultiSelectAllStatus)
            {
                foreach (object it in m_Data)
                {
                    RemoveSelectedItem(it);
                }

                MultiSelectAllStatus = false;
                Render();
            }
            else
            {
                foreach (object it in m_Data)
                {
                    SelectItem(it);
                }

                MultiSelectAllStatus = true;
                Render();
            }
        }
        #endregion

        /// <summary>
        /// Toggles one item's membership and re-renders so the pin/task icon updates.
        /// </summary>
        public void MultiSelectItem(object item)
        {
            if (IsSelected(item))
            {
                RemoveSelectedItem(item);
            }
            else
            {
                SelectItem(item);
            }
            Render();
        }

        #region Search
        bool searchIsShown;

        /// <summary>
        /// A proxy for Params.ComboSummary; assigning a different value stores it and reloads, and
        /// null parameters read as no search text.
        /// </summary>
        private string? ComboSearch
        {
            get
            {
                return Params?.ComboSummary;
            }
            set
            {
                if (Params?.ComboSummary != value)
                {
                    Params.ComboSummary = value;
                    Params.LoadData();
                }
            }
        }

        /// <summary>
        /// Hiding the box clears the search, which reloads if text was present. Showing it requests
        /// focus on the input, and the MyInputBox is also given Focus true.
        /// </summary>
        private async void SearchTap()
        {
            if (searchIsShown)
            {
                searchIsShown = false;
                ComboSearch = null;
            }
            else
            {
                searchIsShown = true;
                await Screen.Jsh.FocusElement(SearchInputId);
            }
            Render();
        }
        #endregion

        #region AkceNaKliku
        /// <summary>
        /// Only link columns react; other value cells call this on click too and are ignored.
        /// </summary>
        private async Task OnLinkClick(object item, MyGridItem c)
        {
            if (c == null)
            {
                throw new ArgumentNullException(nameof(c));
            }

            if (c.Definition.ControlType == Control.link)
            {
                await ChangeSelected(item, true);
                await c.Definition.OnClick.InvokeAsync(item);
            }
        }

        /// <summary>
        /// Export runs only with a non-null Permissions that allows it, loaded data and at least
        /// one ToExport property; Screen.Export receives the current Params, so it works with the
        /// grid's current parameters. Errors are shown, not thrown.
        /// </summary>
        public async Task ExportTap()
        {
            try
            {
                if (Permissions?.CanExport??false)
                {
                    if (m_Data?.Any() == true && Exportable)
                    {
                        await Screen.Export(Params, DataTypeName!);
                    }
                }
            }
            catch (Exception e)
            {
                Screen.ShowError(e);
            }
        }
        #endregion

        #region Change selecet by keys
        /// <summary>
        /// Browses by position in the sorted cache. ArrowUp at the first row does nothing.
        /// ArrowDown at the last row, when more rows exist, shows the progress bar, remembers the
        /// index and requests the next page; OnParamsChange then focuses the following row.
        /// </summary>
        public async Task ChangeSelectedItem(bool up)
        {
            isUpBrowse= up;
            var indexofitem = 0;

            if (SelectedItem != null)
            {
                indexofitem = m_Data.IndexOf(SelectedItem);
            }

            if (up)
            {
                if (indexofitem == 0) { return; }
                var ns = m_Data[indexofitem-1];
                await ChangeSelected(ns, true);
            }
            else
            {
                if (indexofitem >= m_Data.Count - 1)
                {
                    if (ShowLoadMore)
                    {
                        Screen.ShowProgressbar("Nacitani");
                        SelectedIndex = indexofitem;
                        ClickLoadMore();
                    }

                }
                else
                {
                    var ns= m_Data[indexofitem + 1];
                    await ChangeSelected(ns, true);
                }
            }
        }


        /// <summary>
        /// Increments the page number on Params and disables the button until the Data setter
        /// re-enables it on the next assignment.
        /// </summary>
        private void ClickLoadMore()
        {
            Params.Page = Params.Page + 1;
            ShowLoadMoreDisabled = true;
            Render();
        }
        #endregion

        #region Order By
        /// <summary>
        /// Sort data by column
        /// </summary>
        private void SortDataBy(MyGridItem?m)
        {
            OrderByWarning=false;
            if(m!=null && m.Definition.PropertyName == null) { return; }

            var o = OrderType.none;

            foreach (var item in ColumnsDefinition)
            {
                if(item.PropertyName != m?.Definition.PropertyName || item.PropertyName == null)
                {
                    item.Order= OrderType.none;
                    continue;
                }

                if(item.Order == OrderType.asc)
                {
                    item.Order = OrderType.desc;
                }
                else
                {
                    item.Order = OrderType.asc;
                }

                o = item.Order;
            }

            if (ShowLoadMore)
            {
                Params.AddValue("-OrderByColumnName-", m?.Definition.PropertyName);
                Params.AddValue("-OrderByColumnDesc-", o == OrderType.desc);
                Params.LoadData();
            }
            else
            {
                Params.AddValue("-OrderByColumnName-", null);
                Render();
            }
        }
        #endregion

        #region Scroll
        private string? LoadMoreId { get; set; } = Guid.NewGuid().ToString();

        /// <summary>
        /// Measured heights of rows that differ from the default 29px, keyed by item id, so
        /// placeholders can keep the real height of rows rendered earlier.
        /// </summary>
        private Dictionary<string, int>? RowHeight { get; set; } = new();
        /// <summary>
        /// Measures only the rows inside the render window, walking a copy of m_Data because each
        /// await lets the cache be replaced. Zero heights and the default 29px are not stored.
        /// </summary>
        private async void SetRowHeight()
        {
            if(TypeOfGrid == GridType.table)
            {
                if (m_Data != null)
                {
                    int ind = 1;
                    foreach (object item in new List<object>(m_Data))
                    {
                        if (ind >= FirstToRender && ind <= LastToRender)
                        {
                            var myd = GetItemId(item);
                            var elid = DataTypeName + "_" + myd;
                            var h = await Screen.Jsh.GetElementClientHeight(elid);
                            if (h > 0 && h != 29)
                            {
                                RowHeight ??= new();
                                if (RowHeight.ContainsKey(myd))
                                {
                                    RowHeight[myd] = h;
                                }
                                else
                                {
                                    RowHeight.Add(myd, h);
                                }
                            }
                        }
                        ind++;
                    }
                }
            }
        }

        /// <summary>
        /// Falls back to the 29px default row height when nothing was measured.
        /// </summary>
        private int GetRowHeight(string myd)
        {
            if(RowHeight != null && RowHeight.TryGetValue(myd, out int value))
            {
                return value;
            }
            return 29;
        }
        /// <summary>
        /// The last known visibility of the Load more button; loading starts only when it turns
        /// visible, not on every scroll event while it stays in view.
        /// </summary>
        private bool LoadMoreOn { get; set; }

        /// <summary>
        /// Each scroll event waits 200 ms, then checks Load more and the page markers. The window
        /// starts 40 rows before the average SerialNr of visible markers, set to 1 when that comes
        /// out below 30, and moves only by more than 25. Markers 99, 109 and 119 average 109,
        /// giving 69, so rows 69 to 149 are fully rendered.
        /// </summary>
        public async void OnScroll()
        {
            if (ShowDropdown)
            {
                HideDropDown();
            }

            await Task.Delay(200);

            // Nacitani dalsich dat
            var loadmoreon = await Screen.Jsh.IsElementInView(LoadMoreId);
            if (loadmoreon != LoadMoreOn)
            {
                LoadMoreOn = loadmoreon;
                if (loadmoreon)
                {
                    ClickLoadMore();
                }
            }

            foreach (var page in Pages)
            {
                var isview = await Screen.Jsh.IsElementInView(page.ElementId);
                if (isview != page.IsOn)
                {
                    page.IsOn = isview;
                }
            }

            var onpages = Pages.Where(e => e.IsOn).OrderBy(e => e.SerialNr).ToList();
            if (onpages.Any())
            {
                var av = Convert.ToInt32(onpages.Average(x => x.SerialNr))-40;
                if(av < 30)
                {
                    av = 1;
                }
                if (Math.Abs(FirstToRender - av) > 25)
                {
                    FirstToRender = av;
                    Render();
                }
            }
        }

        #endregion


        #region Permissions

        /// <summary>
        /// Null means no limits on reading messages, but export buttons stay disabled without it.
        /// </summary>
        public EntitySetting? Permissions { get; set; }

        /// <summary>
        /// The settings must name the same entity as DataTypeName. Since that stays null until
        /// FillItems, settings naming an entity are rejected before the first GetData.
        /// </summary>
        public void SetPermissions(EntitySetting settings)
        {
            if (settings == null)
            {
                throw new ArgumentNullException(nameof(settings));
            }


            if (settings.EntityName != this.DataTypeName)
            {
                throw new Exception($"Data type mishmatch: {settings.EntityName} - {this.DataTypeName}");
            }

            Permissions = settings;

            Render();
        }
        #endregion

        /// <summary>
        /// Runs after every render. SetHeight re-renders only when the computed height changes, so
        /// this does not loop.
        /// </summary>
        protected override async void OnAfterRender(bool firstRender)
        {
            await SetHeight();
        }

        /// <summary>
        /// With Height "None" the grid fills the space from the marker div down to the screen's or
        /// dialog's bottom element, minus a reserve: 10px on a screen, 65px in a dialog with
        /// buttons, 35px without, plus 20px for the count footer. Top 120 and bottom 800 on a
        /// screen with the footer give 800-120-30 = 650px. Other Height values are copied as given
        /// and used at the next render.
        /// </summary>
        public async Task SetHeight()
        {
            if (GridItems!=null)
            {
                if (this.Height == "None")
                {
                    var eltop = await Screen.Jsh.GetElementTop(TopElement);
                    var eltop1 = await Screen.Jsh.GetElementTop(Screen.BottomElement);
                    var reserve = 10;

                    if (this.MyDialogId != null && Screen.TryGetDialog(MyDialogId, out IMyDialog? d))
                    {
                        eltop1 = await Screen.Jsh.GetElementTop(d.Dialog?.BottomElement);
                        if (d.HasButtons)
                        {
                            reserve = 65;
                        }
                        else
                        {
                            reserve = 35;
                        }
                    }
                    if (TypeOfGrid == GridType.table && ShowDataCount)
                    {
                        reserve += 20;
                    }
                    var height = (int)(eltop1 - eltop) - reserve;
                    var oh = height.ToString() + "px";

                    if (oh != OriginalHeight)
                    {
                        OriginalHeight = oh;
                        await Task.Delay(10);
                        Render();
                    }
                }
                else
                {
                    OriginalHeight = this.Height;
                }
            }
        }

        #region Dropdowns
        [Parameter]
        public bool ShowDataCount { get; set; } 


        /// <summary>
        /// While true, arrow keys move through dropdown entries instead of rows; scrolling or a new
        /// selection hides the menu.
        /// </summary>
        public bool ShowDropdown { get; private set; }

        private static string DropDownPositionString
        {
            get
            {
                return "margin-left:0rem";
            }
        }

        /// <summary>
        /// Rebuilt on every table render from the focused row's actions; SerialNr values run from 1
        /// without gaps.
        /// </summary>
        private List<MyGridDropdownItem> DropDowns { get; set; } = new();

        /// <summary>
        /// A negative top margin computed by the Enter handler to place the menu next to the
        /// focused row.
        /// </summary>
        private string DDTop { get; set; } = "";

        public void HideDropDown()
        {
            ShowDropdown = false;
            MarkedItem = null;
            Render();
        }

        /// <summary>
        /// Closes and re-renders the menu before acting, then runs the entry's action on the
        /// current selection, the same action as the matching icon in the row.
        /// </summary>
        private async Task ItemOnEnter(MyGridDropdownItem? item)
        {
            if (item == null) { return; }
            ShowDropdown = false;
            MarkedItem = null;
            Render();


            switch (item.Type)
            {
                case MyGridDropdownItem.ItemType.Link:
                    await OnLinkClick(SelectedItem, item.Item);
                    break;
                case MyGridDropdownItem.ItemType.Button:
                    await ButtonClick(item.Item, SelectedItem);
                    break;
                case MyGridDropdownItem.ItemType.Multiselect:
                    MultiSelectItem(SelectedItem);
                    break;
                case MyGridDropdownItem.ItemType.Delete:
                    await DeleteSelected(SelectedItem);
                    break;
                case MyGridDropdownItem.ItemType.Log:
                    await ShowLogScreen(SelectedItem);
                    break;
                default:
                    break;
            }
        }

        /// <summary>
        /// The dropdown entry highlighted by the arrow keys; cleared whenever the selection changes
        /// or the menu closes.
        /// </summary>
        private MyGridDropdownItem? MarkedItem;

        /// <summary>
        /// "up" means a higher SerialNr, which the key handler passes for ArrowDown, and the
        /// movement wraps. With three entries, moving up from 3 goes to the first entry and moving
        /// down from 1 goes to the last. With no marked entry, up marks the first entry and down
        /// the last.
        /// </summary>
        public void OnArrow(bool up)
        {
            var o = DropDowns.OrderBy(a => a.SerialNr).ToList();
            if (MarkedItem != null)
            {
                if (up)
                {
                    if (MarkedItem.SerialNr+1 < o.Count +1)
                    {
                        MarkedItem = o.Where(e => e.SerialNr == MarkedItem.SerialNr + 1).FirstOrDefault();
                    }
                    else
                    {
                        MarkedItem = o[0];
                    }
                }
                else
                {
                    if (MarkedItem.SerialNr -1 > 0)
                    {
                        MarkedItem = o.Where(e => e.SerialNr == MarkedItem.SerialNr - 1).FirstOrDefault();
                    }
                    else
                    {
                        MarkedItem = o[o.Count-1];
                    }
                }
            }
            else
            {
                if (up)
                {
                    MarkedItem = o[0];
                }
                else
                {
                    MarkedItem = o[o.Count-1];
                }
            }
            Render();
        }

        #endregion

        #region Key handlers

        /// <summary>
        /// Every grid on the screen receives each key. Screen.CheckGridKeyDown and
        /// CheckDialogKeyDown decide whether this grid handles it. Arrow keys are ignored while the
        /// detail browser holds the cursor. With no focused row, either arrow focuses the first
        /// row.
        /// </summary>
        private async void Screen_OnKeydown(object? sender, KeyboardEventArgs e)
        {
            if (e.Key == "ArrowUp" || e.Key == "ArrowDown")
            {
                var oncur = false;
                var detbrowser = await Screen.GetDetailBrowser();
                if (detbrowser != null)
                {
                    oncur = detbrowser.IsSelected;
                }
                if (!oncur)
                {
                    if (SelectedItem != null)
                    {
                        if (await Screen.CheckGridKeyDown(MyDialogId, GridId, false))
                        {
                            if (Screen.CheckDialogKeyDown(MyDialogId))
                            {
                                if (ShowDropdown)
                                {
                                    if (e.Key == "ArrowUp")
                                    {
                                        OnArrow(false);
                                    }
                                    if (e.Key == "ArrowDown")
                                    {
                                        OnArrow(true);
                                    }
                                }
                                else
                                {
                                    if (e.Key == "ArrowUp")
                                    {
                                        await ChangeSelectedItem(true);
                                    }
                                    if (e.Key == "ArrowDown")
                                    {
                                        await ChangeSelectedItem(false);
                                    }
                                }
                            }
                        }
                    }
                    else
                    {
                        if (e.Key == "ArrowUp" || e.Key == "ArrowDown")
                        {
                            if (await Screen.CheckGridKeyDown(MyDialogId, GridId, true))
                            {
                                if (Screen.CheckDialogKeyDown(MyDialogId))
                                {
                                    SelectFirst();
                                }
                            }
                        }
                    }
                }
            }
            else if (e.Key == "Enter")
            {
                // In list or tile mode Enter taps the focused item. In table mode with
                // DropdownDisabled, the default, it runs the first action directly; otherwise the
                // first Enter opens the menu with its first entry marked and the next Enter runs
                // the marked entry.
                if (await Screen.CheckGridKeyDown(MyDialogId, GridId, false))
                {
                    if (SelectedItem != null)
                    {
                        if (Screen.CheckDialogKeyDown(MyDialogId))
                        {
                            if (TypeOfGrid == GridType.list || TypeOfGrid == GridType.tile)
                            {
                                await OnItemTap.InvokeAsync(SelectedItem);
                            }
                            else
                            {

                                if (DropDowns.Any())
                                {
                                    if (DropdownDisabled)
                                    {
                                        var fr = DropDowns.First();
                                        await ItemOnEnter(fr);
                                    }
                                    else
                                    {
                                        if (MarkedItem == null)
                                        {
                                            ShowDropdown = true;
                                            MarkedItem = DropDowns.First();
                                            if (!await Screen.Jsh.IsElementInView(SelId))
                                            {
                                                await Screen.Jsh.ScrollElementToView(SelId);
                                            }
                                            else
                                            {
                                                // The offset starts at the grid's scroll position
                                                // and grows by 42px per entry when the room below
                                                // the row is too small. With three entries (126px),
                                                // a row top of 620 and a bottom of 700, 80 < 126, so
                                                // the menu is lifted by another 126px.
                                                var sl = await Screen.Jsh.GetElementTop(SelId);
                                                var bt = await Screen.Jsh.GetElementTop(Screen.BottomElement);
                                                var mg = await Screen.Jsh.GetElementScrollTop(GridId);
                                                var dr = DropDowns.Count * 42;

                                                if (bt - sl < dr)
                                                {
                                                    // reserva pokud je malo prostoru dole
                                                    mg += dr;
                                                }

                                                DDTop = "margin-top:" + (-mg) + "px";
                                                Render();
                                            }

                                        }
                                        else
                                        {
                                            await ItemOnEnter(MarkedItem);
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
            else if (e.Key == "e")
            {
                // The "e" key exports when this grid has keyboard focus, with the same checks as
                // the export button.
                if (await Screen.CheckGridKeyDown(MyDialogId, GridId, false))
                {
                    if (Screen.CheckDialogKeyDown(MyDialogId))
                    {
                        await ExportTap();
                    }
                }
            }
            else
            {
                // Left and right arrows switch between the screen's grids only when the screen has
                // no tab controls; the open dropdown is hidden first.
                if (!Screen.HasTabControls && (e.Key == "ArrowLeft" || e.Key == "ArrowRight"))
                {
                    if (Screen.CheckDialogKeyDown(MyDialogId))
                    {
                        Screen.HideGridDropDown();
                        await Screen.ChangeSelectedGrid(e.Key == "ArrowRight");
                    }
                }
            }
        }
        #endregion

        /// <summary>
        /// Called from the JavaScript resize handler; the render that follows makes OnAfterRender
        /// recompute the height.
        /// </summary>
        [JSInvokable]
        public void BrowserWindowResized()
        {
            Render();
        }

        /// <summary>
        /// Decides how a column's cells render: bytype formats by property type, link adds a
        /// clickable styled value, custom hands the cell to Content, and button shows an icon that
        /// runs OnClick.
        /// </summary>
        public enum Control
        {
            bytype = 0,
            link = 1,
            custom = 2,
            button = 3,
        }

        /// <summary>
        /// button lets each row toggle its detail with a caret; shown displays visible details for
        /// every row.
        /// </summary>
        public enum DetailType
        {
            button = 0,
            shown = 1,
        }

        /// <summary>
        /// Chooses between the table layout, with sorting, virtualization and action columns, and
        /// the card layouts that render through the first column's Content.
        /// </summary>
        public enum GridType
        {
            table = 0,
            list = 2,
            tile = 3,
        }

        /// <summary>
        /// At most one column holds asc or desc at a time, as kept by SortDataBy.
        /// </summary>
        public enum OrderType
        {
            none = 0,
            asc = 1,
            desc = 2,
        }

        public enum TextAlignType
        {
            none = 0,
            right = 1,
            center = 2,
        }
    }
}
