' Non-primary settlement account child element: the constructor numbers seven inherited account
' attributes with Tag values, and the shared array repeats exactly those seven numbers so
' EPhysical can add them to its own ParamIdentities.
Imports GALRIRIX.ReportLib
Imports GALRIRIX.ReportLib.OfficeAddin

<Action("Неосновной расчетный счет", "Счета.Неосновной")> _
Public Class EPhysicalBankAccount : Inherits EPhysicalAccount

    Protected Friend Shared _ParamIdentities As Long() = New Long() _
                { _
                273L, _
                274L, _
                275L, _
                280L, _
                279L, _
                414L, _
                415L _
                }
    Sub New()
        MyBase.New("Счета.Неосновной", ElementKind.Child, "Неосновной расчетный счет")
        rs.Tag = 273
        bankName.Tag = 274
        bankAddress.Tag = 275
        ks.Tag = 280
        bik.Tag = 279
        inn.Tag = 414
        kpp.Tag = 415
    End Sub

End Class
