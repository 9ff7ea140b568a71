' Wraps one MenuEntry as an explorer-pane task that runs the entry's command when clicked and
' whose look follows the shared GartaroState. The constructor copies the entry's permission scope,
' section list, title, icon, command and action type into fields. UpdateVisibility then reads the
' state held by the MainMenuController singleton and sets visibility, then boldness, then Enabled.
' A click may first activate the parent GartaroSectionGroup. It then hands the command string to
' the group's controller or, when the group has none, to the global controller.
Namespace CreditorClaims
    ''' <summary>
    ''' Explorer task built from a MenuEntry. UpdateVisibility recomputes its visibility, bold font
    ''' and enabled state from the current GartaroState.
    ''' </summary>
    Public Class CommandTask
        Inherits Xceed.SmartUI.Controls.ExplorerTaskPane.Task
        ''' <summary>
        ''' Scope that SetEnable switches on to choose which enable rule applies.
        ''' </summary>
        Dim m_systemName As ProcedureScope
        Dim m_command As String
        Dim m_actionType As GALRIRIX.Common.UI.Base.ActionTypes
        Private components As System.ComponentModel.IContainer

        Public Sub New(ByVal entry As MenuEntry)
            ' Runs the parameterless constructor first, so InitializeComponent sets the default
            ' regular font before the entry's values are copied.
            MyClass.New()

            m_systemName = entry.Permission
            _sections = entry.Parameters
            Text = entry.Action.Title
            Image = GALRIRIX.GARTARO.UIBase.IconList.GetImage(entry.Action.ImageName)
            m_command = entry.Action.Command
            m_actionType = entry.Action.ActionType
        End Sub

        Public Sub New()
            MyBase.New()
            InitializeComponent()

        End Sub

        Protected Overrides Overloads Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
            MyBase.Dispose(disposing)
        End Sub

#Region " Инициализация "
        <System.Diagnostics.DebuggerStepThrough()>
        Private Sub InitializeComponent()
            Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        End Sub

#End Region

#Region " properties "
        Protected Overloads ReadOnly Property GARTAROState() As GartaroState
            Get
                ' Read through the controller on each access rather than cached, so callers see
                ' the controller's current state.
                Return CType(GALRIRIX.GARTARO.UIBase.GARTAROBaseController.Instance, MainMenuController).GARTAROState
            End Get
        End Property

        Public Overloads ReadOnly Property Parent() As GartaroSectionGroup
            Get
                ' DirectCast throws if ParentItem is not an GartaroSectionGroup.
                Return DirectCast(ParentItem, GartaroSectionGroup)
            End Get
        End Property

        Public ReadOnly Property ParentPanel() As GartaroSectionPanel
            Get
                ' Walks one more level up: the panel is the parent of the owning group.
                Return Parent.Parent
            End Get
        End Property
#End Region

#Region "Расчет размера заголовка"
        Protected Overrides Function CalculateSize(g As System.Drawing.Graphics, font As System.Drawing.Font, sf As System.Drawing.StringFormat) As System.Drawing.Size
            Dim s As System.Drawing.Size = MyBase.CalculateSize(g, font, sf)
            ' Adds one pixel to the measured width; for example, a base size of 80x16 becomes
            ' 81x16.
            Return New System.Drawing.Size(s.Width + 1, s.Height)
        End Function
#End Region

#Region " private - EventClick "

        Private Sub ConClick(ByVal sender As Object, ByVal e As Xceed.SmartUI.SmartItemClickEventArgs) Handles Me.Click
            ' A non-Undo action first activates its group if that group is not already active, so
            ' the command runs with that group current.
            If m_actionType <> GALRIRIX.Common.UI.Base.ActionTypes.Undo Then
                If Not Parent.IsActive Then Parent.ExecuteCommand()
            End If

            ' An Undo activates the group only when the global controller reports the command as
            ' disabled. The command is still sent below in either case.
            If (m_actionType = GALRIRIX.Common.UI.Base.ActionTypes.Undo AndAlso (Not GALRIRIX.GARTARO.UIBase.GARTAROBaseController.Instance.EnabledCommand(m_command))) Then
                Parent.ExecuteCommand()
            End If

            ExecuteCommand(m_command)
        End Sub
#End Region

#Region " Run Action "
        Public Sub ExecuteCommand(cmd As String)
            ' The wait cursor is shown only around the DoCommand call and is reset to the default
            ' afterwards.
            Cursor = Cursors.WaitCursor
            ' A controller attached to the group takes precedence; the global instance is the
            ' fallback.
            If Parent.Controller IsNot Nothing Then
                Parent.Controller.DoCommand(cmd)
            Else
                GALRIRIX.GARTARO.UIBase.GARTAROBaseController.Instance.DoCommand(cmd)
            End If
            Cursor = Cursors.Default
        End Sub
#End Region

#Region " Bold "
        Public Sub SetRegularFont()
            Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        End Sub

        Public Sub SetBoldFont()
            Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        End Sub

        Private Sub SetCheckFontAndBold()
            ' Bold marks a command that the controller reports as checked, and only while its
            ' group is active; every other case reverts to the regular font.
            If Parent.IsActive AndAlso GALRIRIX.GARTARO.UIBase.GARTAROBaseController.Instance.CheckedCommand(m_command) Then
                SetBoldFont()
            Else
                SetRegularFont()
            End If
        End Sub
#End Region

#Region "Enable "
        Private ReadOnly Property GetEnableProc() As Boolean
            Get
                Return GARTAROState.IsProcedureSelected
            End Get
        End Property

        Private ReadOnly Property GetEnableGroup() As Boolean
            Get
                ' False when the group is inactive, or when there is no content view and the
                ' controller is not the MainMenuController.
                If Parent.IsActive Then
                    If GARTAROState.ContentView IsNot Nothing OrElse TypeOf GALRIRIX.GARTARO.UIBase.GARTAROBaseController.Instance Is MainMenuController Then
                        Return GALRIRIX.GARTARO.UIBase.GARTAROBaseController.Instance.EnabledCommand(m_command)
                    End If
                End If
                Return False
            End Get
        End Property

        Private Sub SetEnable()
            ' A scope outside these four cases leaves Enabled as it was. For ProcOrGroup, the
            ' group rule is evaluated only when no procedure is selected.
            Select Case m_systemName
                Case ProcedureScope.Always : Enabled = True
                Case ProcedureScope.Proc : Enabled = GetEnableProc
                Case ProcedureScope.Group : Enabled = GetEnableGroup
                Case ProcedureScope.ProcOrGroup : Enabled = GetEnableProc OrElse GetEnableGroup
            End Select
        End Sub

#End Region

#Region " Общедоступные функции "
        Public Sub UpdateVisibility()
            ' Nothing in _sections means the task shows in every section. Otherwise the current
            ' section must be listed. With sections {"A","B"} and current section "C", IndexOf
            ' returns -1 and the task is hidden, and the early return leaves its font and Enabled
            ' untouched.
            If _sections IsNot Nothing AndAlso Array.IndexOf(_sections, GARTAROState.CurrentSection) = -1 Then
                Visible = False
                Return
            Else
                Visible = True
            End If

            ' Font is refreshed before Enabled, and both are refreshed only for a visible task.
            SetCheckFontAndBold()

            SetEnable()
        End Sub
#End Region

        ''' <summary>
        ''' Section names copied from entry.Parameters. The field is public, so it can be replaced
        ''' after construction, and UpdateVisibility uses whatever it holds.
        ''' </summary>
        Public _sections() As String
    End Class
End Namespace
