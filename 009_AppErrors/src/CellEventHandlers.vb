''' <summary>
''' Declares the delegate signatures for the cell formatting, editing, commit and value-change
''' events, each receiving the sender and an event-argument object of the matching type.
''' </summary>
Public Delegate Sub CellFormattingEventHandler(ByVal sender As Object, ByVal e As CellFormattingEventArgs)
Public Delegate Sub CellEditingEventHandler(ByVal sender As Object, ByVal e As CellEditingEventArgs)
Public Delegate Sub CellCommitEventHandler(ByVal sender As Object, ByVal e As CellCommitEventArgs)
Public Delegate Sub CellValueChangingEventHandler(ByVal sender As Object, ByVal e As CellValueChangingEventArgs)
Public Delegate Sub CellValueChangedEventHandler(ByVal sender As Object, ByVal e As CellValueChangedEventArgs)
