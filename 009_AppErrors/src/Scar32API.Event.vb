''' <summary>
''' Handler signatures for the data grid's cell events, each taking the sender and event data.
''' </summary>
Public Delegate Sub FirstEventHandler(ByVal sender As Object, ByVal e As CellFormattingEventArgs)
Public Delegate Sub SecondEventHandler(ByVal sender As Object, ByVal e As CellEditingEventArgs)
Public Delegate Sub ThirdEventHandler(ByVal sender As Object, ByVal e As CellCommitEventArgs)
Public Delegate Sub FourthEventHandler(ByVal sender As Object, ByVal e As CellValueChangingEventArgs)
Public Delegate Sub FifthEventHandler(ByVal sender As Object, ByVal e As CellValueChangedEventArgs)
