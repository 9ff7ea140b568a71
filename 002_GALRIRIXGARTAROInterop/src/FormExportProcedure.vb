' Runs a two-step export wizard for a procedure. The first panel lets the user pick which sections
' to include, and Next asks for an XML file name and then starts a ProcedureExport for the stored
' manager-in-procedure, debtor and procedure ids. Progress events from the export drive the
' progress bar, and a Stopped event relabels the Cancel button to "Закрыть". Closing the form
' reads that label: before completion it cancels the export and deletes the partly written file,
' and after completion it only disposes the export object. The parameterless constructor leaves
' the names, ids and version at their defaults.
Imports System.IO
Imports GALRIRIX.GARTARO.Common.Core
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.Common
Imports GALRIRIX.Common.Sys

Namespace GALRIRIX.GARTARO.Interop
Partial Public Class FormExportProcedure

    Private log As log4net.ILog = log4net.LogManager.GetLogger(GetType(FormExportProcedure))

    Dim ProcedureName As String = String.Empty 'имя сохраняемой процедуры
    Dim ProcedureType As String = String.Empty 'тип сохраняемой процедуры
    Dim FileName As String 'имя файла экспорта


    ''' <summary>
    ''' Set only in ExportSaveDialog after the user confirms a file; the closing handler treats
    ''' Nothing here as no export having been started.
    ''' </summary>
    Private m_ProcExportInstance As ProcedureExport = Nothing

    Public m_managerID As Guid ' id управляющего
    Public m_deptorID As Guid 'id должника
    Public m_manProcID As Guid ' id управляющего в процедуре
    Public m_procedureID As Guid ' id процедуры

    ''' <summary>
    ''' Passed unchanged to ProcedureExport when the export starts.
    ''' </summary>
    Dim version As String

    ''' <summary>
    '''  Номер текущего шага мастера
    ''' </summary>
    ''' <remarks></remarks>
    Protected m_CurrentStep As Int32 = 0

    ''' <summary>
    ''' Список панелей с управлением заполнения исходных параметров для каждого шага.(в индексную строку нужно занести только номер панели на форме - этот массив автоматические создается при создании экземплара формы);
    ''' </summary>
    ''' <remarks></remarks>
    Protected m_StepPanels As New ArrayList

    ''' <summary>
    ''' Описание конкретного - текущего шага
    ''' </summary>
    ''' <remarks></remarks>
    Protected m_StepSubDescs() As String = New String() {"", "Данные по процедуре загружаются в файл экспорта.", ""}

    Public Sub New()
        MyBase.New()

        Me.InitializeComponent()
    End Sub


    ''' <summary>
    ''' Stores the names used to build the default file name, and the ids and version handed to
    ''' ProcedureExport when the export starts.
    ''' </summary>
    Public Sub New(ByVal procName As String, ByVal procType As String, ByVal managerProcID As Guid, ByVal deptorID As Guid, ByVal managerID As Guid, ByVal procID As Guid, ByVal version As String)
        MyBase.New()

        Me.InitializeComponent()

        Me.ProcedureName = procName
        Me.ProcedureType = procType
        Me.m_managerID = managerID
        Me.m_deptorID = deptorID
        Me.m_manProcID = managerProcID
        Me.m_procedureID = procID
        Me.version = version

    End Sub

    ''' <summary>
    ''' Registers the step panels in a fixed order, index 0 for options and index 1 for progress,
    ''' which ExportSaveDialog relies on, then shows only the options panel.
    ''' </summary>
    Private Sub FormExportProcedure_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.m_StepPanels.Add(Me.pnlWithCheckBox)
        Me.m_StepPanels.Add(Me.pnlWithProgressbar)
        Dim _item As System.Windows.Forms.Panel
        For Each _item In Me.m_StepPanels
            _item.Visible = False
            _item.Enabled = False
        Next
        With CType(Me.m_StepPanels(0), System.Windows.Forms.Panel)
            .Visible = True
            .Enabled = True
        End With
        Me.m_CurrentStep = 0
    End Sub

    Private Sub btnNext_Click(sender As System.Object, e As System.EventArgs) Handles btnNext.Click
        ExportSaveDialog()
    End Sub

    ''' <summary>
    ''' The Cancel button's text acts as the completion flag: ProgressChange sets it to "Закрыть"
    ''' only on a Stopped event, so any other text means the export is unfinished and must be
    ''' cancelled and its file removed.
    ''' </summary>
    Private Sub FormExportProcedure_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
        Try
            If Not Me.m_ProcExportInstance Is Nothing Then
                If Me.btnCancel.Text <> "Закрыть" Then
                    Me.m_ProcExportInstance.ExportCancel(Me)
                    Me.CancelExport()
                Else
                    Me.m_ProcExportInstance.Dispose()
                End If
            End If
        Catch ex As Exception
            ' Failures are logged and shown, but e.Cancel is never set, so the form still closes.
            log.Error(ex.Message, ex)
            Common.Alert.Warning(Me, ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the default name as name_type_timestamp, where the timestamp is the year followed by
    ''' the zero-padded month, day, hour, minute and second. For example, month 3 and second 7 give
    ''' "03" and "07", so a four-digit year yields a 14-digit stamp.
    ''' </summary>
    Public Shared Function ExportProcedureSaveFileDialog(ByVal nameProcedure As String, ByVal procedureType As String, Optional ByVal Title As String = "Экспорт данных по процедуре") As SaveFileDialog
        Dim dialog As New SaveFileDialog
        ' Double quotes are stripped from the procedure name before it becomes part of the file
        ' name.
        nameProcedure = Replace(nameProcedure, Chr(34), "")
        Dim currentTime As DateTime = DateTime.Now()
        Dim curDateTime As String = String.Format("{0}{1}{2}{3}{4}{5}", _
                                        currentTime.Year, _
                                        currentTime.Month.ToString.PadLeft(2, "0"c), _
                                        currentTime.Day.ToString.PadLeft(2, "0"c), _
                                        currentTime.Hour.ToString.PadLeft(2, "0"c), _
                                        currentTime.Minute.ToString.PadLeft(2, "0"c), _
                                        currentTime.Second.ToString.PadLeft(2, "0"c))
        dialog.FileName = String.Format("{0}_{1}_{2}", nameProcedure, procedureType, curDateTime)
        dialog.DefaultExt = "xml"
        dialog.Filter = "Файл xml |*.xml"
        dialog.RestoreDirectory = True
        dialog.Title = Title
        Return dialog

    End Function

    'Задание имени для сохраняемого файла, выбор опций и само сохранение
    Public Sub ExportSaveDialog()
        Dim _dialog As SaveFileDialog = ExportProcedureSaveFileDialog(Me.ProcedureName, Me.ProcedureType, "Экспорт данных по процедуре")
        Dim _item As System.Windows.Forms.Panel
        ' Cancelling the dialog leaves the form on the options step with nothing started.
        If _dialog.ShowDialog = DialogResult.OK Then
            Me.FileName = _dialog.FileName
            ' When none of the five data sections is chosen, the Note option is forced off as
            ' well.
            If checkBoxMassa.Checked = False AndAlso checkBoxCurrentRequest.Checked = False AndAlso _
                checkBoxFinAnaliz.Checked = False AndAlso checkBoxIncome.Checked = False AndAlso _
                checkBoxRegistryCreditor.Checked = False Then
                checkBoxNote.Checked = False
            End If
            For Each _item In Me.m_StepPanels
                _item.Visible = False
                _item.Enabled = False
            Next
            With CType(Me.m_StepPanels(1), System.Windows.Forms.Panel)
                .Visible = True
                .Enabled = True
            End With
            Me.m_CurrentStep = 1
            ' Hiding Next keeps a second export from being started from this form.
            btnNext.Visible = False
            lblStepDesc.Text = "Создание файла"
            lblSubStepDesc.Text = Me.m_StepSubDescs(1)
            Try
                ' m_CurrentStep was just set to 1, so only the Case 1 branch runs here.
                Select Case Me.m_CurrentStep
                    Case 0

                    Case 1
                        Me.m_ProcExportInstance = New ProcedureExport(Me.m_manProcID, _
                                                                      Me.m_deptorID, _
                                                                      Me.m_procedureID, _
                                                                      Me.FileName, _
                                                                      checkBoxNote.Checked, _
                                                                      checkBoxRegistryCreditor.Checked, _
                                                                      Me.version, _
                                                                      checkBoxCurrentRequest.Checked, _
                                                                      checkBoxFinAnaliz.Checked, _
                                                                      checkBoxMassa.Checked, _
                                                                      checkBoxIncome.Checked, _
                                                                      DeptorBO.IsBuilder(DeptorBO.GetById(Me.m_deptorID, Nothing).Deptor(0)))


                        ' The handler is attached before Export is called so that progress
                        ' notifications raised during the export reach the form.
                        AddHandler Me.m_ProcExportInstance.ProcArgs.Change, AddressOf Me.ProgressChange
                        Me.m_ProcExportInstance.Export()

                End Select
            Catch ex As Exception
                ' The failure is only shown to the user. If the instance was already created,
                ' closing the form will still cancel the export and delete the file.
                Common.Alert.Warning(Me, ex.Message)
            End Try
        End If
    End Sub

    ''' <summary>
    ''' Checks all six options, including Note.
    ''' </summary>
    Private Sub linkSelectAll_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkSelectAll.LinkClicked
        checkBoxCurrentRequest.Checked = True
        checkBoxFinAnaliz.Checked = True
        checkBoxIncome.Checked = True
        checkBoxMassa.Checked = True
        checkBoxNote.Checked = True
        checkBoxRegistryCreditor.Checked = True
    End Sub

    ''' <summary>
    ''' Clears all six options.
    ''' </summary>
    Private Sub linkUnselectAll_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles linkUnselectAll.LinkClicked
        checkBoxCurrentRequest.Checked = False
        checkBoxFinAnaliz.Checked = False
        checkBoxIncome.Checked = False
        checkBoxMassa.Checked = False
        checkBoxNote.Checked = False
        checkBoxRegistryCreditor.Checked = False
    End Sub

    Public Sub CancelExport()
        ' In this form this is reached only from the closing handler once an export instance
        ' exists, by which point FileName has already been taken from the dialog.
        If Me.FileName.Equals(String.Empty) = False Then
            Dim Directory As DirectoryInfo = New DirectoryInfo(Me.FileName)
            File.Delete(Me.FileName)
        End If
    End Sub

    Private Sub ProgressChange(ByVal sender As Object, ByVal e As GALRIRIX.Common.Sys.ThreadProcEventArgs)
        ' Each event advances the bar by at least Count. For example, Position 3 with Count 5
        ' becomes 5, so a bar at 40 moves to 45.
        If e.Position < e.Count Then e.Position = e.Count
        ' The sum is clamped to Maximum, so a bar at 98 with a step of 5 stops at 100 instead of
        ' overflowing.
        If Me.ProgressBar.Value < Me.ProgressBar.Maximum Then Me.ProgressBar.Value = Math.Min(Me.ProgressBar.Value + e.Position, Me.ProgressBar.Maximum)
        ' On Stopped the bar is filled and the Cancel button becomes "Закрыть", which the closing
        ' handler reads as successful completion.
        If e.State = Sys.State.Stopped Then
            If Me.ProgressBar.Value < Me.ProgressBar.Maximum Then Me.ProgressBar.Value = Me.ProgressBar.Maximum
            Me.lblInfo.Text = "Экспорт успешно завершен"
            Me.btnCancel.Text = "Закрыть"
            Me.btnCancel.Enabled = True
            Me.btnNext.Enabled = False
        End If
    End Sub

End Class
End Namespace
