// Before a message: check() tells whether the debtor person's card holds the name and INN.
function check() { return filled(['LastName', 'FirstName', 'inn']); }
function filled(names) {
    var inputs = document.getElementsByTagName('input');
    for (var n = 0; n < names.length; n++) {
        var found = false;
        for (var i = 0; i < inputs.length; i++)
            if (((inputs[i].id || '') + ' ' + (inputs[i].name || '')).toLowerCase().indexOf(names[n].toLowerCase()) != -1 && inputs[i].value != '') found = true;
        if (!found) return false;
    }
    return true;
}
