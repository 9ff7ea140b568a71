// A rule: check(className) tells whether the page holds an element of this class.
function check(className) {
    var all = document.getElementsByTagName('*');
    for (var i = 0; i < all.length; i++)
        if ((' ' + all[i].className + ' ').indexOf(' ' + className + ' ') != -1) return true;
    return false;
}
