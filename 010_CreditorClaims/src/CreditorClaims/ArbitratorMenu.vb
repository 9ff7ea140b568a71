Imports GALRIRIX.GARTARO.UIBase

Namespace CreditorClaims
''' <summary>
''' A content view of the main window (a section): a user control with a toolbar panel on top
''' (pnlTop), the content (Panel2) and a status panel at the bottom (PanelStatusBottom). Its
''' controller is the section's; its state (CurrentState, made on first use) the section's data.
''' </summary>
Public Class ArbitratorMenu
    Inherits UserControl
    Implements IView

    Protected WithEvents pnlTop As Panel
    Protected WithEvents Panel2 As Panel
    Protected WithEvents PanelStatusBottom As Panel
    Protected WithEvents ContentViewToolbar As Xceed.SmartUI.Controls.ToolBar.SmartToolBar
    Protected lblProcedureAlert As Label
    Private _controller As IController
    Private _state As IState

    Public Sub New()
        pnlTop = New Panel With {.Name = "pnlTop", .Dock = DockStyle.Top, .Height = 32}
        ContentViewToolbar = New Xceed.SmartUI.Controls.ToolBar.SmartToolBar() With {.Dock = DockStyle.Fill}
        pnlTop.Controls.Add(ContentViewToolbar)
        Panel2 = New Panel With {.Name = "Panel2", .Dock = DockStyle.Fill}
        PanelStatusBottom = New Panel With {.Name = "PanelStatusBottom", .Dock = DockStyle.Bottom, .Height = 26}
        lblProcedureAlert = New Label With {.Dock = DockStyle.Fill, .TextAlign = ContentAlignment.MiddleCenter, .Visible = False,
                                            .Text = "Выберите процедуру"}
        Controls.Add(lblProcedureAlert)
        Controls.Add(Panel2)
        Controls.Add(PanelStatusBottom)
        Controls.Add(pnlTop)
    End Sub

    Public Overridable Property Controller As IController Implements IView.Controller
        Get
            If _controller Is Nothing Then Return GARTAROBaseController.Instance
            Return _controller
        End Get
        Set(ByVal value As IController)
            _controller = value
        End Set
    End Property

    ''' <summary>The section's controller, as the main window's menus take it (Nothing for another kind).</summary>
    Public ReadOnly Property ContentController As SectionController
        Get
            Return TryCast(Controller, SectionController)
        End Get
    End Property

    Public Property State As IState Implements IView.State
        Get
            If _state Is Nothing Then _state = CurrentState
            Return _state
        End Get
        Set(ByVal value As IState)
            _state = value
        End Set
    End Property

    ''' <summary>Makes the state of the view (overridden by the views that have one).</summary>
    Protected Overridable ReadOnly Property CurrentState As GridViewState
        Get
            Return Nothing
        End Get
    End Property

    Public Overridable ReadOnly Property ContentViewState As GridViewState
        Get
            Return TryCast(State, GridViewState)
        End Get
    End Property

    ''' <summary>The program's state (that of the main window the controllers work on).</summary>
    Public ReadOnly Property GARTAROState As GartaroState
        Get
            Return CType(GARTAROBaseController.Instance.View.State, GartaroState)
        End Get
    End Property

    ''' <summary>Whether the section shows the data of the chosen procedure only.</summary>
    Public Overridable ReadOnly Property IsProcedureDependent As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overridable Sub InitView()
    End Sub

    ''' <summary>
    ''' Builds the toolbar from the toolbar actions of the section's controller, then its print actions
    ''' that the toolbar doesn't hold yet.
    ''' </summary>
    Public Overridable Sub InitToolbar()
        Dim sectionController = TryCast(Controller, SectionController)
        If sectionController Is Nothing Then Return
        ContentViewToolbar.Items.Clear()
        Dim actions = sectionController.ToolbarActions
        Dim prints = sectionController.PrintActions.Where(Function(p) Not actions.Any(Function(a) a.Command = p.Command))
        ToolBarHelperGARTARO.SetUpToolBar(ContentViewToolbar, actions.Concat(prints).ToArray(), Me, GetType(IconList))
    End Sub

    Public Overridable Sub LoadData()
        InitView()
        RefreshView()
    End Sub

    Public Overridable Sub RefreshView()
        InitToolbar()
    End Sub

    Public Overridable Sub SaveSettings()
    End Sub

    ''' <summary>Shows (True) or hides the notice that a procedure must be chosen instead of the content.</summary>
    Public Overridable Sub ShowProcedureAlert(ByVal closeTabsForDebtors As Boolean)
        lblProcedureAlert.Visible = closeTabsForDebtors
        Panel2.Visible = Not closeTabsForDebtors
    End Sub

End Class
End Namespace
