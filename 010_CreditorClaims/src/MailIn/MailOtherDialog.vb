Imports System.IO
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.Data.BO.Mail

Namespace MailIn
''' <summary>
''' Properties of an agreement, order or other document (a MailOther row): number, date, name,
''' counterparty (chosen from the contacts: contact_id) and notes, and its files in the document's folder
''' of the correspondence (has_pinned_file). A mailId of Guid.Empty makes a new row of documentType; OK saves.
''' </summary>
Partial Public Class MailOtherDialog

    Private ReadOnly _manProcId As Guid
    Private ReadOnly _mailId As Guid
    Private ReadOnly _documentType As Short
    Private ReadOnly _authorId As Guid
    Private _mailDS As MailOtherDS
    Private _row As MailOtherDS.MailOtherRow
    ''' <summary>The files added in this session, copied into the document's folder on OK.</summary>
    Private ReadOnly _addedFiles As New List(Of ItemListFile)

    ''' <summary>isUsePreview: every caller passes False, as to MailInPropsForm; there are no files to preview here.</summary>
    Public Sub New(manProcId As Guid, mailId As Guid, documentType As Integer, authorId As Guid, isUsePreview As Boolean)
        InitializeComponent()
        _manProcId = manProcId
        _mailId = mailId
        _documentType = CShort(documentType)
        _authorId = authorId
    End Sub

    Private Sub MailOtherDialog_Load(sender As Object, e As EventArgs) Handles Me.Load
        If _mailId = Guid.Empty Then
            _mailDS = New MailOtherDS
            _row = MailOtherBO.NewMailOtherRow(_mailDS)
            _row.manproc_id = _manProcId
            _row.document_type = _documentType
            _row.mail_number = MailOtherBO.GetNextMailNumber(_manProcId, CType(_documentType, MailOtherDS.document_enum)).ToString()
            _row.send_date = Date.Today
            If _authorId <> Guid.Empty Then _row.author = _authorId
            _mailDS.MailOther.AddMailOtherRow(_row)
        Else
            _mailDS = MailOtherBO.GetById(_mailId)
            _row = _mailDS.MailOther(0)
        End If
        Select Case CType(_row.document_type, MailOtherDS.document_enum)
            Case MailOtherDS.document_enum.agreement
                Text = "Договор"
            Case MailOtherDS.document_enum.order
                Text = "Приказ"
            Case Else
                Text = "Документ"
        End Select
        txtMailNumber.Text = _row("mail_number").ToString()
        dtpSendDate.Checked = Not _row.Issend_dateNull()
        If dtpSendDate.Checked Then dtpSendDate.Value = _row.send_date
        txtDocumentName.Text = _row("document_name").ToString()
        linkContact.Init(New GALRIRIX.GARTARO.UIBase.Lookup.LookupSettings("Выбор контрагента", GALRIRIX.GARTARO.UIBase.Lookup.LSuiteFilters.CreditorsContactsAndDebtors), False)
        linkContact.txtText.Text = _row("contact_name").ToString()
        txtNotes.Text = _row("notes").ToString()
        If _mailId <> Guid.Empty Then
            Dim folder = FilesFolder(False)
            If folder <> String.Empty Then lstFiles.Items.AddRange(Directory.GetFiles(folder).Select(Function(f) New ItemListFile(f)).ToArray())
        End If
    End Sub

    ''' <summary>The document's folder in the procedure's correspondence (Договоры, Приказы, Прочие).</summary>
    Private Function FilesFolder(ByVal create As Boolean) As String
        Dim kind = DBCommon.MailTypeEnum.Other
        If _row.document_type = MailOtherDS.document_enum.agreement Then kind = DBCommon.MailTypeEnum.Contract
        If _row.document_type = MailOtherDS.document_enum.order Then kind = DBCommon.MailTypeEnum.Bill
        Return Correspondence.MailFolderLocator.GetOrCreateMailFolder(_manProcId, _row.mail_id, kind, create)
    End Function

    ''' <summary>A contact chosen is the document's counterparty; a creditor or debtor gives its name only.</summary>
    Private Sub linkContact_Selected(picker As GALRIRIX.GARTARO.UIBase.UCObjectPicker, row As DataRow) Handles linkContact.Selected
        Dim contact = TryCast(row, ContactDS.ContactRow)
        If contact Is Nothing Then
            _row.Setcontact_idNull()
            linkContact.txtText.Text = If(row.Table.Columns.Contains("name"), row("name").ToString(), linkContact.txtText.Text)
        Else
            _row.contact_id = contact.contact_id
            linkContact.txtText.Text = If(contact.IsshortnameNull() OrElse contact.shortname = String.Empty, ContactBO.GetFullName(contact), contact.shortname)
        End If
    End Sub

    Private Sub lnkAddFile_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkAddFile.LinkClicked
        Using dialog As New OpenFileDialog With {.Multiselect = True}
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
            For Each fileName In dialog.FileNames
                Dim attached As New ItemListFile(fileName)
                _addedFiles.Add(attached)
                lstFiles.Items.Add(attached)
            Next
        End Using
    End Sub

    ''' <summary>A file added in this session is only dropped; a stored one is deleted from the folder once confirmed.</summary>
    Private Sub lnkDeleteFile_LinkClicked(sender As Object, e As LinkLabelLinkClickedEventArgs) Handles lnkDeleteFile.LinkClicked
        Dim selected = TryCast(lstFiles.SelectedItem, ItemListFile)
        If selected Is Nothing Then Return
        If Not _addedFiles.Remove(selected) Then
            If Not Alert.YesNo(Me, String.Format("Удалить файл {0} из файлового хранилища?", selected.FileName)) Then Return
            File.Delete(selected.FullFilePath)
        End If
        lstFiles.Items.Remove(selected)
    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        _row.mail_number = txtMailNumber.Text
        If dtpSendDate.Checked Then _row.send_date = dtpSendDate.Value.Date Else _row.Setsend_dateNull()
        _row.document_name = txtDocumentName.Text
        _row.contact_name = linkContact.txtText.Text
        If linkContact.txtText.Text = String.Empty Then _row.Setcontact_idNull()
        _row.notes = txtNotes.Text
        _row.has_pinned_file = lstFiles.Items.Count > 0
        MailOtherBO.Update(_mailDS)
        If _addedFiles.Count > 0 Then
            Dim folder = FilesFolder(True)
            _addedFiles.ForEach(Sub(f) f.Save(folder))
            _addedFiles.Clear()
        End If
        DialogResult = DialogResult.OK
    End Sub
End Class
End Namespace
