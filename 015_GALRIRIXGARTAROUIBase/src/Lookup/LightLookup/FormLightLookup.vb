' Implements a lookup window that shows a list in a grid and filters it with a search box placed
' on the toolbar. The constructor creates the search control, the state built from the settings
' and the controller, and then lays out the search area. All actions go through
' Controller.DoCommand: loading sends "Refresh", typing or the search button sends "SearchText",
' and closing sends "StopSearch". The text-change handler is attached on Load and removed on
' FormClosing, so it is live only while the form is open.
Imports Xceed.Grid
Imports Xceed.Utils.Collections
Imports Xceed.SmartUI
Imports GALRIRIX.Common.UI.Base
Imports log4net

Namespace Lookup.LightLookup
Public Class FormLightLookup
    Inherits BaseLookupForm
    Implements IView

    ''' <summary>
    ''' Тэг в строке поиска
    ''' </summary>
    Private Const virtual_text As String = "Поиск по списку"

    ''' <summary>
    ''' Характеристики тэга
    ''' </summary>
    Private ReadOnly virtual_color As Color = Color.Gray

    ''' <summary>
    ''' Контроллер UI &lt;см. LightLookupController&gt;
    ''' </summary>
    Public Property Controller() As IController Implements IView.Controller
        Get
            Return mController
        End Get
        Set(ByVal Value As IController)
            ' Only a LightLookupController is accepted; any other IController makes CType throw.
            mController = CType(Value, LightLookupController)
        End Set
    End Property 'Controller

    Private mController As LightLookupController

    Public Property State() As IState Implements IView.State
        Get
            Return mState
        End Get
        Set(ByVal Value As IState)
            mState = CType(Value, LightLookupState)
        End Set
    End Property 'State

    Private mState As LightLookupState

    Public ReadOnly Property MyState() As LightLookupState
        Get
            Return mState
        End Get
    End Property

    Public Overrides ReadOnly Property BaseState() As ILookupState
        Get
            Return mState
        End Get
    End Property

    Public ReadOnly Property MyController() As LightLookupController
        Get
            Return mController
        End Get
    End Property

    Private mSearch As SearchControl

    Public Property Search() As SearchControl
        Get
            Return mSearch
        End Get
        Set(ByVal Value As SearchControl)
            mSearch = Value
        End Set
    End Property

    Private log As ILog = log4net.LogManager.GetLogger(GetType(FormLightLookup))

    Private keywords As String = String.Empty

    Private chekedSearchToolbar As Boolean = True

    ''' <summary>
    '''   Конструктор класса нового экземпляра класса.
    ''' , <see cref="FormLightLookup"/>
    ''' </summary>
    ''' <param name="settings">Настройки.</param>
    Public Sub New(ByVal settings As LookupSettings)
        Xceed.Grid.Licenser.LicenseKey = "XXXXX-XXXXX-XXXXX-XXXX"
        Xceed.SmartUI.Licenser.LicenseKey = "XXXXX-XXXXX-XXXXX-XXXX"

        ' The search control must exist before it is added to the toolbar, which in turn must
        ' exist after InitializeComponent.
        Search = New SearchControl()

        InitializeComponent()

        ' The state must be created before initSearchWindow, which reads MyState for IsCreate and
        ' the title.
        mState = New LightLookupState(Me, settings)
        mController = New LightLookupController(Me)

        Me.ContentViewToolbar.Items.Add(Search)

        initSearchWindow()
    End Sub


    ''' <summary>
    ''' Установка первоначальных настроек отображений элементов формы.
    ''' </summary>
    Private Sub initSearchWindow()
        ' The width works out to the menu width plus the X position of pbButtonSearch, so the
        ' current width cancels out: with a menu 20 wide and the button at X=300, the width
        ' becomes 320.
        Search.SetWidth(Search.Width + Search.menu.Bounds.Width + (pbButtonSearch.Location.X - Search.Width))
        Search.SetWatermarkText(virtual_text, virtual_color)
        Me.ContentViewGrid.Grid.ScrollBars = Xceed.Grid.GridScrollBars.Vertical
        Me.ContentViewGrid.Grid.FixedHeaderRows.Clear()
        Me.lnkCreate.Visible = Me.MyState.IsCreate
        Me.Text = Me.MyState.Settings.Title

        Me.Search.menu.Visible = False
        pbButtonSearch.Image = IconList.GetImage("button_search_in_lookup_hover.png")

        Search.VirtualTextBox.BackColor = Color.White
        Search.VirtualTextBox.ForeColor = Color.White
    End Sub


    ''' <summary>
    ''' Обработка поиска по списку во время ввода
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    Private Sub DoOnSearchListFilter(ByVal sender As Object, ByVal e As EventArgs)
        ' A True sender forces a search even when the text is unchanged; this path does not update
        ' keywords.
        If TypeOf sender Is Boolean AndAlso (CType(sender, Boolean)) Then

            Controller.DoCommand("SearchText")
        Else
            ' A search runs only when the text differs from the last searched text: with keywords
            ' "ab" and the text still "ab", nothing happens.
            If Not (keywords = Search.VirtualTextBox.Text) Then
                ' While the watermark is shown, a search runs only if the grid has no rows.
                If Not Search.IsWatermark OrElse ContentViewGrid.Grid.DataRows.Count = 0 Then
                    keywords = Search.VirtualTextBox.Text
                    Controller.DoCommand("SearchText")
                End If
            End If
        End If
    End Sub

    Public Overrides Sub SelectFirst()
        MyController.SelectFirst()
    End Sub

    Private Sub OnLoad(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        ' The handler is attached here rather than in the constructor, so changes to the text
        ' during setup do not start a search.
        AddHandler Search.VirtualTextBox.TextChanged, AddressOf DoOnSearchListFilter
        Controller.DoCommand("Refresh")
    End Sub

    Private Sub OnFormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' The controller is told to stop searching before the handler is detached.
        Controller.DoCommand("StopSearch")
        RemoveHandler Search.VirtualTextBox.TextChanged, AddressOf DoOnSearchListFilter
    End Sub

    Private Sub pbButtonSearch_MouseDown(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbButtonSearch.MouseDown
        pbButtonSearch.Image = IconList.GetImage("button_search_in_lookup_on.png")
    End Sub

    Private Sub pbButtonSearch_MouseUp(ByVal sender As Object, ByVal e As System.EventArgs) Handles pbButtonSearch.MouseUp
        pbButtonSearch.Image = IconList.GetImage("button_search_in_lookup_hover.png")
        ' Releasing the button always runs a search, whatever the text.
        DoOnSearchListFilter(True, Nothing)
    End Sub

    Private Sub OnResize(sender As Object, e As System.EventArgs) Handles Me.Resize
        Search.SetWidth(Search.Width + Search.menu.Bounds.Width + (pbButtonSearch.Location.X - Search.Width))
    End Sub


    Private Sub OnResizeToolbar(sender As Object, e As System.EventArgs) Handles ContentViewToolbar.Resize
        ' Toolbar resizes size the search box to the toolbar width minus 5, unlike the form-resize
        ' formula above.
        Search.SetWidth(Me.ContentViewToolbar.Width - 5)
    End Sub


    Private Sub Focused(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles ContentViewToolbar.Paint
        ' Focus moves to the search box on the first paint where it is not already selected;
        ' clearing the flag stops later paints from taking focus back.
        If chekedSearchToolbar AndAlso Not Search.Selected Then
            Search.Select()
            chekedSearchToolbar = False
        End If
    End Sub

    Private Sub OnbtnOk_Click(sender As Object, e As System.EventArgs) Handles btnOk.Click
        ' Pressing OK while the search box has focus runs the search instead of sending "BEnter".
        If Search.Focused Then
            DoOnSearchListFilter(True, Nothing)
        Else
            Controller.DoCommand("BEnter")
        End If
    End Sub

    Private Sub createLink(sender As Object, e As System.EventArgs) Handles lnkCreate.Click
        Controller.DoCommand("Create")
    End Sub

    Private Sub FormLightLookup_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If (e.KeyCode = Keys.Escape) Then
            Me.Close()
        End If

        ' Insert creates an item only when neither Shift nor Control is held, and the key is then
        ' marked as handled.
        If (e.KeyCode = Keys.Insert) AndAlso (Not e.Shift) AndAlso (Not e.Control) Then
            Controller.DoCommand("Create")
            e.Handled = True
        End If
    End Sub
End Class
End Namespace
