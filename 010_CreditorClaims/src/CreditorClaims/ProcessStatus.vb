' Declares handler signatures, one for each grid cell event-argument type, and a status enum.
Namespace CreditorClaims
''' <summary>The events of FormattedTextColumn (DataGrid.vb) and the step of ProcessStartArgs.</summary>
Public Delegate Sub ViewChangedHandler(ByVal sender As Object, ByVal e As CellFormatEventArgs)
Public Delegate Sub AccountChangedHandler(ByVal sender As Object, ByVal e As CellEditStateEventArgs)
Public Delegate Sub ProcedureChangedHandler(ByVal sender As Object, ByVal e As CellValueCommitEventArgs)
Public Delegate Sub DocumentChangedHandler(ByVal sender As Object, ByVal e As CellValueChangingEventArgs)
Public Delegate Sub DebtorChangedHandler(ByVal sender As Object, ByVal e As CellValueChangedEventArgs)

''' <summary>
''' StartProcess is its only member.
''' </summary>
Public Enum ProcessStatus
    StartProcess
End Enum
End Namespace
