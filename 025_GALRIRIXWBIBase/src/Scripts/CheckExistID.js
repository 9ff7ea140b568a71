// A rule: check(id) tells whether the page holds the element with this id.
function check(id) { return document.getElementById(id) != null; }
