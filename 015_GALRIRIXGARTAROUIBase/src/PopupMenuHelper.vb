' Builds and shows a context menu from a tree of Action objects, asking the IController which
' commands are checked and visible. Each ShowPopupMenu call rebuilds the whole menu from the
' stored actions, disposes the previous menu bar and opens the root drop-down near the given
' point. Clicks go to the handler passed in, or else to ItemClick, which runs the action's
' command.
Imports System.Drawing
Imports System.Windows.Forms
Imports GALRIRIX.Common.UI.Base
Imports Xceed.SmartUI
Imports Xceed.SmartUI.Controls.MenuBar
Imports GALRIRIX.Common.UI.Helpers
Public Class PopupMenuHelper
    Private _actions As Action()
    Private _controller As IController
    Private _imageResurce As Type
    ''' <summary>
    ''' When set, this handler replaces ItemClick for every leaf item.
    ''' </summary>
    Private _handler As SmartItemClickEventHandler
    ''' <summary>
    ''' The last menu shown, kept so the next ShowPopupMenu can dispose it.
    ''' </summary>
    Private _menu As SmartMenuBar
    Public Sub New(ByVal actions As Action(), ByVal controller As IController, _
                   ByVal imageResurce As Type)
        _controller = controller
        _actions = actions
        _imageResurce = imageResurce
    End Sub
    ''' <summary>
    ''' This constructor stores no image resource type, so image lookups receive Nothing.
    ''' </summary>
    Public Sub New(ByVal actions As Action(), ByVal controller As IController, _
                   ByVal handler As SmartItemClickEventHandler)
        _handler = handler
        _controller = controller
        _actions = actions

    End Sub
    Private Sub BuildPopupMenu(ByVal dropDownMenu As Xceed.SmartUI.Controls.MenuBar.MenuItem, _
                                ByVal actions As IEnumerable)

        ' Separators get no tag, handler or image. Actions with sub-actions become nested popups
        ' built recursively, so only leaf items are clickable.
        For Each action As Action In actions
            Dim item As Xceed.SmartUI.Controls.MenuBar.MenuItem
            If action.ActionType = ActionTypes.Separator Then
                item = New SeparatorMenuItem()
            Else
                If action.SubActions.Count = 0 Then
                    If _controller.CheckedCommand(action.Command) Then
                        Dim checkItem As CheckMenuItem = New CheckMenuItem(action.Title)
                        checkItem.Checked = True
                        item = checkItem
                    Else
                        item = New Xceed.SmartUI.Controls.MenuBar.MenuItem(action.Title)
                    End If

                    item.Tag = action
                    ' Commands that are not enabled are hidden rather than greyed out.
                    item.Visible = _controller.EnabledCommand(action.Command)
                    If Not _handler Is Nothing Then
                        AddHandler item.Click, _handler
                    Else
                        AddHandler item.Click, AddressOf ItemClick
                    End If


                Else
                    item = New PopupMenuItem(action.Title)

                    BuildPopupMenu(item, action.SubActions)
                End If
                ' Images are attached to leaf and submenu items alike whenever the lookup yields
                ' one.
                Dim image As Image = ImageHelper.LoadImageFromResurce(_imageResurce, action.ImageName)
                If Not image Is Nothing Then
                    item.Image = image
                End If


            End If
            dropDownMenu.Items.Add(item)
        Next

    End Sub


    Public Sub ShowPopupMenu(ByVal point As Point)
        If _actions Is Nothing Then
            Exit Sub
        End If
        Dim root As New PopupMenuItem()
        BuildPopupMenu(root, _actions)
        If Not _menu Is Nothing Then
            _menu.Dispose()
        End If
        Dim menu As New SmartMenuBar()
        _menu = menu
        menu.UIStyle = UIStyle.UIStyle.VS2005
        menu.Items.Add(root)


        menu.Dock = DockStyle.None
        ' Point is a structure passed by value, so Offset shifts only this copy. For example, a
        ' 40x20 root with margins of 2 and 2 moves (500,300) to (455,275).
        point.Offset(0 - root.Bounds.Width - menu.Items.Margins.Left - 3, 0 - root.Bounds.Height - menu.Items.Margins.Top - 3)
        menu.Location = point

        If root.HasDropDown Then
            root.OpenDropDown()
        End If

    End Sub
    Public Sub ShowPopupMenu()
        ShowPopupMenu(System.Windows.Forms.Cursor.Position)

    End Sub
    Private Sub ItemClick(ByVal sender As Object, ByVal e As SmartItemClickEventArgs)
        System.Windows.Forms.Cursor.Current = Cursors.WaitCursor
        Try
            Dim item As Xceed.SmartUI.Controls.MenuBar.MenuItem = TryCast(sender, Xceed.SmartUI.Controls.MenuBar.MenuItem)
            If item Is Nothing Then
                Return
            End If
            ' Tag holds the Action set in BuildPopupMenu, and the Finally block restores the
            ' cursor even if DoCommand throws.
            _controller.DoCommand(DirectCast(item.Tag, Action).Command)
        Finally
            System.Windows.Forms.Cursor.Current = Cursors.Default
        End Try

    End Sub

End Class
