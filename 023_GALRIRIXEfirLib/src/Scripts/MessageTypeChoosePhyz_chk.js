// The debtors of the new message's page: check(inn) tells whether the debtor with this INN is already listed on the page.
function process() { }
function check(inn) {
    var cells = document.getElementsByTagName('td');
    for (var i = 0; i < cells.length; i++)
        if ((cells[i].innerText || cells[i].textContent || '').replace(/\s/g, '') == inn) return true;
    return false;
}
