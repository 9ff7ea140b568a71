// The login to my.arbitr.ru: fills the manager's login and password and sends the form; the
// program goes on with the chain once the page has the user's cabinet.
function process(login, password) {
    var inputs = document.getElementsByTagName('input'), form = null;
    for (var i = 0; i < inputs.length; i++) {
        if (inputs[i].type == 'password') { if (password) inputs[i].value = password; form = inputs[i].form; }
        else if ((inputs[i].type == 'text' || inputs[i].type == 'email') && login) inputs[i].value = login;
    }
    if (form && login && password) form.submit();
}
