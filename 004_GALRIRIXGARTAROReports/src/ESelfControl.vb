' Registers the self-regulating organisation counterpart as an add-in action built on EContact,
' reporting three parameter identities that the constructor also writes into its inherited fields'
' tags.
Imports GALRIRIX.ReportLib

<OfficeAddin.Action("Саморегулируемая организация", "СРО")> _
Public Class ESelfControl
    Inherits EContact

    Protected Friend Shared _ParamIdentities As Long() = New Long() {163, 164, 436}
    Public Overrides ReadOnly Property ParamIdentities() As Long()

        Get
            Return _ParamIdentities
        End Get
    End Property

    ''' <summary>
    ''' Tags must equal _ParamIdentities, in order name, address, genitive name: 163, 164, 436.
    ''' </summary>
    Public Sub New()
        ' The base name is the abbreviation given as the attribute's second string.
        MyBase.New("СРО", ElementKind.Variable, "Контрагент-Саморегулируемая организация")
        shortName.Tag = 163
        address.Tag = 164
        shortNameRP.Tag = 436
    End Sub
End Class
