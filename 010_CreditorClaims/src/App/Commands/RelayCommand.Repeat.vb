' Wraps a delegate as a WPF ICommand, with an optional predicate that gates CanExecute. Controls
' learn when to re-check CanExecute through CommandManager.RequerySuggested, not from this class.
Imports System.Windows.Input

Namespace App.Commands

Public Class RelayCommand
    Implements ICommand
' Create the Command class.
' This class implements both generic and action only delegates.
    Private _action As Action
    Private _parameterAction As System.Action(Of Object)
    Private _canExecutePredicate As Predicate(Of Object)
    Public Sub New(ByVal action As Action)
        _action = action
    End Sub
    Public Sub New(ByVal parameterAction As Action(Of Object))
        _parameterAction = parameterAction
    End Sub
    Public Sub New(ByVal parameterAction As Action(Of Object), ByVal canExecutePredicate As Predicate(Of Object))
        ' Chaining to the single-argument constructor stores the action, so _action stays Nothing
        ' for this command.
        Me.New(parameterAction)
        _canExecutePredicate = canExecutePredicate
    End Sub
    ''' <summary>
    ''' RaiseEvent is empty, so subscribers are notified only when CommandManager suggests a
    ''' requery.
    ''' </summary>
    Public Custom Event CanExecuteChanged As EventHandler Implements System.Windows.Input.ICommand.CanExecuteChanged
        AddHandler(value As EventHandler)
            AddHandler CommandManager.RequerySuggested, value
        End AddHandler
        RemoveHandler(value As EventHandler)
            RemoveHandler CommandManager.RequerySuggested, value
        End RemoveHandler
        RaiseEvent(sender As Object, e As EventArgs)
        End RaiseEvent
    End Event

    Public Sub Execute(ByVal parameter As System.Object) Implements System.Windows.Input.ICommand.Execute
        ' Each constructor sets exactly one delegate, so only one of these branches ever runs.
        If _action IsNot Nothing Then
            _action()
        End If
        If _parameterAction IsNot Nothing Then
            _parameterAction(parameter)
        End If
    End Sub
    Public Function CanExecute(ByVal parameter As System.Object) As System.Boolean Implements System.Windows.Input.ICommand.CanExecute
        ' A command built without a predicate always returns True, whatever parameter is passed.
        Return _canExecutePredicate Is Nothing OrElse _canExecutePredicate(parameter)
    End Function
End Class

End Namespace
