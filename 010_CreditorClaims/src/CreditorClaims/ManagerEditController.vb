Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.UIBase

Namespace CreditorClaims
''' <summary>
''' Контроллер формы выбора управляющего.
''' </summary>
''' <remarks></remarks>
Public Class ManagerEditController
    Inherits GARTAROBaseController

    ''' <summary>
    ''' View свойство, приведённое к типу формы выбора управляющего.
    ''' </summary>
    ''' <remarks></remarks>
    Public ReadOnly Property ParentControl() As ManagerLookupForm
        Get
            ' The view must be a ManagerLookupForm, or the cast throws.
            Return DirectCast(View, ManagerLookupForm)
        End Get
    End Property

	''' <summary>View state, представляющий состояние контроллера.</summary>
	''' <remarks></remarks>
	Public ReadOnly Property MyState() As ManagerEditState
		Get
			' The view state must be a ManagerEditState.
			Return DirectCast(View.State, ManagerEditState)
		End Get
	End Property

	''' <summary>Состояние контроллера.</summary>
    Private ReadOnly Property CurrentGartaroState As GartaroState
        Get
            Return DirectCast(GARTAROBaseController.Instance, MainMenuController).GARTAROState
        End Get
    End Property

    ''' <summary>
    ''' Конструктор контроллера.
    ''' </summary>
    ''' <param name="view">View, которой управляет создаваемый контроллер.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal view As IView)
        MyBase.New(view)
    End Sub

#Region ": Делегатные методы :"

#Region ": EnabledCommand :"
    ''' <summary>
    ''' Делегатный метод, возвращающий признак доступности запрошенной команды.
    ''' </summary>
    ''' <param name="command">Строка, заданная разработчиком для идентификации команды. Должна совпадать в кнопках и меню, связанных с одним действием.</param>
    ''' <returns>True – кнопка/меню доступно, False – кнопка/меню недоступно.</returns>
    ''' <remarks></remarks>
    Public Overrides Function EnabledCommand(ByVal command As String) As Boolean
        ' Adds no rules of its own. Availability is decided entirely by the base controller.
        EnabledCommand = MyBase.EnabledCommand(command)

    End Function
#End Region

#Region ": Checked :"
    'В данной форме нет кнопок, так что чекед тут не используются
    ''' <summary>
    ''' Делегатный метод, возвращающий признак нажатости запрошенной кнопки.
    ''' </summary>
    ''' <param name="command">Строка, заданная разработчиком для идентификации команды. Должна совпадать в кнопках и меню, связанных с одним действием.</param>
    ''' <returns>True – кнопка/меню нажаты, False – кнопка/меню не нажаты.</returns>
    ''' <remarks></remarks>
    Public Overrides Function CheckedCommand(ByVal command As String) As Boolean
        ' Always False, because this form has no toggle buttons.
        Return False
    End Function
#End Region

#Region ": DoCommand :"
    Public Overrides Sub DoCommand(ByVal command As String)
        If EnabledCommand(command) Then
            ' The wait cursor is restored in Finally, even when a command throws.
            ParentControl.Cursor = Cursors.WaitCursor

            Try
                Dim actions As String = command

                Select Case actions
                    ' Double click and Enter both confirm the selection.
                    Case "DClick", "BEnter"
                        ShowDialogButtonOK()

                    ' These commands are deliberately swallowed so the base controller does not
                    ' act on them here.
                    Case "RClick", "BDelete", "BInsert", "ResizeCtrl"

                    Case Else
                        MyBase.DoCommand(command)
                End Select
            Catch ex As Exception
                ' Errors are shown to the user and not rethrown to the caller.
                Alert.ShowErrorBox(ex)
            Finally
                ParentControl.Cursor = Cursors.Default
            End Try
        End If
    End Sub

	''' <summary>Подтвержение формы контроллером.</summary>
	''' <remarks></remarks>
	Private Sub ShowDialogButtonOK()
        ' DialogResult is set before Close so the caller's ShowDialog returns OK.
        ParentControl.DialogResult = System.Windows.Forms.DialogResult.OK
        ParentControl.Close()
    End Sub

#End Region

#End Region

End Class
End Namespace
