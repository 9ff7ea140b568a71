' Runs a two-step wizard that exports data for one manager, debtor and procedure to a file the
' user picks. The constructor stores the three ids and fills the header labels, and Load registers
' the step panels and shows the first one. Next on the first page checks the path, switches to the
' progress page and starts an ExportToAuction whose ProcArgs.Change events drive
' OnExportStateChanged. That handler updates progress, icons and buttons, and on a final state it
' clears _ex and closes the form. DoClosing blocks closing while an unfinished export is still
' held, and maps _IsOk to the dialog result.
Imports System.ComponentModel
Imports System.Data.OleDb
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.Common.Sys

Namespace GALRIRIX.GARTARO.Interop
Public Class FormExportToAuction
    Inherits System.Windows.Forms.Form


#Region " Конструктор "
    ''' <summary>
    ''' The ids are stored before PopulateLabels, which queries by them, and InitializeComponent
    ''' must run before SaveDialog or any label is touched.
    ''' </summary>
    Public Sub New(ByVal managerId As Guid, ByVal deptorId As Guid, ByVal procedureId As Guid)
        MyBase.New()

        m_ManagerId = managerId
        m_ProcedureId = procedureId
        m_DeptorId = deptorId

        InitializeComponent()
        SaveDialog.InitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments)

        PopulateLabels()
    End Sub

#End Region

