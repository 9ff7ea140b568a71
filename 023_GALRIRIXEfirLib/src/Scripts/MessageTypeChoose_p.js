// The new message's page: picks the debtor by its INN and the message's type by its name, then goes on.
function process(inn, messageType) {
    var links = document.getElementsByTagName('a');
    for (var i = 0; i < links.length; i++)
        if ((links[i].innerText || links[i].textContent || '').indexOf(inn) != -1) { links[i].click(); break; }
    var selects = document.getElementsByTagName('select');
    for (var s = 0; s < selects.length; s++)
        for (var o = 0; o < selects[s].options.length; o++)
            if (selects[s].options[o].text == messageType) { selects[s].selectedIndex = o; if (selects[s].fireEvent) selects[s].fireEvent('onchange'); }
    var buttons = document.getElementsByTagName('input');
    for (var b = 0; b < buttons.length; b++)
        if (buttons[b].type == 'submit' && /next|далее/i.test(buttons[b].id + ' ' + buttons[b].value)) { buttons[b].click(); break; }
}
