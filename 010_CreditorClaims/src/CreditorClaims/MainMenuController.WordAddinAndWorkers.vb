' Supports the main menu's Word add-in and connectivity flows: it holds the prompts that make the
' user close Word before add-in setup, a project-group check, and background-worker handlers for
' the proxy check. RunVerifyAccess runs as a DoWork handler and stores a result in e.Result, which
' OnProxyCheckCompleted casts to Boolean to decide whether to offer the options dialog.
' ProcedureIdFilter and CachedHandlers carry methods shaped to serve as row and process predicates
' or worker handlers.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Search
Imports GALRIRIX.GARTARO.Model
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Domain
Imports GALRIRIX.GARTARO.Reports
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.UserPermission
Imports gartaro.employee
Imports gartaro.PrintEnvelope
Imports System.Linq
Imports System.ComponentModel

Namespace CreditorClaims
Partial Public Class MainMenuController
    Inherits GARTAROBaseController

#Region "Обновленеие доступа к интернету"

    ''' <summary>
    ''' Returns True at once if the process check reports nothing running. Otherwise it keeps
    ''' prompting with message until the user presses OK after the process has ended (True) or
    ''' cancels (False). Pressing OK while the process still runs just shows the prompt again.
    ''' </summary>
    Private Function WaitForWordClosed(message As String) As Boolean
        If IsProcessRunning() Then
            Dim yesNo As Boolean
            Do
                yesNo = Alert.OkCancel(Nothing, message)
                If yesNo = True AndAlso Not IsProcessRunning() Then
                    Exit Do
                End If
            Loop Until yesNo = False

            If yesNo = False Then Return False
        End If

        Return True
    End Function

#End Region

#Region "Word Addin"

    ''' <summary>
    ''' The final sentence uses Append rather than AppendLine, so the returned text has no trailing
    ''' newline; BuildUninstallMessage follows the same layout.
    ''' </summary>
    Private Function BuildInstallMessage() As String
        Dim wordAddinMessage As New System.Text.StringBuilder
        wordAddinMessage.AppendLine("Для установки надстройки требуется, чтобы на компьютере был закрыт Microsoft Word.")
        wordAddinMessage.AppendLine()
        wordAddinMessage.Append("Закройте все документы Microsoft Word и нажмите ""OK"" для продолжения операции.")
        Return wordAddinMessage.ToString()
    End Function

    Private Function BuildUninstallMessage() As String
        Dim wordAddinMessage As New System.Text.StringBuilder
        wordAddinMessage.AppendLine("Для удаления надстройки требуется, чтобы на компьютере был закрыт Microsoft Word.")
        wordAddinMessage.AppendLine()
        wordAddinMessage.Append("Закройте все документы Microsoft Word и нажмите ""OK"" для продолжения операции.")
        Return wordAddinMessage.ToString()
    End Function

#End Region

    Private Function IsInCurrentProjectGroup(role As GARTARO.Domain.ProjectGroupUserRole) As Boolean
        ' Project groups are matched by Id rather than by object reference.
        Return role.ProjectGroup.Id = GARTAROState.ProjectGroup.Id
    End Function

#Region "Background Workers"

    Private Sub OnProxyCheckCompleted(sender As Object, e As System.ComponentModel.RunWorkerCompletedEventArgs)
        ' A False result means the proxy check failed, and the user is offered the proxy settings.
        If Not CType(e.Result, Boolean) Then
            If GALRIRIX.GARTARO.Common.Alert.YesNo(GARTAROState.MainForm, "Используя ваши настройки прокси невозможно подключиться к интернету. Хотите изменить настройки?") Then

                Dim optionsForm As OptionsForm = Nothing
                Dim is_found As Boolean = False

                ' An already open OptionsForm is reused and only switched to the file storage tab,
                ' without being shown again or disposed. A newly created one is shown modally and
                ' disposed when it closes.
                For Each f As Form In Application.OpenForms
                    If TypeOf f Is OptionsForm Then
                        optionsForm = DirectCast(f, OptionsForm)
                        is_found = True
                    End If
                Next

                If Not is_found Then optionsForm = New OptionsForm
                optionsForm.SelectTab("tabFileStorage")
                If Not is_found Then
                    optionsForm.ShowDialog(GARTAROState.MainForm)
                    optionsForm.Dispose()
                End If
                ' Runs whether the form was reused or newly created.
                GARTAROState.MainForm.RefreshAfterOptionsDialog()
            End If
        End If

    End Sub

#End Region

    Friend NotInheritable Class ProcedureIdFilter
        Public ProcedureId As Guid

        ''' <summary>
        ''' Predicate for filtering procedure rows, so ProcedureId needs to be set before use.
        ''' </summary>
        Friend Function MatchesProcedure(row As ProcedureDS.ProcedureRow) As Boolean
            Return row.procedure_id = ProcedureId
        End Function
    End Class

    <Serializable>
    Friend NotInheritable Class CachedHandlers
        Public Shared ReadOnly Instance As CachedHandlers = New CachedHandlers()
        Public Shared RunVerifyAccessHandler As System.ComponentModel.DoWorkEventHandler
        Public Shared WordProcessFilter As Func(Of Process, Boolean)

        Friend Sub RunVerifyAccess(sender As Object, e As System.ComponentModel.DoWorkEventArgs)
            ' The access-check outcome becomes the worker's result, which the completion handler
            ' reads.
            e.Result = GALRIRIX.GARTARO.Common.Settings.VerifyingAccessLink("")
        End Sub

        Friend Function IsWordProcess(process As Process) As Boolean
            ' Lower-casing makes the match case-insensitive, and any process name containing the
            ' text qualifies.
            Return process.ProcessName.ToLower().Contains("winword")
        End Function
    End Class

End Class

End Namespace
