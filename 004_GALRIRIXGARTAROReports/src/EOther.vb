' Declares the fiscal-body counterpart action, an EContact whose ParamIdentities array and
' constructor-assigned field tags hold identical values.
Imports GALRIRIX.ReportLib

<OfficeAddin.Action("Фискальный орган", "Фискальный_орган")> _
Public Class EOther
    Inherits EContact
    ''' <summary>
    ''' The name identity 139 is numerically larger than the address identity 138, but it still
    ''' comes first here to line up with shortName.Tag.
    ''' </summary>
    Protected Friend Shared _ParamIdentities As Long() = New Long() {139, 138, 434}
    Public Overrides ReadOnly Property ParamIdentities() As Long()

        Get
            Return _ParamIdentities
        End Get
    End Property

    ''' <summary>
    ''' Tags must equal _ParamIdentities, in order name, address, genitive name: 139, 138, 434.
    ''' </summary>
    Public Sub New()
        MyBase.New("Фискальный_орган", ElementKind.Variable, "Контрагент-Фискальный орган")
        shortName.Tag = 139
        address.Tag = 138
        shortNameRP.Tag = 434
    End Sub
End Class
