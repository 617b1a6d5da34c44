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
