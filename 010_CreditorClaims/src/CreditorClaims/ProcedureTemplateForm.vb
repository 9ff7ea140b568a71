' Builds one read-only text page for each action of the procedure type held in the program state.
' Only the first page starts visible. The back and next buttons hand the form's FormState to
' WinFormsHelpers, which switch between the pages of m_PanelNavigate.
Imports GALRIRIX.Common.UI.Base
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.UIBase

Namespace CreditorClaims
''' <summary>
''' The action templates window: the actions planned for the current procedure's type (ActionList),
''' one page each (name, description, recommendations), stepped through back and forth.
''' </summary>
Public Class ProcedureTemplateForm
    Inherits Form
    Implements IView

    Friend ReadOnly m_PanelNavigate As New PanelNavigate With {.Dock = DockStyle.Fill}
    Private _state As FormState
    Private _controller As IController

    Public Sub New()
        ' The state is created before any page exists. The button lambdas read _state when
        ' clicked, so a state set later through State is the one they use.
        _state = New FormState(Me)
        Text = "Шаблоны мероприятий"
        Size = New Size(600, 420)
        StartPosition = FormStartPosition.CenterScreen
        ' The cast needs the shared controller's state to be a GartaroState; with any other type
        ' it throws InvalidCastException.
        Dim procedureId = CType(GARTAROBaseController.Instance.GARTAROState, GartaroState).ProcedureID
        For Each action As GALRIRIX.GARTARO.Data.ActionDS.ActionRow In ActionBO.GetByProcedureId(procedureId, Nothing).Action.Rows
            ' Visible is True only while the panel is still empty, so only the first action's page
            ' shows at first. With no actions, the panel stays empty.
            m_PanelNavigate.Controls.Add(New TextBox With {.Multiline = True, .ReadOnly = True, .Dock = DockStyle.Fill, .ScrollBars = ScrollBars.Vertical, .Visible = m_PanelNavigate.Controls.Count = 0,
                .Text = String.Join(Environment.NewLine & Environment.NewLine, {action("name").ToString(), action("description").ToString(), action("recommendations").ToString()})})
        Next
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True}
        Dim previous As New Button With {.Text = "< Назад", .AutoSize = True}
        Dim [next] As New Button With {.Text = "Далее >", .AutoSize = True}
        AddHandler previous.Click, Sub() WinFormsHelpers.RefreshNavigation(_state)
        AddHandler [next].Click, Sub() WinFormsHelpers.ActivateNavigation(_state)
        buttons.Controls.AddRange({previous, [next]})
        Controls.Add(m_PanelNavigate)
        Controls.Add(buttons)
        ' As the template list does: the navigator opens a new window once this one is closed.
        AddHandler Closed, Sub() SectionNavigator.Instance._listWindow = Nothing
    End Sub

    Public Property Controller As IController Implements IView.Controller
        Get
            Return _controller
        End Get
        Set(ByVal value As IController)
            _controller = value
        End Set
    End Property

    Public Property State As IState Implements IView.State
        Get
            Return _state
        End Get
        Set(ByVal value As IState)
            ' Setting a state that is not a FormState throws InvalidCastException.
            _state = CType(value, FormState)
        End Set
    End Property
End Class
End Namespace
