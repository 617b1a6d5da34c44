// All Zones (AllZones.aspx): the zones' name, power, source and volume from GetAllZonesInfo, a
// page of them at a time from HFFirstZoneToDisplay; All On and All Off call PowerAllZones.
window.addEventListener("load", function () {
    var pageSize = 6, first = document.getElementById("HFFirstZoneToDisplay"), zones = [];
    var list = document.getElementById("AllZones");

    function refresh() {
        callService("GetAllZonesInfo", {}, function (info) {
            if (!info) return;
            var html = "<table class='zoneTable'><tr><th>Zone</th><th>Power</th><th>Source</th><th>Volume</th></tr>";
            zones = [];
            for (var i = 0; i < info.Zones.length; i++) if (info.Zones[i] && !info.Zones[i].Hidden) zones.push(info.Zones[i]);
            var start = Math.min(parseInt(first.value, 10) || 0, Math.max(zones.length - 1, 0));
            for (var i = start; i < zones.length && i < start + pageSize; i++) {
                var z = zones[i], source = "";
                for (var j = 0; j < info.Sources.length; j++) if (info.Sources[j] && info.Sources[j].ID == z.SourceID) source = info.Sources[j].Name;
                html += "<tr><td>" + htmlText(z.Name) + "</td><td>" + (z.Power ? "On" : "Off") +
                    "</td><td>" + htmlText(source) + "</td><td>" + z.Volume + (z.Mute ? " (muted)" : "") + "</td></tr>";
            }
            list.innerHTML = html + "</table>";
        });
    }

    function page(step) {
        var start = (parseInt(first.value, 10) || 0) + step;
        if (start < zones.length) first.value = Math.max(start, 0);
        refresh();
    }

    handleClick("allOnButton", function () { callService("PowerAllZones", { power: true }, refresh); });
    handleClick("allOffButton", function () { callService("PowerAllZones", { power: false }, refresh); });
    handleClick("pageDownButton", function () { page(pageSize); });
    handleClick("pageUpButton", function () { page(-pageSize); });
    refresh();
    setInterval(refresh, parseInt(document.getElementById("HFPollDelay").value, 10) || 5000);
});
