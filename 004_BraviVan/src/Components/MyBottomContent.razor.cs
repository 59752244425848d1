/*
 * Renders the Content fragment in a fixed-position div and, after each render, moves it so its
 * bottom edge sits on the top of the screen's bottom element. OnAfterRenderAsync measures both
 * through Screen.Jsh. It re-renders only when the computed offset changes, so the measuring loop
 * stops once the position settles.
 */
using BraviVan.Models;
using Microsoft.AspNetCore.Components;
using Microsoft.AspNetCore.Components.Rendering;
using Microsoft.Extensions.Primitives;
using System;

namespace BraviVan.Components
{
    public class MyBottomContent : ComponentBase
    {
        [CascadingParameter(Name = "Screen")]
        public MyScreenData Screen { get; set; }

        [Parameter]
        public RenderFragment Content { get; set; }

        private string BottomContentMarginTopString
        {
            get
            {
                return BottomContentMarginTop.ToString()+"px";
            }
        }

        long BottomContentMarginTop;
        long Bottom;
        long Height;
        /// <summary>
        /// A new id for each instance, so the JS helper measures this exact div and no other
        /// instance of the component.
        /// </summary>
        string BottomContentId = Guid.NewGuid().ToString();

        /// <summary>
        /// Worked example: a bottom element at top 800 with a div 120 high gives 680, so the div is
        /// placed at top:680px and ends exactly at 800.
        /// </summary>
        private long Diff { get { return Bottom - Height; } }

        protected override void BuildRenderTree(RenderTreeBuilder builder)
        {
            if (Content != null)
            {
                builder.OpenElement(0, "div");
                builder.AddAttribute(1, "id", BottomContentId);
                builder.AddAttribute(2, "style", "position:fixed;top:" + BottomContentMarginTopString);
                builder.AddContent(3, Content);
                builder.CloseElement();
            }
        }

        protected override async Task OnAfterRenderAsync(bool firstRender)
        {
            if (Screen != null && Content !=null)
            {
                Bottom = await Screen.Jsh.GetElementTop(Screen.BottomElement);
                Height = Convert.ToInt64(await Screen.Jsh.GetElementClientHeight(BottomContentId));

                // Asking for a render only on a change keeps OnAfterRenderAsync from rendering
                // without end, because the next pass finds the same value.
                if (BottomContentMarginTop != Diff)
                {
                    BottomContentMarginTop = Diff;
                    StateHasChanged();
                }
            }
        }
    }
}
