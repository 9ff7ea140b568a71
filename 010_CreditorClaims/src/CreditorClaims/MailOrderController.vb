Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

Namespace CreditorClaims
''' <summary>
''' The orders section of the mail: a document opens in MailOtherDialog (document_type 4), deletion removes the selected ones.
''' </summary>
Public Class MailOrderController
    Inherits MailController

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
        MailOrderControllerInstance = Me
    End Sub

    Public Shared Property MailOrderControllerInstance As MailOrderController

    Public Overloads Shared Sub CreateInstance(ByVal view As IView)
        MailOrderControllerInstance = New MailOrderController(view)
    End Sub

    Protected Overrides Sub DoMailProps(ByVal isNew As Boolean)
        Dim mailId As Guid = Guid.Empty
        If Not isNew Then mailId = CType(GARTAROState.CurrentRow, MailOtherDS.MailOtherRow).mail_id
        Using form As New MailIn.MailOtherDialog(GARTAROState.ManProcId, mailId, MailOtherDS.document_enum.order, Global.CreditorClaims.GartaroState.CurrentUser2.Id, False)
            form.ShowDialog(GARTAROState.MainForm)
        End Using
        DoCommand("Refresh")
    End Sub

    Protected Overrides Sub DoDeleteMail()
        If Not Alert.YesNo(GARTAROState.MainForm, "Вы уверены, что хотите удалить выбранные записи?") Then Return
        For Each row As MailOtherDS.MailOtherRow In GARTAROState.SelectedRows
            MailOrderBO.Delete(row.mail_id)
        Next
        DoCommand("Refresh")
    End Sub
End Class
End Namespace
