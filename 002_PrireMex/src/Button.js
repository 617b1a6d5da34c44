// Client class of PrireMex.Button: keeps the properties the server describes, shows the
// on/off/hover/active classes and, when autoPostback is set, posts the click back.
Type.registerNamespace("DordaLixAjax");

DordaLixAjax.Button = function(element) {
    DordaLixAjax.Button.initializeBase(this, [element]);
    this._hover = false;
};

DordaLixAjax.Button.prototype = {
    initialize: function() {
        DordaLixAjax.Button.callBaseMethod(this, "initialize");
        $addHandlers(this.get_element(), {
            click: this._onClick,
            mouseover: function() { this._hover = true; this._update(); },
            mouseout: function() { this._hover = false; this._update(); }
        }, this);
        this._update();
    },
    dispose: function() {
        $clearHandlers(this.get_element());
        DordaLixAjax.Button.callBaseMethod(this, "dispose");
    },
    _onClick: function(e) {
        if (!this._enabled) return;
        var el = this.get_element();
        el.className = (this._state ? this._onActiveCssClass : this._offActiveCssClass) || el.className;
        if (this._autoPostback) __doPostBack(this._clientID.replace(/_/g, "$"), this._eventArgument || "");
        this.raiseEvent("click");
    },
    _update: function() {
        var el = this.get_element();
        el.style.display = this._visible ? "" : "none";
        var c;
        if (!this._enabled) c = this._disabledCssClass;
        else if (this._state) c = this._hover ? this._onHoverCssClass : this._onCssClass;
        else c = this._hover ? this._offHoverCssClass : this._offCssClass;
        if (c) el.className = c;
        if (this._titleBox && this._title != null) this._titleBox.innerHTML = this._title;
    },
    raiseEvent: function(name) {
        var h = this.get_events().getHandler(name);
        if (h) h(this, Sys.EventArgs.Empty);
    },
    add_click: function(h) { this.get_events().addHandler("click", h); },
    remove_click: function(h) { this.get_events().removeHandler("click", h); }
};

(function(names) {
    for (var i = 0; i < names.length; i++) (function(n) {
        DordaLixAjax.Button.prototype["get_" + n] = function() { return this["_" + n]; };
        DordaLixAjax.Button.prototype["set_" + n] = function(v) {
            this["_" + n] = v;
            if (this.get_isInitialized()) this._update();
        };
    })(names[i]);
})(["autoPostback", "clientID", "buttonType", "enabled", "state", "visible", "tag", "eventArgument",
    "disabledCssClass", "onCssClass", "onHoverCssClass", "onActiveCssClass", "offCssClass",
    "offHoverCssClass", "offActiveCssClass", "button", "titleBox", "title", "titleCssClass"]);

DordaLixAjax.Button.registerClass("DordaLixAjax.Button", Sys.UI.Control);

if (typeof(Sys) !== "undefined") Sys.Application.notifyScriptLoaded();
