' Registers a bank counterpart as an add-in action: an EContact subclass that reports three
' parameter identities and stamps the same numbers onto its inherited name, address and
' genitive-name fields.
Imports GALRIRIX.ReportLib

<OfficeAddin.Action("Банк", "Банк")> _
Public Class EBank
    Inherits EContact
    Protected Friend Shared _ParamIdentities As Long() = New Long() {23, 3, 431}

    Public Overrides ReadOnly Property ParamIdentities() As Long()
        Get
            Return _ParamIdentities
        End Get
    End Property
    ''' <summary>
    ''' Tags must equal _ParamIdentities: name 23, address 3, genitive name 431.
    ''' </summary>
    Public Sub New()
        MyBase.New("Банк", ElementKind.Variable, "Контрагент-Банк")
        shortName.Tag = 23
        address.Tag = 3
        shortNameRP.Tag = 431
    End Sub
End Class
