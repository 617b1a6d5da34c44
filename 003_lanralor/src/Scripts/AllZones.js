// All Zones (AllZones.aspx): the zones' name, power, source and volume from GetAllZonesInfo, a
// page of them at a time from HFFirstZoneToDisplay; All On and All Off call PowerAllZones.
// Each zone has its power button and the DND, lock, master and party buttons that the zone
// control's attributes turn on (lit while on), calling the web methods Main.js calls. A zone
// group (ID from 1000, as the web service lists it) has its power button only, since those web
// methods take a zone alone; the groups follow the zones when addZoneGroups is true, else they
// stay where the service lists them, as HFFirstZoneToDisplay counts them.
window.addEventListener("load", function () {
    var pageSize = 6, first = document.getElementById("HFFirstZoneToDisplay"), zones = [];
    var list = document.getElementById("AllZones"), addGroups = list.getAttribute("addZoneGroups") == "true";
    // each button: its title, the zone's field it turns over, its web method
    var buttons = [["Power", "Power", "SetZonePower"], ["DND", "DND", "SetDND"], ["Lock", "Lock", "SetLock"], ["Master", "Master", "SetMasterMode"], ["Party", "PartyMode", "SetPartyMode"]].filter(function (b) {
        return b[0] == "Power" || list.getAttribute("display" + b[0]) == "true";
    });

    function refresh() {
        callService("GetAllZonesInfo", {}, function (info) {
            if (!info) return;
            var html = "<table class='zoneTable'><tr><th>Zone</th><th>Power</th><th>Source</th><th>Volume</th></tr>";
            zones = [];
            for (var i = 0; i < info.Zones.length; i++) if (info.Zones[i] && !info.Zones[i].Hidden && !(addGroups && info.Zones[i].ID >= 1000)) zones.push(info.Zones[i]);
            for (var i = 0; addGroups && i < info.Zones.length; i++) if (info.Zones[i] && info.Zones[i].ID >= 1000) zones.push(info.Zones[i]);
            var start = Math.min(parseInt(first.value, 10) || 0, Math.max(zones.length - 1, 0));
            for (var i = start; i < zones.length && i < start + pageSize; i++) {
                var z = zones[i], source = "";
                for (var j = 0; j < info.Sources.length; j++) if (info.Sources[j] && info.Sources[j].ID == z.SourceID) source = info.Sources[j].Name;
                html += "<tr><td>" + htmlText(z.Name) + "</td><td>" + (z.Power ? "On" : "Off") +
                    "</td><td>" + htmlText(source) + "</td><td>" + z.Volume + (z.Mute ? " (muted)" : "") + "</td><td>";
                for (var b = 0; b < (z.ID < 1000 ? buttons.length : 1); b++)
                    html += "<input type='button' zone='" + i + "' button='" + b + "' value='" + buttons[b][0] + "' class='" + (z[buttons[b][1]] ? "menuItem_Active" : "menuItem") + "'> ";
                html += "</td></tr>";
            }
            list.innerHTML = html + "</table>";
        });
    }

    function page(step) {
        var start = (parseInt(first.value, 10) || 0) + step;
        if (start < zones.length) first.value = Math.max(start, 0);
        refresh();
    }

    handleClick("AllZones", function (el, e) {
        var z = zones[e.target.getAttribute("zone")], b = buttons[e.target.getAttribute("button")];
        if (z && b) callService(b[2], b[0] == "Power" ? { zone: z.ID, value: !z.Power, delay: 0 } : { ZoneID: z.ID, value: !z[b[1]] }, refresh);
    });
    handleClick("allOnButton", function () { callService("PowerAllZones", { power: true }, refresh); });
    handleClick("allOffButton", function () { callService("PowerAllZones", { power: false }, refresh); });
    handleClick("pageDownButton", function () { page(pageSize); });
    handleClick("pageUpButton", function () { page(-pageSize); });
    refresh();
    setInterval(refresh, parseInt(document.getElementById("HFPollDelay").value, 10) || 5000);
});
