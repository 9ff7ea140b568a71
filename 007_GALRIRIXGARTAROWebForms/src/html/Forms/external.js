// Shared by the pages under html/Forms, which the program's forms show in their WebBrowser.
// The page calls the form's bridge through window.external; a bridge method that answers later
// returns a callback id, and the form answers through window.externalObj.success/fail(id, data).
window.externalObj = {
    pending: {},
    wait: function (id, done) { this.pending[id] = done; },
    success: function (id, data) { this.finish(id, data, true); },
    fail: function (id, data) { this.finish(id, data, false); },
    finish: function (id, data, ok) {
        var done = this.pending[id];
        delete this.pending[id];
        show((ok ? "" : "Ошибка: ") + (data == null ? "" : data));
        if (done) done(data, ok);
    }
};

function show(value) {
    var out = document.getElementById("result");
    if (out) out.value = value == null ? "" : String(value);
}

function valueOf(id) {
    return document.getElementById(id).value;
}

// Adds a button for the bridge method `name`, with a field for each of its parameters (each
// holding its default, e.g. the JSON the method reads, or what the bridge method `from` gives;
// `bool` makes it a check box; `content` takes the page's answer field);
// `later` marks a method that answers later.
function addCommand(name, params, later, done) {
    var box = document.getElementById("commands");
    var line = document.createElement("div");
    var fields = [];
    params = params || [];
    for (var i = 0; i < params.length; i++) {
        if (params[i].content) { fields.push(document.getElementById("content")); continue; }
        var input = document.createElement(params[i].json ? "textarea" : "input");
        if (params[i].bool) input.type = "checkbox";
        input.title = params[i].name;
        input.value = params[i].from ? callBridge(params[i].from, []) : params[i].value || "";
        line.appendChild(input);
        fields.push(input);
    }
    var button = document.createElement("button");
    button.innerHTML = name;
    button.onclick = function () {
        var args = [];
        for (var j = 0; j < fields.length; j++) args.push(fields[j].type == "checkbox" ? fields[j].checked : fields[j].value);
        var answer = callBridge(name, args);
        if (later) window.externalObj.wait(answer, done); else { show(answer); if (done) done(answer); }
    };
    line.insertBefore(button, line.firstChild);
    box.appendChild(line);
}

function callBridge(name, args) {
    var bridge = window.external;
    switch (args.length) {
        case 0: return bridge[name]();
        case 1: return bridge[name](args[0]);
        case 2: return bridge[name](args[0], args[1]);
        case 3: return bridge[name](args[0], args[1], args[2]);
        default: return bridge[name](args[0], args[1], args[2], args[3]);
    }
}

// The plain layout every page shares: the data the form hands the page (read by `getter`, a bridge
// method, where there is one), the field the form reads back (starting from that data, or from
// `answer`, the JSON shape the form reads, where the two differ), the page's commands
// ([name, params, later] each), and the last answer. `ready` runs once the page is built.
function formPage(getter, commands, ready, answer) {
    window.onload = function () {
        document.body.innerHTML = '<h3>' + document.title + '</h3>' +
            '<p>Данные формы:<br><textarea id="given" rows="6" cols="100" readonly></textarea></p>' +
            '<p>Ответ странице:<br><textarea id="content" rows="8" cols="100"></textarea></p>' +
            '<div id="commands"></div><p>Результат:<br><textarea id="result" rows="4" cols="100" readonly></textarea></p>';
        var given = getter ? callBridge(getter, []) : "";
        document.getElementById("given").value = given == null ? "" : String(given);
        setContent(answer === undefined ? given : answer);
        for (var i = 0; i < commands.length; i++) addCommand(commands[i][0], commands[i][1], commands[i][2]);
        if (ready) ready();
    };
}

function setContent(value) {
    document.getElementById("content").value = value == null ? "" : String(value);
}

function contentOfPage() {
    return valueOf("content");
}

// What every form built on WebBrowserFormBase (007) offers its page besides its own members.
var baseCommands = [["GetFormName"], ["CloseForm"], ["ShowWarning", [{ name: "messageText" }]], ["ShowInfo", [{ name: "messageText" }]],
    ["ShowYesNo", [{ name: "messageText" }]], ["ShowError", [{ name: "message" }, { name: "ex" }]], ["IsGARTARO"], ["GetToken"],
    ["GetTextToPadezh", [{ name: "text" }, { name: "padezh" }]], ["AjaxRequest", [{ name: "url" }]], ["SendScreenToGoogleAnalitycs", [{ name: "screenName" }]]];

// What every view built on 010's BrowserContentView offers its page besides its own members.
var viewCommands = [["GetViewName"], ["IsGARTARO"], ["SaveToGARTARO", [{ name: "json", content: true }]], ["LogError", [{ name: "message" }, { name: "ex" }]],
    ["LogDebug", [{ name: "message" }]], ["LogInfo", [{ name: "message" }]], ["AlertInfo", [{ name: "message" }]], ["AlertWarning", [{ name: "message" }]],
    ["AlertYesNo", [{ name: "message" }]], ["AlertError", [{ name: "message" }, { name: "ex" }]], ["GetToken"], ["GetSupportEmail"], ["GetInfoEmail"], ["GetVersion"]];

// A request the form's ajax helper (006) sends for the page: the options object it reads (url,
// type, data); the answer comes back through ajax_callback(status, text).
function addAjaxCommand(name) {
    addCommand(name, [{ name: "url" }, { name: "type", value: "GET" }, { name: "data" }], false);
    var line = document.getElementById("commands").lastChild;
    line.firstChild.onclick = function () {
        var fields = line.getElementsByTagName("input");
        callBridge(name, [{ url: fields[0].value, type: fields[1].value, data: fields[2].value }]);
    };
}

window.ajax_callback = function (status, text) { show(status + ": " + text); };
