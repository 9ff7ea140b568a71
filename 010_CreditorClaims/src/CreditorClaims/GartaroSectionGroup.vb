' Builds one collapsible group in an explorer task pane for a single application section, and
' fills it with command tasks, separators and folder menus taken from the catalog's panel actions
' for that section name. Mouse-up to the left of a splitter near the right edge runs the section's
' command through the controller given at construction; mouse-up to the right goes through
' OnClick, which toggles expansion and remembers the result in DefaultExpanded. SetActive colours
' the caption, forces expansion or restores the remembered state, then refreshes the visibility of
' the collected command items. The helper classes add a tagged menu item, a tool with a drawn
' dropdown arrow, a menu tool that trims its tag caption to fit, and a status panel that draws
' nothing.
Imports GALRIRIX.GARTARO
Imports GALRIRIX.GARTARO.UIBase

Namespace CreditorClaims

Public Class GartaroSectionGroup
    Inherits Xceed.SmartUI.Controls.ExplorerTaskPane.Group

#Region "Fields"
    Private m_Caption As String
    Private m_Command As String
    Private m_Controller As IController
    Private m_IsActive As Boolean
    Private m_Section As GALRIRIX.GARTARO.UI.GARTAROSection
    Private m_Actions() As MenuEntry
    Private m_DefaultExpanded As Boolean
    Private m_ImageBackground As String
    ''' <summary>
    ''' Holds only the CommandTask and MenuCommandItem objects created in InitMenu, which
    ''' RefreshItems relies on when it casts each entry.
    ''' </summary>
    Private m_MenuItems As ArrayList
    Private components As System.ComponentModel.IContainer
#End Region

#Region "Properties"
    ''' <summary>
    ''' Assumes the controller singleton is a MainMenuController; CType throws InvalidCastException
    ''' if it is any other type.
    ''' </summary>
    Protected Overloads ReadOnly Property GARTAROState() As GartaroState
        Get
            Return CType(UIBase.GARTAROBaseController.Instance, MainMenuController).GARTAROState
        End Get
    End Property

    Public Overrides ReadOnly Property CanBeSelected() As Boolean
        Get
            Return False
        End Get
    End Property

    Public Property DefaultExpanded() As Boolean
        Get
            Return m_DefaultExpanded
        End Get

        Set(ByVal value As Boolean)
            m_DefaultExpanded = value
        End Set
    End Property


    Public ReadOnly Property IsActive() As Boolean
        Get
            Return m_IsActive
        End Get
    End Property

    ''' <summary>
    ''' True means the group is drawn greyed when not active. For "Реестр жилых помещений" it is
    ''' true when no procedure is selected or the debtor is not IsBuilderDeptor. For the eight
    ''' listed sections it is true only when no procedure is selected. Every other section gets
    ''' False.
    ''' </summary>
    Public ReadOnly Property IsNotActiveEnabled() As Boolean
        Get
            If m_Section.Name = "Реестр жилых помещений" Then 'Нестандартная логика для секции Реестр жилых помещений
                Return Not GARTAROState.IsProcedureSelected OrElse (GARTAROState.IsProcedureSelected AndAlso Not GARTAROState.IsBuilderDeptor)
            ElseIf m_Section.Name = "Анализ" OrElse m_Section.Name = "Конкурсная масса" OrElse
               m_Section.Name = "Делопроизводство" OrElse m_Section.Name = "Доходы/Расходы" OrElse
               m_Section.Name = "Реестр кредиторов" OrElse m_Section.Name = "Текущие требования" OrElse
               m_Section.Name = "Печать документов" OrElse m_Section.Name = "Аналитикс" Then
                Return Not GARTAROState.IsProcedureSelected
            Else
                Return False
            End If
        End Get
    End Property


    Public ReadOnly Property Command() As String
        Get
            Return m_Command
        End Get
    End Property

    ''' <summary>
    ''' Looks the controller up by section name on every read, while ExecuteCommand uses the
    ''' controller stored by the constructor.
    ''' </summary>
    Public ReadOnly Property Controller() As IController
        Get
            Return SectionCatalog.GetControllerByTitle(m_Section.Name)
        End Get
    End Property

    Public ReadOnly Property Parent() As GartaroSectionPanel
        Get
            Return CType(ParentSmartControl, GartaroSectionPanel)
        End Get
    End Property
#End Region

