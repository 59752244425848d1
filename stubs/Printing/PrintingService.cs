// Stand-in for the Append.Blazor.Printing package (not served): only the members BraviVan calls.
// The script wwwroot/printing.js prints the PDF from a hidden frame.
using System.Threading.Tasks;
using Microsoft.JSInterop;

namespace Append.Blazor.Printing;

public interface IPrintingService
{
    Task Print(PrintOptions options);
}

/// <summary>
/// Printable is the address of a PDF, or its base64 content when Base64 is set.
/// </summary>
public class PrintOptions(string printable)
{
    public string Printable { get; set; } = printable;
    public bool Base64 { get; set; }
}

public class PrintingService(IJSRuntime js) : IPrintingService
{
    public async Task Print(PrintOptions options)
    {
        await using var module = await js.InvokeAsync<IJSObjectReference>("import", "./_content/Append.Blazor.Printing/printing.js");
        await module.InvokeVoidAsync("print", options);
    }
}
