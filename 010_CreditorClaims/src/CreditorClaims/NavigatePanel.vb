' Hosts the navigation section panel inside a tool window that can only be pinned docked or
' auto-hidden. The constructor builds a DockLayoutManager over the host and client controls, turns
' off hiding, floating and docking, and registers this window. The Load handler then creates the
' GartaroSectionPanel, places the pin button on it and gives the caption the control colour.
' Public methods forward to that panel and do nothing before Load has created it. The nested
' PinButton toggles its own PinState on click and raises Click with a PinStatusEventArgs, which
' IconClick turns into an AutoHide or Dock state.
Imports GALRIRIX.GARTARO.UIBase
Imports Xceed.SmartUI.Controls.ExplorerTaskPane
Imports Xceed.DockingWindows
Imports System.ComponentModel

Namespace CreditorClaims
    Partial Public Class NavigatePanel

        ''' <summary>
        ''' Manager created in the constructor; the rest of the class reaches the layout through the
        ''' inherited DockLayoutManager property.
        ''' </summary>
        Private m_manager As Xceed.DockingWindows.DockLayoutManager

        Public Sub New(ByVal hostControl As Control, ByVal clientControl As Control, ByVal initialState As ToolWindowState, ByVal panelWidth As Integer)
            MyBase.New("PanelNavigate")
            'This call is required by the Windows Form Designer.
            InitializeComponent(initialState, panelWidth)
            ' Sets the pin icon to match the starting state before the manager is created.
            setStateIcon(initialState)
            m_manager = New DockLayoutManager(hostControl, clientControl)
            ' Settings are applied between SuspendLayout and ResumeLayout, so the manager lays out
            ' once with all of them in place.
            m_manager.SuspendLayout()
            m_manager.AllowHide = False
            m_manager.AllowFloating = False
            m_manager.AllowDocking = False
            m_manager.ToolWindows.Add(Me)
            ' This caption height of 8 feeds SetBoundsCore, which enlarges the bounds by the
            ' caption height plus 4.
            m_manager.CaptionAppearance.Height = 8
            m_manager.AutoHideFrameAppearance.AnimationDuration = 200
            m_manager.AutoHideFrameAppearance.BackColor = SystemColors.Control
            m_manager.AutoHideFrameAppearance.TabBackColor = System.Drawing.Color.White
            m_manager.ResumeLayout()
            Width = panelWidth
            Visible = True
            'Add any initialization after the InitializeComponent() call

        End Sub

