' Grid page for entering primary contact data, which can also create contacts from web-analytics
' lookups. The constructor limits the contact search to analytics.
' CreateDialogNewObjectOfAnalytics copies a found ContactLite's details into a new contact of type
' None, trimming the two name fields to 255 characters. That row is saved and logged before an
' optional edit dialog and deleted again if the dialog is not confirmed. Direct new entries open
' an empty CreditorContactDialog.
Imports GALRIRIX.GARTARO.Analytics.Serialization
Imports GALRIRIX.Common.UI.Grids
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.UIBase

Namespace CreditorClaims
Public Class PrimaryDataGrid
    Inherits GridPageBase

    Public Sub New()
        Title = "Заполнение первичных данных"
        IsCreateNewObject = True
        Analytics.SearchInAnalytics = True 'поиск контакта из веб-аналитики только в аналитиках а не во всём контакте
        ' Only ContactFullName has a header. The address, inn, ogrn and name columns travel with
        ' each row under empty headers.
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

    Public Overrides Function CreateDialogNewObject() As Form
        Return New CreditorContactDialog()
    End Function

    ''' <summary>
    ''' Returns Nothing if GetContactJuridical gives nothing or the dialog ends with anything but
    ''' OK; otherwise it returns the saved row. The dialog opens only when ableProjectGroup and pro
    ''' are both True; if either is False, the saved row is returned without review.
    ''' </summary>
    Public Overrides Function CreateDialogNewObjectOfAnalytics(ByVal foundContact As ContactLite, ByVal ableProjectGroup As Boolean, Optional ByVal pro As Boolean = True) As DataRow
        Dim full_info As ContactFull = GetContactJuridical(foundContact)

        If Not IsNothing(full_info) Then

            Dim dataSet As New GALRIRIX.GARTARO.Data.ContactDS(), newContact As GALRIRIX.GARTARO.Data.ContactDS.ContactRow = ContactBO.NewContactRow(dataSet) 'создаём кантакт и записываем в него аттрибуты из анализатора
            newContact.email = full_info.email
            newContact.fax = full_info.fax
            newContact.fulladdress = full_info.address
            newContact.inn = full_info.inn
            newContact.director = full_info.fio

            ' A kpp of one to six characters is cleared; for example, "12345" becomes empty. Null,
            ' empty and values of seven or more characters are copied as they are.
            If Not String.IsNullOrEmpty(full_info.kpp) AndAlso full_info.kpp.Length < 7 Then
                newContact.kpp = String.Empty
            Else
                newContact.kpp = full_info.kpp
            End If

            newContact.ogrn = full_info.ogrn
            newContact.phone = full_info.phone
            ' Title and short title are cut to their first 255 characters; for example, a
            ' 300-character title leaves 255 in lastname. Null and empty values pass through.
            If Not String.IsNullOrEmpty(full_info.title) AndAlso full_info.title.Length > 255 Then
                newContact.lastname = full_info.title.Substring(0, 255)
            Else
                newContact.lastname = full_info.title
            End If
            If Not String.IsNullOrEmpty(full_info.stitle) AndAlso full_info.stitle.Length > 255 Then
                newContact.shortname = full_info.stitle.Substring(0, 255)
            Else
                newContact.shortname = full_info.stitle
            End If
            ' ContactFullName keeps the full, untrimmed title.
            newContact.ContactFullName = full_info.title
            'разбиваем адрес по составляющим и записываем адрес 
            SplitContactAddresses(full_info, newContact.post_index, newContact.region1, newContact.city, newContact.a_address, newContact.post_index2, newContact.region2, newContact.city2, newContact.a_address2)

            ' The type is set to None whatever the analytics record describes.
            newContact.type_id = DBCommon.GetGuid(DBCommon.ContactType.None)
            dataSet.Contact.AddContactRow(newContact)
            ' Saved before the dialog, so a cancel below has to delete the row again.
            ContactBO.Create(dataSet, Nothing)
            ' Creation is logged with the main menu controller's ManProcId, while the deletion log
            ' below uses this page's ManProcId.
            ContactLogger.LogContact(dataSet, "Создана запись ", CType(GARTAROBaseController.Instance, MainMenuController).GARTAROState.ManProcId)
            If ableProjectGroup AndAlso pro AndAlso (New CreditorContactDialog(True, newContact.contact_id, ManProcId, False, False).ShowDialog() <> DialogResult.OK) Then
                ' The deletion is logged with an empty message.
                ContactBO.Delete(newContact.contact_id)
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
