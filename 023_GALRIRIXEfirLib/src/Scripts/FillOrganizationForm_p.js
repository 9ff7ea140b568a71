// The debtor organisation's card: fills its names, INN, OGRN, OKPO, addresses, phone and category.
// Sets the page's fields named by the parameters (an input, select or text area whose id or name
// holds the parameter's name) to the values given in the same order; empty values are left out.
function fillFields(names, values) {
    var tags = ['input', 'select', 'textarea'];
    for (var i = 0; i < names.length; i++) {
        if (values[i] === undefined || values[i] === null || values[i] === '') continue;
        for (var t = 0; t < tags.length; t++) {
            var els = document.getElementsByTagName(tags[t]);
            for (var j = 0; j < els.length; j++) {
                var key = (els[j].id || '') + ' ' + (els[j].name || '');
                if (key.toLowerCase().indexOf(names[i].toLowerCase()) != -1) {
                    els[j].value = values[i];
                    if (els[j].fireEvent) els[j].fireEvent('onchange');
                }
            }
        }
    }
}

function process() {
    fillFields(['fullName', 'ShortName', 'inn', 'ogrn', 'okpo', 'urAddress', 'PostAddress', 'Phone', 'OrganizationCategory'], arguments);

}
