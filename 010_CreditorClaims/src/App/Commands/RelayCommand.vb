Imports System.Windows.Input

Namespace App.Commands
Public Class RelayCommand
	Implements System.Windows.Input.ICommand

    ' Creates a new command that can always execute.
    ' The execution logic.
	Public Sub New(ByVal execute As Action)
		Me._action = execute
	End Sub

    ' Creates a new command.
    ' The execution logic.
	Public Sub New(ByVal execute As Action(Of Object))
		Me._execute = execute
	End Sub


    ' Creates a new command.
	Public Sub New(ByVal execute As Action(Of Object), ByVal canExecute As Predicate(Of Object))
		Me.New(execute)
		Me._canExecute = canExecute
	End Sub

	Public Sub Execute(ByVal parameter As Object) Implements System.Windows.Input.ICommand.Execute
		' Each constructor sets only one of the two delegates, so at most one runs; a
		' parameterless action ignores the parameter.
		If Me._action IsNot Nothing Then
			Me._action()
		End If
		If Me._execute IsNot Nothing Then
			Me._execute(parameter)
		End If
	End Sub

    ' Occurs when changes occur that affect whether the command should execute.

    Public Custom Event CanExecuteChanged As EventHandler Implements System.Windows.Input.ICommand.CanExecuteChanged
        AddHandler(ByVal value As EventHandler)
            ' Subscribers go straight to CommandManager.RequerySuggested, so WPF rechecks
            ' CanExecute on its own requery passes; RaiseEvent is empty, so the command cannot
            ' signal a change itself.
            AddHandler CommandManager.RequerySuggested, value
        End AddHandler
        RemoveHandler(ByVal value As EventHandler)
            RemoveHandler CommandManager.RequerySuggested, value
        End RemoveHandler
        RaiseEvent(ByVal sender As Object, ByVal e As EventArgs)
        End RaiseEvent
    End Event


    ' Determines whether this RelayCommand can execute in its current state.
    ' The command parameter to use when determining whether the command can execute.
    ' True if this command can be executed; otherwise, False.
	Public Function CanExecute(ByVal parameter As Object) As Boolean Implements System.Windows.Input.ICommand.CanExecute
		' Without a predicate the command is always enabled.
		Return Me._canExecute Is Nothing OrElse Me._canExecute(parameter)
	End Function

    #Region "Fields"

    Private ReadOnly _action As Action

    Private ReadOnly _execute As Action(Of Object)

    Private ReadOnly _canExecute As Predicate(Of Object)

    #End Region ' Fields
End Class
End Namespace
