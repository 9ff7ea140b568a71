' Builds SmartUI toolbar items from Action descriptions and keeps their checked state in step with
' a view's controller. SetUpToolBar stores the view in the toolbar's Tag and each item's Action in
' the item's Tag. The click handler reads both back to pass the action's Command to the
' controller's DoCommand. Menu, mixed and combo items take their children from PrSubAction, and
' menu children are built recursively. After a click, and when the view's state raises the
' CurrentItemChanged_ToolBar key, the ChangeEnabledAndChecked overloads walk the item tree and ask
' the controller about each command.
Imports Xceed.SmartUI
Imports Xceed.SmartUI.Controls.ToolBar
Imports GALRIRIX.Common.UI.Base
Imports Xceed.Utils.Collections
Imports Xceed.Grid.Collections
Imports GALRIRIX.Common.UI.Helpers
Imports Xceed.SmartUI.Controls.MenuBar


''' <summary>
''' Every member except the empty constructor is Shared, so the handlers keep no instance state; all
''' the state they need lives in the Tags of the toolbar and its items.
''' </summary>
Public Class ToolBarHelperGARTARO

    Public Sub New()

    End Sub


    ''' <summary>
    ''' Настройка тулбара
    ''' </summary>
    ''' <param name="toolBar">Тулбар, который нужно настроить</param>
    ''' <param name="actions"> Список комманд, которые отображаются в тулбаре</param>
    ''' <param name="view"> Представление, которое парвит или отображает тулбар</param>
    ''' <param name="imageResurces"> Сборка с ресурсами картинок</param>
    Public Shared Sub SetUpToolBar(ByVal toolBar As Xceed.SmartUI.Controls.ToolBar.SmartToolBar, _
                                   ByVal actions() As Action, ByVal view As IView, ByVal imageResurces As Type)

        ' A Nothing list leaves the toolbar untouched: it gets no style hooks, no Tag and no state
        ' subscription.
        If IsNothing(actions) Then

            Exit Sub

        End If

        StyleHelper.ApplyStyleHooks(toolBar)

        ' ToolBar_Click finds the view through this Tag, so clicks on a toolbar whose Tag is not
        ' an IView do nothing.
        toolBar.Tag = view

        Dim state As BaseState = view.State
        ' The handler expects the toolbar to arrive in the event's Args, which lets one shared
        ' handler serve any number of toolbars; each call adds a further subscription to the
        ' state.
        AddHandler state.StateChanged, AddressOf ToolBar_StateChanged

        For index As Integer = 0 To actions.Length - 1

            Dim action As Action = actions(index)

            Dim tool As SmartItem = Nothing


            ' Only ActionToolbar instances with IsAdd set and a ToolButton, MenuButton or
            ' MixButton type take the Custom*Add route; IsAdd with any other type, and every plain
            ' Action, falls through to CreationTool.
            If TypeOf action Is ActionToolbar AndAlso DirectCast(action, ActionToolbar).IsAdd AndAlso action.ActionType = ActionTypes.ToolButton Then

                tool = CreationToolAdd(DirectCast(action, ActionToolbar), imageResurces)

            ElseIf TypeOf action Is ActionToolbar AndAlso DirectCast(action, ActionToolbar).IsAdd AndAlso action.ActionType = ActionTypes.MenuButton Then

                tool = CreationMenuToolAdd(action, imageResurces)

            ElseIf TypeOf action Is ActionToolbar AndAlso DirectCast(action, ActionToolbar).IsAdd AndAlso action.ActionType = ActionTypes.MixButton Then

                tool = CreationMenuToolMix(action, imageResurces)

            Else

                tool = CreationTool(action, imageResurces)

            End If

            ' CreationTool returns Nothing for any action type it has no case for, and such
            ' actions are skipped.
            If Not IsNothing(tool) Then

                toolBar.Items.Add(tool)

            End If

        Next

    End Sub


    Private Shared Function CreationToolAdd(ByVal action As ActionToolbar, imageResurces As Type) As SmartItem
        ' IsPrintPlus is read only on this path.
        Return CreationToolAdd(New CustomToolAdd(action.IsPrintPlus), action, imageResurces)
    End Function


    Private Shared Function CreationMenuToolAdd(ByVal action As Action, ByVal imageResurces As Type) As SmartItem

        Dim tool As SmartItem = CreationToolAdd(New CustomMenuAdd, action, imageResurces)

        ' PrSubAction must not be Nothing, because LoadSubActions reads its Length.
        LoadSubActions(tool, action.PrSubAction, imageResurces)

        Return tool

    End Function

    Private Shared Function CreationMenuToolMix(ByVal action As Action, ByVal imageResurces As Type) As SmartItem

        Dim tool As SmartItem = CreationToolAdd(New CustomMixedAdd, action, imageResurces)

        LoadSubActions(tool, action.PrSubAction, imageResurces)

        Return tool

    End Function

    ''' <summary>
    ''' Создание кнопки и ее настройка
    ''' </summary>
    ''' <param name="smartItem">Кнопка</param>
    ''' <param name="action">Настройки кнопки</param>
    ''' <param name="imageResurces">Сборка с изображениями</param>
    ''' <returns>Кнопка с настройками</returns>
    Private Shared Function CreationToolAdd(ByVal smartItem As SmartItem, ByVal action As Action, ByVal imageResurces As Type) As SmartItem

        ' Tag must hold the Action. ToolBar_Click casts it back to run the command, and
        ' ChangeEnabledAndChecked treats items without an Action as disabled.
        smartItem.Tag = action

        smartItem.Key = action.Command

        LoadText(smartItem, action)

        smartItem.Image = ImageHelper.LoadImageFromResurce(imageResurces, action.ImageName)

        AddHandler smartItem.Click, AddressOf ToolBar_Click

        Return smartItem
    End Function

    ''' <summary>
    ''' Создает кнопку и ее настройки
    ''' </summary>
    ''' <param name="action">Настройки кнопки</param>
    ''' <param name="imageResurces"> Сборка с файлами картинок </param>
    ''' <returns>Кнопка</returns>
    Private Shared Function CreationTool(ByVal action As Action, ByVal imageResurces As Type) As SmartItem

        Dim tool As SmartItem = Nothing

        ' Separators get an Action Tag but no Key, text or click handler. CombBox and Text tools
        ' set Text straight from Title, so IsVisibleText and FontStyle have no effect on them.
        Select Case action.ActionType
            Case ActionTypes.Separator

                tool = New SeparatorTool

                ' The Tag still matters here: ChangeEnabledAndChecked asks the controller about
                ' the separator's Command, just as it does for any other item.
                tool.Tag = action

            Case ActionTypes.ToolButton

                tool = New CustomTool

                tool.Tag = action

                tool.Key = action.Command

                LoadText(tool, action)

                tool.Image = ImageHelper.LoadImageFromResurce(imageResurces, action.ImageName)

                AddHandler tool.Click, AddressOf ToolBar_Click

            Case ActionTypes.CheckButton

                tool = New CheckTool

                tool.Tag = action

                tool.Key = action.Command

                LoadText(tool, action)

                tool.Image = ImageHelper.LoadImageFromResurce(imageResurces, action.ImageName)

                AddHandler tool.Click, AddressOf ToolBar_Click

            Case ActionTypes.CombBox

                tool = New ComboBoxTool

                tool.Tag = action

                tool.Key = action.Command

                tool.Text = action.Title

                tool.Image = ImageHelper.LoadImageFromResurce(imageResurces, action.ImageName)

                tool.FitWidthToLayout = True

                tool.FitHeightToLayout = True

                AddHandler tool.Click, AddressOf ToolBar_Click

                ' Only ToolButton sub-actions become combo entries; LoadSubCombBox drops the rest.
                LoadSubCombBox(tool, action.PrSubAction)

            Case ActionTypes.MenuButton

                tool = New CustomMenuTool

                tool.Tag = action

                tool.Key = action.Command

                LoadText(tool, action)

                tool.Image = ImageHelper.LoadImageFromResurce(imageResurces, action.ImageName)

                AddHandler tool.Click, AddressOf ToolBar_Click

                LoadSubActions(tool, action.PrSubAction, imageResurces)

            Case ActionTypes.MixButton

                tool = New CustomMixedTool

                tool.Tag = action

                tool.Key = action.Command

                LoadText(tool, action)

                tool.Image = ImageHelper.LoadImageFromResurce(imageResurces, action.ImageName)

                AddHandler tool.Click, AddressOf ToolBar_Click

                LoadSubActions(tool, action.PrSubAction, imageResurces)

            Case ActionTypes.Text

                tool = New Xceed.SmartUI.Controls.ToolBar.TextBoxTool

                tool.Tag = action

                tool.Key = action.Command

                tool.Text = action.Title

                tool.Image = ImageHelper.LoadImageFromResurce(imageResurces, action.ImageName)

                AddHandler tool.Click, AddressOf ToolBar_Click

        End Select

        Return tool

    End Function

    Private Shared Sub LoadText(ByVal smartItem As SmartItem, ByVal action As Action)


        ' A plain Action never shows its title on the button; the title only becomes the tooltip.
        If TypeOf action Is ActionToolbar AndAlso DirectCast(action, ActionToolbar).IsVisibleText Then

            smartItem.Text = action.Title

        Else

            smartItem.ToolTipText = action.Title

        End If

        If TypeOf action Is ActionToolbar Then

            ' A new Font is built from the current one with the action's style, so the style
            ' replaces the existing one rather than being added to it.
            smartItem.Font = New Font(smartItem.Font, DirectCast(action, ActionToolbar).FontStyle)

        End If


    End Sub


    ''' <summary>
    ''' Обработка клика по кнопке в тулбаре
    ''' </summary>
    ''' <param name="sender">Кнопка в тулбаре</param>
    Private Shared Sub ToolBar_Click(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs)

        ' If the owning control's Tag is not an IView, the click does nothing.
        Dim view As IView = TryCast(e.Item.ParentSmartControl.Tag, IView)

        If view Is Nothing Then

            Exit Sub

        End If

        ' Every item that gets this handler also gets an Action in its Tag, so the cast holds for
        ' those items.
        view.Controller.DoCommand(DirectCast(e.Item.Tag, Action).Command)

        If Not e.Item Is Nothing Then

            ' Asks the controller again about the clicked item's parent and the items beneath it,
            ' which picks up any checked states the command changed.
            ChangeEnabledAndChecked(e.Item.ParentItem, view)

        End If

    End Sub


    ''' <summary>
    ''' Обработка изменения состояния таблицы - изменения текущего элемента
    ''' </summary>
    ''' <param name="sender">Состояние таблицы</param>
    ''' <param name="e">Сообщение для изменения</param>
    Private Shared Sub ToolBar_StateChanged(ByVal sender As Object, ByVal e As StateChangedEventArgs)

        ' Every other state change is ignored, so the toolbar is re-evaluated only for this key.
        If e.Key <> "CurrentItemChanged_ToolBar" Then

            Exit Sub

        End If

        Dim state As IState = TryCast(sender, IState)

        ' The toolbar comes from Args, not from sender; if Args is not a SmartToolBar, the
        ' overload below exits at its Nothing check.
        Dim toolBar As Xceed.SmartUI.Controls.ToolBar.SmartToolBar = TryCast(e.Args, Xceed.SmartUI.Controls.ToolBar.SmartToolBar)

        ChangeEnabledAndChecked(toolBar, state.View)

    End Sub


    ''' <summary>
    ''' Коректировка доступности кнопок
    ''' </summary>
    ''' <param name="toolBar">Тулбар</param>
    ''' <param name="view">Представление, которое парвит или отображает тулбар</param>
    Public Shared Sub ChangeEnabledAndChecked(ByVal toolBar As Xceed.SmartUI.Controls.ToolBar.SmartToolBar, _
                                              ByVal view As IView)

        If toolBar Is Nothing Then

            Exit Sub

        End If

        ChangeEnabledAndChecked(toolBar.Items, view)

        ' Refresh repaints the toolbar once, after the whole tree has been evaluated.
        toolBar.Refresh()

    End Sub

    ''' <summary>
    ''' Настройка доступности и зажатости кнопок
    ''' </summary>
    ''' <param name="items">Список кнопок в тулбаре</param>
    ''' <param name="view">Текущее представление</param>
    Public Shared Sub ChangeEnabledAndChecked(ByVal items As System.Collections.IEnumerable, _
                                              ByVal view As IView)

        Dim isEnable As Boolean

        ' Нужно пройтись по всей коллекции кнопок
        For Each item As SmartItem In items

            ' Children are visited only when their parent reports that it is enabled.
            isEnable = ChangeEnabledAndChecked(item, view)

            If isEnable Then

                ChangeEnabledAndChecked(item.Items, view)

            End If

        Next

    End Sub


    ''' <summary>
    ''' Настройка видимости тулбара
    ''' </summary>
    ''' <param name="item">Элемент из тулбара(кнопка или ее подкнопка)</param>
    ''' <param name="view">текущее представления</param>
    ''' <returns>Видимость кнопки</returns>
    Public Shared Function ChangeEnabledAndChecked(ByVal item As SmartItem, 
                                                    ByVal view As IView) As Boolean

        ' Starts as False, so an item with no Action in its Tag counts as disabled and its
        ' sub-items are not visited.
        Dim isEnable As Boolean = False

        If item Is Nothing Then

            Return isEnable

        End If

        Dim action As Action = TryCast(item.Tag, Action)


        If Not action Is Nothing Then

            ' Only CheckTool items have their Checked updated; the enabled value itself is
            ' returned to the caller rather than written to the item.
            isEnable = view.Controller.EnabledCommand(action.Command)

            Dim toolCheck As CheckTool = TryCast(item, CheckTool)

            If Not toolCheck Is Nothing Then

                toolCheck.Checked = view.Controller.CheckedCommand(action.Command)

            End If

        End If

        ' A disabled item stops the walk here: its sub-items are neither queried nor re-checked.
        If Not isEnable Then

            Return isEnable

        End If

        ' проверка всех элементов
        If item.Items.Count > 0 Then

            ' An enabled parent counts as enabled only if at least one child is. Example: a menu
            ' whose command is enabled but whose two sub-commands are both disabled returns False;
            ' if one of them is enabled it returns True; with no children, the parent's own value
            ' stands.
            isEnable = False

        End If

        For Each itm As SmartItem In item.Items

            Dim isCheck As Boolean = ChangeEnabledAndChecked(itm, view)

            If isCheck Then

                isEnable = True

            End If

        Next

        Return isEnable

    End Function


    ''' <summary>
    ''' Создание пунктов меню
    ''' </summary>
    ''' <param name="item">Главный пункт меню</param>
    ''' <param name="actions">Список подкманд в меню</param>
    Private Shared Sub LoadSubActions(ByVal item As SmartItem, ByVal actions() As Action, imageResurces As Type)

        ' Recurses through PrSubAction for MenuButton and MixButton entries, while Text and
        ' CombBox sub-actions have no case and are dropped. Menu items get no Key, and the title
        ' is passed to the constructor and also set as the tooltip.
        For index As Integer = 0 To actions.Length - 1

            Dim action As Action = actions(index)

            Dim menuItem As SmartItem = Nothing

            Select Case action.ActionType

                Case ActionTypes.Separator

                    menuItem = New SeparatorMenuItem

                    menuItem.Tag = action

                Case ActionTypes.ToolButton

                    menuItem = New Xceed.SmartUI.Controls.MenuBar.MenuItem(action.Title)

                    menuItem.Tag = action

                    menuItem.ToolTipText = action.Title

                    menuItem.Image = ImageHelper.LoadImageFromResurce(imageResurces, action.ImageName)

                    AddHandler menuItem.Click, AddressOf ToolBar_Click

                Case ActionTypes.CheckButton

                    menuItem = New CheckMenuItem(action.Title)

                    menuItem.Tag = action

                    menuItem.ToolTipText = action.Title

                    menuItem.Image = ImageHelper.LoadImageFromResurce(imageResurces, action.ImageName)

                    AddHandler menuItem.Click, AddressOf ToolBar_Click

                Case ActionTypes.MenuButton

                    menuItem = New PopupMenuItem(action.Title)

                    menuItem.Tag = action

                    menuItem.ToolTipText = action.Title

                    menuItem.Image = ImageHelper.LoadImageFromResurce(imageResurces, action.ImageName)

                    AddHandler menuItem.Click, AddressOf ToolBar_Click

                    LoadSubActions(menuItem, action.PrSubAction, imageResurces)

                Case ActionTypes.MixButton

                    menuItem = New Xceed.SmartUI.Controls.ToolBar.Tool(action.Title)

                    menuItem.Tag = action

                    menuItem.ToolTipText = action.Title

                    menuItem.Image = ImageHelper.LoadImageFromResurce(imageResurces, action.ImageName)

                    AddHandler menuItem.Click, AddressOf ToolBar_Click

                    LoadSubActions(menuItem, action.PrSubAction, imageResurces)

            End Select

            ' The font style is applied after the Select so that every kind of menu item gets it;
            ' the Nothing check covers the dropped types.
            If TypeOf action Is ActionToolbar AndAlso menuItem IsNot Nothing Then

                menuItem.Font = New Font(menuItem.Font, DirectCast(action, ActionToolbar).FontStyle)

            End If

            If Not menuItem Is Nothing Then

                item.Items.Add(menuItem)

            End If

        Next

    End Sub


    ''' <summary>
    ''' Создание пунктов меню
    ''' </summary>
    ''' <param name="item">Главный пункт меню</param>
    ''' <param name="actions">Список подкманд в меню</param>
    Private Shared Sub LoadSubCombBox(ByVal item As SmartItem, ByVal actions() As Action)

        ' Only ToolButton sub-actions produce entries, and each one gets the Action Tag, Key and
        ' click handler, just like a top-level tool.
        For index As Integer = 0 To actions.Length - 1

            Dim action As Action = actions(index)

            Dim menuItem As SmartItem = Nothing

            Select Case action.ActionType

                Case ActionTypes.ToolButton

                    menuItem = New Xceed.SmartUI.Controls.ToolBar.ComboBoxItem(action.Title)

                    menuItem.Tag = action

                    menuItem.Key = action.Command

                    menuItem.ToolTipText = action.Title

                    AddHandler menuItem.Click, AddressOf ToolBar_Click

            End Select

            If Not menuItem Is Nothing Then

                item.Items.Add(menuItem)

            End If

        Next

    End Sub

End Class
