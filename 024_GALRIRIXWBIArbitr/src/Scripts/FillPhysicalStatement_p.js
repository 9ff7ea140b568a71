// A person's statement of his bankruptcy: the court and the signer, the person, the debtors and
// the creditors (each as the program's JSON text).
// Sets the page's fields named by the parameters (an input, select or text area whose id or name
// holds the parameter's name) to the values given in the same order; empty values are left out.
function fillFields(names, values) {
    var tags = ['input', 'select', 'textarea'];
    for (var i = 0; i < names.length; i++) {
        if (values[i] === undefined || values[i] === null || values[i] === '') continue;
        for (var t = 0; t < tags.length; t++) {
            var els = document.getElementsByTagName(tags[t]);
            for (var j = 0; j < els.length; j++)
                if (((els[j].id || '') + ' ' + (els[j].name || '')).toLowerCase().indexOf(names[i].toLowerCase()) != -1) els[j].value = values[i];
        }
    }
}

function process() {
    fillFields(['CourtName', 'SignerName', 'person', 'debtors', 'creditors'], arguments);
}
