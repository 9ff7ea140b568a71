Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

Namespace CreditorClaims
''' <summary>
''' The card of a contact (creditor, court, bank, building participant): its names, codes, address,
''' phones, passport and bank requisites. OK saves the contact (a new one is created) and returns
''' DialogResult.OK; the callers reload what they show from ContactCache or from the database.
''' </summary>
Public Class CreditorContactDialog
    Inherits Form

    Private Shared ReadOnly Fields As String()() = {
        New String() {"lastname", "Фамилия / наименование"}, New String() {"firstname", "Имя"},
        New String() {"middlename", "Отчество"}, New String() {"shortname", "Краткое наименование"},
        New String() {"inn", "ИНН"}, New String() {"kpp", "КПП"}, New String() {"ogrn", "ОГРН"},
        New String() {"director", "Руководитель"}, New String() {"fulladdress", "Адрес"},
        New String() {"phone", "Телефон"}, New String() {"celphone", "Мобильный телефон"},
        New String() {"email", "Электронная почта"}, New String() {"passport_series", "Серия паспорта"},
        New String() {"passport_number", "Номер паспорта"}, New String() {"passport_given", "Кем выдан"},
        New String() {"bank_requisites", "Банковские реквизиты"}, New String() {"description", "Примечание"}}

    Private ReadOnly _boxes As New Dictionary(Of String, TextBox)
    Private ReadOnly _isNew As Boolean

    ''' <summary>The contact the card shows (one row).</summary>
    Public ReadOnly Property ContactCache As ContactDS
    Public ReadOnly Property ManProcId As Guid
    ''' <summary>The section the caller opened the card for (a court message's type).</summary>
    Public ReadOnly Property SectionName As String
    Public ReadOnly Property IsBuildingParticipant As Boolean

    Public Sub New()
        Me.New(DBCommon.ContactType.None)
    End Sub

    Public Sub New(ByVal contactType As DBCommon.ContactType)
        ContactCache = New ContactDS()
        Dim row = ContactBO.NewContactRow(ContactCache)
        ContactCache.Contact.AddContactRow(row)
        If contactType <> DBCommon.ContactType.None Then row.type_id = DBCommon.GetGuid(contactType)
        _isNew = True
        Build(False)
    End Sub

    Public Sub New(ByVal contactId As Guid)
        Me.New(contactId, Guid.Empty, False, False)
    End Sub

    Public Sub New(ByVal contactId As Guid, ByVal isReadOnly As Boolean)
        Me.New(contactId, Guid.Empty, isReadOnly, False)
    End Sub

    Public Sub New(ByVal contactId As Guid, ByVal sectionName As String)
        Me.New(contactId)
        Me.SectionName = sectionName
    End Sub

    Public Sub New(ByVal isNew As Boolean, ByVal contactId As Guid, ByVal manProcId As Guid, ByVal isReadOnly As Boolean, ByVal isBuildingParticipant As Boolean)
        Me.New(contactId, manProcId, isReadOnly, isBuildingParticipant)
    End Sub

    ''' <summary>An empty contactId asks for a new bank (the bank "..." of the debtor's account card).</summary>
    Public Sub New(ByVal contactId As Guid, ByVal manProcId As Guid, ByVal isReadOnly As Boolean, ByVal isBuildingParticipant As Boolean)
        ContactCache = ContactBO.GetById(contactId)
        If contactId = Guid.Empty Then
            ContactCache.Contact.AddContactRow(ContactBO.NewContactRow(ContactCache))
            ContactCache.Contact(0).type_id = DBCommon.GetGuid(DBCommon.ContactType.Bank)
            _isNew = True
        End If
        If ContactCache.Contact.Count = 0 Then Throw New ArgumentException("Контрагент не найден: " & contactId.ToString())
        Me.ManProcId = manProcId
        Me.IsBuildingParticipant = isBuildingParticipant
        Build(isReadOnly)
    End Sub

    Private Sub Build(ByVal isReadOnly As Boolean)
        Dim row As DataRow = ContactCache.Contact(0)
        Text = If(_isNew, "Новый контрагент", ContactBO.GetFullName(ContactCache.Contact(0)))
        StartPosition = FormStartPosition.CenterParent
        FormBorderStyle = FormBorderStyle.FixedDialog
        MinimizeBox = False : MaximizeBox = False
        Dim table As New TableLayoutPanel With {.Dock = DockStyle.Fill, .ColumnCount = 2, .AutoSize = True, .Padding = New Padding(8)}
        For Each field In Fields
            Dim box As New TextBox With {.Width = 320, .ReadOnly = isReadOnly, .Text = If(row.IsNull(field(0)), "", CStr(row(field(0))))}
            _boxes(field(0)) = box
            table.Controls.Add(New Label With {.Text = field(1), .AutoSize = True, .Anchor = AnchorStyles.Left})
            table.Controls.Add(box)
        Next
        Dim okButton As New Button With {.Text = "OK", .Enabled = Not isReadOnly}
        Dim cancelButton As New Button With {.Text = "Отмена", .DialogResult = DialogResult.Cancel}
        AddHandler okButton.Click, AddressOf OkClick
        table.Controls.Add(okButton)
        table.Controls.Add(cancelButton)
        Controls.Add(table)
        AcceptButton = okButton : Me.CancelButton = cancelButton
        AutoSize = True : AutoSizeMode = AutoSizeMode.GrowAndShrink
    End Sub

    Private Sub OkClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim row = ContactCache.Contact(0)
        For Each pair In _boxes
            Dim old As String = If(row.IsNull(pair.Key), "", CStr(row(pair.Key)))
            If old <> pair.Value.Text Then row(pair.Key) = pair.Value.Text
        Next
        Try
            Dim stored = If(_isNew, StoredBank(row), Nothing)
            If stored IsNot Nothing Then
                ContactCache.Clear()
                ContactCache.Merge(stored)
            ElseIf _isNew Then
                ContactBO.Create(ContactCache)
            Else
                ContactBO.Update(ContactCache, row, Guid.Empty)
            End If
            ContactBO.FillContactFullName(ContactCache)
            DialogResult = DialogResult.OK
        Catch ex As Exception
            MessageBox.Show(Me, ex.Message, Text, MessageBoxButtons.OK, MessageBoxIcon.Error)
        End Try
    End Sub

    ''' <summary>
    ''' The stored bank that a new bank is typed as again: the one with its BIK and correspondent
    ''' account (firstname and middlename, where the 1C imports keep and find them), so a second
    ''' account at the debtor's bank is registered at that bank; Nothing for any other contact.
    ''' </summary>
    Private Shared Function StoredBank(ByVal row As ContactDS.ContactRow) As ContactDS
        Dim bik = DBCommon.StringDBValue(row, "firstname").Trim()
        If bik = "" OrElse DBCommon.StringDBValue(row, "type_id") <> DBCommon.GetGuid(DBCommon.ContactType.Bank).ToString() Then Return Nothing
        Dim same = ContactBO.GetByTypeId(row.type_id, Guid.Empty).Contact.FirstOrDefault(
            Function(b) DBCommon.StringDBValue(b, "firstname").Trim() = bik AndAlso DBCommon.StringDBValue(b, "middlename").Trim() = DBCommon.StringDBValue(row, "middlename").Trim())
        Return If(same Is Nothing, Nothing, ContactBO.GetById(same.contact_id))
    End Function
End Class
End Namespace
