' Menu-bar counterpart of CommandTask: a menu item built from a MenuEntry that runs the entry's
' command when clicked and follows the shared GartaroState. It copies the permission scope,
' section list, title, command and action type from the entry. Its UpdateVisibility sets
' visibility, then Enabled, and then records its title on the parent menu tool when the item
' matches the current section. Its owning group sits two item levels up. Commands go to that
' group's controller when it is set, and otherwise to the global controller.
Namespace CreditorClaims
    Public Class MenuCommandItem
        Inherits Xceed.SmartUI.Controls.MenuBar.MenuItem
        Dim m_systemName As ProcedureScope
        Dim m_command As String
        Dim m_actionType As GALRIRIX.Common.UI.Base.ActionTypes

        Public Sub New(ByVal entry As MenuEntry)
            MyBase.New()
            m_systemName = entry.Permission
            _sections = entry.Parameters
            Text = entry.Action.Title
            m_command = entry.Action.Command
            m_actionType = entry.Action.ActionType
        End Sub

        Protected Overloads ReadOnly Property GARTAROState() As GartaroState
            Get
                ' Read through the controller on each access rather than cached in the item.
                Return CType(GALRIRIX.GARTARO.UIBase.GARTAROBaseController.Instance, MainMenuController).GARTAROState
            End Get
        End Property

        Public Overloads ReadOnly Property Parent() As GartaroSectionGroup
            Get
                ' Throws if the item two levels up is not an GartaroSectionGroup.
                Return DirectCast(ParentItem.ParentItem, GartaroSectionGroup)
            End Get
        End Property

        Public ReadOnly Property ParentPanel() As GartaroSectionPanel
            Get
                ' The panel is the parent of the group that sits two levels up.
                Return Parent.Parent
            End Get
        End Property

#Region " Run Action "
        Private Sub ClickEvent(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles Me.Click
            ' A non-Undo action activates the owning group first. Unlike CommandTask, an Undo here
            ' never activates the group before the command runs.
            If m_actionType <> GALRIRIX.Common.UI.Base.ActionTypes.Undo Then
                If Not Parent.IsActive Then Parent.ExecuteCommand()

            End If

            ExecuteCommand(m_command)
        End Sub

        Public Sub ExecuteCommand(cmd As String)
            Cursor = Cursors.WaitCursor
            ' Same routing as CommandTask.ExecuteCommand: the group's controller first, and the
            ' global controller when that is Nothing.
            If Parent.Controller IsNot Nothing Then
                Parent.Controller.DoCommand(cmd)
            Else
                GALRIRIX.GARTARO.UIBase.GARTAROBaseController.Instance.DoCommand(cmd)
            End If
            Cursor = Cursors.Default
        End Sub
#End Region

#Region "Enabled правило"
        Private ReadOnly Property GetEnableProc() As Boolean
            Get
                Return GARTAROState.IsProcedureSelected
            End Get
        End Property

        Private ReadOnly Property GetEnableGroup() As Boolean
            Get
                If Parent.IsActive Then
                    If GARTAROState.ContentView IsNot Nothing OrElse TypeOf GALRIRIX.GARTARO.UIBase.GARTAROBaseController.Instance Is MainMenuController Then
                        Return GALRIRIX.GARTARO.UIBase.GARTAROBaseController.Instance.EnabledCommand(m_command)
                    End If

                End If
                Return False
            End Get
        End Property

        Private Sub SetEnable()
            ' Scope values outside these cases leave Enabled unchanged. ProcOrGroup checks the
            ' group only if no procedure is selected.
            Select Case m_systemName
                Case ProcedureScope.Always : Enabled = True
                Case ProcedureScope.Proc : Enabled = GetEnableProc
                Case ProcedureScope.Group : Enabled = GetEnableGroup
                Case ProcedureScope.ProcOrGroup : Enabled = GetEnableProc OrElse GetEnableGroup
            End Select
        End Sub
#End Region

#Region " Выделяем жирным "

        Private Sub SetPanelAndSetCheck()
            ' Compares the current section with the command string, not with the section list. On
            ' a match, the item's Text is stored in the parent MenuTool's Tag, and DirectCast
            ' throws if the direct parent is not a MenuTool.
            If GARTAROState.CurrentSection = m_command Then
                DirectCast(ParentItem, Xceed.SmartUI.Controls.ToolBar.MenuTool).Tag = Text
            End If
        End Sub
#End Region

        Public Sub UpdateVisibility()
            ' Nothing in _sections means the item is visible everywhere. A current section missing
            ' from the list hides the item and returns before Enabled or the Tag are touched.
            If _sections IsNot Nothing AndAlso Array.IndexOf(_sections, GARTAROState.CurrentSection) = -1 Then
                Visible = False
                Return
            Else
                Visible = True
            End If
            SetEnable()
            SetPanelAndSetCheck()
        End Sub

        ''' <summary>
        ''' Section names copied from entry.Parameters in the constructor; public, so it can be
        ''' replaced later.
        ''' </summary>
        Public _sections() As String
    End Class
End Namespace
