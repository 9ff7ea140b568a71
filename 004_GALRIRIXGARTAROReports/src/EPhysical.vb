Imports GALRIRIX.ReportLib
Imports GALRIRIX.ReportLib.OfficeAddin

<Action("Гражданин", "Гражданин")> _
Public Class EPhysical : Inherits GARTAROElement

    <Action("ФИО"), GARTAROAttribute(552L, "ФИО", "____________")> protected fio As Attribute
    <Action("ФИО (род. пад.)"), GARTAROAttribute(553L, "ФИО.Род", "________________________")> protected fioRod As Attribute
    <Action("ФИО (твор. пад.)"), GARTAROAttribute(554L, "ФИО.Твор", "________________________")> protected fioTvor As Attribute
    <Action("ФИО (дат. пад.)"), GARTAROAttribute(561L, "ФИО.Дат", "________________________")> protected fioDat As Attribute
    <Action("И.О. Фамилия"), GARTAROAttribute(580L, "ИО_Фамилия", "________________________")> protected fioShortname As Attribute

    <Action("СНИЛС"), GARTAROAttribute(559L, "СНИЛС", "________________")> protected snils As Attribute
    <Action("ИНН"), GARTAROAttribute(20L, "ИНН", "________________")> Protected inn As Attribute

    <Action("Адрес регистрации с текстом"), GARTAROAttribute(615L, "Адрес_рег_с_текстом", "регистрация по месту жительства: ________________________")> Protected addressWithText As Attribute

    Protected _regAddress As EPhysicalRegAddress = Nothing
    Protected _actualAddress As EPhysicalActualAddress = Nothing
    Protected _passport As EPhysicalPassport = Nothing

    <Action("Sep2", "Sep2", ActionTypes.Separator)> Private _sep2 As Object

    ''' <summary>
    ''' These are the identities from the GARTAROAttribute declarations above (20, 552, 553, 554, 561,
    ''' 559, 580, 615). Add a new attribute's identity here too.
    ''' </summary>
    Private ReadOnly _ownParamIdentities As Long() = { _
                                      20L, _
                                      552L, _
                                      553L, _
                                      554L, _
                                      561L, _
                                      559L, _
                                      580L, _
                                      615L _
                                    }

    ''' <summary>
    ''' Returns this element's eight identities followed by the passport's identities and those of the other children.
    ''' </summary>
    Public Overrides ReadOnly Property ParamIdentities() As Long()
        Get
            Dim lst As New List(Of Long)
            lst.AddRange(_ownParamIdentities)
            ' VB names are case-insensitive, so this reads EPhysicalPassport._ParamIdentities.
            lst.AddRange(EPhysicalPassport._paramIdentities)
            ' The registration address has no parameter numbers (its tags are 0); the actual
            ' address uses 305, 306 and 307.
            lst.AddRange(New Long() {305L, 306L, 307L})
            lst.AddRange(EPhysicalPrimaryAccount._ParamIdentities)
            lst.AddRange(EPhysicalBankAccount._ParamIdentities)
            ' Each call builds a fresh array, so a caller that changes it does not alter _ownParamIdentities.
            Dim lstArray() As Long = lst.ToArray
            Return lstArray
        End Get
    End Property


    ''' <summary>
    ''' Each child is appended only here, and the order of these calls fixes the child order.
    ''' </summary>
    Public Sub New()
        MyBase.New("Гражданин", ElementKind.Parent, "Гражданин-должник")

        AppendChild(New EPhysicalRegAddress())
        AppendChild(New EPhysicalActualAddress())
        AppendChild(New EPhysicalPassport())
        AppendChild(New EPhysicalPrimaryAccount())
        AppendChild(New EPhysicalBankAccount())
    End Sub

    Protected _primAccount As EPhysicalPrimaryAccount = Nothing

    Protected _nonopAccount As EPhysicalBankAccount = Nothing

End Class
