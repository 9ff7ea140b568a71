// The bridge of ManagerSearchForm2 (ManagerSearchBridge), whose three pages (registration, a manager
// added, the workplace moved) offer the same commands.
var manager = '{"fio": "", "lastName": "", "firstName": "", "middleName": "", "efrsb_numb": "", "inn": "", "email": "", "phone": "", "sroName": "", "sro_title": "", "sroRegNum": "", "sro_inn": "", "sro_ogrn": "", "sro_adress": "{\\"index\\": \\"\\", \\"subject\\": \\"\\", \\"locality\\": \\"\\", \\"address\\": \\"\\"}"}';
var managerSearchCommands = [["VerifyConnection"], ["openPublicLink", [{ name: "url" }]], ["saveManagerInfo", [{ name: "json", json: true, value: manager }]],
    ["saveProxySettings", [{ name: "json", json: true, value: '{"useProxy": false, "address": "", "port": "", "login": "", "password": ""}' }]],
    ["closeForm"], ["sendConfirmCode", [{ name: "login" }, { name: "loginType", value: "phone" }]],
    ["verifyConfirmCode", [{ name: "login" }, { name: "code" }, { name: "loginType", value: "phone" }]], ["sendConfirmCodeTrial", [{ name: "phone" }]],
    ["ContractStart", [{ name: "json", json: true, value: '{"Lastname": "", "Firstname": "", "Middlename": "", "INN": "", "EFRSB_Number": "", "ManagerRegType": 1, "Phone": ""}' }]],
    ["ContractReg", [{ name: "code" }]], ["ContractRegEmail", [{ name: "email" }]], ["ContractRegConfirm", [{ name: "json", json: true, value: manager }]],
    ["getEdition"], ["getDataOfTrialManager"], ["openLink", [{ name: "url" }]], ["OpenSupportLink", [{ name: "articleIdText" }]], ["getAccountLogin"],
    ["sendBlockingCode", [{ name: "login" }, { name: "loginType", value: "phone" }]],
    ["verifyBlockingCode", [{ name: "login" }, { name: "loginType", value: "phone" }, { name: "code" }]], ["exitApp"],
    ["transferWorkplace", [{ name: "data" }]], ["log", [{ name: "message" }]], ["isNeedConfirmData"], ["openProxySettings"],
    ["GetSupportEmail"], ["GetInfoEmail"], ["IsWindowsServer"]];
