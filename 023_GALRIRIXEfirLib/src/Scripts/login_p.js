// The EFRSB login page: fills the manager's login and password and sends the form.
function process(login, password) {
    var inputs = document.getElementsByTagName('input'), form = null;
    for (var i = 0; i < inputs.length; i++) {
        if (inputs[i].type == 'password') { inputs[i].value = password; form = inputs[i].form; }
        else if (inputs[i].type == 'text' && /login|user/i.test(inputs[i].id + ' ' + inputs[i].name)) inputs[i].value = login;
    }
    if (form) form.submit();
}
