/*
 * Renders the validation list with one warning and one error. An entry prefixed WRN| is shown
 * without that prefix and colored yellow, while an entry without the prefix is shown red.
 */
using BraviVan.Components;

namespace BraviVan.Tests;

public class MyControlValidationTests : BunitContext
{
    [Fact]
    public void WarningsShowInYellowWithoutTheirMarkAndErrorsInRed()
    {
        var list = Render<MyControlValidation>(p => p.Add(m => m.Errors, ["WRN|Kratky nazev", "Nazev je povinny"]));

        var items = list.FindAll("li");
        Assert.Equal(["Kratky nazev", "Nazev je povinny"], items.Select(i => i.TextContent));
        Assert.Equal(["color:#b3b300;", "color:red;"], items.Select(i => i.GetAttribute("style")));
    }
}
