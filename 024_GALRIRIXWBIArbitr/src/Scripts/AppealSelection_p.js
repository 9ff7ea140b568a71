// The new appeal: picks the appeal's kind by its name and the manager's and applicant's kinds by
// their positions in the lists, then hands on to the next action.
function process(appealName, auType, applicantType) {
    var links = document.getElementsByTagName('a');
    for (var i = 0; i < links.length; i++)
        if ((links[i].innerText || links[i].textContent || '').replace(/^\s+|\s+$/g, '') == (appealName || '').replace(/^\s+|\s+$/g, '')) { links[i].click(); break; }
    var selects = document.getElementsByTagName('select');
    if (selects.length > 0 && auType !== null && auType !== undefined && auType < selects[0].options.length) selects[0].selectedIndex = auType;
    if (selects.length > 1 && applicantType !== null && applicantType !== undefined && applicantType < selects[1].options.length) selects[1].selectedIndex = applicantType;
    window.external.ActnExecComplete('AppealSelection');
}
