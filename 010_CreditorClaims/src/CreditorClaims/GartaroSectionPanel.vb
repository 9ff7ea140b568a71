' Holds a leading spacer and one GartaroSectionGroup per section, built once at construction from
' either the fixed MainMenuController list or the catalog. Which group is active is decided by
' comparing each group's Command with the catalog's name for the current section in the shared
' state. The bulk expand and collapse methods set both Expanded and DefaultExpanded, so a later
' SetActive(False) keeps the chosen state. A mouse-down on empty space or the spacer marks focus
' as pending, and the following mouse-up gives the panel focus.
Imports GALRIRIX.GARTARO
Imports GALRIRIX.GARTARO.UIBase

Namespace CreditorClaims

Partial Public Class GartaroSectionPanel

#Region "Ctor"

    Public Sub New()
        MyBase.New()

        InitializeComponent()

        ' Style hooks are applied before the groups are loaded.
        UIBase.StyleHelper.ApplyStyleHooks(Me)
        LoadDefaultGroups()
    End Sub

#End Region

#Region "Fields"
    ''' <summary>
    ''' Contains only groups; the spacer is kept in Items but not here, so the loops over this list
    ''' can cast each entry to GartaroSectionGroup.
    ''' </summary>
    Private m_Groups As ArrayList
    Private m_CurrentGroup As GartaroSectionGroup
    Private m_FocusPending As Boolean = False
#End Region

#Region "Properties"
    Public Property CurrentGroup() As GartaroSectionGroup
        Get
            If (m_CurrentGroup Is Nothing) Then
                If Items.Count > 0 Then
                    Return CType(Items(0), GartaroSectionGroup)
                End If
            End If
            Return m_CurrentGroup
        End Get
        Set(ByVal value As GartaroSectionGroup)
            m_CurrentGroup = value
        End Set
    End Property

    Public ReadOnly Property PointGlygh() As Point
        Get
            Dim firstItem = Items.Item(0)
            ' The result is 19 px left of the first item's right edge and 5 px above its top: for
            ' X=0, width 200, Y=10 it is (181, 5). Throws when Items is empty.
            Return New Point(firstItem.DisplayRectangle.X + firstItem.DisplayRectangle.Width - 19, firstItem.DisplayRectangle.Y - 5)
        End Get
    End Property

    Protected ReadOnly Property GARTAROState() As GartaroState
        Get
            Return CType(UIBase.GARTAROBaseController.Instance, MainMenuController).GARTAROState
        End Get
    End Property

    Private ReadOnly Property CurrentSection() As String
        Get
            Return SectionCatalog.GetSectionName(GARTAROState.CurrentSection)
        End Get
    End Property
#End Region

#Region "Methods"

    Public Sub ExpandCurrentOnly()
        For Each item As GartaroSectionGroup In m_Groups
            Dim expand As Boolean = item.Command = CurrentSection
            ' DefaultExpanded is cleared for every group, so the current group collapses once it
            ' is made inactive.
            item.DefaultExpanded = False
            item.Expanded = expand
        Next
    End Sub


    ''' <summary>
    ''' Has the same effect as ExpandAllDefault; only the order of the two assignments differs.
    ''' </summary>
    Public Sub ExpandAll()
        For Each item As GartaroSectionGroup In m_Groups
            item.DefaultExpanded = True
            item.Expanded = True
        Next
    End Sub

    Public Sub SelectCurrentGroup()
        For Each item As GartaroSectionGroup In m_Groups
            If item.Command = CurrentSection Then
                item.SetActive(True)
                ' m_CurrentGroup changes only on a match; if no group matches, it keeps its
                ' previous value.
                m_CurrentGroup = item
            Else
                item.SetActive(False)
            End If
        Next

        ' Forces an immediate repaint after the colour and expansion changes.
        MyBase.Update()
    End Sub

    Public Sub RefreshCurrentGroup()
        If Not m_CurrentGroup Is Nothing Then
            m_CurrentGroup.RefreshItems()
        End If
    End Sub

    Public Sub ExpandAllDefault()
        For Each item As GartaroSectionGroup In m_Groups
            item.Expanded = True
            item.DefaultExpanded = True
        Next
    End Sub

    Public Sub CollapseAll()
        For Each item As GartaroSectionGroup In m_Groups
            item.Expanded = False
            item.DefaultExpanded = False
        Next
    End Sub

#Region "Init Methods"

    Protected Sub HandleMouseUpFocus(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp
        If m_FocusPending Then
            MyBase.Focus()
            m_FocusPending = False
        End If
    End Sub

    Protected Sub HandleMouseDownFocus(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
        Dim hitItem As Xceed.SmartUI.SmartItem = MyBase.GetItemAtPoint(New Point(e.X, e.Y))
        ' Focus is deferred only for clicks on empty space or the spacer; clicks on groups leave
        ' focus alone.
        If hitItem Is Nothing OrElse TypeOf hitItem Is SectionSpacer Then
            If Not MyBase.Focused Then
                m_FocusPending = True
            End If
        End If
    End Sub

    Private Sub LoadGroups(ByVal sections() As GALRIRIX.GARTARO.UI.GARTAROSection)
        ' Init and layout are suspended so the whole batch of items is added at once; EndInit runs
        ' after ResumeLayout.
        CType(Me, ComponentModel.ISupportInitialize).BeginInit()
        MyBase.SuspendLayout()

        ' Added first so it sits above every group.
        Dim st = New SectionSpacer()
        Items.Add(st)

        m_Groups = New ArrayList

        For Each sec As GALRIRIX.GARTARO.UI.GARTAROSection In sections
            Dim ag = New GartaroSectionGroup(sec, UIBase.GARTAROBaseController.Instance)
            ' The matching group is made current and active before it is added to Items.
            If CurrentSection = sec.Command Then
                CurrentGroup = ag
                ag.SetActive(True)
            Else
                ag.SetActive(False)
            End If

            Items.Add(ag)

            m_Groups.Add(ag)
        Next

        MyBase.ResumeLayout(False)
        CType(Me, ComponentModel.ISupportInitialize).EndInit()
    End Sub

    Protected Sub LoadDefaultGroups()
        ' A MainMenuController uses its own fixed section list; any other controller asks the catalog.
        If TypeOf UIBase.GARTAROBaseController.Instance Is MainMenuController Then
            LoadGroups(GartaroSectionCatalog.Sections)
        Else
            LoadGroups(SectionCatalog.GetSections(Nothing))
        End If
    End Sub
#End Region

#End Region

    Public Class SectionSpacer
        Inherits Xceed.SmartUI.Controls.ToolBar.Tool

        Public Sub New()
            MyBase.New()
            ' Stretches across the pane's width; the height is fixed by CalculateSize.
            MyBase.FitWidthToLayout = True
        End Sub

        Public Overrides ReadOnly Property CanBeSelected() As Boolean
            Get
                Return False
            End Get
        End Property

        Protected Overrides Function CalculateSize(ByVal g As System.Drawing.Graphics, ByVal itemFont As System.Drawing.Font, ByVal format As System.Drawing.StringFormat) As System.Drawing.Size
            ' Gives a fixed 10×8 size, so the spacer is a blank strip that cannot be selected.
            Return New Size(10, 8)
        End Function

        Protected Overrides Sub PaintForeground(ByVal e As Xceed.SmartUI.SmartItemPaintEventArgs)
        End Sub
    End Class
End Class
End Namespace
