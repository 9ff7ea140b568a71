' Defines a counterpart of arbitrary type as an add-in action over EContact, whose three parameter
' identities and constructor-set field tags must agree.
Imports GALRIRIX.ReportLib

<OfficeAddin.Action("Организация", "Организация")> _
Public Class EOrganization
    Inherits EContact
    ''' <summary>
    ''' Each instance reads this one shared array through ParamIdentities.
    ''' </summary>
    Protected Friend Shared _ParamIdentities As Long() = New Long() {411, 412, 433}
    Public Overrides ReadOnly Property ParamIdentities() As Long()

        Get
            Return _ParamIdentities
        End Get
    End Property
    ''' <summary>
    ''' Tags must equal _ParamIdentities, in order name, address, genitive name: 411, 412, 433.
    ''' </summary>
    Public Sub New()
        MyBase.New("Организация", ElementKind.Variable, "Контрагент произвольного типа")
        shortName.Tag = 411
        address.Tag = 412
        shortNameRP.Tag = 433
    End Sub
End Class
