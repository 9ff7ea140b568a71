Namespace MailIn
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MailOtherDialog
    Inherits System.Windows.Forms.Form

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.lblMailNumber = New System.Windows.Forms.Label()
        Me.txtMailNumber = New System.Windows.Forms.TextBox()
        Me.lblSendDate = New System.Windows.Forms.Label()
        Me.dtpSendDate = New System.Windows.Forms.DateTimePicker()
        Me.lblDocumentName = New System.Windows.Forms.Label()
        Me.txtDocumentName = New System.Windows.Forms.TextBox()
        Me.lblContactName = New System.Windows.Forms.Label()
        Me.linkContact = New GALRIRIX.GARTARO.UIBase.UCObjectPicker()
        Me.lblNotes = New System.Windows.Forms.Label()
        Me.txtNotes = New System.Windows.Forms.TextBox()
        Me.lblFiles = New System.Windows.Forms.Label()
        Me.lstFiles = New System.Windows.Forms.ListBox()
        Me.lnkAddFile = New System.Windows.Forms.LinkLabel()
        Me.lnkDeleteFile = New System.Windows.Forms.LinkLabel()
        Me.btnOk = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.SuspendLayout()
        '
        'lblMailNumber
        '
        Me.lblMailNumber.Location = New System.Drawing.Point(12, 15)
        Me.lblMailNumber.Size = New System.Drawing.Size(110, 20)
        Me.lblMailNumber.Text = "Номер"
        '
        'txtMailNumber
        '
        Me.txtMailNumber.Location = New System.Drawing.Point(128, 12)
        Me.txtMailNumber.Size = New System.Drawing.Size(120, 20)
        '
        'lblSendDate
        '
        Me.lblSendDate.Location = New System.Drawing.Point(12, 41)
        Me.lblSendDate.Size = New System.Drawing.Size(110, 20)
        Me.lblSendDate.Text = "Дата"
        '
        'dtpSendDate
        '
        Me.dtpSendDate.Format = System.Windows.Forms.DateTimePickerFormat.Short
        Me.dtpSendDate.ShowCheckBox = True
        Me.dtpSendDate.Location = New System.Drawing.Point(128, 38)
        Me.dtpSendDate.Size = New System.Drawing.Size(120, 20)
        '
        'lblDocumentName
        '
        Me.lblDocumentName.Location = New System.Drawing.Point(12, 67)
        Me.lblDocumentName.Size = New System.Drawing.Size(110, 20)
        Me.lblDocumentName.Text = "Документ"
        '
        'txtDocumentName
        '
        Me.txtDocumentName.Location = New System.Drawing.Point(128, 64)
        Me.txtDocumentName.Size = New System.Drawing.Size(300, 20)
        '
        'lblContactName
        '
        Me.lblContactName.Location = New System.Drawing.Point(12, 93)
        Me.lblContactName.Size = New System.Drawing.Size(110, 20)
        Me.lblContactName.Text = "Контрагент"
        '
        'linkContact
        '
        Me.linkContact.Location = New System.Drawing.Point(128, 90)
        Me.linkContact.Size = New System.Drawing.Size(300, 21)
        '
        'lblNotes
        '
        Me.lblNotes.Location = New System.Drawing.Point(12, 119)
        Me.lblNotes.Size = New System.Drawing.Size(110, 20)
        Me.lblNotes.Text = "Заметки"
        '
        'txtNotes
        '
        Me.txtNotes.Location = New System.Drawing.Point(128, 116)
        Me.txtNotes.Multiline = True
        Me.txtNotes.Size = New System.Drawing.Size(300, 60)
        '
        'lblFiles
        '
        Me.lblFiles.Location = New System.Drawing.Point(12, 185)
        Me.lblFiles.Size = New System.Drawing.Size(110, 20)
        Me.lblFiles.Text = "Файлы"
        '
        'lstFiles
        '
        Me.lstFiles.Location = New System.Drawing.Point(128, 182)
        Me.lstFiles.Size = New System.Drawing.Size(300, 60)
        '
        'lnkAddFile
        '
        Me.lnkAddFile.Location = New System.Drawing.Point(128, 246)
        Me.lnkAddFile.Size = New System.Drawing.Size(70, 20)
        Me.lnkAddFile.Text = "Добавить"
        '
        'lnkDeleteFile
        '
        Me.lnkDeleteFile.Location = New System.Drawing.Point(204, 246)
        Me.lnkDeleteFile.Size = New System.Drawing.Size(70, 20)
        Me.lnkDeleteFile.Text = "Удалить"
        '
        'btnOk
        '
        Me.btnOk.Location = New System.Drawing.Point(272, 276)
        Me.btnOk.Size = New System.Drawing.Size(75, 23)
        Me.btnOk.Text = "OK"
        '
        'btnCancel
        '
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(353, 276)
        Me.btnCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCancel.Text = "Отмена"
        '
        'MailOtherDialog
        '
        Me.AcceptButton = Me.btnOk
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(440, 311)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.lblMailNumber, Me.txtMailNumber, Me.lblSendDate, Me.dtpSendDate, Me.lblDocumentName, Me.txtDocumentName, Me.lblContactName, Me.linkContact, Me.lblNotes, Me.txtNotes, Me.lblFiles, Me.lstFiles, Me.lnkAddFile, Me.lnkDeleteFile, Me.btnOk, Me.btnCancel})
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents lblMailNumber As System.Windows.Forms.Label
    Friend WithEvents txtMailNumber As System.Windows.Forms.TextBox
    Friend WithEvents lblSendDate As System.Windows.Forms.Label
    Friend WithEvents dtpSendDate As System.Windows.Forms.DateTimePicker
    Friend WithEvents lblDocumentName As System.Windows.Forms.Label
    Friend WithEvents txtDocumentName As System.Windows.Forms.TextBox
    Friend WithEvents lblContactName As System.Windows.Forms.Label
    Friend WithEvents linkContact As GALRIRIX.GARTARO.UIBase.UCObjectPicker
    Friend WithEvents lblNotes As System.Windows.Forms.Label
    Friend WithEvents txtNotes As System.Windows.Forms.TextBox
    Friend WithEvents lblFiles As System.Windows.Forms.Label
    Friend WithEvents lstFiles As System.Windows.Forms.ListBox
    Friend WithEvents lnkAddFile As System.Windows.Forms.LinkLabel
    Friend WithEvents lnkDeleteFile As System.Windows.Forms.LinkLabel
    Friend WithEvents btnOk As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
End Class
End Namespace
