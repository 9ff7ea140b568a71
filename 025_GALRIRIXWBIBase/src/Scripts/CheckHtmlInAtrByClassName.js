// A rule: checkHTML(className, innerHTML) tells whether an element of this class holds this HTML.
function checkHTML(className, innerHTML) {
    var all = document.getElementsByTagName('*');
    for (var i = 0; i < all.length; i++)
        if ((' ' + all[i].className + ' ').indexOf(' ' + className + ' ') != -1 && all[i].innerHTML.indexOf(innerHTML) != -1) return true;
    return false;
}
