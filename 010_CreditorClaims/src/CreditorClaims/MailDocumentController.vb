Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

Namespace CreditorClaims
''' <summary>
''' A mail section whose records open one by one in a properties dialog and are deleted one by one by id.
''' By default the records are the MailOther documents of one document_type (MailOtherDialog, MailOtherBO.Delete);
''' the agreements, orders and other documents sections name their type, the outgoing and incoming mail override both.
''' </summary>
Public Class MailDocumentController
    Inherits MailController

    Private ReadOnly m_documentType As MailOtherDS.document_enum

    Protected Sub New(ByVal view As IView)
        MyBase.New(view)
    End Sub

    Protected Sub New(ByVal view As IView, ByVal documentType As MailOtherDS.document_enum)
        Me.New(view)
        m_documentType = documentType
    End Sub

    ''' <summary>The properties dialog of the record mailId, Guid.Empty for a new one.</summary>
    Protected Overridable Function CreatePropsDialog(ByVal mailId As Guid) As Form
        Return New MailIn.MailOtherDialog(GARTAROState.ManProcId, mailId, m_documentType, Global.CreditorClaims.GartaroState.CurrentUser2.Id, False)
    End Function

    Protected Overridable Sub DeleteRecord(ByVal mailId As Guid)
        MailOtherBO.Delete(mailId)
    End Sub

    Protected Overrides Sub DoMailProps(ByVal isNew As Boolean)
        Dim mailId As Guid = Guid.Empty
        If Not isNew Then mailId = CType(GARTAROState.CurrentRow("mail_id"), Guid)
        Using form As Form = CreatePropsDialog(mailId)
            form.ShowDialog(GARTAROState.MainForm)
        End Using
        DoCommand("Refresh")
    End Sub

    Protected Overrides Sub DoDeleteMail()
        If Not Alert.YesNo(GARTAROState.MainForm, "Вы уверены, что хотите удалить выбранные записи?") Then Return
        For Each row As DataRow In GARTAROState.SelectedRows
            DeleteRecord(CType(row("mail_id"), Guid))
        Next
        DoCommand("Refresh")
    End Sub
End Class
End Namespace
