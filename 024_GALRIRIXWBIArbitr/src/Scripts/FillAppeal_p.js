// The appeal's form: the court, the case, the debtor, the manager's name and contacts, the SRO's
// and the correspondence addresses, the signer.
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
    fillFields(['CourtName', 'CourtNumber', 'DeptorName', 'LastName', 'FirstName', 'MiddleName', 'Phone', 'Cellphone', 'fax', 'email', 'sro_region', 'sro_district', 'sro_city', 'sro_street', 'sro_house', 'sro_corps', 'sro_office', 'sro_zipcode', 'correspndnc_region', 'correspndnc_district', 'correspndnc_city', 'correspndnc_street', 'correspndnc_house', 'correspndnc_corps', 'correspndnc_office', 'correspndnc_zipcode', 'SignerName'], arguments);
}
