''' <summary>
''' Implements a WPF popup that stays attached to its placement target inside the WinForms main
''' form. On Loaded it records the main form and its screen and watches the target's visibility. It
''' also schedules one alignment for the next WinForms idle. While the target is visible, the form's
''' move, activate and deactivate events are subscribed. Moving or reactivating the form re-aligns
''' and reopens the popup. Deactivating the form or hiding the target closes it. Alignment also
''' closes the popup when its content reaches an edge of the form's screen.
''' </summary>
Public Class StickyPopup
  Inherits System.Windows.Controls.Primitives.Popup

  Private MainForm As System.Windows.Forms.Form
  Private MainScreen As System.Windows.Forms.Screen

  Private _control As System.Windows.FrameworkElement
  ''' <summary>
  ''' Set on the first Activated after a deactivation and cleared by Deactivate, so only that first
  ''' activation re-aligns.
  ''' </summary>
  Private closing As Boolean

  Public Sub New()
  End Sub

  Private Sub StickyPopup_Loaded() Handles Me.Loaded
    Me.AllowsTransparency = True
    MainForm = GALRIRIX.GARTARO.Common.GAppContext.Instance.MainForm
    MainScreen = System.Windows.Forms.Screen.FromHandle(MainForm.Handle)

    ' Without a PlacementTarget when loading, no handlers are attached and the popup never aligns
    ' itself.
    If Not (Me.PlacementTarget Is Nothing) Then
      AddHandler Me.PlacementTarget.IsVisibleChanged, AddressOf Me.PlacementTarget_IsVisibleChanged
      Me.PlacementTargetIsVisibleChanged()
      ' Handled once: the idle handler removes itself after its first run.
      AddHandler System.Windows.Forms.Application.Idle, AddressOf Me.Popup_Idle
    End If
  End Sub

  Private Sub Popup_Idle(sender As System.Object, e As System.EventArgs)
    Me.PlacementTarget_IsVisibleChanged()
    RemoveHandler System.Windows.Forms.Application.Idle, AddressOf Me.Popup_Idle
  End Sub

  Private Sub PlacementTarget_IsVisibleChanged(sender As System.Object, e As System.Windows.DependencyPropertyChangedEventArgs)
    Me.PlacementTargetIsVisibleChanged()
    ' The event handler first updates the form subscriptions, then calls the parameterless
    ' overload to open or close.
    Me.PlacementTarget_IsVisibleChanged()
  End Sub

  Private Sub MainWindow_LocationChanged(sender As System.Object, e As System.EventArgs)
    Me.StickyPopupAlign()
  End Sub

  Private Sub MainWindow_Deactivate(sender As System.Object, e As System.EventArgs)
    ' Closing on deactivation also clears closing, so the next Activated re-aligns once.
    Me.IsOpen = False
    Me.closing = False
  End Sub

  Private Sub MainWindow_Activated(sender As System.Object, e As System.EventArgs)
    If Not Me.closing Then
      Me.closing = True
      Me.PlacementTarget_IsVisibleChanged()
    End If
  End Sub

  Private Sub PlacementTargetIsVisibleChanged()
    If Me.PlacementTarget.IsVisible Then
      ' The form handlers are attached only when the Child is a FrameworkElement; without it,
      ' StickyPopupAlign returns early.
      Me._control = DirectCast(Me.Child, System.Windows.FrameworkElement)

      If Not Me._control Is Nothing Then
        AddHandler MainForm.LocationChanged, AddressOf Me.MainWindow_LocationChanged
        AddHandler MainForm.Activated, AddressOf Me.MainWindow_Activated
        AddHandler MainForm.Deactivate, AddressOf Me.MainWindow_Deactivate
      End If
    Else
      ' All three form handlers are detached while the target is hidden.
      RemoveHandler MainForm.LocationChanged, AddressOf Me.MainWindow_LocationChanged
      RemoveHandler MainForm.Activated, AddressOf Me.MainWindow_Activated
      RemoveHandler MainForm.Deactivate, AddressOf Me.MainWindow_Deactivate
    End If
  End Sub

  Private Sub PlacementTarget_IsVisibleChanged()
    If Me.PlacementTarget.IsVisible Then
      Me.StickyPopupAlign()
    Else
      Me.IsOpen = False
    End If
  End Sub

  Private Sub StickyPopupAlign()
    If Me._control Is Nothing Then
      Return
    End If

    ' Moving the offset by 1 and back keeps its value but changes the property, which makes the
    ' popup work out its placement again.
    Me.HorizontalOffset = Me.HorizontalOffset + 1.0
    Me.HorizontalOffset = Me.HorizontalOffset - 1.0
    Me.IsOpen = True

    ' Screen positions of the content's corners, measured after opening and compared with the main
    ' screen bounds below.
    Dim topLeft As System.Windows.Point = Me._control.PointToScreen(New System.Windows.Point(0.0, 0.0))
    Dim bottomRight As System.Windows.Point = Me._control.PointToScreen(New System.Windows.Point(Me._control.ActualWidth, Me._control.ActualHeight))

    ' After opening, the popup closes if any edge touches or passes the left, top, right or
    ' bottom of the main form's screen.
    If topLeft.X <= MainScreen.Bounds.Left OrElse topLeft.Y <= MainScreen.Bounds.Top OrElse bottomRight.X >= MainScreen.Bounds.Right OrElse bottomRight.Y >= MainScreen.Bounds.Bottom Then
      Me.IsOpen = False
    End If
  End Sub
End Class
