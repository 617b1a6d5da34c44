// Main page (Default.aspx): each control calls its LanraLorSvc.asmx web method for the selected
// zone and source; the page shows the zone's state from GetZoneStatus after each call and every
// HFPollDelay milliseconds.
window.addEventListener("load", function () {
    var zone = pageZone(), zones = [], sources = [], status = null;
    var tunerTypes = [1, 2, 3, 4, 10, 11, 12, 13, 14, 15, 16];
    function $(id) { return document.getElementById(id); }
    function show(id, visible) { if ($(id)) $(id).style.display = visible ? "" : "none"; }
    function call(method, args) { callService(method, args, refresh); }

    $("virtualRemote").innerHTML =
        "<div id='volumeButtons'><input type='button' id='volDown' value='Vol -'> <input type='button' id='volUp' value='Vol +'> " +
        "<input type='button' id='muteButton' value='Mute'> <input type='text' id='volumeTB' size='3'> <input type='button' id='volumeSet' value='Set Volume'></div>" +
        "<div id='playerButtons'><input type='button' id='prevSong' value='Previous'> <input type='button' id='playSong' value='Play'> " +
        "<input type='button' id='pauseSong' value='Pause'> <input type='button' id='nextSong' value='Next'> <span id='nowPlaying'></span></div>";
    $("tunerRemote").innerHTML =
        "<div><input type='button' id='seekDown' value='Seek -'> <input type='button' id='seekUp' value='Seek +'> " +
        "<input type='button' id='tuneDown' value='Tune -'> <input type='button' id='tuneUp' value='Tune +'> <input type='button' id='tunerScan' value='Scan'></div>";
    var wakeup = document.createElement("div");
    wakeup.id = "wakeupPanel";
    wakeup.style.display = "none";
    $("pageContent").appendChild(wakeup);
    if ($("HFshowZones").value == "0") show("miZone", false);
    if ($("HFshowPower").value == "0") show("miPower_Container", false);
    $("mainTable").style.display = "";

    function refresh() {
        callService("GetZoneStatus", { zone: zone }, function (st) {
            if (!st) return;
            status = st;
            var z = st.Zone, s = st.Source, tuner = tunerTypes.indexOf(s.SourceType) >= 0, player = s.SourceType == 6 || s.SourceType == 7;
            var state = z.Power ? "On, volume " + z.Volume + (z.Mute ? ", muted" : "") : "Off";
            if (z.Lock) state += ", locked";
            if (z.DND) state += ", DND";
            if (z.PartyMode) state += ", party";
            if (z.Master) state += ", master";
            $("miZone_Text").innerHTML = htmlText(z.Name);
            $("miSource_Text").innerHTML = htmlText(s.Name);
            $("pageSubTitleLbl").innerHTML = htmlText(z.Name) + "<br>" + htmlText(s.Name) + "<br>" + state;
            show("TunerContent", tuner);
            show("tunerRemote", tuner);
            show("virtualRemote", !tuner);
            show("MediaPlayerContent", player);
            show("KeypadContent", !tuner && !player);
            show("playerButtons", player);
            show("miSelectMusic_Container", player);
            show("miViewQueue_Container", player);
            var remote = $(tuner ? "tunerRemote" : "virtualRemote");
            remote.insertBefore($("volumeButtons"), remote.firstChild);
            var song = st.MPCurrentSong, title = song ? song.SongOrTitle + (song.Artist ? " - " + song.Artist : "") : "";
            if ($("nowPlaying").innerHTML != htmlText(title)) {
                $("nowPlaying").innerHTML = htmlText(title);
                var size = $("HFAlbumSize").value;
                $("MediaPlayerImg").src = song ? "GetAlbumCoverArt.aspx?Target=nowplaying&Source=" + s.ID + "&Width=" + size + "&Height=" + size : "Images/NoCoverArt.jpg";
            }
        });
    }

    handleClick("miZone", function (el, e) {
        var step = spinnerStep(el, e), i = 0;
        if (!step || !zones.length) return;
        while (i < zones.length && zones[i].ID != zone) i++;
        zone = zones[((i < zones.length ? i : 0) + step + zones.length) % zones.length].ID;
        $("currentZoneHF").value = zone;
        document.cookie = "LanraLorZone=" + zone + "; path=/; max-age=86400000";
        // the page variables' postback keeps the zone in the session for the next page
        __doPostBack("pageVars", "");
        wakeup.style.display = "none";
        refresh();
    });
    handleClick("miSource", function (el, e) {
        var step = spinnerStep(el, e), i = 0;
        if (!step || !status || !sources.length) return;
        while (i < sources.length && sources[i].ID != status.Source.ID) i++;
        call("SetZoneSource", { zone: zone, sourceID: sources[((i < sources.length ? i : 0) + step + sources.length) % sources.length].ID });
    });
    handleClick("miPower", function () { if (status) call("SetZonePower", { zone: zone, value: !status.Zone.Power, delay: 0 }); });
    handleClick("volDown", function () { call("AdjustZoneVolume", { zone: zone, up: false }); });
    handleClick("volUp", function () { call("AdjustZoneVolume", { zone: zone, up: true }); });
    handleClick("muteButton", function () { if (status) call("SetMuteMode", { zone: zone, value: !status.Zone.Mute }); });
    handleClick("volumeSet", function () { call("SetZoneVolume", { zone: zone, volume: parseInt($("volumeTB").value, 10) }); });
    handleClick("prevSong", function () { if (status) call("PreviousSong", { sourceID: status.Source.ID }); });
    handleClick("playSong", function () { if (status) call("PlaySong", { sourceID: status.Source.ID }); });
    handleClick("pauseSong", function () { if (status) call("PauseSong", { sourceID: status.Source.ID }); });
    handleClick("nextSong", function () { if (status) call("NextSong", { sourceID: status.Source.ID }); });
    handleClick("seekDown", function () { if (status) call("TunerSeek", { sourceID: status.Source.ID, up: false }); });
    handleClick("seekUp", function () { if (status) call("TunerSeek", { sourceID: status.Source.ID, up: true }); });
    handleClick("tuneDown", function () { if (status) call("TunerTune", { sourceID: status.Source.ID, up: false }); });
    handleClick("tuneUp", function () { if (status) call("TunerTune", { sourceID: status.Source.ID, up: true }); });
    handleClick("tunerScan", function () { if (status) call("TunerScan", { sourceID: status.Source.ID, start: true }); });
    // the zone goes off in 30 minutes (the delay is in seconds)
    handleClick("sleepButton", function () { call("SetSleepMode", { zoneID: zone, delay: 1800 }); });
    handleClick("theiPodEjectButton", function () { call("iPodEject", {}); });
    handleClick("theAllZonesButton", function () { location.href = "AllZones.aspx"; });
    handleClick("miBackButton", function () { location.href = $("HFBackButtonURL").value; });
    handleClick("theLockButton", function () { if (status) call("SetLock", { ZoneID: zone, value: !status.Zone.Lock }); });
    handleClick("theDNDButton", function () { if (status) call("SetDND", { ZoneID: zone, value: !status.Zone.DND }); });
    handleClick("thePartyButton", function () { if (status) call("SetPartyMode", { ZoneID: zone, value: !status.Zone.PartyMode }); });
    handleClick("theMasterButton", function () { if (status) call("SetMasterMode", { ZoneID: zone, value: !status.Zone.Master }); });

    // Wake Up shows the zone's wake-up events: New Event adds the blank event for the zone's
    // source, a toggle turns an event on or off, Delete removes it.
    function showWakeup() {
        callService("GetWakeupScheduleHTML", { ZoneID: zone }, function (html) {
            wakeup.innerHTML = html || "";
            var toggles = wakeup.querySelectorAll(".toggleswitch"), deletes = wakeup.querySelectorAll(".ct-image-delete");
            for (var i = 0; i < toggles.length; i++) toggles[i].innerHTML = toggles[i].getAttribute("value") ? "On" : "Off";
            for (var i = 0; i < deletes.length; i++) deletes[i].innerHTML = "Delete";
        });
    }
    handleClick("wakeupButton", function () {
        wakeup.style.display = wakeup.style.display == "none" ? "" : "none";
        if (wakeup.style.display == "") showWakeup();
    });
    handleClick("wakeupPanel", function (el, e) {
        var t = e.target, item = t.closest(".wiz-listitem"), index = item ? parseInt(item.id.substring(2), 10) : -1;
        if (t.closest(".wiz-listitem-new")) {
            callService("GetBlankScheduleItem", {}, function (b) {
                callService("SetWakeupScheduleForZoneAndIndex", { ZoneID: zone, Index: -1, Enabled: b.Enabled, DaysOfTheWeek: b.DaysOfTheWeek,
                    StartHour: b.StartTime.Hour, StartMinute: b.StartTime.Minute, EndTimeEnabled: b.EnabledEndTime, EndHour: b.EndTime.Hour,
                    EndMinute: b.EndTime.Minute, StartVolume: b.StartVolume, EndVolume: b.EndVolume, SourceID: status.Source.ID, PlaylistID: "" }, showWakeup);
            });
        } else if (t.classList.contains("toggleswitch")) {
            callService("EnableWakeupScheduleForZoneAndIndex", { ZoneID: zone, Index: index, Enable: !t.getAttribute("value") }, showWakeup);
        } else if (t.classList.contains("ct-image-delete")) {
            callService("DeleteWakeupScheduleForZoneAndIndex", { ZoneID: zone, Index: index }, showWakeup);
        }
    });

    callService("GetZones", {}, function (list) {
        for (var i = 0; list && i < list.length; i++) if (!list[i].Hidden) zones.push(list[i]);
        if (!zones.length && list && list.length) zones.push(list[0]);
        callService("GetSources", {}, function (list) {
            for (var i = 0; list && i < list.length; i++) if (list[i].SourceType != 0) sources.push(list[i]);
            refresh();
            setInterval(refresh, parseInt($("HFPollDelay").value, 10) || 5000);
        });
    });
});
