' Grid page that lists contacts of one contact type and creates new contacts of that type, either
' through a dialog or from an analytics search result. The constructor stores the type, points the
' base class's analytics search at a matching category and defines the columns. LoadData then
' fetches contacts of the stored type. CreateDialogNewObjectOfAnalytics turns a found legal entity
' into a new contact row, saves and logs it, and may open an edit dialog; if that dialog is not
' confirmed, it deletes the saved contact again.
Imports GALRIRIX.GARTARO.Analytics.Serialization
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.Data.DBCommon
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.Common.UI.Grids
Imports GALRIRIX.GARTARO.Data

Namespace CreditorClaims
    Public Class ContactGrid
        Inherits GridPageBase

        ''' <summary>
        ''' Set once in the constructor; it drives the analytics category, the type filter in
        ''' LoadData and the type_id of every new row.
        ''' </summary>
        Private _contactType As ContactType
        Public Sub New(opForm_Title As String, opForm_contactType As GALRIRIX.GARTARO.Data.DBCommon.ContactType)
            _contactType = opForm_contactType
            Title = opForm_Title
            Me.IsCreateNewObject = True
            ' SEARCH and CLIENT only enable the analytics search without setting a category; any
            ' type not listed leaves the analytics settings untouched.
            Select Case opForm_contactType
                Case ContactType.SEARCH
                    Analytics.SearchInAnalytics = True
                Case ContactType.BANKRUPT
                    Analytics.CategorySearch = AnalyticsSearchCategories.bankrupts.ToString()
                    Analytics.SearchInAnalytics = True
                Case ContactType.BUYER
                    Analytics.CategorySearch = AnalyticsSearchCategories.buyers.ToString()
                    Analytics.SearchInAnalytics = True
                Case ContactType.CREDITOR
                    Analytics.CategorySearch = AnalyticsSearchCategories.creditors.ToString()
                    Analytics.SearchInAnalytics = True
                Case ContactType.CLIENT
                    Analytics.SearchInAnalytics = True
            End Select

            ' Only the first column has a caption and a sort order (ascending by full name); every
            ' other column gets an empty caption.
            Me.Columns = {New ColumnInfo("ContactFullName", "Наименование", isSortBy:=Xceed.Grid.SortDirection.Ascending),
                          New ColumnInfo("shortname", ""),
                          New ColumnInfo("post_index", ""),
                          New ColumnInfo("region1", ""),
                          New ColumnInfo("city", ""),
                          New ColumnInfo("a_address", ""),
                          New ColumnInfo("inn", ""),
                          New ColumnInfo("ogrn", ""),
                          New ColumnInfo("post_index2", ""),
                          New ColumnInfo("region2", ""),
                          New ColumnInfo("city2", ""),
                          New ColumnInfo("a_address2", ""),
                          New ColumnInfo("lastname", ""),
                          New ColumnInfo("firstname", ""),
                          New ColumnInfo("middlename", "")}
        End Sub

        ''' <summary>
        ''' Обновление данных таблицы по контактам
        ''' </summary>
        Public Overrides Function LoadData() As DataTable
            CheckGARTAROState()
            ' The state check runs first; only the Contact table of the dataset returned for the
            ' stored type's Guid feeds the grid.
            Return ContactBO.GetByTypeId(GetGuid(_contactType), Guid.Empty).Contact
        End Function

        Public Overrides Function CreateDialogNewObject() As Windows.Forms.Form
            Return New CreditorContactDialog(_contactType)
        End Function

        Public Overrides Function CreateDialogNewObjectOfAnalytics(b_contact As ContactLite, isFromDistributionList As Boolean, Optional forcedShowForms As Boolean = True) As DataRow
            ' When GetContactJuridical gives Nothing, no row is created and Nothing is returned.
            Dim contactFull As ContactFull = GetContactJuridical(b_contact)
            If IsNothing(contactFull) Then
                Return Nothing
            End If

            Dim needEdit As Boolean = False
            Dim ds As New ContactDS()
            Dim newRow As ContactDS.ContactRow = ContactBO.NewContactRow(ds)
            newRow.email = contactFull.email
            newRow.fax = contactFull.fax
            newRow.fulladdress = contactFull.address
            newRow.inn = contactFull.inn
            newRow.director = contactFull.fio
            ' A non-empty KPP shorter than seven characters is stored as empty; for example a
            ' five-character value becomes empty, while a nine-character one is kept as is.
            If Not String.IsNullOrEmpty(contactFull.kpp) AndAlso contactFull.kpp.Length < 7 Then
                newRow.kpp = String.Empty
            Else
                newRow.kpp = contactFull.kpp
            End If
            newRow.ogrn = contactFull.ogrn
            newRow.phone = contactFull.phone
            SplitContactAddresses(contactFull, newRow.post_index, newRow.region1, newRow.city, newRow.a_address, newRow.post_index2, newRow.region2, newRow.city2, newRow.a_address2)
            newRow.type_id = GetGuid(_contactType)
            Dim contactTitle As String
            ' The short title is preferred; the full title is used only when the short one is
            ' empty.
            If String.IsNullOrEmpty(contactFull.stitle) Then
                contactTitle = contactFull.title
            Else
                contactTitle = contactFull.stitle
            End If
            newRow.lastname = contactTitle
            newRow.ContactFullName = contactTitle
            ' For persons and buyers, an empty last name or first name forces the edit dialog; for
            ' buyers, firstname and middlename hold the bank BIK and correspondent account. For
            ' other types, only an empty last name forces it.
            If newRow.type_id = GetGuid(ContactType.PERSON) OrElse newRow.type_id = GetGuid(ContactType.BUYER) Then
                If newRow.type_id = GetGuid(ContactType.BUYER) Then
                    newRow.middlename = contactFull.bank_korrschet
                    newRow.firstname = contactFull.bank_bik
                End If
                If String.IsNullOrEmpty(newRow.lastname) OrElse String.IsNullOrEmpty(newRow.firstname) Then
                    isFromDistributionList = True
                End If
            ElseIf String.IsNullOrEmpty(newRow.lastname) Then
                isFromDistributionList = True
            End If
            ' The row is saved and logged before any dialog, which is why a cancelled dialog must
            ' delete it again below.
            ds.Contact.AddContactRow(newRow)
            ContactBO.Create(ds, Nothing)
            ContactLogger.LogContact(ds, "Создана запись ", CType(GARTAROBaseController.Instance, MainMenuController).GARTAROState.ManProcId)
            If isFromDistributionList Then
                needEdit = isFromDistributionList
            End If
            ' AndAlso means the dialog opens only when forcedShowForms and needEdit are both true.
            ' With forcedShowForms False, the contact is kept even if it needs editing. Any result
            ' other than OK deletes the saved contact, logs that with an empty message and returns
            ' Nothing.
            If forcedShowForms AndAlso needEdit AndAlso New CreditorContactDialog(True, newRow.contact_id, ManProcId, False, False).ShowDialog() <> DialogResult.OK Then
                ContactBO.Delete(newRow.contact_id)
                ContactLogger.LogContact(ds, "", ManProcId)
                Return Nothing
            End If
            ' The caller receives the row that was passed to ContactBO.Create.
            Return newRow
        End Function
    End Class
End Namespace
