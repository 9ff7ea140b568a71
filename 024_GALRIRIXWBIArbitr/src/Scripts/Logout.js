// Leaves the user's cabinet when the robot's window closes.
function logout() {
    var links = document.getElementsByTagName('a');
    for (var i = 0; i < links.length; i++)
        if (/logout|выход/i.test((links[i].href || '') + ' ' + (links[i].innerText || links[i].textContent || ''))) { links[i].click(); return true; }
    return false;
}
