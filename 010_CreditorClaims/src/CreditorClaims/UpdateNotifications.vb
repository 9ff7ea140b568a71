Namespace CreditorClaims

''' <summary>
''' A window that shows the user an update ready to install (the path of its installer).
''' </summary>
Public Interface IUpdateNotifier
    Sub ShowNotifyUpdate(ByVal updateText As String)
End Interface

''' <summary>
''' Hands the news of a downloaded update on to the windows subscribed to it.
''' </summary>
Public Interface IProcedureObserver
    Sub Subscribe(ByVal notifyFrom As IUpdateNotifier)
    Sub Unsubscribe(ByVal notifyFrom As IUpdateNotifier)
    Sub Refresh()
End Interface

End Namespace