#Region "Methods"
    Public Sub New(ByVal sec As GALRIRIX.GARTARO.UI.GARTAROSection, ByVal controller As IController)
        ' Runs first so that m_MenuItems exists before InitMenu adds to it.
        MyClass.New()
        MyBase.Text = sec.Name
        m_Command = sec.Command
        m_Controller = controller
        m_Section = sec
        m_Actions = SectionCatalog.GetPanelActions(sec.Name)
        m_ImageBackground = sec.ImageBackground
        InitMenu()
    End Sub

    Protected Overrides Sub PaintItemsBackground(ByVal e As Xceed.SmartUI.SmartPaintEventArgs)
        MyBase.PaintItemsBackground(e)
        ' Draws a square of side roll, the smallest of image height, bounds width and bounds
        ' height, anchored to the bottom-right corner. For an image 64 high and bounds 200×50,
        ' roll is 50, so it is drawn at X+150, Y+0. The image width is not used.
        If Expanded AndAlso m_ImageBackground IsNot Nothing Then
            Dim img = IconList.GetImage(m_ImageBackground)
            Dim roll = Math.Min(Math.Min(img.Height, e.Bounds.Width), e.Bounds.Height)
            Dim destX = e.Bounds.X + e.Bounds.Width - roll
            Dim destY = e.Bounds.Y + e.Bounds.Height - roll
            e.Graphics.DrawImage(img, destX, destY, roll, roll)
        End If
    End Sub
#End Region

