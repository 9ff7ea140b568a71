' Grid page of creditor contacts for the current DeptorID that can also build new contacts from
' web-analytics lookups. The constructor limits the analytics search to the Kreditor category.
' CreateDialogNewObjectOfAnalytics turns a found ContactLite into a stored contact row whose
' lastname, firstname and middlename hold the name, bank_bik and bank_korrschet. That row is
' written and logged before any dialog opens, and it is deleted again if the dialog is not
' confirmed.
Imports GALRIRIX.GARTARO.Analytics.Serialization
Imports GALRIRIX.Common.UI.Grids
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.UIBase

Namespace CreditorClaims
Public Class CreditOrganizationGrid
    Inherits GridPageBase

    Public Sub New()
        Title = "Кредитные организации"
        IsCreateNewObject = True
        Analytics.CategorySearch = DBCommon.AnalyticsSearchCategories.Kreditor.ToString() 'поиск только в веб-аналитике
        Analytics.SearchInAnalytics = True 'поиск контакта из веб-аналитики только в аналитиках а не во всём контакте
        ' Only ContactFullName has a header. The other thirteen columns carry the two address
        ' sets, inn, ogrn and the three name fields with empty headers.
        Columns = {
                     New ColumnInfo("ContactFullName", "Наименование", 100, True, True, GridColumnTypes.Text, Xceed.Grid.SortDirection.Ascending, 0),
                     New ColumnInfo("post_index", String.Empty, 100, True, False, GridColumnTypes.Text),
                     New ColumnInfo("region1", String.Empty, 100, True, False, GridColumnTypes.Text),
                     New ColumnInfo("city", String.Empty, 100, True, False, GridColumnTypes.Text),
                     New ColumnInfo("a_address", String.Empty, 100, True, False, GridColumnTypes.Text),
                     New ColumnInfo("inn", String.Empty, 100, True, False, GridColumnTypes.Text),
                     New ColumnInfo("ogrn", String.Empty, 100, True, False, GridColumnTypes.Text),
                     New ColumnInfo("post_index2", String.Empty, 100, True, False, GridColumnTypes.Text),
                     New ColumnInfo("region2", String.Empty, 100, True, False, GridColumnTypes.Text),
                     New ColumnInfo("city2", String.Empty, 100, True, False, GridColumnTypes.Text),
                     New ColumnInfo("a_address2", String.Empty, 100, True, False, GridColumnTypes.Text),
                     New ColumnInfo("lastname", String.Empty, 100, True, False, GridColumnTypes.Text),
                     New ColumnInfo("firstname", String.Empty, 100, True, False, GridColumnTypes.Text),
                     New ColumnInfo("middlename", String.Empty, 100, True, False, GridColumnTypes.Text)
                 }
    End Sub

    Public Overrides Function LoadData() As DataTable
        CheckGARTAROState()
        ' Rows come from the Contact table of ContactBO.GetBankWithoutAccount for the current
        ' DeptorID.
        Return ContactBO.GetBankWithoutAccount(DeptorID).Contact
    End Function

    Public Overrides Function CreateDialogNewObject() As System.Windows.Forms.Form
        Return New CreditorContactDialog(DBCommon.ContactType.Kreditor)
    End Function

    ''' <summary>
    ''' Returns Nothing when GetContactJuridical yields nothing or when the edit dialog ends with
    ''' anything but OK; otherwise it returns the new row, which ContactBO.Create has already saved.
    ''' The dialog needs both showForms and forcedShowForms, and forcedShowForms is set to True when
    ''' the name or BIK is empty, so an incomplete bank always reaches the dialog when showForms is
    ''' True.
    ''' </summary>
    Public Overrides Function CreateDialogNewObjectOfAnalytics(ByVal contact As ContactLite, ByVal showForms As Boolean, Optional ByVal forcedShowForms As Boolean = True) As DataRow
        Dim full_info As ContactFull = GetContactJuridical(contact)

        If Not IsNothing(full_info) Then
            Dim noEditContact As Boolean = False, dataSet As New GALRIRIX.GARTARO.Data.ContactDS(), newContact As GALRIRIX.GARTARO.Data.ContactDS.ContactRow = ContactBO.NewContactRow(dataSet) 'создаём кантакт и записываем в него аттрибуты из анализатора
            newContact.email = full_info.email
            newContact.fax = full_info.fax
            newContact.fulladdress = full_info.address
            newContact.inn = full_info.inn
            newContact.director = full_info.fio

            ' A kpp of one to six characters is cleared; for example, "12345" becomes empty. Null,
            ' empty and values of seven or more characters are copied unchanged.
            If Not String.IsNullOrEmpty(full_info.kpp) AndAlso full_info.kpp.Length < 7 Then
                newContact.kpp = String.Empty
            Else
                newContact.kpp = full_info.kpp
            End If

            newContact.ogrn = full_info.ogrn
            newContact.phone = full_info.phone


            'разбиваем адрес по составляющим и записываем адрес 
            SplitContactAddresses(full_info, newContact.post_index, newContact.region1, newContact.city, newContact.a_address, newContact.post_index2, newContact.region2, newContact.city2, newContact.a_address2)


            ' The type is fixed to Kreditor whatever the analytics record contains.
            newContact.type_id = DBCommon.GetGuid(DBCommon.ContactType.Kreditor)

            Dim name As String = String.Empty 'записываем в таблицу банка необходимые аттрибуты
            ' The short title wins when present. With stitle empty, the full title goes into both
            ' lastname and ContactFullName.
            If String.IsNullOrEmpty(full_info.stitle) Then
                name = full_info.title
            Else
                name = full_info.stitle
            End If
            newContact.lastname = name
            newContact.ContactFullName = name
            newContact.middlename = full_info.bank_korrschet
            newContact.firstname = full_info.bank_bik

            ' A missing name or BIK does not stop creation; it only forces the dialog further
            ' down.
            If String.IsNullOrEmpty(newContact.lastname) OrElse String.IsNullOrEmpty(newContact.firstname) Then noEditContact = True

            dataSet.Contact.AddContactRow(newContact)


            ' The contact is persisted before the user sees it, so a cancel below has to delete it
            ' again.
            ContactBO.Create(dataSet, Nothing)
            ' Creation is logged with the ManProcId from the main menu controller's state, while
            ' the deletion log below uses this page's ManProcId.
            ContactLogger.LogContact(dataSet, "Создана запись ", CType(GARTAROBaseController.Instance, MainMenuController).GARTAROState.ManProcId)

            If noEditContact Then forcedShowForms = noEditContact 'Делаем isNew фейковым, т.к. поля банка заполнены не все
            ' The dialog edits the contact_id that was just saved; any result other than OK rolls
            ' the creation back.
            If showForms AndAlso forcedShowForms AndAlso (New CreditorContactDialog(True, newContact.contact_id, ManProcId, False, False).ShowDialog() <> DialogResult.OK) Then
                ContactBO.Delete(newContact.contact_id)
                ' The deletion is logged with an empty message.
                ContactLogger.LogContact(dataSet, "", ManProcId)
                Return Nothing
            End If
            Return newContact

        Else
            Return Nothing
        End If
    End Function
End Class
End Namespace