#Region " Private fields "
    Private m_ManagerId As New Guid
    Private m_ProcedureId As New Guid
    Private m_DeptorId As New Guid
    ''' <summary>
    ''' Set when the export starts and cleared by OnExportStateChanged on Complete, Ok or Err;
    ''' DoClosing uses it to decide whether closing is allowed.
    ''' </summary>
    Dim _ex As ExportToAuction = Nothing

    Dim _TreadException As System.Exception = Nothing


    Dim _LogFileName As String = String.Empty
    Dim _IsOk As Boolean = False

    Protected _CurrentStep As Integer = 0
    ''' <summary>
    ''' The order of panels added in DoPopulate defines the step numbers, and m_StepDescs and
    ''' m_StepSubDescs are indexed by the same numbers, so they need at least as many entries as
    ''' there are panels.
    ''' </summary>
    Protected _StepPanels As ArrayList = New ArrayList
    Protected m_StepDescs() As String = {"Экспорт данных в «Формулу торгов»", ""}
    Protected m_StepSubDescs() As String = {"Укажите имя файла.", "Подождите, пока идет экспорт данных."}

#End Region
#Region " Public properties "
    Public ReadOnly Property LogFileName As String
        Get
            Return _LogFileName
        End Get
    End Property
#End Region
#Region " Загрузка "

    ''' <summary>
    ''' Panels are registered here rather than in the constructor, and ToStep(0) then shows only the
    ''' file-name page.
    ''' </summary>
    Private Sub DoPopulate(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        Me._StepPanels.Add(Me.pnlPage1)
        Me._StepPanels.Add(Me.pnlPage3)

        ToStep(0)

    End Sub

#End Region
    Private Sub PopulateLabels()
        'При открытий формы выходит
        ManagerLabel.Text = String.Format("Арбитражный управляющий: {0}", ManagerBO.GetManagerName(m_ManagerId, False, Nothing))
        lDeptor.Text = String.Format("Предприятие: {0}", DeptorBO.GetDeptorName(m_DeptorId, Nothing, Nothing))
        Dim dsProcedure = ProcedureBO.GetById(m_ProcedureId, Nothing)
        ' If no procedure row is found, the procedure label keeps its designer text.
        If dsProcedure.Procedure.Rows.Count > 0 Then
            lProcedure.Text = String.Format("Процедура: {0}", dsProcedure.Procedure(0).readablename)
        End If

    End Sub

    Private Sub DoClosing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) _
        Handles MyBase.Closing

        If _ex IsNot Nothing Then
            _ex.Cancel(Me)
            ' Re-checked because OnExportStateChanged clears _ex on Complete, Ok and Err.
            If _ex IsNot Nothing Then
                ' Closing is refused while an export exists and has not reached Ok. On Complete,
                ' Ok or Err, OnExportStateChanged clears _ex before calling Close, so that close gets
                ' through.
                If _ex.ProcArgs.State <> State.Ok Then
                    e.Cancel = True
                End If
            End If
        End If

        ' On the last step the result is OK only if OnExportStateChanged set _IsOk; otherwise closing
        ' from that page reports Cancel.
        If Me._CurrentStep = Me._StepPanels.Count - 1 Then

            If Me._IsOk Then
                Me.DialogResult = DialogResult.OK
            Else
                Me.DialogResult = DialogResult.Cancel
            End If

        End If

    End Sub

    ''' <summary>
    ''' With the two registered panels, step 0 shows Next with Cancel enabled and Back disabled.
    ''' Step 1 shows Close with both Cancel and Back disabled, because Back requires Cancel to be
    ''' enabled. A step outside the panel list throws.
    ''' </summary>
    Private Sub ToStep(ByVal nStep As Integer)
        Dim pnl As Panel
        For Each pnl In _StepPanels
            pnl.Visible = False
            pnl.Enabled = False
        Next

        pnl = _StepPanels(nStep)
        pnl.Visible = True
        pnl.Enabled = True
        pnl = Nothing

        Me.lblStepDesc.Text = m_StepDescs(nStep)
        Me.lblStepSubDesc.Text = m_StepSubDescs(nStep)
        Me._CurrentStep = nStep

        Me.btnNext.Enabled = True

        Me.btnNext.Text = IIf((nStep = _StepPanels.Count - 1), "&Закрыть", "&Далее >")
        Me.btnCancel.Enabled = (nStep < _StepPanels.Count - 1)
        Me.btnBack.Enabled = (Me.btnCancel.Enabled And (nStep > 0))

    End Sub

    Private Sub DoShowStepNext(ByVal sender As Object, ByVal e As EventArgs) Handles btnNext.Click

        Me.Cursor = Cursors.WaitCursor

        ' The first Select checks the page being left. The second runs after ToStep has updated
        ' _CurrentStep, so its Case 1 starts the export as soon as the progress page appears.
        Dim nStep As Integer = Me._CurrentStep + 1
        Try
            Select Case Me._CurrentStep
                Case 0
                    If Me.TextBoxPathExcel.Text.Trim.Length = 0 Then
                        Me.Cursor = Cursors.Default
                        Alert.Warning(Me, "Укажите имя файла.")
                        Exit Sub
                    End If
                Case 1
                    ' On the last page the button reads Close, so this goes through DoClosing,
                    ' which sets the dialog result.
                    Me.Close()
                    Exit Sub


            End Select
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            Alert.Warning(Me, ex.Message)
            Exit Sub
        End Try

        ToStep(nStep)


        Try
            Select Case Me._CurrentStep
                Case 0

                Case 1

                    _ex = New ExportToAuction(Me.TextBoxPathExcel.Text, m_ManagerId, m_DeptorId, m_ProcedureId)
                    ' The handler is attached before Export is called, so state changes raised
                    ' during the export reach the form.
                    AddHandler _ex.ProcArgs.Change, AddressOf OnExportStateChanged
                    _ex.Export()
            End Select
        Catch ex As Exception
            Me.Cursor = Cursors.Default
            Alert.Warning(Me, ex.Message)
            Exit Sub
        End Try

        Me.Cursor = Cursors.Default

    End Sub

    Private Sub DoShowStepBack(ByVal sender As Object, ByVal e As EventArgs) Handles btnBack.Click

        If Me._CurrentStep > 0 Then

            Me.btnNext.Enabled = True
            ToStep(Me._CurrentStep - 1)

        End If

    End Sub

    Private Sub DoClickSaveAs(ByVal sender As Object, ByVal e As EventArgs) Handles Button1.Click
        ' Date and time parts are not zero-padded, so minute 5 appears as "5" in the suggested
        ' name.
        Dim dateNow = DateTime.Now
        SaveDialog.FileName = String.Format("Выгрузка в торги ({0}-{1}-{2} {3}-{4}-{5}).zpc", _
                                            dateNow.Year, dateNow.Month, dateNow.Day, dateNow.Hour, dateNow.Minute, dateNow.Second)
        If SaveDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Me.TextBoxPathExcel.Text = SaveDialog.FileName
        End If
    End Sub

    Private Sub DrawImage(ByVal stepId As Integer, ByVal state As State)
        ' Image index 2 marks an error stage, so when Err arrives the list must hold at least
        ' three images. Each step un-bolds the previous stage label and bolds its own.
        If state = State.Ok Or ImageList1.Images.Count = 0 Then Exit Sub
        Dim errImg = 2
        Select Case stepId
            Case 0
                PictureBox1.Image = ImageList1.Images(0)
                Label2.Font = New Font(Label2.Font, FontStyle.Bold)
                If state = State.Err Then
                    PictureBox1.Image = ImageList1.Images(errImg)
                    Label2.ForeColor = Color.Red
                End If
            Case 1
                Label2.Font = New Font(Label2.Font, FontStyle.Regular)
                PictureBox1.Image = ImageList1.Images(1)
                PictureBox2.Image = ImageList1.Images(0)
                Label3.Font = New Font(Label3.Font, FontStyle.Bold)
                If state = State.Err Then
                    PictureBox2.Image = ImageList1.Images(errImg)
                    Label3.ForeColor = Color.Red
                End If
            Case 2
                Label3.Font = New Font(Label3.Font, FontStyle.Regular)
                PictureBox2.Image = ImageList1.Images(1)

        End Select

    End Sub

    Private Sub OnExportStateChanged(ByVal sender As Object, ByVal e As ThreadProcEventArgs)
        If _ex IsNot Nothing Then
            ' The log file name is copied while _ex is still set. The final branches clear _ex, so
            ' LogFileName keeps the last value seen.
            Me._LogFileName = _ex.LogReportFile

        End If
        DrawImage(e.ProcStep, e.State)

        ProgressBar.Maximum = e.Count
        ' ProgressBar throws if Value exceeds Maximum, so Position is clamped after Maximum is
        ' set. For example, Count 10 and Position 12 give Value 10.
        If e.Count < e.Position Then e.Position = e.Count
        ProgressBar.Value = e.Position
        LabelInfo.Text = e.Message

        ' During the export, Cancel and Next follow CanCanceled, and the Complete and Err branches
        ' enable both again.
        btnCancel.Enabled = e.CanCanceled

        btnNext.Enabled = e.CanCanceled

        Select Case e.State

            Case State.InProc

                Me.Cursor = Cursors.WaitCursor

            Case State.Complete

                Me.Cursor = Cursors.Arrow

                _ex = Nothing

                btnCancel.Enabled = True
                btnNext.Enabled = True

                ' Complete is the only branch that sets _IsOk to True. Ok closes without touching
                ' it, so on the last page it reports Cancel unless _IsOk was already set.
                Me._IsOk = True

                Me.Close()

            Case State.Ok

                Me.Cursor = Cursors.Arrow

                _ex = Nothing

                Me.Close()

            Case State.Err
                Me.Cursor = Cursors.Arrow

                ' The exception is read before _ex is cleared, so this branch relies on _ex still
                ' being set when Err arrives.
                Me._TreadException = _ex.ThreadException

                btnCancel.Enabled = True
                btnNext.Enabled = True

                _ex = Nothing

                LabelInfo.Text = Me._TreadException.Message
                Me._IsOk = False
                Alert.Warning(Me, Me._TreadException.Message)
                ' _ex is already Nothing, so DoClosing lets this close through and reports Cancel
                ' because _IsOk is False.
                Me.Close()

        End Select

    End Sub

End Class
End Namespace
