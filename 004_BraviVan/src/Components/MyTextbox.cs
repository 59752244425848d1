/*
 * Shows one property of an arbitrary object as read-only text, either bare or inside a captioned
 * label, as a plain span, a heading or a clickable link. The Value property finds the named
 * property on Entity by reflection and formats it through MyControl.ConvertValueToString, using
 * the screen's localization for the boolean-true text. BuildRenderTree reads Value each time it
 * needs the text, and HideString reads it too when HideWhenNull is set. Value also sets the
 * private Nowrap flag, which NowrapString later turns into a CSS class, so the two properties
 * share state through the order in which they are read.
 */
using PridaTra;
using BraviVan.Models;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Web;
using Microsoft.JSInterop;
using System;
using static BraviVan.Models.MyDataFormating;

namespace BraviVan.Components
{
    /// <summary>
    /// Renders its markup by hand in BuildRenderTree rather than from a template, so every element
    /// and its sequence number is written out explicitly below.
    /// </summary>
    public class MyTextbox: ComponentBase
    {
        /// <summary>
        /// Chooses the text style. H2, H5 and H6 wrap the text in the heading element with that
        /// level, and H0 uses a span at font-size .875rem. Any other value cast to this enum
        /// matches none of the branches in BuildRenderTree, so only the empty wrapper div is
        /// rendered.
        /// </summary>
        public enum HParam
        {
            H0 = 0, H2=2, H5=5, H6=6
        }
        /// <summary>
        /// When true, the text is rendered without the MyLabel wrapper, so Caption is ignored.
        /// </summary>
        [Parameter]
        public bool NoLabel { get; set; } = false;
        /// <summary>
        /// Text key passed to Screen.Locate, and the result is handed to the value converter; when
        /// it is null or empty per GlobalFunctions.IsNullString, the converter receives null
        /// instead.
        /// </summary>
        [Parameter]
        public string BoolTrue { get; set; } 
        /// <summary>
        /// When True, appear/hide control depend on Value != null
        /// </summary>
        [Parameter]
        public bool HideWhenNull { get; set; } = false;

        /// <summary>
        /// Written only as an out-argument of ConvertValueToString inside the Value getter, so it
        /// holds whatever the most recent read of Value decided. Before any read it is false.
        /// </summary>
        bool Nowrap = false;

        /// <summary>
        /// Defaults to H0, the small span or small link form.
        /// </summary>
        [Parameter]
        public HParam TextHParam { get; set; } = HParam.H0;

        [CascadingParameter(Name = "MyDialogId")]
        public string MyDialogId { get; set; } = null;

        /// <summary>
        /// Supplies localization (Locate) and error display (ShowError) to the Value getter. It
        /// must be cascaded by an ancestor under the name "Screen", because the getter calls it
        /// whenever BoolTrue is set or an exception occurs.
        /// </summary>
        [CascadingParameter(Name = "Screen")]
        public MyScreenData Screen { get; set; }
        [Parameter]
        public EventCallback<MouseEventArgs> OnClick { get; set; }

        /* Textbox is set to be a link */
        [Parameter]
        public bool IsLink { get; set; } = false;
        /* Keydown value -- in addtion to onclick or keydown by mouse */
        [Parameter]
        public bool KeyDownCondition { get; set; } = false;
        /* Keydown name in addtion to onclick or keydown by mouse */
        [Parameter]
        public string KeyName { get; set; }
        /* key help in addtion to onclick or keydown by mouse */
        [Parameter]
        public string KeyHelp { get; set; }

        /// <summary>
        /// The object whose property is shown. A null Entity makes Value an empty string, which
        /// HideWhenNull treats as a reason to hide.
        /// </summary>
        [Parameter]
        public object Entity { get; set; } = null;
        /// <summary>
        /// Forwarded unchanged to ConvertValueToString along with the raw property value.
        /// </summary>
        [Parameter]
        public MyDataFormating.DateTimeForm DateFormat { get; set; }
        /// <summary>
        /// Recomputed on every read: there is no caching, so each use in BuildRenderTree and in
        /// HideString repeats the reflection lookup and the conversion.
        /// </summary>
        public string Value
        {
            get
            {
                try
                {
                    // Empty-string returns here and for a null PropertyName let HideWhenNull hide
                    // the control while it has no data bound.
                    if (Entity == null)
                    {
                        return string.Empty;
                    }
                    if (PropertyName == null)
                    {
                        return string.Empty;
                    }
                    // GetProperty matches the name case-sensitively among public instance and
                    // static properties of the runtime type, so a property declared only on a
                    // derived type is still found.
                    System.Reflection.PropertyInfo Dp = (Entity.GetType().GetProperty(PropertyName));
                    // A name that does not resolve shows visible placeholder text instead of
                    // throwing. That text is non-empty, so HideWhenNull does not hide it.
                    if (Dp == null)
                    {
                        return "[no such property in object]";
                    }
                    // Stays null unless BoolTrue is set, and the localized text is then passed as
                    // the converter's text for true values.
                    string TrueValue = null;
                    if (!GlobalFunctions.IsNullString(BoolTrue)) TrueValue = Screen.Locate(BoolTrue, false, false);
                    // Besides the string, the converter reports through the out parameter whether
                    // the text should not wrap, which updates the shared Nowrap field.
                    return MyControl.ConvertValueToString(Dp.GetValue(Entity), DateFormat, TrueValue, out Nowrap);
                }
                catch (Exception Ex)
                {
                    // Any exception from reflection, the getter of the target property,
                    // localization or conversion is shown through the screen and turned into an
                    // empty string, so rendering continues.
                    Screen.ShowError(Ex, false);
                    return string.Empty;
                }
            }
        }

