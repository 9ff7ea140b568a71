Imports GALRIRIX.GARTARO.Data

Namespace CreditorClaims
''' <summary>Writes what a lookup did with contacts to the log of the users' changes.</summary>
Public NotInheritable Class ContactLogger

    Private Sub New()
    End Sub

    ''' <summary>One entry per contact of the set: the action and the contact's name.</summary>
    Public Shared Sub LogContact(ByVal ds As ContactDS, ByVal action As String, ByVal manProcId As Guid)
        Dim logs As New LogsController()
        For Each row As ContactDS.ContactRow In ds.Contact.Rows
            Dim name = If(row.RowState = DataRowState.Deleted, String.Empty, row("ContactFullName").ToString())
            logs.AddLogsToRow(row, action, name, GartaroState.CurrentUser2.Id, manProcId)
        Next
        logs.SaveLogsToDB(Nothing)
    End Sub

    ''' <summary>One entry for the contact of the row.</summary>
    Public Shared Sub LogContact(ByVal row As ContactDS.ContactRow, ByVal action As String, ByVal manProcId As Guid)
        Dim logs As New LogsController()
        logs.AddLogsToRow(row, action, row("ContactFullName").ToString(), GartaroState.CurrentUser2.Id, manProcId)
        logs.SaveLogsToDB(Nothing)
    End Sub

End Class
End Namespace