#Region " private "

        Private Sub LabelExp_Click(ByVal sender As System.Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles labelExp.Click
            panel.ExpandAllDefault()
        End Sub

        Private Sub LabelDeExp_Click(ByVal sender As System.Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles labelDeExp.Click
            panel.CollapseAll()
        End Sub

        Private Sub Panel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles panel.Paint
            ' The pin is re-placed on every paint, so it follows the panel's glyph point after
            ' resizing or expanding.
            Pin.Location = panel.PointGlygh
        End Sub

        Protected Overrides Sub SetBoundsCore(ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal specified As System.Windows.Forms.BoundsSpecified)

            ' While a layout manager is attached, the window is widened by 2 and extended upward
            ' by the caption height plus 4. With a caption height of 8, requested bounds (10, 20,
            ' 200, 300) become (8, 8, 202, 312).
            If DockLayoutManager IsNot Nothing Then
                Dim captionHeight As Integer = DockLayoutManager.CaptionAppearance.Height + 4
                MyBase.SetBoundsCore(x - 2, y - captionHeight, width + 2, height + captionHeight, specified)
            Else
                MyBase.SetBoundsCore(x, y, width, height, specified)
            End If
        End Sub

        Public Sub ExpandTree()
            ' Guarded because panel is created only in the Load handler.
            If panel IsNot Nothing Then panel.ExpandCurrentOnly()
        End Sub

        Public Sub CollapseTree()
            If panel IsNot Nothing Then panel.CollapseAll()
        End Sub

        Public Sub ShowActiveState()
            If panel IsNot Nothing Then panel.SelectCurrentGroup()
        End Sub

        Public Sub UpdateEnablement()
            If panel IsNot Nothing Then panel.RefreshCurrentGroup()
        End Sub

        Private Sub IconClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Pin.Click
            DockLayoutManager.SuspendLayout()
            ' The cast assumes the Click was raised by PinButton.OnClick, whose argument already
            ' carries the toggled state, so SAuto means the user switched to auto-hide.
            If DirectCast(e, PinStatusEventArgs).Status = PinState.SAuto Then
                m_currentWidth = Me.Width - DockLayoutManager.AutoHideFrameAppearance.LeftRightWidth ' "100% - 92 = 8" нужно, чтобы правая граница выдвигаемой панели была привязана к этому месту
                State = ToolWindowState.AutoHide
                ' m_currentWidth is nonzero only while the State assignment runs, so only a parent
                ' change raised during that assignment resizes the new parent.
                m_currentWidth = 0
            Else
                State = ToolWindowState.Dock
            End If
            DockLayoutManager.ResumeLayout()
            ' Focus returns to the client area after every pin toggle.
            DockLayoutManager.ClientHost.Focus()
        End Sub

        Private m_currentWidth As Integer = 0

        Protected Overrides Sub OnParentChanged(e As EventArgs)
            ' Width is applied to the new parent only while IconClick has stored a positive width.
            If (Parent IsNot Nothing) AndAlso ((m_currentWidth) > 0) Then Parent.Width = m_currentWidth
            MyBase.OnParentChanged(e)
        End Sub

        Public Overloads Sub SetState(newState As ToolWindowState)
            Me.State = newState
            ' The icon is taken from State as read back after the assignment, not from newState.
            setStateIcon(State)
            ' Focus moves to the client host only once Load has created panel.
            If Me.panel IsNot Nothing Then DockLayoutManager.ClientHost.Focus()
        End Sub

        Private Sub setStateIcon(toolState As ToolWindowState)
            ' Dock shows the docked pin; any other state, including AutoHide, shows the auto-hide
            ' pin.
            If toolState = ToolWindowState.Dock Then Pin.SetPinState(PinState.SDock) Else Pin.SetPinState(PinState.SAuto)
        End Sub

        Private Sub NavigatePanel_Load(sender As Object, e As EventArgs) Handles Me.Load
            GALRIRIX.GARTARO.UIBase.StyleHelper.ApplyStyleHooks(Me.ContentStatusBar)
            ' The section panel is created here rather than in the constructor, which is why the
            ' public methods check it for Nothing.
            panel = New GartaroSectionPanel
            panel.Dock = DockStyle.Fill
            ' The pin sits inside the section panel, and Panel_Paint keeps it positioned on each
            ' repaint.
            panel.Controls.Add(Pin)
            Me.Controls.Add(panel)
            Me.Controls.Add(panelStatus)

            Dim controlColor As Color = System.Drawing.SystemColors.Control
            Me.BackColor = controlColor
            'управляем цветами заголовка окна
            DockLayoutManager.CaptionAppearance.BackColor = controlColor
            DockLayoutManager.CaptionAppearance.BorderColor = controlColor
            DockLayoutManager.CaptionAppearance.InactiveBackColor = controlColor
            DockLayoutManager.CaptionAppearance.InactiveBorderColor = controlColor
            DockLayoutManager.CaptionAppearance.ForeColor = controlColor
            DockLayoutManager.CaptionAppearance.InactiveForeColor = controlColor
        End Sub

#End Region


        ''' <summary>
        ''' Picture box that shows one of four pin images: docked or auto-hide, each with a
        ''' highlighted variant while hovered.
        ''' </summary>
        Public Class PinButton
            Inherits PictureBox
            Dim m_pinDock As Image
            Dim m_pinAuto As Image
            Dim m_pinDockActive As Image
            Dim m_pinAutoActive As Image
            Dim m_statusType As PinState
            Public Sub New()
                ' All four images are loaded once here; SetPinState and the mouse handlers only
                ' swap between them.
                m_pinDock = IconList.GetImage("pin_doc.png")
                m_pinAuto = IconList.GetImage("pin_auto.png")
                m_pinDockActive = IconList.GetImage("pin_doc_active.png")
                m_pinAutoActive = IconList.GetImage("pin_auto_active.png")
                Me.Cursor = Cursors.Hand
            End Sub
            Private Sub OnMouseLeave(sender As Object, e As EventArgs) Handles Me.MouseLeave
                If m_statusType = PinState.SAuto Then
                    Me.Image = m_pinAuto
                Else
                    Me.Image = m_pinDock
                End If
            End Sub
            ''' <summary>
            ''' Bound to MouseHover, so the highlighted image appears after the hover delay rather
            ''' than on entry; MouseLeave restores the plain image for the current state.
            ''' </summary>
            Private Sub OnMouseEnter(sender As Object, e As EventArgs) Handles Me.MouseHover
                If m_statusType = PinState.SAuto Then
                    Me.Image = m_pinAutoActive
                Else
                    Me.Image = m_pinDockActive
                End If
            End Sub
            Public Sub SetPinState(status As PinState)
                ' The stored state is what OnClick toggles and what the hover handlers read, so it
                ' changes together with the image.
                m_statusType = status
                If status = PinState.SAuto Then
                    Me.Image = m_pinAuto

                Else
                    Me.Image = m_pinDock
                End If
            End Sub
            Protected Overrides Sub OnClick(e As EventArgs)
                ' The state is flipped before Click is raised, so handlers receive the new state:
                ' a docked pin reports SAuto.
                If m_statusType = PinState.SAuto Then SetPinState(PinState.SDock) Else SetPinState(PinState.SAuto)
                Dim ea As New PinStatusEventArgs(m_statusType)
                MyBase.OnClick(ea)
            End Sub
        End Class

        ''' <summary>
        ''' Carries the pin's state after the toggle to Click handlers such as IconClick.
        ''' </summary>
        Public Class PinStatusEventArgs
            Inherits EventArgs
            Dim m_status As PinState
            Sub New(status As PinState)
                Me.m_status = status
            End Sub
            ReadOnly Property Status As PinState
                Get
                    Return m_status
                End Get
            End Property
        End Class

        Public Enum PinState
            SAuto
            SDock
        End Enum

    End Class
End Namespace
