' Button that drops a ContextMenuStrip below itself on a left click or a keyboard click, closes it
' on the next one, and draws a small arrow while it has a menu. A _menuShown flag tracks the
' toggle: OnClick flips it, and the menu's Closed handler resets it when the menu closes with the
' cursor away from the button. The Menu setter moves that Closed handler from the old menu to the
' new one.
Namespace CreditorClaims
Public Class MenuButton
    Inherits Button

    Private _Menu As ContextMenuStrip = Nothing
    Dim _menuShown As Boolean = False

    Public Sub New()
        ' Assigned through the property rather than the field so that the Closed handler is
        ' attached to this default menu.
        Menu = New ContextMenuStrip()
        _Menu.ShowImageMargin = False
        _Menu.ShowCheckMargin = False
    End Sub

    Public Property Menu() As ContextMenuStrip
        Get
            Return _Menu
        End Get

        Set(ByVal value As ContextMenuStrip)
            Me.RemoveCloseMenuEvent()
            _Menu = value
            AddCloseMenuEvent()
        End Set
    End Property

    Protected Overrides Sub OnClick(e As System.EventArgs)
        MyBase.OnClick(e)
        Dim mea = TryCast(e, MouseEventArgs)

        ' A click whose e is not a MouseEventArgs, such as one from the keyboard, toggles just
        ' like a left click.
        If mea Is Nothing OrElse mea.Button = Windows.Forms.MouseButtons.Left Then
            If _menuShown Then
                HideMenu()
            Else
                ShowMenu()
            End If

            ' Without a menu the flag stays False; otherwise it flips to match the show or hide
            ' just done.
            _menuShown = CBool(IIf(Menu IsNot Nothing, Not _menuShown, False))
        End If
    End Sub

    Private Function CheckLocationFromClick(ByVal e As MouseEventArgs) As Boolean


        Dim rec As New Rectangle(e.X, e.Y, 1, 1)

        If e.Button = Windows.Forms.MouseButtons.Left AndAlso rec.IntersectsWith(Me.ClientRectangle) Then
            Return True
        Else
            Return False
        End If
    End Function


    Private Sub ShowMenu()
        If Not Menu Is Nothing Then
            ' The menu is placed at the button's lower left corner.
            Menu.Show(Me, 0, Me.Height)
        End If
    End Sub

    Private Sub HideMenu()
        If Not Menu Is Nothing Then
            Menu.Close()
        End If
    End Sub

    Private Sub Menu_Closed(ByVal sender As Object, ByVal e As System.Windows.Forms.ToolStripDropDownClosedEventArgs)
        ' The cursor becomes a synthetic left click in client coordinates. If that point is over
        ' the button, the flag stays True, so OnClick treats the click that closed the menu as a
        ' hide rather than a reopen.
        Dim loc As Point = Me.PointToClient(Windows.Forms.Cursor.Position)
        Dim X As Integer = Me.ClientRectangle.Location.X
        Dim Y As Integer = Me.ClientRectangle.Location.Y
        Dim clicks As Integer = 1
        Dim Delta As Integer = 0

        Dim ptlocation = New System.Windows.Forms.MouseEventArgs(Windows.Forms.MouseButtons.Left, clicks, loc.X - X, loc.Y - Y, Delta)

        If CheckLocationFromClick(ptlocation) = False Then
            _menuShown = False
            Me.InvokeLostFocus(Me, EventArgs.Empty)
        End If
    End Sub

    Private Sub AddCloseMenuEvent()
        ' Disposed or disposing menus are skipped both when attaching and when detaching.
        If Not (_Menu Is Nothing OrElse _Menu.IsDisposed OrElse _Menu.Disposing) Then
            AddHandler _Menu.Closed, AddressOf Menu_Closed
        End If
    End Sub

    Private Sub RemoveCloseMenuEvent()
        If Not (_Menu Is Nothing OrElse _Menu.IsDisposed OrElse _Menu.Disposing) Then
            RemoveHandler _Menu.Closed, AddressOf Menu_Closed
        End If
    End Sub

    Protected Overrides Sub OnPaint(ByVal pe As PaintEventArgs)
        MyBase.OnPaint(pe)
        If (Not (Me.Menu Is Nothing)) Then
            Dim _dropDownRectangle As Rectangle = Me.ClientRectangle
            Dim _arrowX As Integer = _dropDownRectangle.Width - 14
            ' For example, a 100 by 23 button puts the arrow at x 86 and y CInt(10.5), which
            ' rounds to 10, giving a downward triangle 7 wide and 4 high.
            Dim _arrowY As Integer = CInt(_dropDownRectangle.Height / 2 - 1)
            Dim _arrowBrush As Brush

            If (Me.Enabled) Then
                _arrowBrush = New SolidBrush(ForeColor)
            Else
                _arrowBrush = New SolidBrush(SystemColors.ControlDark)
            End If

            Dim _arrows As Point() = New Point() {New Point(_arrowX, _arrowY), New Point(_arrowX + 7, _arrowY), New Point(_arrowX + 3, _arrowY + 4)}
            pe.Graphics.FillPolygon(_arrowBrush, _arrows)
        End If
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Detached before base disposal so the menu keeps no delegate pointing back at this
        ' button.
        Me.RemoveCloseMenuEvent()
        MyBase.Dispose(disposing)
    End Sub
End Class
End Namespace
