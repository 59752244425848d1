// BraviVan page script (served as _content/BraviVan/bravivan.js; load it before blazor.webassembly.js).
// It holds every function the C# calls by name: localStorageHandler, alertHandler, downloadFileFromStream,
// outsideClickHandler, filterFocusHandler, modalFocusHandler, windowFocusIn, windowResizeHandler, pelleditor,
// xmldispl, reportBI, and bravivan.jsHelper.<member> for each member of Models/JSHelper.cs. Ids may be null or
// missing: the functions then return 0 / false or do nothing.
//
// Keyboard bridge, used by MyScreen: bravivan.screen.attach(dotNetRef) returns window.innerWidth;
// bravivan.screen.detach(dotNetRef) stops it (the last attached screen gets the keys). [JSInvokable] methods
// called on that reference:
//   BrowserResized(int width)               on window resize (debounced)
//   ScreenKeyDown(KeyboardEventArgs e)      keydown, {key, code, location, repeat, shiftKey, ctrlKey, altKey, metaKey, type}
//   ElementKey(string elementId, string actionName)   keydown on a combobox, input box or dropdown button, e.g.
//                                           ("<input id>", "OnArrowDown"); the script calls preventDefault then
//                                           (not for Home, End and OnFocusInput)
//   MenuKey(string key)                     keyup of m, Escape, Enter, Arrow* for the screen menu, when the keydown
//                                           went to ScreenKeyDown, not while typing and no dialog is shown
// Which press goes where:
//   [data-combobox] (input or toggle button): ArrowUp/ArrowDown -> OnArrowUp/OnArrowDown, Enter -> OnEnter,
//     Escape -> OnEscape (also ScreenKeyDown when none of the combo's menus is open), F4 -> OnSettings,
//     a printable key on the toggle button -> OnFocusInput.
//   text input of MyInputBox: Enter -> Confirmed, ArrowUp/ArrowDown -> OnArrowUp/OnArrowDown, Home -> OnHome, End -> OnEnd.
//   button owning a .dropdown-menu[aria-labelledby=id] (MyButton): ArrowUp/ArrowDown -> OnArrowUp/OnArrowDown,
//     Escape -> CloseDropdown, Enter -> Confirmed while its menu is shown (else the browser's click does the same).
//   Any other press -> ScreenKeyDown, except: while typing in a field only Escape, Shift+Enter and F1-F12 go on;
//     Enter/Space on a button, link or checkbox and ArrowUp/ArrowDown on a checkbox stay the element's own;
//     bare modifier keys never.
//   Escape while a combo filter is open reaches MyScreen as ScreenKeyDown, which calls Screen.ComboFilterClose().
(function () {
    'use strict';

    const version = '10';
    const base = '_content/BraviVan/';

    function byId(id) {
        return id == null || id === '' ? null : document.getElementById(String(id));
    }

    function shown(el) {
        return !!el && el.getClientRects().length > 0;
    }

    // Calls a [JSInvokable] method; a reference whose component is gone only rejects.
    function call(ref, method, ...args) {
        if (!ref) return Promise.resolve();
        return ref.invokeMethodAsync(method, ...args).catch(e => console.debug('BraviVan:', method, e && e.message));
    }

    // Loads a library file from wwwroot/lib once; later calls get the same promise.
    const loaded = {};
    function load(path) {
        if (!loaded[path]) {
            loaded[path] = new Promise((resolve, reject) => {
                const css = path.endsWith('.css');
                const el = document.createElement(css ? 'link' : 'script');
                if (css) { el.rel = 'stylesheet'; el.href = base + path; } else { el.src = base + path; }
                el.onload = resolve;
                el.onerror = () => reject(new Error('Cannot load ' + base + path));
                document.head.appendChild(el);
            });
        }
        return loaded[path];
    }

    // ---- modals: the dialog ids registered by modalFocusHandler, the last shown one is active ----
    const modals = [];
    function activeModal() {
        for (let i = modals.length - 1; i >= 0; i--) {
            const el = byId(modals[i]);
            if (shown(el)) return el;
        }
        return null;
    }

    function focusables(root) {
        return Array.from(root.querySelectorAll('input, select, textarea, button, a[href], [tabindex]'))
            .filter(el => !el.disabled && el.tabIndex >= 0 && el.type !== 'hidden' && shown(el));
    }

    const inputSelector = 'input:not([type=hidden]):not([type=button]):not([type=submit]):not([type=reset]):not([type=image]), select, textarea';
    function isInput(el) {
        return el.matches(inputSelector) && !el.disabled && !el.readOnly && el.tabIndex >= 0 && shown(el);
    }

    // ---- bravivan.jsHelper: one function per JSHelper member ----
    const jsHelper = {
        GetScriptVersion: () => version,
        GetBrowserName: () => navigator.userAgent,
        IsElementInView(id) {
            const el = byId(id);
            if (!shown(el)) return false;
            const r = el.getBoundingClientRect();
            if (r.bottom < 0 || r.right < 0 || r.top > window.innerHeight || r.left > window.innerWidth) return false;
            for (let p = el.parentElement; p && p !== document.body; p = p.parentElement) {
                const s = getComputedStyle(p);
                if (s.overflowX === 'visible' && s.overflowY === 'visible') continue;
                const pr = p.getBoundingClientRect();
                if (r.bottom < pr.top || r.top > pr.bottom || r.right < pr.left || r.left > pr.right) return false;
            }
            return true;
        },
        IsElementHidden: id => !shown(byId(id)),
        // The next input after the element (or the first inside it) in the same dialog; with no id, the active
        // dialog's first input (a quick add that has already focused its first field keeps it).
        FocusNextInput(id) {
            const from = byId(id);
            if (id != null && !from) return false;
            const root = (from && from.closest('.modal')) || activeModal() || document.body;
            const next = Array.from(root.querySelectorAll(inputSelector)).filter(isInput)
                .find(el => !from || (from.compareDocumentPosition(el) & Node.DOCUMENT_POSITION_FOLLOWING));
            if (!next) return false;
            next.focus();
            return true;
        },
        GoToUrl(url) {
            if (url) window.open(url, '_blank');
        },
        FocusElement(id) {
            const el = byId(id);
            if (el) el.focus();
        },
        BlurElement(id) {
            const el = id == null ? document.activeElement : byId(id);
            if (el && el.blur) el.blur();
        },
        SelectElement(id) {
            const el = byId(id);
            if (!el) return;
            el.focus();
            if (el.select) el.select();
        },
        SetInputValue(id, value) {
            const el = byId(id);
            const v = value == null ? '' : String(value);
            // A number field reads "12." or "-" as "" or "12": assigning the same value would drop the typed
            // character and put the caret at the start.
            if (el && el.value !== v) el.value = v;
        },
        SetCheckBoxValue(id, value) {
            const el = byId(id);
            if (!el) return;
            el.checked = value === true;
            el.indeterminate = value == null;
        },
        GetElementTop: id => Math.round(byId(id)?.getBoundingClientRect().top ?? 0),
        GetElementLeft: id => Math.round(byId(id)?.getBoundingClientRect().left ?? 0),
        GetElementWidth: id => byId(id)?.offsetWidth ?? 0,
        GetElementClientHeight: id => byId(id)?.clientHeight ?? 0,
        GetElementScrollTop: id => Math.round(byId(id)?.scrollTop ?? 0),
        ScrollElementToView(id) {
            const el = byId(id);
            if (el) el.scrollIntoView({ block: 'nearest' });
        },
        // Scrolls only the nearest scrolled container (a dropdown list), never the page.
        ScrollElementToView2(id) {
            const el = byId(id);
            if (!el) return;
            for (let p = el.parentElement; p && p !== document.body; p = p.parentElement) {
                if (p.scrollHeight <= p.clientHeight || !/(auto|scroll)/.test(getComputedStyle(p).overflowY)) continue;
                const pr = p.getBoundingClientRect(), r = el.getBoundingClientRect();
                if (r.top < pr.top) p.scrollTop -= pr.top - r.top;
                else if (r.bottom > pr.bottom) p.scrollTop += r.bottom - pr.bottom;
                return;
            }
        },
        GetPdfSupport() {
            if (typeof navigator.pdfViewerEnabled === 'boolean') return navigator.pdfViewerEnabled;
            return !!(navigator.mimeTypes && navigator.mimeTypes['application/pdf']);
        }
    };

    // ---- functions called by name from the C# ----
    window.localStorageHandler = {
        getItem: name => localStorage.getItem(name),
        // null removes the item (ConnectApi stores null to forget the state)
        setItem(name, value) {
            if (value == null) localStorage.removeItem(name); else localStorage.setItem(name, value);
        },
        removeItem: name => localStorage.removeItem(name)
    };

    window.alertHandler = {
        showAlert: message => alert(message)
    };

    window.downloadFileFromStream = async function (fileName, streamRef) {
        const buffer = await streamRef.arrayBuffer();
        const url = URL.createObjectURL(new Blob([buffer]));
        const a = document.createElement('a');
        a.href = url;
        a.download = fileName || '';
        document.body.appendChild(a);
        a.click();
        a.remove();
        URL.revokeObjectURL(url);
    };

    // A click outside the element calls InvokeClickOutside. The element is rendered after the registration;
    // once it has been seen and is gone again, its component is gone and the listener is dropped.
    window.outsideClickHandler = {
        addEvent(elementId, dotNetRef) {
            let seen = false;
            const listener = e => {
                const el = byId(elementId);
                if (!el) {
                    if (seen) document.removeEventListener('click', listener, true);
                    return;
                }
                seen = true;
                if (!e.composedPath().includes(el)) call(dotNetRef, 'InvokeClickOutside');
            };
            document.addEventListener('click', listener, true);
        }
    };

    // Filter bars whose inputs carry data-myfilter=<id>: their fields count as typing for the key bridge, so
    // screen shortcuts do not fire from them.
    const filters = new Set();
    window.filterFocusHandler = {
        addEvent(filterId) {
            if (filterId != null) filters.add(String(filterId));
        }
    };

    // Tab and Shift+Tab cycle inside the last registered dialog that is shown.
    window.modalFocusHandler = {
        addEvent(elementId) {
            if (elementId == null) return;
            const i = modals.indexOf(elementId);
            if (i >= 0) modals.splice(i, 1);
            modals.push(elementId);
        }
    };
    document.addEventListener('keydown', e => {
        if (e.key !== 'Tab') return;
        const modal = activeModal();
        if (!modal) return;
        const list = focusables(modal);
        if (list.length === 0) { e.preventDefault(); modal.focus(); return; }
        const first = list[0], last = list[list.length - 1], at = document.activeElement;
        if (!modal.contains(at) || at === modal) {
            e.preventDefault();
            (e.shiftKey ? last : first).focus();
        } else if (e.shiftKey && at === first) {
            e.preventDefault();
            last.focus();
        } else if (!e.shiftKey && at === last) {
            e.preventDefault();
            first.focus();
        }
    });

    // Android: an input or textarea getting focus calls FocusOnInput, focus leaving them NoFocusOnInput.
    const focusRefs = [];
    const isTextField = el => !!el && (el.tagName === 'TEXTAREA' || (el.tagName === 'INPUT' && isTextType(el)));
    window.windowFocusIn = {
        addEvent(dotNetRef) {
            if (dotNetRef && !focusRefs.includes(dotNetRef)) focusRefs.push(dotNetRef);
        }
    };
    document.addEventListener('focusin', e => {
        if (isTextField(e.target)) focusRefs.forEach(r => call(r, 'FocusOnInput'));
    });
    document.addEventListener('focusout', e => {
        if (isTextField(e.target) && !isTextField(e.relatedTarget)) focusRefs.forEach(r => call(r, 'NoFocusOnInput'));
    });

    // Window resizes call BrowserWindowResized on each registered grid.
    const resizeRefs = [];
    let resizeTimer = 0;
    window.windowResizeHandler = {
        addEvent(dotNetRef) {
            if (dotNetRef && !resizeRefs.includes(dotNetRef)) resizeRefs.push(dotNetRef);
        }
    };
    window.addEventListener('resize', () => {
        clearTimeout(resizeTimer);
        resizeTimer = setTimeout(() => {
            resizeRefs.forEach(r => call(r, 'BrowserWindowResized'));
            if (screenRef) call(screenRef, 'BrowserResized', window.innerWidth);
        }, 150);
    });

    // pell WYSIWYG editor in the div; each change calls PellEditorValueChanged(html).
    window.pelleditor = {
        async init(elementId, html, dotNetRef) {
            const el = byId(elementId);
            if (!el) return;
            await Promise.all([load('lib/pell/pell.min.js'), load('lib/pell/pell.min.css')]);
            el.replaceChildren();
            const editor = window.pell.init({
                element: el,
                onChange: value => call(dotNetRef, 'PellEditorValueChanged', value)
            });
            editor.content.innerHTML = html || '';
        }
    };

    // The XML, indented by xml-formatter, as text in the div; unparsable XML is shown as it came.
    window.xmldispl = {
        async init(elementId, xml) {
            const el = byId(elementId);
            if (!el) return;
            await load('lib/xml-formatter/xml-formatter-singleton.js');
            let text;
            try {
                text = window.xmlFormatter(xml || '', { indentation: '  ', collapseContent: true, lineSeparator: '\n' });
            } catch {
                text = xml || '';
            }
            const pre = document.createElement('pre');
            pre.className = 'bv-xml';
            pre.textContent = text;
            el.replaceChildren(pre);
        }
    };

    // Power BI report through the powerbi-client API (window.powerbi). Its 'loaded' event calls OnLoaded,
    // 'error' calls OnError(message). The element is rendered by the same screen, so it is waited for briefly.
    window.reportBI = {
        async embedPowerBIReport(accessToken, embedUrl, elementId, dotNetRef) {
            let el = byId(elementId);
            for (let i = 0; !el && i < 50; i++) {
                await new Promise(r => setTimeout(r, 100));
                el = byId(elementId);
            }
            if (!el) return call(dotNetRef, 'OnError', 'Element ' + elementId + ' not found');
            if (!window.powerbi) return call(dotNetRef, 'OnError', 'Power BI client not loaded');
            const models = window['powerbi-client'] && window['powerbi-client'].models;
            const report = window.powerbi.embed(el, {
                type: 'report',
                tokenType: models ? models.TokenType.Embed : 1,
                accessToken: accessToken,
                embedUrl: embedUrl,
                settings: { panes: { filters: { visible: false } } }
            });
            report.off('loaded');
            report.on('loaded', () => call(dotNetRef, 'OnLoaded'));
            report.off('error');
            report.on('error', ev => call(dotNetRef, 'OnError', (ev && ev.detail && (ev.detail.detailedMessage || ev.detail.message)) || 'Power BI error'));
        }
    };

    // ---- keyboard bridge ----
    let screenRef = null;
    const screen = {
        attach(dotNetRef) {
            screenRef = dotNetRef;
            return window.innerWidth;
        },
        detach(dotNetRef) {
            if (screenRef === dotNetRef || dotNetRef == null) screenRef = null;
        }
    };

    const textTypes = /^(text|search|email|number|password|tel|url)$/i;
    function isTextType(el) {
        return textTypes.test(el.type || 'text');
    }
    function isTyping(el) {
        if (!el || el === document.body) return false;
        if (el.isContentEditable || el.tagName === 'TEXTAREA' || el.tagName === 'SELECT') return true;
        if (el.tagName !== 'INPUT') return false;
        return isTextType(el) || /^(date|time|datetime-local|month|week)$/i.test(el.type) || filters.has(el.dataset.myfilter);
    }
    const printable = e => e.key.length === 1 && !e.ctrlKey && !e.altKey && !e.metaKey;

    // The element's own action for the press, or null: [action, alsoToScreen].
    function elementAction(el, e) {
        const k = e.key;
        if (!el || !el.id) return null;
        if (el.dataset.combobox === 'true') {
            const group = el.closest('.input-group');
            const open = !!(group && group.querySelector('.dropdown-menu.show'));
            if (k === 'ArrowUp') return ['OnArrowUp', false];
            if (k === 'ArrowDown') return ['OnArrowDown', false];
            if (k === 'Enter' && !e.shiftKey) return ['OnEnter', false];
            if (k === 'Escape') return ['OnEscape', !open];
            if (k === 'F4') return ['OnSettings', false];
            if (el.tagName === 'BUTTON' && printable(e)) return ['OnFocusInput', false];
            return null;
        }
        if (el.tagName === 'INPUT' && isTextType(el)) {
            if (k === 'Enter' && !e.shiftKey) return ['Confirmed', false];
            if (k === 'ArrowUp') return ['OnArrowUp', false];
            if (k === 'ArrowDown') return ['OnArrowDown', false];
            if (k === 'Home') return ['OnHome', false];
            if (k === 'End') return ['OnEnd', false];
            return null;
        }
        if (el.tagName === 'BUTTON') {
            const menu = document.querySelector('.dropdown-menu[aria-labelledby="' + CSS.escape(el.id) + '"]');
            if (!menu) return null;
            const open = menu.classList.contains('show');
            if (k === 'ArrowUp') return ['OnArrowUp', false];
            if (k === 'ArrowDown') return ['OnArrowDown', false];
            if (k === 'Escape') return ['CloseDropdown', !open];
            if (k === 'Enter' && !e.shiftKey && open) return ['Confirmed', false];
        }
        return null;
    }

    // Menu keys are sent on keyup, and only for presses that went to ScreenKeyDown.
    let toScreen = false;
    document.addEventListener('keydown', e => {
        toScreen = false;
        if (!screenRef || e.isComposing || /^(Shift|Control|Alt|Meta|AltGraph|Dead|Process|Unidentified)$/.test(e.key)) return;
        const el = e.target instanceof Element ? e.target : null;
        const action = elementAction(el, e);
        if (action) {
            // Home/End keep moving the caret; the input box moves focus to its side buttons only if it has them.
            if (e.key !== 'Home' && e.key !== 'End' && action[0] !== 'OnFocusInput') e.preventDefault();
            call(screenRef, 'ElementKey', el.id, action[0]);
            if (!action[1]) return;
        }
        if (isTyping(el) && !(e.key === 'Escape' || (e.key === 'Enter' && e.shiftKey) || /^F\d{1,2}$/.test(e.key))) return;
        if (el && el.matches('button, a[href], [role=button], input[type=checkbox], input[type=radio]') && (e.key === 'Enter' || e.key === ' ') && !e.shiftKey) return;
        // MyCheckBox cycles its three states on ArrowUp/ArrowDown (on keyup); the page must not scroll or browse.
        if (el && el.matches('input[type=checkbox]') && (e.key === 'ArrowUp' || e.key === 'ArrowDown')) { e.preventDefault(); return; }
        toScreen = true;
        // A shortcut may move focus into a field at once (e.g. "f" to the filter); the letter must not land there.
        if (printable(e) && e.key !== ' ' && !isTyping(el)) e.preventDefault();
        call(screenRef, 'ScreenKeyDown', {
            type: e.type, key: e.key, code: e.code, location: e.location, repeat: e.repeat,
            shiftKey: e.shiftKey, ctrlKey: e.ctrlKey, altKey: e.altKey, metaKey: e.metaKey
        });
    });
    document.addEventListener('keyup', e => {
        if (!screenRef || !toScreen || isTyping(e.target instanceof Element ? e.target : null) || activeModal()) return;
        if (e.key === 'm' || e.key === 'Escape' || e.key === 'Enter' || e.key.startsWith('Arrow')) call(screenRef, 'MenuKey', e.key);
    });

    window.bravivan = { version: version, jsHelper: jsHelper, screen: screen };
})();
