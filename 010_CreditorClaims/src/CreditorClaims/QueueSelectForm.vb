' Shows a hosted queue-selection control for one claim, placed relative to the main window. When
' the control raises RegisterClaim, the form closes itself and opens the claim registration form
' for the chosen part. Load builds the UI through ShowUI, which also fixes the DPI scale that the
' placement then uses. After a confirmed registration the main grid is refreshed and the new
' claim's row is selected, and losing focus closes the form.
Imports GALRIRIX.GARTARO.UI
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.Common
Imports System.Windows.Forms.Integration

Namespace CreditorClaims
Public Class QueueSelectForm
    Private _host As New ElementHost
    Private _queueUI As FormSelectCurClaimQueueUI
    Private _claimId As Guid
    Private _needCreateHist As Boolean
    ''' <summary>
    ''' Shared controller instance; its state supplies the main form used for placement and as the
    ''' dialog owner.
    ''' </summary>
    Private _controller As MainMenuController = GARTAROBaseController.Instance
    Private _scale As Double = 1
    Public ReadOnly Property GARTAROState As GartaroState
        Get
            Return GARTAROBaseController.Instance.GARTAROState
        End Get
    End Property
    Public Sub New()
        InitializeComponent()
    End Sub
    Public Sub New(ByVal claimId As Guid, ByVal needCreateHist As Boolean)
        MyClass.New()

        AutoScaleDimensions = New System.Drawing.SizeF(336.0!, 336.0!)
        AutoScaleMode = AutoScaleMode.Dpi

        _claimId = claimId
        _needCreateHist = needCreateHist
    End Sub
    Private Sub ShowUI()
        _queueUI = New FormSelectCurClaimQueueUI(_needCreateHist)
        AddHandler _queueUI.Close, AddressOf Me.Close
        AddHandler _queueUI.RegisterClaim, AddressOf RegisterClaim

        _host.Child = _queueUI
        _host.Dock = DockStyle.Fill

        Controls.Clear()
        Controls.Add(_host)
        ' This size is overwritten below once the scale is known.
        If _needCreateHist Then ClientSize = New Size(253, 118)

        AutoScaleDimensions = New System.Drawing.SizeF(336.0!, 336.0!)
        AutoScaleMode = AutoScaleMode.Dpi
        ' The scale is the screen DPI over 96, so 251x135 stays as is at 96 DPI.
        Me._scale = CurrentAutoScaleDimensions.Height / 96.0!

        ' At 120 DPI the scale is 1.25, so 251x135 becomes 313.75x168.75, which is rounded to
        ' 314x169.
        Dim w As Integer = CInt(IIf(_needCreateHist, 253, 251))
        Dim h As Integer = CInt(IIf(_needCreateHist, 118, 135))

        ClientSize = New Size(w * _scale, h * _scale)
    End Sub

    Private Sub QueueSelectForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        Me.Cursor = Cursors.WaitCursor

        ShowUI()

        ' Offset from the main form's left edge and scaled around 24: with Left 100 and scale
        ' 1.25, (100+63)*1.25+24 = 227.75, which gives 228. The side panel then adds 225 scaled,
        ' and the task panel adds its width unscaled.
        Dim l As Integer = CInt(((_controller.GARTAROState.MainForm.Bounds.Left + 87 - 24) * _scale) + 24)
        If Settings.Instance.AShowPanel Then l += CInt(225 * _scale)
        If Settings.Instance.AManagerTaskOpened Then l += Settings.Instance.AManagerTaskPanelWidth
        Left = l

        Top = CInt(((_controller.GARTAROState.MainForm.Bounds.Top + 164 - 24) * _scale) + 24)

        Me.Cursor = Cursors.Default
    End Sub

    Private Sub RegisterClaim(ByVal part As Byte)
        Dim frm As New CreditorClaimForm3(_claimId, part, Nothing, "")

        'Скроем на время форму выбора папки
        Me.Hide()
        ' The selector is closed before the claim form is shown; that form is not in a Using
        ' block, so it is disposed explicitly at the end.
        Me.Close()

        If frm.ShowDialog(_controller.GARTAROState.MainForm) = DialogResult.OK Then
            ' After OK the grid is refreshed, then the new claim's row is found by claim id and
            ' made the only selected and current row; if no row is found, the selection stays
            ' empty.
            GALRIRIX.GARTARO.UIBase.GARTAROBaseController.Instance.DoCommand("Refresh")
            'Обновляем выделенную стрку
            GARTAROState.GridContentView.ContentViewGrid.Grid.SelectedRows.Clear()

            Dim gridRow As Xceed.Grid.Row = GridRowHelper.FindRowById(GARTAROState.GridContentView.ContentViewGrid.Grid, frm.ClaimRow.claim_id, GARTAROState.GridContentView.ContentViewState.IndexColumnName)

            If gridRow IsNot Nothing Then
                GARTAROState.GridContentView.ContentViewGrid.Grid.SelectedRows.Add(gridRow)
                GARTAROState.GridContentView.ContentViewGrid.Grid.CurrentRow = gridRow
            End If
        End If
        frm.Dispose()
    End Sub

    ''' <summary>
    ''' Any loss of focus dismisses the selector.
    ''' </summary>
    Private Sub ShowActivate(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Deactivate
        Me.Close()
    End Sub
End Class
End Namespace