        /// <summary>
        /// Produces the inline style for the wrapper div. It returns "display:none;" only when
        /// HideWhenNull is true and Value is empty or null per IsNullString, otherwise an empty
        /// string that leaves the div visible.
        /// </summary>
        string HideString
        {
            get
            {
                if (HideWhenNull)
                {
                    if (GlobalFunctions.IsNullString(Value)) return "display:none;";
                    return string.Empty;
                }
                return string.Empty;
            }
        }

        /// <summary>
        /// Maps the shared Nowrap flag to a CSS class name. Since it does not read Value itself,
        /// its result depends on the last read of Value made before it.
        /// </summary>
        string NowrapString
        {
            get
            {
                if (Nowrap) return "text-nowrap";
                return string.Empty;
            }
        }

        /// <summary>
        /// Name of the property read from Entity. It also serves as the default caption.
        /// </summary>
        [Parameter]
        public string PropertyName { get; set; }

        [Parameter]
        public string Caption {
            get; 
            set; }

        /// <summary>
        /// Parameters are already assigned when this runs, so a caption the parent supplies wins.
        /// Otherwise the property name is copied once, and a later change to PropertyName does not
        /// change Caption.
        /// </summary>
        protected override void OnInitialized()
        {
            if (Caption == null) Caption = PropertyName;
        }
        /// <summary>
        /// Sequence numbers 0 to 96 are fixed per source position and unique across both branches,
        /// so the renderer's diffing can match elements between renders. New elements need numbers
        /// of their own rather than reused ones.
        /// </summary>
        protected override void BuildRenderTree(Microsoft.AspNetCore.Components.Rendering.RenderTreeBuilder __builder)
        {
            // The two top-level branches build the same inner markup. The labeled branch puts it
            // inside MyLabel's Content fragment and numbers it with its own sequence range.
            if (NoLabel)
            {
                // The wrapper div carries the right padding class and the hide style in both
                // branches.
                __builder.OpenElement(0,"div");
                __builder.AddAttribute(1,"class", $"pe-3");
                __builder.AddAttribute (2,"style", HideString);


                // The four heading checks are separate if statements, but the enum values are
                // distinct, so at most one of them emits content.
                if (TextHParam == HParam.H0)
                {
                    if (IsLink)
                    {
                        __builder.OpenComponent<BraviVan.Components.MyLink>(3);
                        __builder.AddComponentParameter(4,"FontSize", ".875rem");
                        __builder.AddComponentParameter(5,"Content", Value);
                        // Only the link forms forward OnClick and the three key parameters. The
                        // span and heading forms ignore them, so clicks there do nothing.
                        __builder.AddComponentParameter(6,"OnClick", Microsoft.AspNetCore.Components.EventCallback.Factory.Create<Microsoft.AspNetCore.Components.Web.MouseEventArgs>(this, OnClick));
                        __builder.AddComponentParameter(7,"KeyDownCondition", KeyDownCondition);
                        __builder.AddComponentParameter(8,"KeyName", KeyName);
                        __builder.AddComponentParameter(9,"KeyHelp", KeyHelp);
                        __builder.CloseComponent();
                    }
                    else
                    {
                        __builder.OpenElement(10,"span");
                        __builder.AddAttribute(11,"class", NowrapString);
                        __builder.AddAttribute (12,"style", "font-size:.875rem");
                        __builder.AddContent(13, Value);
                        __builder.CloseElement();
                    }
                }
                // In the heading forms the nowrap class goes on the heading element and the link
                // inside it gets no FontSize, so it takes the heading's size.
                if (TextHParam == HParam.H2)
                {
                    if (IsLink)
                    {
                        __builder.OpenElement(14,"h2");
                        __builder.AddAttribute(15,"class", NowrapString);

                        __builder.OpenComponent<BraviVan.Components.MyLink>(16);
                        __builder.AddComponentParameter(17,"Content", Value);
                        __builder.AddComponentParameter(18,"OnClick", Microsoft.AspNetCore.Components.EventCallback.Factory.Create<Microsoft.AspNetCore.Components.Web.MouseEventArgs>(this, OnClick));
                        __builder.AddComponentParameter(19,"KeyDownCondition", KeyDownCondition);
                        __builder.AddComponentParameter(20,"KeyName", KeyName);
                        __builder.AddComponentParameter(21,"KeyHelp", KeyHelp);
                        __builder.CloseComponent();

                        __builder.CloseElement();
                    }
                    else
                    {
                        __builder.OpenElement(22,"h2");
                        __builder.AddAttribute(23,"class", NowrapString);
                        __builder.AddContent(24, Value);
                        __builder.CloseElement();
                    }
                }
                if (TextHParam == HParam.H5)
                {
                    if (IsLink)
                    {
                        __builder.OpenElement(25,"h5");
                        __builder.AddAttribute(26,"class", NowrapString);

                        __builder.OpenComponent<BraviVan.Components.MyLink>(27);
                        __builder.AddComponentParameter(28,"Content", Value);
                        __builder.AddComponentParameter(29,"OnClick", Microsoft.AspNetCore.Components.EventCallback.Factory.Create<Microsoft.AspNetCore.Components.Web.MouseEventArgs>(this, OnClick));
                        __builder.AddComponentParameter(30,"KeyDownCondition", KeyDownCondition);
                        __builder.AddComponentParameter(31,"KeyName", KeyName);
                        __builder.AddComponentParameter(32,"KeyHelp", KeyHelp);
                        __builder.CloseComponent();

                        __builder.CloseElement();
                    }
                    else
                    {
                        __builder.OpenElement(33,"h5");
                        __builder.AddAttribute(34,"class", NowrapString);
                        __builder.AddContent(35, Value);
                        __builder.CloseElement();
                    }
                }
                if (TextHParam == HParam.H6)
                {
                    if (IsLink)
                    {
                        __builder.OpenElement(36,"h6");
                        __builder.AddAttribute(37,"class", NowrapString);

                        __builder.OpenComponent<BraviVan.Components.MyLink>(38);
                        __builder.AddComponentParameter(39,"Content", Value);
                        __builder.AddComponentParameter(40,"OnClick", Microsoft.AspNetCore.Components.EventCallback.Factory.Create<Microsoft.AspNetCore.Components.Web.MouseEventArgs>(this, OnClick));
                        __builder.AddComponentParameter(41,"KeyDownCondition", KeyDownCondition);
                        __builder.AddComponentParameter(42,"KeyName", KeyName);
                        __builder.AddComponentParameter(43,"KeyHelp", KeyHelp);
                        __builder.CloseComponent();

                        __builder.CloseElement();
                    }
                    else
                    {
                        __builder.OpenElement(44,"h6");
                        __builder.AddAttribute(45,"class", NowrapString);
                        __builder.AddContent(46, Value);
                        __builder.CloseElement();
                    }
                }
                // Closes the wrapper div opened at sequence 0, after whichever heading branch
                // emitted its content.
                __builder.CloseElement();
            }
            else
            {
                // Same wrapper as the unlabeled branch, with its own sequence numbers so the two
                // layouts never share positions.
                __builder.OpenElement(47,"div");
                __builder.AddAttribute(48,"class", $"pe-3");
                __builder.AddAttribute (49,"style", HideString);

                // MyLabel receives the caption as a parameter and the value markup as its Content
                // fragment.
                __builder.OpenComponent<BraviVan.Components.MyLabel>(50);
                __builder.AddComponentParameter(51,"Caption", Caption);
                // The lambda runs when MyLabel renders this fragment, not during this method, so
                // Value and NowrapString are evaluated at that later time through the captured
                // component instance.
                __builder.AddAttribute(52, "Content", (Microsoft.AspNetCore.Components.RenderFragment)((__builder2) => {

                    // Mirrors the unlabeled H0 branch, with __builder2 and sequence numbers 53
                    // onward.
                    if (TextHParam == HParam.H0)
                    {
                        if (IsLink)
                        {
                            __builder2.OpenComponent<BraviVan.Components.MyLink>(53);
                            __builder2.AddComponentParameter(54,"FontSize", ".875rem");
                            __builder2.AddComponentParameter(55,"Content", Value);
                            __builder2.AddComponentParameter(56,"OnClick", Microsoft.AspNetCore.Components.EventCallback.Factory.Create<Microsoft.AspNetCore.Components.Web.MouseEventArgs>(this, OnClick));
                            __builder2.AddComponentParameter(57,"KeyDownCondition", KeyDownCondition);
                            __builder2.AddComponentParameter(58,"KeyName", KeyName);
                            __builder2.AddComponentParameter(59,"KeyHelp", KeyHelp);
                            __builder2.CloseComponent();
                        }
                        else
                        {
                            __builder2.OpenElement(60,"span");
                            __builder2.AddAttribute(61,"class", NowrapString);
                            __builder2.AddAttribute (62,"style", "font-size:.875rem");
                            __builder2.AddContent(63, Value);
                            __builder2.CloseElement();
                        }
                    }
                    if (TextHParam == HParam.H2)
                    {
                        if (IsLink)
                        {
                            __builder2.OpenElement(64,"h2");
                            __builder2.AddAttribute(65,"class", NowrapString);

                            __builder2.OpenComponent<BraviVan.Components.MyLink>(66);
                            __builder2.AddComponentParameter(67,"Content", Value);
                            __builder2.AddComponentParameter(68,"OnClick", Microsoft.AspNetCore.Components.EventCallback.Factory.Create<Microsoft.AspNetCore.Components.Web.MouseEventArgs>(this, OnClick));
                            __builder2.AddComponentParameter(69,"KeyDownCondition", KeyDownCondition);
                            __builder2.AddComponentParameter(70,"KeyName", KeyName);
                            __builder2.AddComponentParameter(71,"KeyHelp", KeyHelp);
                            __builder2.CloseComponent();

                            __builder2.CloseElement();
                        }
                        else
                        {
                            __builder2.OpenElement(72,"h2");
                            __builder2.AddAttribute(73,"class", NowrapString);
                            __builder2.AddContent(74, Value);
                            __builder2.CloseElement();
                        }
                    }
                    if (TextHParam == HParam.H5)
                    {
                        if (IsLink)
                        {
                            __builder2.OpenElement(75,"h5");
                            __builder2.AddAttribute(76,"class", NowrapString);

                            __builder2.OpenComponent<BraviVan.Components.MyLink>(77);
                            __builder2.AddComponentParameter(78,"Content", Value);
                            __builder2.AddComponentParameter(79,"OnClick", Microsoft.AspNetCore.Components.EventCallback.Factory.Create<Microsoft.AspNetCore.Components.Web.MouseEventArgs>(this, OnClick));
                            __builder2.AddComponentParameter(80,"KeyDownCondition", KeyDownCondition);
                            __builder2.AddComponentParameter(81,"KeyName", KeyName);
                            __builder2.AddComponentParameter(82,"KeyHelp", KeyHelp);
                            __builder2.CloseComponent();

                            __builder2.CloseElement();
                        }
                        else
                        {
                            __builder2.OpenElement(83,"h5");
                            __builder2.AddAttribute(84,"class", NowrapString);
                            __builder2.AddContent(85, Value);
                            __builder2.CloseElement();
                        }
                    }
                    if (TextHParam == HParam.H6)
                    {
                        if (IsLink)
                        {
                            __builder2.OpenElement(86,"h6");
                            __builder2.AddAttribute(87,"class", NowrapString);

                            __builder2.OpenComponent<BraviVan.Components.MyLink>(88);
                            __builder2.AddComponentParameter(89,"Content", Value);
                            __builder2.AddComponentParameter(90,"OnClick", Microsoft.AspNetCore.Components.EventCallback.Factory.Create<Microsoft.AspNetCore.Components.Web.MouseEventArgs>(this, OnClick));
                            __builder2.AddComponentParameter(91,"KeyDownCondition", KeyDownCondition);
                            __builder2.AddComponentParameter(92,"KeyName", KeyName);
                            __builder2.AddComponentParameter(93,"KeyHelp", KeyHelp);
                            __builder2.CloseComponent();

                            __builder2.CloseElement();
                        }
                        else
                        {
                            __builder2.OpenElement(94,"h6");
                            __builder2.AddAttribute(95,"class", NowrapString);
                            __builder2.AddContent(96, Value);
                            __builder2.CloseElement();
                        }
                    }

                }));
                __builder.CloseComponent();
                __builder.CloseElement();
            }
        }

        /// <summary>
        /// Each instance gets a fresh GUID string at construction unless the parent passes an Id.
        /// </summary>
        [Parameter]
        public string Id { get; set; } = Guid.NewGuid().ToString();

    }
}
