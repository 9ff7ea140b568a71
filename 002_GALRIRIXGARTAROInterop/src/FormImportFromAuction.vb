' A two-page wizard that takes a file path and then runs an ImportFromAuction import, showing its
' progress. The pages are the panels in _StepPanels, selected by _CurrentStep, and their captions
' come from m_StepDescs and m_StepSubDescs at the same index. On the second page, the Next handler
' creates the importer, subscribes to its ProcArgs.Change event and calls Import. Each progress
' event updates the icons, progress bar and buttons, and a finishing state closes the form.
' Closing then turns m_result into the DialogResult.
#Region " Imports "

Imports System.ComponentModel
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.Common.Sys

#End Region

Namespace GALRIRIX.GARTARO.Interop
Public Class FormImportFromAuction

#Region " Declaration "

    ''' <summary>
    ''' Holds an importer only while an import runs. The Change handler sets it to Nothing on
    ''' Complete, Canceled and Broken, and Closing relies on that to decide whether to cancel and
    ''' veto.
    ''' </summary>
    Dim im As ImportFromAuction = Nothing
    'Объект исключения получаемый в результате работы потока.
    'После работы с исключением обнулить.
    Private m_exp As Exception = Nothing
    ''' <summary>
    ''' Refreshed from im.LogReportFile on every progress event, so it keeps the last path reported
    ''' before the importer is released.
    ''' </summary>
    Dim m_LogFileName As String = String.Empty
    'признак успешного завершения работы.
    Dim m_result As Boolean = False

    Protected _CurrentStep As Integer = 0
    Protected _StepPanels As New ArrayList

    ''' <summary>
    ''' These arrays are indexed by step and need one entry per panel added in Load, or ShowStep
    ''' fails on the index.
    ''' </summary>
    Protected m_StepDescs() As String = New String(0 To 1) {"Импорт данных из «Формулы торгов»", ""}
    Protected m_StepSubDescs() As String = New String(0 To 1) {"Укажите имя файла.", "Подождите, пока идет импорт данных."}

#End Region

#Region " Properties "

    Public ReadOnly Property LogFileName() As String
        Get
            Return m_LogFileName
        End Get
    End Property

#End Region

#Region " Constructor "


    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

#Region "Wizard - implementation"

    Private Sub FormSetAuthorities_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Initialize Wizard Panels
        _StepPanels.Add(pnlPage1)
        _StepPanels.Add(pnlPage3)
        ShowStep(0)
    End Sub

    Private Sub FormSetAuthorities_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles MyBase.Closing
        ' Re-checks im after Cancel because the Change handler may already have set it to Nothing.
        ' Closing is vetoed while the importer still exists and has not reached Canceled.
        If Not im Is Nothing Then
            im.Cancel(Me)

            If Not im Is Nothing AndAlso im.ProcArgs.State <> State.Canceled Then e.Cancel = True
        End If

        'Cancel button should dispose form (OK button handles this by setting DialogResult
        'since setting the dialog result closes the form). The code below tests for this case.
        If _CurrentStep = _StepPanels.Count - 1 Then
            If Me.m_result Then
                Me.DialogResult = DialogResult.OK
            Else
                Me.DialogResult = DialogResult.Cancel
            End If
        End If
    End Sub

    ''' <summary>
    ''' Every panel is hidden and disabled first, so only the chosen page stays active. With two
    ''' panels the Back button is never enabled: on step 0 nStep &gt; 0 is false, and on step 1
    ''' Cancel is disabled.
    ''' </summary>
    Private Sub ShowStep(ByVal nStep As Integer)
        'Display the specified step
        For Each pnl As Panel In _StepPanels
            pnl.Visible = False
            pnl.[Enabled] = False
        Next
        Dim pnlCurrent As Panel = CType(_StepPanels(nStep), Panel)
        pnlCurrent.Visible = True
        pnlCurrent.[Enabled] = True
        pnlCurrent = Nothing

        lblStepDesc.Text = m_StepDescs(nStep)
        lblStepSubDesc.Text = m_StepSubDescs(nStep)
        _CurrentStep = nStep
        btnNext.Enabled = True

        ' IIf returns Object, hence the CType. Both captions are evaluated either way.
        btnNext.Text = CType(IIf((nStep = _StepPanels.Count - 1), "&Закрыть", "&Далее >"), String)
        btnCancel.Enabled = (nStep < _StepPanels.Count - 1)
        btnBack.Enabled = (btnCancel.Enabled AndAlso nStep > 0)
    End Sub

    ''' <summary>
    ''' The first Select validates the page being left before ShowStep runs. An empty or blank path
    ''' keeps step 0, and on step 1 the button only closes the form.
    ''' </summary>
    Private Sub wizardButtonClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnNext.Click
        Me.Cursor = Cursors.WaitCursor
        Dim nextStep As Integer = _CurrentStep + 1

        Try
            Select Case _CurrentStep
                Case 0
                    If TextBoxPathExcel.Text.Trim.Length = 0 Then
                        GALRIRIX.GARTARO.Common.Alert.Warning(Me, "Укажите имя файла.")
                        Me.Cursor = Cursors.Default
                        Exit Sub
                    End If
                Case 1
                    Me.Close()
                    Exit Sub
            End Select
        Catch ex As Exception
            GALRIRIX.GARTARO.Common.Alert.Warning(Me, ex.Message)
            Me.Cursor = Cursors.Default
            Exit Sub
        End Try

        ' The progress page is shown before Import is called, so its controls are visible when the
        ' first events arrive.
        ShowStep(nextStep)
        Try
            Select Case _CurrentStep
                Case 0
                Case 1
                    Me.im = New ImportFromAuction(Me.TextBoxPathExcel.Text)

                    ' The handler is attached before Import so that no event raised at the start
                    ' of the import is missed.
                    AddHandler Me.im.ProcArgs.Change, AddressOf ChangeHandler
                    Me.im.Import()
            End Select
        Catch ex As Exception
            GALRIRIX.GARTARO.Common.Alert.Warning(Me, ex.Message)
            Me.Cursor = Cursors.Default
            Exit Sub
        End Try
        Me.Cursor = Cursors.Default
    End Sub

    Private Sub btnBack_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnBack.Click
        If _CurrentStep > 0 Then
            btnNext.Enabled = True
            ShowStep(_CurrentStep - 1)
        End If
    End Sub

    Private Sub Button1_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles Button1.Click
        Dim start As DateTime = DateTime.Now
        ' The text box changes only when the dialog returns OK.
        If OpenDialog.ShowDialog = Windows.Forms.DialogResult.OK Then
            Me.TextBoxPathExcel.Text = OpenDialog.FileName
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Step 0 puts image 0 and bold on the first row (PictureBox1/Label2). Step 1 sets that row
    ''' back to regular with image 1 and activates the second row. Step 2 finishes the second row.
    ''' Broken swaps in image 2 and red text. It exits when the ImageList is empty, which avoids
    ''' index errors.
    ''' </summary>
    Private Sub ChangeHandler(ByVal stepId As Integer, ByVal stepState As State)
        If stepState = State.Canceled OrElse Me.ImageList1.Images.Count = 0 Then Exit Sub
        Select Case stepId
            Case 0
                Me.PictureBox1.Image = Me.ImageList1.Images(0)
                Me.Label2.Font = New Font(Me.Label2.Font, System.Drawing.FontStyle.Bold)
                If stepState = State.Broken Then
                    Me.PictureBox1.Image = Me.ImageList1.Images(2)
                    Me.Label2.ForeColor = Color.Red
                End If
            Case 1
                Me.Label2.Font = New Font(Me.Label2.Font, FontStyle.Regular)
                Me.PictureBox1.Image = Me.ImageList1.Images(1)
                Me.PictureBox2.Image = Me.ImageList1.Images(0)
                Me.Label3.Font = New Font(Me.Label3.Font, System.Drawing.FontStyle.Bold)
                If stepState = State.Broken Then
                    Me.PictureBox2.Image = Me.ImageList1.Images(2)
                    Me.Label3.ForeColor = Color.Red
                End If
            Case 2
                Me.Label3.Font = New Font(Me.Label3.Font, FontStyle.Regular)
                Me.PictureBox2.Image = Me.ImageList1.Images(1)
        End Select

    End Sub

    Private Sub ChangeHandler(ByVal sender As Object, ByVal e As GALRIRIX.Common.Sys.ThreadProcEventArgs)
        If im IsNot Nothing Then
            Me.m_LogFileName = im.LogReportFile
        End If
        ChangeHandler(e.ProcStep, e.State)

        Me.ProgressBar.Maximum = e.Count
        ' The position is clamped because a ProgressBar value above Maximum throws. For example,
        ' Count 10 and Position 12 gives 10.
        If e.Count < e.Position Then e.Position = e.Count
        Me.ProgressBar.Value = e.Position

        Me.LabelInfo.Text = e.Message
        ' Both buttons follow CanCanceled for the duration of the import.
        Me.btnCancel.Enabled = e.CanCanceled
        Me.btnNext.Enabled = e.CanCanceled

        Select Case e.State
            Case State.InProgress
                Me.Cursor = Cursors.WaitCursor
            ' im is cleared and m_result is set before Close, so Closing neither cancels nor
            ' vetoes, and it sets DialogResult.OK.
            Case State.Complete
                Me.Cursor = Cursors.Arrow
                im = Nothing
                Me.btnCancel.Enabled = True
                Me.btnNext.Enabled = True
                m_result = True
                Me.Close()

            Case State.Canceled
                Me.Cursor = Cursors.Arrow
                im = Nothing
                Me.Close()

            Case State.Broken
                Me.Cursor = Cursors.Arrow
                ' ThreadException must be read before im is set to Nothing. m_result False makes
                ' Closing return DialogResult.Cancel.
                Me.m_exp = im.ThreadException
                Me.btnCancel.Enabled = True
                Me.btnNext.Enabled = True
                im = Nothing
                Me.LabelInfo.Text = m_exp.Message
                m_result = False
                Me.Close()
        End Select
    End Sub


#End Region

End Class
End Namespace
