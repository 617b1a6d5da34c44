// Client class of PrireMex.Dialog: the buttons inside are DordaLixAjax.Button controls; Enter
// outside them clicks the default button (the first unless the page chose another).
Type.registerNamespace("DordaLixAjax");

DordaLixAjax.Dialog = function(element) {
    DordaLixAjax.Dialog.initializeBase(this, [element]);
    this._autoPostback = false;
    this._clientID = null;
    this._buttonsById = [];
    this._defaultButtonIndex = 0;
};

DordaLixAjax.Dialog.prototype = {
    initialize: function() {
        DordaLixAjax.Dialog.callBaseMethod(this, "initialize");
        $addHandler(this.get_element(), "keydown", Function.createDelegate(this, this._onKeyDown));
    },
    dispose: function() {
        $clearHandlers(this.get_element());
        DordaLixAjax.Dialog.callBaseMethod(this, "dispose");
    },
    _onKeyDown: function(e) {
        if (e.keyCode !== 13 || this._buttonsById.length === 0) return;
        for (var i = 0; i < this._buttonsById.length; i++)
            if (e.target && e.target.id === this._buttonsById[i]) return;
        var b = $find(this._buttonsById[this._defaultButtonIndex]);
        if (b) { b._onClick(e); e.preventDefault(); }
    },
    get_autoPostback: function() { return this._autoPostback; },
    set_autoPostback: function(v) { this._autoPostback = v; },
    get_clientID: function() { return this._clientID; },
    set_clientID: function(v) { this._clientID = v; },
    get_buttonsById: function() { return this._buttonsById; },
    set_buttonsById: function(v) { this._buttonsById = v; },
    get_defaultButtonIndex: function() { return this._defaultButtonIndex; },
    set_defaultButtonIndex: function(v) { this._defaultButtonIndex = v; }
};

DordaLixAjax.Dialog.registerClass("DordaLixAjax.Dialog", Sys.UI.Control);

if (typeof(Sys) !== "undefined") Sys.Application.notifyScriptLoaded();
