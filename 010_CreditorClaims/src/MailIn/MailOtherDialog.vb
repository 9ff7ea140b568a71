Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

Namespace MailIn
''' <summary>
''' Properties of an agreement, order or other document (a MailOther row): number, date, name,
''' counterparty and notes. A mailId of Guid.Empty makes a new row of documentType; OK saves.
''' </summary>
Partial Public Class MailOtherDialog

    Private ReadOnly _manProcId As Guid
    Private ReadOnly _mailId As Guid
    Private ReadOnly _documentType As Short
    Private ReadOnly _authorId As Guid
    Private _mailDS As MailOtherDS
    Private _row As MailOtherDS.MailOtherRow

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
        txtContactName.Text = _row("contact_name").ToString()
        txtNotes.Text = _row("notes").ToString()
    End Sub

    Private Sub btnOk_Click(sender As Object, e As EventArgs) Handles btnOk.Click
        _row.mail_number = txtMailNumber.Text
        If dtpSendDate.Checked Then _row.send_date = dtpSendDate.Value.Date Else _row.Setsend_dateNull()
        _row.document_name = txtDocumentName.Text
        _row.contact_name = txtContactName.Text
        _row.notes = txtNotes.Text
        MailOtherBO.Update(_mailDS)
        DialogResult = DialogResult.OK
    End Sub
End Class
End Namespace
