' Defines the authorised-body counterpart action on top of EContact, pairing a shared list of
' three parameter identities with matching Tag values on the inherited fields.
Imports GALRIRIX.ReportLib

<OfficeAddin.Action("Уполномоченный орган", "Уполномоченный_орган")> _
Public Class ECommissioner
    Inherits EContact
    ''' <summary>
    ''' Every instance shares this one array, and the ParamIdentities getter returns it directly.
    ''' </summary>
    Protected Friend Shared _ParamIdentities As Long() = New Long() {30, 12, 435}

    Public Overrides ReadOnly Property ParamIdentities() As Long()
        Get
            Return _ParamIdentities
        End Get
    End Property
    ''' <summary>
    ''' Tags must equal _ParamIdentities, in order name, address, genitive name: 30, 12, 435.
    ''' </summary>
    Public Sub New()
        MyBase.New("Уполномоченный_орган", ElementKind.Variable, "Контрагент-Уполномоченный орган")
        shortName.Tag = 30
        address.Tag = 12
        shortNameRP.Tag = 435
    End Sub
End Class
