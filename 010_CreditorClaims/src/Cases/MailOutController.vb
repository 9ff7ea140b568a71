Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

Namespace Cases
''' <summary>
''' The outgoing mail section: a letter opens in DictionaryMeasureDialog, deletion removes the selected letters.
''' </summary>
Public Class MailOutController
    Inherits CreditorClaims.MailController

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
        MailOutControllerInstance = Me
    End Sub

    Public Shared Property MailOutControllerInstance As MailOutController

    Public Overloads Shared Sub CreateInstance(ByVal view As IView)
        MailOutControllerInstance = New MailOutController(view)
    End Sub

    Protected Overrides Sub DoMailProps(ByVal isNew As Boolean)
        Dim mailId As Guid = Guid.Empty
        If Not isNew Then mailId = CType(GARTAROState.CurrentRow, MailOutDS.MailOutRow).mail_id
        Using form As New MailIn.DictionaryMeasureDialog(GARTAROState.ManProcId, mailId, CreditorClaims.GartaroState.CurrentUser2.Id, Nothing, False, False)
            form.ShowDialog(GARTAROState.MainForm)
        End Using
        DoCommand("Refresh")
    End Sub

    Protected Overrides Sub DoDeleteMail()
        If Not Alert.YesNo(GARTAROState.MainForm, "Вы уверены, что хотите удалить выбранные записи?") Then Return
        For Each row As MailOutDS.MailOutRow In GARTAROState.SelectedRows
            MailOutBO.Delete(row.mail_id)
        Next
        DoCommand("Refresh")
    End Sub
End Class
End Namespace
