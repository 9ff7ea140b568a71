' Controls the incoming mail section. It registers itself as the shared instance that
' MailInGridView and UpdateMailState reach, and it opens letters in MailInPropsForm. It replaces
' the base deletion with one that removes the selected MailIn rows through MailInBO.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO.Mail

Namespace CreditorClaims
''' <summary>
''' The incoming mail section: a letter opens in MailInPropsForm, deletion removes the selected letters, "Печать" prints the journal.
''' </summary>
Public Class MailInControllerHolder
    Inherits MailDocumentController

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
        MailInControllerInstance = Me
    End Sub

    ''' <summary>
    ''' Both the constructor and CreateInstance set it, so it holds the most recently created
    ''' controller.
    ''' </summary>
    Public Shared Property MailInControllerInstance As MailInControllerHolder

    Public Overloads Shared Sub CreateInstance(ByVal view As IView)
        MailInControllerInstance = New MailInControllerHolder(view)
    End Sub

    ''' <summary>
    ''' After a letter was added from elsewhere: the incoming mail section, when it shows this procedure, reloads its list.
    ''' </summary>
    Public Shared Sub UpdateMailState(ByVal manProcId As Guid)
        If MailInControllerInstance Is Nothing Then Return
        Dim state = MailInControllerInstance.GARTAROState
        ' Nothing happens if the section shows another procedure or another view.
        If state.ManProcId = manProcId AndAlso TypeOf state.ContentView Is MailInGridView Then state.ContentView.RefreshView()
    End Sub

    Protected Overrides Function CreatePropsDialog(ByVal mailId As Guid) As Form
        Return New MailIn.MailInPropsForm(GARTAROState.ManProcId, mailId, GartaroState.CurrentUser.Id, Guid.Empty, False)
    End Function

    Protected Overrides Sub DoDeleteMail()
        If Not MayDelete() Then Return
        If Not Alert.YesNo(GARTAROState.MainForm, "Вы уверены, что хотите удалить выбранные записи?") Then Return
        ' The log is written from the selected rows before anything is deleted, while each row's
        ' number, name and date can still be read.
        If Settings.Instance.ASaveLog AndAlso StartupModule.PendingConfig.MaxDeptors = 0 Then LogDeleted(GARTAROState.ManProcId, GARTAROState.SelectedRows.Cast(Of DataRow)())
        ' The selected rows are copied into a fresh data set, marked deleted there and saved with
        ' a single MailInBO.Update. ImportRow keeps each row's state, so an unchanged row becomes
        ' a deletion and the rows shown in the grid are left as they are.
        Dim mailDS As New MailDS()
        For Each row As MailDS.MailInRow In GARTAROState.SelectedRows
            mailDS.MailIn.ImportRow(row)
        Next
        For Each row As MailDS.MailInRow In mailDS.MailIn
            row.Delete()
        Next
        MailInBO.Update(mailDS, Nothing)
        DoCommand("Refresh")
    End Sub

    Protected Overrides Sub DoPrint()
        GALRIRIX.GARTARO.Reports.BO.ReportBO.PrintMailInList(GARTAROState.SelectedRows)
    End Sub
End Class
End Namespace
