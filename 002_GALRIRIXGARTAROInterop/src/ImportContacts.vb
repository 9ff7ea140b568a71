' Sets up the Excel import of contacts. Init trims the list returned by
' Settings.PossibilitiesStatic down to Specification entries, then builds the wizard settings with
' a ContactsHome on the global connection, the subject panel set and the shared length checker.
' ShowDialog opens WizardFormGARTARO with a ConflictResover attached. The checker is built once by
' CreateChecker and reused by every import.
Imports GALRIRIX.Economic.Subjects.Import
Imports GALRIRIX.Economic.Objects.Import

Namespace GALRIRIX.GARTARO.Interop
    Public Class ImportContacts
        Inherits ImportFromExcel
        ''' <summary>
        ''' Shared, so it is created once when the class initializes and every ImportContacts
        ''' instance uses the same limits.
        ''' </summary>
        Friend Shared LengthChecker As Economic.Subjects.Smart.LengthFieldsChecker = CreateChecker()

        Public Sub New(ByVal owner_form As Form)
            MyBase.New(owner_form)
        End Sub

        Protected Overrides Function Init() As Economic.Import.ImportSettings
            ' The loop removes items in place from the list returned by
            ' Settings.PossibilitiesStatic.
            Dim my_possibility As ArrayList = Settings.PossibilitiesStatic
            Dim index As Integer = 0
            ' Index advances only when an item is kept, because RemoveAt shifts later items down;
            ' for [Spec, X, Spec], X at 1 is removed and index 1 then holds the second Spec.
            Do While index < my_possibility.Count
                If Not TypeOf (my_possibility.Item(index)) Is Economic.Import.Xls.Specification Then
                    my_possibility.RemoveAt(index)
                Else
                    index += 1
                End If
            Loop
            Return New Economic.Import.ImportSettings() With _
            {.Home = New ContactsHome(GALRIRIX.GARTARO.Data.DBCommon.g_Connection),
             .SelectPanelItem = New Economic.Subjects.Import.SelectPanelItem(),
             .Checker = LengthChecker,
             .TitleWizard = "Импорт контрагентов"}
        End Function

        Protected Overrides Function ShowDialog(ByVal import_settings As Economic.Import.ImportSettings) As DialogResult
            Dim form As New WizardFormGARTARO(import_settings)
            ' The resolver is attached before the wizard is shown.
            form.m_ConflictResolver = New ConflictResover()
            Return form.ShowDialog(Me._owner_form)
        End Function
        ''' <summary>
        ''' Combines the address, legal person, natural person, two additional-data and custom field
        ''' checkers into one common checker, wraps it in the Smart checker, and then assigns the
        ''' maximum lengths.
        ''' </summary>
        Shared Function CreateChecker() As Economic.Subjects.Smart.LengthFieldsChecker
            Dim addrs As New Economic.Subjects.AddressLengthFieldsChecker()
            Dim ce_legal As New Economic.Subjects.LegalPersonLengthFieldsChecker()
            Dim ce_natural As New Economic.Subjects.NaturalPersonLengthFieldsChecker()
            Dim natural_add As New Economic.Subjects.AdditinalDataNaturalPersonFieldsChecker()
            Dim legal_add As New Economic.Subjects.AdditionalDataLegalPersonFieldsChecker()
            Dim cst As New Economic.Subjects.CustomFieldsChecker()
            Dim common As New Economic.Subjects.LengthFieldsChecker(addrs, ce_legal, ce_natural, legal_add, natural_add, cst)
            Dim sc As New Economic.Subjects.Smart.LengthFieldsChecker(common)
            addrs.MaxLength_AddresLine = 255
            addrs.MaxLength_City = 100
            addrs.MaxLength_Province = 255
            ' Zip codes are limited to 6 characters.
            addrs.MaxLength_ZipCode = 6

            'ce
            ce_legal.MaxLength_Name = 255
            ce_legal.MaxLength_ShortName = 200
            ce_natural.MaxLength_FirstName = 50
            ce_natural.MaxLength_LastName = 50
            ce_natural.MaxLength_MiddleName = 50


            'common
            common.MaxLength_EMail = 255
            common.MaxLength_Note = 255
            common.MaxLength_Phone = 100
            Return sc
        End Function

    End Class

    Public Class ConflictResover
        Implements GALRIRIX.Economic.Import.IResolver

        Public Function ResolveMerge(ByVal t As GALRIRIX.BLL.ITransaction, ByVal old As GALRIRIX.Economic.Import.IEconomicItem, ByVal merged As GALRIRIX.Economic.Import.IEconomicItem) As GALRIRIX.Economic.Import.IEconomicItem Implements GALRIRIX.Economic.Import.IResolver.ResolveMerge
            Return Nothing
        End Function
    End Class

End Namespace
