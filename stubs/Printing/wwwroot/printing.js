// Stand-in script of Append.Blazor.Printing: prints a PDF (an address, or base64 content) from a
// hidden frame through the browser's print dialog.
export function print(options) {
    let url = options.printable;
    let blobUrl = null;
    if (options.base64) {
        const bytes = Uint8Array.from(atob(options.printable), c => c.charCodeAt(0));
        blobUrl = url = URL.createObjectURL(new Blob([bytes], { type: 'application/pdf' }));
    }
    const old = document.getElementById('append-blazor-printing');
    if (old) old.remove();
    const frame = document.createElement('iframe');
    frame.id = 'append-blazor-printing';
    frame.style.cssText = 'visibility:hidden;position:absolute;width:0;height:0;border:0';
    frame.onload = () => {
        frame.contentWindow.focus();
        frame.contentWindow.print();
        if (blobUrl) setTimeout(() => URL.revokeObjectURL(blobUrl), 60000);
    };
    frame.src = url;
    document.body.appendChild(frame);
}
