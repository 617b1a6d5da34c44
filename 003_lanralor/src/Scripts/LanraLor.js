// Page helpers the controls' markup calls (onfocus/onmouseover), in their plainest form.

// Gives an element the keyboard focus and remembers it, so a postback can restore it.
function setFocus(el) {
    if (typeof el === "string") el = document.getElementById(el);
    if (!el) return;
    if (el.focus) el.focus();
    var hf = document.getElementById("cursorFocusHF");
    if (hf && el.id) hf.value = el.id;
}

// Writes text into the element with the given id.
function UpdateFieldOnFocus(id, text) {
    var el = document.getElementById(id);
    if (el) el.innerHTML = text;
}

// Points the image with the given id at a new address.
function UpdateImageOnFocus(id, src) {
    var el = document.getElementById(id);
    if (el && src) el.src = src;
}

// Shows or hides the on-screen keyboard; its keys type their title into the target field.
var virtualKeyboardTarget = null;
function showVirtualKeyboard(targetId, show) {
    var kb = document.getElementById("virtualKeyboardOuterDiv");
    if (!kb) return;
    virtualKeyboardTarget = targetId ? document.getElementById(targetId) : null;
    kb.style.display = (show === false) ? "none" : "";
}
document.addEventListener("click", function (e) {
    var kb = document.getElementById("virtualKeyboardOuterDiv");
    if (!kb || kb.style.display === "none") return;
    var el = e.target;
    while (el && el !== kb && !(el.id && /(^|_)key(\d+|OK|Cancel)$/.test(el.id))) el = el.parentNode;
    if (!el || el === kb) return;
    if (/keyOK$|keyCancel$/.test(el.id)) { kb.style.display = "none"; return; }
    var t = document.getElementById(el.id + "_Title");
    if (virtualKeyboardTarget && t) virtualKeyboardTarget.value += t.textContent;
});

// Wait and CheckSetup: after a pause, go on to the page named in HFReturnPage; that page sends
// the browser back here for as long as the service is not ready.
function returnWhenReady(delay) {
    setTimeout(function () {
        var hf = document.getElementById("HFReturnPage");
        location.href = (hf && hf.value) ? hf.value : "Default.aspx";
    }, delay || 3000);
}

// Calls a JSON web method of LanraLorSvc.asmx with the named arguments; done gets the method's
// result (undefined when the call fails).
function callService(method, args, done) {
    postJson("LanraLorSvc.asmx/" + method, JSON.stringify(args || {}), done);
}

// Calls an operation of CynenixService.svc, its arguments in the query string (strings in JSON
// form, which Mono's WCF needs for an empty one).
function callCynenix(method, args, done) {
    var q = [];
    for (var k in args) q.push(k + "=" + encodeURIComponent(typeof args[k] == "string" ? JSON.stringify(args[k]) : args[k]));
    postJson("CynenixService.svc/" + method + "?" + q.join("&"), "{}", done);
}

function postJson(url, body, done) {
    var x = new XMLHttpRequest();
    x.open("POST", url, true);
    x.setRequestHeader("Content-Type", "application/json; charset=utf-8");
    x.onloadend = function () {
        var d;
        try { if (x.status == 200) d = JSON.parse(x.responseText).d; } catch (e) { }
        if (done) done(d);
    };
    x.send(body);
}

// Runs fn(element, event) in place of the postback of a control with the given id (a button, a
// spinner); the click goes no further.
var clickHandlers = {};
function handleClick(id, fn) { clickHandlers[id] = fn; }
document.addEventListener("click", function (e) {
    for (var el = e.target; el && el !== document; el = el.parentNode) {
        if (el.id && clickHandlers[el.id]) {
            e.preventDefault();
            e.stopPropagation();
            clickHandlers[el.id](el, e);
            return;
        }
    }
}, true);

// The step a click on a spinner asks for: -1 on its left arrow, 1 on its right, 0 elsewhere.
function spinnerStep(spinner, e) {
    var arrows = spinner.getElementsByTagName("a");
    if (arrows[0].contains(e.target)) return -1;
    if (arrows[1].contains(e.target)) return 1;
    return 0;
}

function htmlText(s) {
    return String(s == null ? "" : s).replace(/&/g, "&amp;").replace(/</g, "&lt;").replace(/>/g, "&gt;");
}

// The zone the page was served for (its currentZone page variable).
function pageZone() {
    return parseInt(document.getElementById("currentZoneHF").value, 10) || 0;
}
