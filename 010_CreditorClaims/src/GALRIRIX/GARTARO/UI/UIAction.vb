' Action whose enabled state is either a fixed flag or, when a CheckEnabled delegate is given, a
' value computed by that delegate on every read. Execute only raises the IsEnabled change so
' bindings re-query it.
Namespace GALRIRIX.GARTARO.UI
Public Class UIAction

    Inherits UIActionBase

    Private _delegateCheckEnabled As CheckEnabled

    Public Sub New(titleP As String, helpKeyP As String)
        Me.New(titleP, helpKeyP, True)
    End Sub

    Public Sub New(titleP As String, helpKeyP As String, isEnabledP As Boolean)
        MyBase.New(titleP, helpKeyP)
        _isEnabled = isEnabledP

        ' Execute is overridable, so during construction a subclass override runs before the
        ' subclass constructor body.
        Execute()
    End Sub

    Public Sub New(titleP As String, helpKeyP As String, delegateCheckEnabledP As CheckEnabled)
        MyBase.New(titleP, helpKeyP)
        _delegateCheckEnabled = delegateCheckEnabledP

        Execute()
    End Sub

    Public Overrides Sub Execute()
        OnPropertyChanged("IsEnabled")
    End Sub

    Protected _isEnabled As Boolean = True

    Public ReadOnly Property IsEnabled() As Boolean
        Get
            If _delegateCheckEnabled IsNot Nothing Then
                Return _delegateCheckEnabled()
            End If

            Return _isEnabled
        End Get
    End Property
End Class

End Namespace
