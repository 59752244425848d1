// Stand-in for powerbi-client (window.powerbi, window['powerbi-client'].models) and the Power BI service it
// embeds reports from, which cannot be reached here. powerbi.embed(element, config) shows the report's embed
// address in the element instead of the report, then raises 'loaded', or 'error' when the embed address or the
// access token is empty. The report's title is not passed to the script; the screen shows it in its header.
(function () {
    'use strict';

    function embed(element, config) {
        const listeners = {};
        const report = {
            on(name, handler) { (listeners[name] = listeners[name] || []).push(handler); },
            off(name) { delete listeners[name]; }
        };
        const embedUrl = config && config.embedUrl, token = config && config.accessToken;
        const missing = !embedUrl ? 'The report has no embed address' : !token ? 'The report has no access token' : null;

        const box = document.createElement('div');
        box.className = 'border rounded bg-light p-3 m-2';
        const head = document.createElement('h5');
        head.textContent = 'Power BI report (stand-in)';
        const address = document.createElement('div');
        address.textContent = 'Embed address: ' + (embedUrl || '-');
        box.append(head, address);
        if (missing) {
            const error = document.createElement('div');
            error.className = 'text-danger';
            error.textContent = missing;
            box.append(error);
        }
        element.replaceChildren(box);

        setTimeout(() => (listeners[missing ? 'error' : 'loaded'] || [])
            .forEach(h => h({ detail: missing ? { message: missing } : {} })), 0);
        return report;
    }

    window.powerbi = { embed: embed };
    window['powerbi-client'] = { models: { TokenType: { Aad: 0, Embed: 1 } } };
})();