#Region "Init Methods"
    Private ReadOnly Property SplitterLocal() As Integer
        Get
            ' The command area ends 26 px before the group's right edge. For a width of 200 that
            ' is 174.
            Return Bounds.Width - 26
        End Get
    End Property

    Private ReadOnly Property SplitterBase() As Integer
        Get
            ' Adds the pane's margin so the mouse-up test uses the same splitter position as the
            ' mouse-move test in pane coordinates; assumes the parent is a SmartExplorerTaskPane.
            Dim marginWith As Integer = (CType(ParentSmartControl, Xceed.SmartUI.Controls.ExplorerTaskPane.SmartExplorerTaskPane)).MarginWidth
            Return SplitterLocal + marginWith
        End Get
    End Property

    Private Sub HandleMouseMoveCursor(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove
        ' Shows the hand cursor only over the command area of an inactive group.
        If e.X < SplitterLocal AndAlso Not IsActive Then
            MyBase.Cursor = Cursors.Hand
        Else
            MyBase.Cursor = Cursors.Default
        End If
    End Sub

    Private Sub HandleMouseUpCommand(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        ' To the right of the splitter, the click is replayed as a user click so that OnClick
        ' toggles expansion.
        If e.X < SplitterBase Then
            ExecuteCommand()
        Else
            DoClick(Xceed.SmartUI.ClickSource.User)
        End If
    End Sub

    Protected Overrides Sub OnClick(ByVal e As Xceed.SmartUI.SmartItemClickEventArgs)
        ' Non-user clicks are ignored entirely. After the base call toggles the group, its
        ' Expanded state is copied to DefaultExpanded, so SetActive(False) later restores the
        ' user's choice.
        If e.Source = Xceed.SmartUI.ClickSource.User Then
            MyBase.OnClick(e)
            DefaultExpanded = Expanded
        End If
    End Sub

    ''' <summary>
    ''' Each entry with Children becomes a folder menu whose children become MenuCommandItems, only
    ''' one level deep. Separator actions become separators, and all other entries become
    ''' CommandTasks. A Nothing action list leaves the group empty.
    ''' </summary>
    Private Sub InitMenu()
        If Not m_Actions Is Nothing Then
            For Each mi As MenuEntry In m_Actions
                If Not mi.Children Is Nothing Then
                    Dim mt As New TruncatingMenuTool()
                    mt.FitWidthToLayout = True
                    mt.Image = IconList.GetImage("folder_open.gif")
                    For Each mi_local As MenuEntry In mi.Children
                        Dim commandItem As New MenuCommandItem(mi_local)

                        ' Recorded here as well as in the folder so that RefreshItems can reach
                        ' it.
                        m_MenuItems.Add(commandItem)

                        mt.Items.Add(commandItem)
                    Next

                    ' The folder shows the first child's text, so a folder needs at least one
                    ' child or indexing throws.
                    mt.Tag = mt.Items(0).Text

                    Items.Add(mt)
                ElseIf mi.Action.ActionType = ActionTypes.Separator Then
                    Items.Add(New Xceed.SmartUI.Controls.MenuBar.SeparatorMenuItem())
                Else
                    Dim bt As New CommandTask(mi)

                    Items.Add(bt)

                    m_MenuItems.Add(bt)
                End If
            Next
        End If
    End Sub


#End Region

#Region "Ctor"
    Public Sub New()
        MyBase.New()
        m_MenuItems = New ArrayList

        InitializeComponent()
    End Sub
#End Region

#Region "Components"
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not components Is Nothing Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region "Designer"

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.Font = New System.Drawing.Font("Tahoma", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
    End Sub
#End Region
#End Region


    ''' <summary>
    ''' Вызвать команду, привязанную к группе меню
    ''' </summary>
    Public Sub ExecuteCommand()
        ' Shows the wait cursor while the controller runs the command, then sets Default whatever
        ' the pointer position is.
        MyBase.Cursor = Cursors.WaitCursor
        m_Controller.DoCommand(m_Command)
        MyBase.Cursor = Cursors.Default
    End Sub

    Private Sub UpdateForegroundColor()
        ' Active takes precedence over greying: an active group is always Firebrick, even when
        ' IsNotActiveEnabled is true.
        If IsNotActiveEnabled AndAlso Not IsActive Then
            MyBase.ForeColor = SystemColors.GrayText
        ElseIf IsActive Then
            MyBase.ForeColor = Color.Firebrick
        Else
            MyBase.ResetForeColor()
        End If
    End Sub

    Public Sub SetActive(ByVal value As Boolean)
        m_IsActive = value
        UpdateForegroundColor()

        ' An active group is always expanded; an inactive one goes back to the state last
        ' remembered in DefaultExpanded.
        If value Then
            MyBase.Expanded = True
        Else
            MyBase.Expanded = DefaultExpanded
        End If

        RefreshItems()
    End Sub


    Public Sub RefreshItems()
        For Each item As Xceed.SmartUI.SmartItem In m_MenuItems
            ' Any entry that is not a CommandTask is assumed to be a MenuCommandItem.
            If TypeOf item Is CommandTask Then
                CType(item, CommandTask).UpdateVisibility()
            Else
                CType(item, MenuCommandItem).UpdateVisibility()
            End If
        Next
    End Sub
End Class

Public Class TaggedMenuItem : Inherits MenuItem

#Region "Properties"
    Private m_Tag As Object
    Public Property Tag() As Object
        Get
            Return m_Tag
        End Get
        Set(ByVal value As Object)
            m_Tag = value
        End Set
    End Property
#End Region

#Region "Ctor"
    Public Sub New(ByVal Name As String, ByVal tagValue As Object)
        MyBase.New(Name)
        m_Tag = tagValue
    End Sub

#End Region

End Class


Public Class DropdownArrowTool
    Inherits Xceed.SmartUI.Controls.ToolBar.Tool

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' With a bold font, the width loses a tenth of its non-image part, and 12 px is then added for
    ''' the arrow. For a base width of 116 and an image width of 16: t = 100, width = 106, result
    ''' 118. Non-bold gives 128.
    ''' </summary>
    Protected Overrides Function CalculateSize(ByVal g As System.Drawing.Graphics, ByVal itemFont As System.Drawing.Font, ByVal format As System.Drawing.StringFormat) As System.Drawing.Size
        Dim d As Drawing.Size = MyBase.CalculateSize(g, itemFont, format)
        If itemFont.Bold Then
            Dim t As Integer = d.Width - MyBase.ImageSize.Width
            d.Width = d.Width - CInt((t / 10))
        End If

        Return New Size(d.Width + 12, d.Height)
    End Function

    Protected Overrides Sub PaintForeground(ByVal e As Xceed.SmartUI.SmartItemPaintEventArgs)
        MyBase.PaintForeground(e)

        ' The arrow sits in a 5 px strip starting 10 px from the right edge, inside the 12 px
        ' added by CalculateSize.
        Dim delRect As New Rectangle(e.Bounds.X + e.Bounds.Width - 10, e.Bounds.Y, 5, e.Bounds.Height)
        CType(e.SmartPaint, Xceed.SmartUI.SmartPaint).DrawThemePart(Xceed.SmartUI.UIStyle.ThemePart.ListTree_Collapsed, delRect)
    End Sub
End Class

Public Class TruncatingMenuTool : Inherits Xceed.SmartUI.Controls.ToolBar.MenuTool

    Public Sub New()
        MyBase.New()
    End Sub

    Protected Overrides Sub PaintForeground(ByVal e As Xceed.SmartUI.SmartItemPaintEventArgs)
        ' The caption comes from Tag and is trimmed one character at a time until it fits within
        ' the bounds minus the image width minus 13. If maxWidth is 0 or less, no trimming
        ' happens. The result overwrites Text on every paint.
        Dim maxWidth As Integer = e.Bounds.Width - MyBase.Image.Size.Width - 13
        Dim caption As String = CStr(Tag)
        While caption.Length > 0 AndAlso maxWidth > 0 AndAlso e.Graphics.MeasureString(caption, MyBase.Font).Width > maxWidth
            caption = caption.Substring(0, caption.Length - 1)
        End While
        MyBase.Text = caption
        MyBase.PaintForeground(e)
    End Sub
End Class

Public Class EmptySpringPanel
    Inherits Xceed.SmartUI.Controls.StatusBar.SpringPanel

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Paints nothing, so the spring panel only takes up space.
    ''' </summary>
    Protected Overrides Sub PaintForeground(ByVal e As Xceed.SmartUI.SmartItemPaintEventArgs)
    End Sub
End Class
End Namespace
