' Declares the court counterpart action as an EContact whose ParamIdentities and constructor-set
' field tags carry the same three numbers in the same order.
Imports GALRIRIX.ReportLib

<OfficeAddin.Action("Cуд", "Суд")> _
Public Class ECourt
    Inherits EContact
    Protected Friend Shared _ParamIdentities As Long() = New Long() {397, 398, 430}
    Public Overrides ReadOnly Property ParamIdentities() As Long()

        Get
            Return _ParamIdentities
        End Get
    End Property
    ''' <summary>
    ''' Tags must equal _ParamIdentities: name 397, address 398, genitive name 430.
    ''' </summary>
    Public Sub New()
        ' The first argument repeats the attribute's second string, Суд.
        MyBase.New("Суд", ElementKind.Variable, "Контрагент-Суд")
        shortName.Tag = 397
        address.Tag = 398
        shortNameRP.Tag = 430
    End Sub
End Class
