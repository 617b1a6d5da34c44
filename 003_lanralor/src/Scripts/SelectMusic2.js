// Music browser (SelectMusic2.aspx): the zone's music collections and their items from
// CynenixService.svc, Play Now and Add to Queue on each, and the search that arrives in
// searchTextHF (LanraLorSvc.asmx).
window.addEventListener("load", function () {
    var zone = pageZone(), shown = null, path = [], box = document.createElement("div");
    function $(id) { return document.getElementById(id); }
    box.id = "musicBrowser";
    box.innerHTML = "<div><a href='Default.aspx'>Main Page</a> <a href='ViewMusicQueue.aspx'>View Queue</a> " +
        "<input type='button' id='musicBack' value='Back'></div>" +
        "<div id='musicTitle' class='pageSubTitle'></div><div id='musicMessage'></div><div id='musicItems'></div>";
    $("selectMusicFrm").appendChild(box);

    function show(collection, title) {
        shown = collection;
        var items = collection && collection.MediaItems || [], html = "";
        for (var i = 0; i < items.length; i++) {
            var name = htmlText(items[i].Name);
            html += "<div class='musicItem'>" + ((items[i].Flags & 8) ? "<a href='#' data-i='" + i + "' data-act='open'>" + name + "</a>" : name) +
                " <input type='button' data-i='" + i + "' data-act='0' value='Play Now'> <input type='button' data-i='" + i + "' data-act='1' value='Add to Queue'></div>";
        }
        $("musicTitle").innerHTML = htmlText(title || (collection ? collection.Name : ""));
        $("musicItems").innerHTML = html || "No items.";
    }
    function search(text) {
        callService("SearchMediaCollectionByZone", { ZoneID: zone, SearchText: text }, function (found) {
            if (shown) path.push(shown);
            show(found, "Search: " + text);
        });
    }

    handleClick("musicItems", function (el, e) {
        var t = e.target.closest("[data-act]");
        if (!t) return;
        var item = shown.MediaItems[t.getAttribute("data-i")], act = t.getAttribute("data-act");
        if (act == "open") {
            callCynenix("GetMediaCollection2", { CollectionID: item.ID, StartIndex: 0, MaxItems: 100, Filter: "" }, function (c) {
                path.push(shown);
                show(c);
            });
        } else {
            callService("PlayMediaCollectionOrItem", { ZoneID: zone, ItemID: item.ID, Filter: "", AddToQueue: parseInt(act, 10) }, function () {
                $("musicMessage").innerHTML = htmlText((act == "0" ? "Playing " : "Added to the queue: ") + item.Name);
            });
        }
    });
    handleClick("musicBack", function () { if (path.length) show(path.pop()); });

    callCynenix("GetMusicServicesForZone2", { ZoneID: zone }, function (root) {
        show(root);
        if ($("searchTextHF").value) search($("searchTextHF").value);
    });
});
