/*
 * Renders the app version as a clickable label, and a click opens the news through the Screen. The
 * version text is built once from the AssemblyName parameter and cached in the static
 * MyScreenData.AppVersion, which every instance shares. When the current user's ClientIsNew flag
 * is set, the label shows the localized "NovaVerze" text in crimson with a large square marker
 * instead.
 */
using System;
using System.Threading.Tasks;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Rendering;
using System.Reflection;
using BraviVan.Models;
using System.Net.Http.Headers;

namespace BraviVan.Components
{
    public class MyVersionInfo : ComponentBase
    {
        [CascadingParameter(Name = "Screen")] public MyScreenData Screen { get; set; }

        [Parameter] public AssemblyName AssemblyName { get; set; }

        private async Task OpenVersion() {
            await Screen.OpenNews();
        }

        /// <summary>
        /// The version is built only while the shared cache is empty and an AssemblyName is given.
        /// If the user is new, the localized text wins even when a version is known.
        /// </summary>
        private string VersionString
        {
            get
            {
                if (MyScreenData.AppVersion == null && AssemblyName!=null)
                {
                    // The minor number is left-padded to three digits by adding zeros and keeping
                    // the last three characters, so version 2.5.17 shows as "2.005.17".
                    var minor = "000"+Convert.ToString(AssemblyName.Version.Minor);
                    minor = minor.Substring(minor.Length - 3);
                    MyScreenData.AppVersion = Convert.ToString(AssemblyName.Version.Major) + "." + minor + "." + Convert.ToString(AssemblyName.Version.Build);
                }
                if (Screen.Token.CurrentUser.ClientIsNew)
                {
                    return " " + Screen.Locate("NovaVerze", false, false);
                }
                // This is reached when no AssemblyName has ever been supplied to fill the cache.
                if (MyScreenData.AppVersion ==null) {
                    return "[unknown version]";
                }
                return MyScreenData.AppVersion;
            }
        }

        /// <summary>
        /// The link is crimson for a new client and black otherwise, matching the marker shown
        /// below.
        /// </summary>
        private string LinkColor
        {
            get
            {
                if (Screen.Token.CurrentUser.ClientIsNew)
                {
                    return "crimson";
                }
                return "black";
            }
        }

        protected override void BuildRenderTree(RenderTreeBuilder __builder)
        {
            #nullable disable
            __builder.OpenElement(0, "div");
            __builder.AddAttribute(1, "class", "col");
            __builder.OpenElement(2, "span");
            __builder.AddAttribute(3, "style", "color:" + LinkColor + ";");
            __builder.AddAttribute(4, "class", "d-inline-block text-truncate");
            // These inline handlers run in the browser and only change cursor and font weight. The
            // click is the one event that goes to .NET.
            __builder.AddAttribute(5, "onmouseover", "this.style.cursor = 'pointer'; this.style.fontWeight = 'bold';");
            __builder.AddAttribute(6, "onmouseout", "this.style.fontWeight = 'normal';");
            __builder.AddAttribute(7, "onclick", Microsoft.AspNetCore.Components.EventCallback.Factory.Create<Microsoft.AspNetCore.Components.Web.MouseEventArgs>(this, OpenVersion));
            // The large square appears only for a new client, in front of the version text.
            if (Screen.Token.CurrentUser.ClientIsNew) {
                __builder.AddMarkupContent(8, "<span style=\"font-size:x-large\">■</span>");
            }
            __builder.OpenElement(9, "span");
            __builder.AddContent(10, VersionString);
            __builder.CloseElement();
            __builder.CloseElement();
            __builder.CloseElement();
            #nullable restore
        }
    }
}
