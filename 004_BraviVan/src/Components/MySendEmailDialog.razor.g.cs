namespace BraviVan.Components
{
    public partial class MySendEmailDialog
    {
        protected override void BuildRenderTree(Microsoft.AspNetCore.Components.Rendering.RenderTreeBuilder __builder)
        {
            __builder.OpenComponent<BraviVan.Components.MyScreenDialog>(0);
            __builder.AddComponentParameter(1, "DialogScreen", this);
            __builder.AddComponentParameter(2, "OnShown", Microsoft.AspNetCore.Components.EventCallback.Factory.Create<object[]>(this, OnShown));
            __builder.AddComponentParameter(3, "Width", MyDialog.WidthType.extraLarge);
            __builder.AddAttribute(4, "DialogContent", (Microsoft.AspNetCore.Components.RenderFragment<BraviVan.Models.MyScreenData>)((screen) => (__builder2) => {
                if (Email != null)
                {
                    __builder2.OpenElement(5, "div");
                    __builder2.AddAttribute(6, "class", "row");
                    __builder2.OpenElement(7, "div");
                    __builder2.AddAttribute(8, "class", "col");
                    __builder2.OpenElement(9, "div");
                    __builder2.AddAttribute(10, "class", "row");
                    __builder2.OpenElement(11, "div");
                    __builder2.AddAttribute(12, "class", "col");
                    __builder2.OpenComponent<BraviVan.Components.MyInputBox>(13);
                    __builder2.AddComponentParameter(14, "Caption", "EmailTo");
                    __builder2.AddComponentParameter(15, "StringItem", Email.EmailTo);
                    __builder2.AddComponentParameter(16, "StringItemChanged", Microsoft.AspNetCore.Components.EventCallback.Factory.Create<string>(this, Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.CreateInferredEventCallback(this, __value => Email.EmailTo = __value, Email.EmailTo)));
                    __builder2.CloseComponent();
                    __builder2.CloseElement();
                    if (!EmailAddingShown)
                    {
                        __builder2.OpenElement(17, "div");
                        __builder2.AddAttribute(18, "class", "col");
                        __builder2.OpenElement(19, "div");
                        __builder2.AddAttribute(20, "style", "margin-top:23px;min-width:100px;max-width:150px;");
                        __builder2.OpenComponent<BraviVan.Components.MyButton>(21);
                        __builder2.AddComponentParameter(22, "TypeButton", MyButton.ButtonType.screen);
                        __builder2.AddComponentParameter(23, "Title", "Pridat");
                        __builder2.AddComponentParameter(24, "OnClickButton", Microsoft.AspNetCore.Components.EventCallback.Factory.Create(this, () => EmailAddingShown = true));
                        __builder2.CloseComponent();
                        __builder2.CloseElement();
                        __builder2.CloseElement();
                    }
                    __builder2.CloseElement();
                    __builder2.AddMarkupContent(25, "\r\n                    ");
                    __builder2.OpenElement(26, "div");
                    __builder2.AddAttribute(27, "class", "row");
                    __builder2.OpenElement(28, "div");
                    __builder2.AddAttribute(29, "class", "col");
                    __builder2.OpenComponent<BraviVan.Components.MyInputBox>(30);
                    __builder2.AddComponentParameter(31, "Caption", "Subject");
                    __builder2.AddComponentParameter(32, "StringItem", Email.Subject);
                    __builder2.AddComponentParameter(33, "StringItemChanged", Microsoft.AspNetCore.Components.EventCallback.Factory.Create<string>(this, Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.CreateInferredEventCallback(this, __value => Email.Subject = __value, Email.Subject)));
                    __builder2.CloseComponent();
                    __builder2.CloseElement();
                    if (!EmailAddingShown && File != null)
                    {
                        __builder2.OpenElement(34, "div");
                        __builder2.AddAttribute(35, "class", "col");
                        __builder2.OpenComponent<BraviVan.Components.MyLabel>(36);
                        __builder2.AddComponentParameter(37, "Caption", "Priloha");
                        __builder2.AddAttribute(38, "Content", (Microsoft.AspNetCore.Components.RenderFragment)((__builder3) => {
                            __builder3.OpenElement(39, "div");
                            __builder3.AddAttribute(40, "class", "d-flex flex-row");
                            __builder3.OpenComponent<BraviVan.Components.MyFileImage>(41);
                            __builder3.AddComponentParameter(42, "File", File);
                            __builder3.CloseComponent();
                            __builder3.AddMarkupContent(43, "\r\n                                            ");
                            __builder3.OpenElement(44, "span");
                            __builder3.AddAttribute(45, "class", "ms-2");
                            __builder3.AddContent(46, File.FileName);
                            __builder3.CloseElement();
                            __builder3.CloseElement();
                        }
                        ));
                        __builder2.CloseComponent();
                        __builder2.CloseElement();
                    }
                    __builder2.CloseElement();
                    __builder2.AddMarkupContent(47, "\r\n                    ");
                    __builder2.OpenElement(48, "div");
                    __builder2.AddAttribute(49, "class", "row");
                    __builder2.OpenComponent<BraviVan.Components.MyTextEditor>(50);
                    __builder2.AddComponentParameter(51, "HtmlValue", Email.MessageText);
                    __builder2.AddComponentParameter(52, "HtmlValueChanged", Microsoft.AspNetCore.Components.EventCallback.Factory.Create<string>(this, Microsoft.AspNetCore.Components.CompilerServices.RuntimeHelpers.CreateInferredEventCallback(this, __value => Email.MessageText = __value, Email.MessageText)));
                    __builder2.CloseComponent();
                    __builder2.CloseElement();
                    __builder2.CloseElement();
                    if (EmailAddingShown)
                    {
                        __builder2.OpenElement(53, "div");
                        __builder2.AddAttribute(54, "class", "col");
                        __builder2.OpenElement(55, "div");
                        __builder2.AddAttribute(56, "style", "max-width:300px;");
                        __builder2.OpenComponent<BraviVan.Components.MyButton>(57);
                        __builder2.AddComponentParameter(58, "TypeButton", MyButton.ButtonType.screen);
                        __builder2.AddComponentParameter(59, "Title", "Zavrit");
                        __builder2.AddComponentParameter(60, "OnClickButton", Microsoft.AspNetCore.Components.EventCallback.Factory.Create(this, () => EmailAddingShown = false));
                        __builder2.CloseComponent();
                        __builder2.AddMarkupContent(61, "\r\n                            <div class=\"mt-1\"></div>\r\n                            ");
                        __builder2.OpenComponent<BraviVan.Components.MyGrid>(62);
                        __builder2.AddComponentParameter(63, "Params", Params);
                        __builder2.AddComponentParameter(64, "LoadData", Microsoft.AspNetCore.Components.EventCallback.Factory.Create<MyGrid>(this, LoadData));
                        __builder2.AddComponentParameter(65, "ShowRemove", false);
                        __builder2.AddComponentParameter(66, "ShowUnselect", false);
                        __builder2.AddComponentParameter(67, "ShowLog", false);
                        __builder2.AddComponentParameter(68, "ShowMultiSelect", false);
                        __builder2.AddComponentParameter(69, "ShowSearch", true);
                        __builder2.AddComponentParameter(70, "OpenSearch", true);
                        __builder2.AddAttribute(71, "Columns", (Microsoft.AspNetCore.Components.RenderFragment)((__builder3) => {
                            __builder3.OpenComponent<BraviVan.Components.MyColumn>(72);
                            __builder3.AddComponentParameter(73, "PropertyName", "Id");
                            __builder3.AddComponentParameter(74, "Caption", "Email");
                            __builder3.AddComponentParameter(75, "ControlType", MyGrid.Control.custom);
                            __builder3.AddAttribute(76, "Content", (Microsoft.AspNetCore.Components.RenderFragment<System.Object>)((item) => (__builder4) => {
                                var dataLine = (PridaTra.ApiData)item;
                                __builder4.OpenElement(77, "div");
                                __builder4.AddAttribute(78, "class", "row");
                                __builder4.OpenElement(79, "span");
                                __builder4.AddContent(80, dataLine.Summary);
                                __builder4.CloseElement();
                                __builder4.CloseElement();
                                __builder4.AddMarkupContent(81, "\r\n                                                ");
                                __builder4.OpenElement(82, "div");
                                __builder4.AddAttribute(83, "class", "row");
                                __builder4.OpenElement(84, "span");
                                __builder4.AddAttribute(85, "style", "opacity:70%;");
                                __builder4.AddContent(86, dataLine.Id);
                                __builder4.CloseElement();
                                __builder4.CloseElement();
                            }
                            ));
                            __builder3.CloseComponent();
                            __builder3.AddMarkupContent(87, "\r\n                                    ");
                            __builder3.OpenComponent<BraviVan.Components.MyColumn>(88);
                            __builder3.AddComponentParameter(89, "PropertyName", "Id");
                            __builder3.AddComponentParameter(90, "ControlType", MyGrid.Control.button);
                            __builder3.AddComponentParameter(91, "Caption", "Pridat");
                            __builder3.AddComponentParameter(92, "ButtonImage", "plus");
                            __builder3.AddComponentParameter(93, "OnClick", Microsoft.AspNetCore.Components.EventCallback.Factory.Create<object>(this, AddEmail));
                            __builder3.CloseComponent();
                        }
                        ));
                        __builder2.CloseComponent();
                        __builder2.CloseElement();
                        __builder2.CloseElement();
                    }
                    __builder2.CloseElement();
                }
            }
            ));
            __builder.AddAttribute(94, "DialogButtons", (Microsoft.AspNetCore.Components.RenderFragment<BraviVan.Models.MyScreenData>)((context) => (__builder2) => {
                __builder2.OpenComponent<BraviVan.Components.MyButton>(95);
                __builder2.AddComponentParameter(96, "Title", "Poslat");
                __builder2.AddComponentParameter(97, "Image", "envelope-closed");
                __builder2.AddComponentParameter(98, "OnClickButton", Microsoft.AspNetCore.Components.EventCallback.Factory.Create(this, SendByEmail));
                __builder2.CloseComponent();
            }
            ));
            __builder.CloseComponent();
        }
    }
}
