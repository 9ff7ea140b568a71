' UserControl base for clickable actions: on mouse-up it sends the Command string of its
' UIActionBase DataContext to the GARTAROBaseController singleton. The Command dependency property
' is separate and is not read by the click handler.
Imports System.ComponentModel
Imports System.Windows.Controls

Namespace GALRIRIX.GARTARO.UI

    Public Class UCActionBase
        Inherits UserControl

        Private ReadOnly Property State() As UIActionBase
            Get
                ' CType throws when DataContext is some other type; with no DataContext, State is
                ' Nothing and the mouse-up handler fails when it reads Command.
                Return CType(Me.DataContext, UIActionBase)

            End Get
        End Property

        ''' <summary>The action the templates bind to the control (PanelNavigateFull's tree items).</summary>
        Public Shared ReadOnly CommandProperty As System.Windows.DependencyProperty =
            System.Windows.DependencyProperty.Register("Command", GetType(Object), GetType(UCActionBase))

        Public Property Command As Object
            Get
                Return GetValue(CommandProperty)
            End Get
            Set(ByVal value As Object)
                SetValue(CommandProperty, value)
            End Set
        End Property

        Private Sub Me_MouseUp() Handles Me.MouseUp
            GARTARO.UIBase.GARTAROBaseController.Instance.DoCommand(State.Command)
        End Sub
    End Class

End Namespace
