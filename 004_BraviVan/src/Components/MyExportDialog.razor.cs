/*
 * Backs a small print/export dialog that lets the user choose a file type and a language before
 * confirming. The host opens it through MyScreenDialog, which calls OnShown with an options
 * object. OnShown seeds a fresh Params from those options, and the filter fields and the button
 * state read from Params. Confirming hands the chosen FileType and Language strings back through
 * Screen.CloseDialog. Any failure while the dialog is being shown is routed to Screen.ShowError.
 */
using PridaTra;
using BraviVan.Models;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Rendering;
using System.Linq;
using System;

namespace BraviVan.Components
{
    public class MyExportDialog : ComponentBase
    {
        [CascadingParameter(Name = "Screen")] public MyScreenData Screen { get; set; }

        private MyExportDialogOptions Options { get; set; }
        /// <summary>
        /// Both combos are built once per component instance; OnShown can only narrow FileTypeCombo
        /// further, while LanguageCombo keeps every enum value.
        /// </summary>
        public ParamsHelper FileTypeCombo = ParamsHelper.CreateComboEnumParams(GlobalFunctions.BlazorEnum.FileType);
        public ParamsHelper LanguageCombo = ParamsHelper.CreateComboEnumParams(GlobalFunctions.BlazorEnum.Language);
        public bool IsPDF
        {
            get
            {
                // DownloadPDF overrides the selection, so the property stays false whatever
                // FileType holds.
                if (Options?.DownloadPDF ?? false)
                {
                    return false;
                }

                string value = Params?.GetString("FileType");

                if (value == null) return false;

                // Convert.ToInt32 throws on a non-numeric string, so FileType must hold an integer
                // text. For example, "1" gives true and "2" gives false.
                int intVal = Convert.ToInt32(value);

                if (intVal == 1)
                {
                    return true;
                }

                return false;
            }
        }

        public ParamsHelper Params { get; set; }

        public bool Disabled
        {
            get
            {
                // Params is null until OnShown runs, so the confirm button starts disabled.
                // Afterwards a field only blocks confirmation when it is shown and still has no
                // value.
                if (Params == null) return true;
                if ((Options?.ShowFileType ?? false) && Params.GetString("FileType") == null) return true;
                if ((Options?.ShowLanguage ?? false) && Params.GetString("Language") == null) return true;
                return false;
            }
        }

        public void OnShown(object[] paramArray)
        {
            try
            {
                // The first array element must be a MyExportDialogOptions. A missing element or a
                // different type throws, and the catch reports it.
                Options = (MyExportDialogOptions)paramArray[0];

                // A new Params on every show keeps no selection from an earlier opening of the
                // dialog.
                Params = ParamsHelper.CreateQueryParams();
                Params.AddValue("Language", Options.Language);
                // With an empty AllowedFileTypes list FileType stays unset. When ShowFileType is
                // on, Disabled then keeps the button off until the user picks a type.
                if (Options.AllowedFileTypes.Any())
                {
                    Params.AddValue("FileType", Options.AllowedFileTypes[0]);
                    FileTypeCombo.SetAllowed(Options.AllowedFileTypes.ToList());
                }

                // Titles set here are keys: BuildRenderTree passes Options.Title through
                // Screen.Locate, and an export gets a different default key than a parameter
                // prompt.
                if (GlobalFunctions.IsNullString(Options.Title))
                {
                    if (Options.IsExport)
                    {
                        Options.Title = "TiskNeboExport";
                    }
                    else
                    {
                        Options.Title = "Parametry";
                    }
                }
            }
            catch (Exception ex)
            {
                Screen.ShowError(ex, false);
            }
        }

        private void PrintOrExport()
        {
            // Only the raw strings from Params are returned with the ok result, so the caller must
            // interpret FileType and Language itself.
            Screen.CloseDialog(this, MyScreenDialog.DiagResult.ok, Params.GetString("FileType"), Params.GetString("Language"));
        }

        protected override void BuildRenderTree(RenderTreeBuilder builder)
        {
            builder.OpenComponent<MyScreenDialog>(0);
            builder.AddComponentParameter(1, "DialogScreen", this);
            builder.AddComponentParameter(2, "OnShown", EventCallback.Factory.Create<object[]>(this, OnShown));
            builder.AddComponentParameter(3, "Width", MyDialog.WidthType.small);
            builder.AddComponentParameter(4, "Height", MyDialog.HeightType.small);
            // On the first render Options is still null, so Locate receives a null title until
            // OnShown has set Options and the dialog renders again.
            builder.AddComponentParameter(5, "DialogTitle", Screen.Locate(Options?.Title, false, false));
            builder.AddAttribute(6, "DialogContent", (RenderFragment<MyScreenData>)(screen => content =>
            {
                content.OpenElement(7, "div");
                content.AddAttribute(8, "style", "min-height:50px");
                if (Screen?.TaskParamsHeader != null)
                {
                    content.OpenElement(9, "div");
                    content.AddAttribute(10, "class", "row");
                    content.AddAttribute(11, "style", "margin-top:-0.87rem;");
                    content.AddContent(12, Screen.TaskParamsHeader);
                    content.CloseElement();
                }

                // The filter renders only for exports that show at least one of the two fields.
                // Otherwise the body holds at most the screen's task header.
                if (Options != null && Options.IsExport)
                {
                    if (Options.ShowFileType || Options.ShowLanguage)
                    {
                        content.OpenComponent<MyFilter>(13);
                        content.AddComponentParameter(14, "Params", Params);
                        content.AddComponentParameter(15, "NoLabel", false);
                        content.AddAttribute(16, "Items", (RenderFragment)(items =>
                        {
                            if (Options.ShowFileType)
                            {
                                items.OpenComponent<MyFilterItem>(17);
                                items.AddComponentParameter(18, "ParamName", "FileType");
                                items.AddComponentParameter(19, "ControlType", MyFilter.Control.combobox);
                                items.AddComponentParameter(20, "ComboParams", FileTypeCombo);
                                items.CloseComponent();
                            }

                            if (Options.ShowLanguage)
                            {
                                items.OpenComponent<MyFilterItem>(21);
                                items.AddComponentParameter(22, "ParamName", "Language");
                                items.AddComponentParameter(23, "ControlType", MyFilter.Control.combobox);
                                items.AddComponentParameter(24, "ComboParams", LanguageCombo);
                                items.CloseComponent();
                            }
                        }));
                        content.CloseComponent();
                    }
                }

                content.CloseElement();
            }));
            builder.AddAttribute(25, "DialogButtons", (RenderFragment<MyScreenData>)(context => buttons =>
            {
                buttons.OpenComponent<MyButton>(26);
                buttons.AddComponentParameter(27, "Title", "Potvrdit");
                buttons.AddComponentParameter(28, "Image", "check");
                buttons.AddComponentParameter(29, "OnClick", EventCallback.Factory.Create<string>(this, PrintOrExport));
                buttons.AddComponentParameter(30, "Focus", true);
                // Disabled is read during each render, so the button state follows Params only
                // when the component re-renders.
                buttons.AddComponentParameter(31, "IsDisabled", Disabled);
                buttons.CloseComponent();
            }));
            builder.CloseComponent();
        }
    }
}
