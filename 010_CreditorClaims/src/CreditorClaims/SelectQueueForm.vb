' Shows a small dialog that hosts a WPF queue-selection control and reacts to its events. The
' dialog is sized and placed next to the main window according to the screen DPI. Choosing a queue
' hides and closes this dialog, then opens a modal claim form with the procedure data passed in at
' construction; an unsupported choice shows a warning instead. The form closes itself when it
' loses focus, except while that warning is open. CreateControl attaches the control's events when
' the form loads, and they are detached on closing.
Imports System.ComponentModel
Imports System.Windows.Forms.Integration
Imports GALRIRIX.GARTARO.UI
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Analytics

Namespace CreditorClaims
Public Class SelectQueueForm

    Private ReadOnly _managerProcedureId As Guid
    Private ReadOnly _isProjectGroup As Boolean
    Private ReadOnly _managerId As Guid
    Private ReadOnly _procedureId As Guid
    Private ReadOnly _isProcedureClosed As Boolean
    Private ReadOnly _depositorName As String
    Private ReadOnly _managerName As String
    Private ReadOnly _directoryTypeName As String
    Private ReadOnly _фразаОчередность1 As String
    Private ReadOnly _фразаОчередность2 As String
    ''' <summary>
    ''' Cast from the shared base controller instance; DirectCast throws if that instance is not a
    ''' MainMenuController.
    ''' </summary>
    Private ReadOnly _controller As MainMenuController = DirectCast(GARTAROBaseController.Instance, MainMenuController)
    Private ReadOnly _isFromCreditorClaimProps As Boolean
    ''' <summary>
    ''' CreateControl sets this and the load handler reuses it for positioning, so it stays 1 until
    ''' the form loads.
    ''' </summary>
    Private _scaleFactor As Double = 1

    Public Sub New()
        ' Этот вызов является обязательным для конструктора.
        InitializeComponent()
        GoogleAnalytics.Instance().SendScreen(Text)
    End Sub


    Public Sub New(ByVal managerProcedureId As Guid, ByVal isProjectGroup As Boolean, Optional managerId As Guid = Nothing, Optional procedureId As Guid = Nothing, Optional isProcedureClosed As Boolean = False, Optional depositorName As String = "", Optional managerName As String = "", Optional directoryTypeName As String = "", Optional фразаОчередность1 As String = "", Optional фразаОчередность2 As String = "", Optional isFromCreditorClaimProps As Boolean = False)
        ' Chains to the parameterless constructor, so the designer controls are built and the
        ' screen is reported before the fields are stored.
        Me.New()
        AutoScaleDimensions = New SizeF(336, 336)
        AutoScaleMode = AutoScaleMode.Dpi
        _managerProcedureId = managerProcedureId
        _isProjectGroup = isProjectGroup
        _managerId = managerId
        _procedureId = procedureId
        _isProcedureClosed = isProcedureClosed
        _depositorName = depositorName
        _managerName = managerName
        _directoryTypeName = directoryTypeName
        _фразаОчередность1 = фразаОчередность1
        _фразаОчередность2 = фразаОчередность2
        _isFromCreditorClaimProps = isFromCreditorClaimProps
    End Sub

    Private elementHost As ElementHost = New ElementHost
    Private selectQueueControl As FormSelectQueueUI

    Private Sub CreateControl()
        selectQueueControl = New FormSelectQueueUI(_isProjectGroup)

        AddHandler selectQueueControl.Close, AddressOf Close
        AddHandler selectQueueControl.RegisterClaim, AddressOf RegisterClaim
        AddHandler selectQueueControl.UnableRegisterLiquidationQuotaClaim, AddressOf UnableRegisterLiquidationQuotaClaim

        elementHost.Child = selectQueueControl
        elementHost.Dock = DockStyle.Fill

        ' Removes the designer controls so the host alone fills the client area.
        Controls.Clear()
        Controls.Add(elementHost)

        ' The DPI-scaled size set a few lines below replaces this size.
        If _isProjectGroup Then
            ClientSize = New Size(295, 425)
        End If

        AutoScaleDimensions = New SizeF(336, 336)
        AutoScaleMode = AutoScaleMode.Dpi


        ' The factor is the screen DPI over 96. So 295 x 292, or 295 x 425 for a project group,
        ' stays as is at 96 DPI and grows with the screen DPI.
        _scaleFactor = CurrentAutoScaleDimensions.Height / 96.0F
        Dim w = 295
        Dim h As Integer = IIf(_isProjectGroup, 425, 292)
        ClientSize = New Size(w * _scaleFactor, h * _scaleFactor)
    End Sub

    Private Sub FormSelectQueue_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Cursor = Cursors.WaitCursor
        CreateControl()
        ' Left is (main form Left + 63) * scale factor + 24. The side panel adds another 225 times
        ' the scale factor, but the task panel width is added unscaled.
        Dim leftPosition As Integer = (_controller.GARTAROState.MainForm.Bounds.Left + 87 - 24) * _scaleFactor + 24
        If Settings.Instance.AShowPanel Then
            leftPosition += 225 * _scaleFactor
        End If
        If Settings.Instance.AManagerTaskOpened Then
            leftPosition += Settings.Instance.AManagerTaskPanelWidth
        End If
        Left = leftPosition
        ' Uses the same scheme as Left with an offset of 140: at factor 1.5 and a main form top of
        ' 100, (100 + 140) * 1.5 + 24 = 384.
        Top = (_controller.GARTAROState.MainForm.Bounds.Top + 164 - 24) * _scaleFactor + 24
        ' Closes the default instance of CreditorClaimForm2 when this dialog was opened from it.
        If (_isFromCreditorClaimProps) Then
            My.Forms.CreditorClaimForm2.Close()
        End If
        Cursor = Cursors.Default
    End Sub

    Private Sub RegisterClaim(ByVal result As Byte, ByVal kindRegistration As Byte)
        ' Built before this dialog closes because it takes the stored fields; the fourth argument
        ' is True only when kindRegistration is 3.
        Dim form As New CreditorClaimForm2(_managerProcedureId, result, kindRegistration, kindRegistration = 3, _managerId, _procedureId, _isProcedureClosed, _depositorName, _managerName, _directoryTypeName, _фразаОчередность1, _фразаОчередность2, "", "")
        Hide()
        Close()
        ' Shown modally over the main window; only an OK result sends the Refresh command.
        If form.ShowDialog(_controller.GARTAROState.MainForm) = DialogResult.OK Then
            GARTAROBaseController.Instance.DoCommand("Refresh")
        End If
        ' After a forced registration, loads the first manager procedure row for this id and posts
        ' a demand message with the new claim and contact ids.
        If form._isForced Then
            Dim managerProcedureRow = GALRIRIX.GARTARO.Data.BO.ManagerProcedureBO.GetByManProcId(_managerProcedureId).ManagerProcedure(0)
            GALRIRIX.GARTARO.Interop.Efir.PostDemandMessage(managerProcedureRow.manager_id, managerProcedureRow.procedure_id, managerProcedureRow.deptor_id, form.ClaimId, form.ContactId, _controller.GARTAROState.MainForm, Nothing)
        End If
    End Sub

    Private Sub UnableRegisterLiquidationQuotaClaim()
        Dim message As String
        If _isProjectGroup Then
            message = "Чтобы зарегистрировать требование, подлежащее удовлетворению в очередности, предшествующей выплате ликвидационной квоты, выберите один из пунктов четвёртой очереди"
        Else
            message = "Чтобы зарегистрировать требование, подлежащее удовлетворению в очередности, предшествующей выплате ликвидационной квоты, выберите один из пунктов третьей очереди"
        End If

        ShowCannotRegisterMessage(message)
    End Sub

    Private Sub ShowCannotRegisterMessage(ByVal message As String)
        ' The warning takes focus, which would raise Deactivate and close this form, so the
        ' handler is detached while the warning is open and reattached afterwards.
        RemoveHandler Deactivate, AddressOf FormSelectQueue_Deactivate
        Alert.Warning(Me, message)
        AddHandler Deactivate, AddressOf FormSelectQueue_Deactivate
    End Sub

    Private Sub FormSelectQueue_Deactivate(sender As Object, e As EventArgs) Handles Me.Deactivate
        Close()
    End Sub

    Private Sub FormSelectQueue_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing
        ' Detaches the hosted control's events so it no longer calls into this closed form.
        RemoveHandler selectQueueControl.Close, AddressOf Close
        RemoveHandler selectQueueControl.RegisterClaim, AddressOf RegisterClaim
        RemoveHandler selectQueueControl.UnableRegisterLiquidationQuotaClaim, AddressOf UnableRegisterLiquidationQuotaClaim
    End Sub
End Class
End Namespace
