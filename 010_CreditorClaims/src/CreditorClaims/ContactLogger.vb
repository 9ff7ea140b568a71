Imports GALRIRIX.GARTARO.Data

Namespace CreditorClaims
''' <summary>
''' The controller of the contacts section (the one built last stands in ContactControllerInstance);
''' it also writes what is done with contacts to the log of the users' changes.
''' </summary>
Public Class ContactLogger
    Inherits SectionController

    Private Shared s_instance As ContactLogger

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
        SectionName = "Контакты"
        s_instance = Me
    End Sub

    Public Shared Sub CreateInstance(ByVal view As IView)
        s_instance = New ContactLogger(view)
    End Sub

    Public Shared ReadOnly Property ContactControllerInstance As ContactLogger
        Get
            Return s_instance
        End Get
    End Property

    ''' <summary>A double click or Enter on a contact opens its card.</summary>
    Public Overrides Sub DoCommand(ByVal command As String)
        Dim row = If(GARTAROState.GridContentView Is Nothing, Nothing, GARTAROState.GridContentView.ContentViewState.CurrentRow)
        If (command = "DClick" OrElse command = "BEnter") AndAlso row IsNot Nothing Then
            If New CreditorContactDialog(CType(row("contact_id"), Guid)).ShowDialog() = DialogResult.OK Then MyBase.DoCommand("Refresh")
        Else
            MyBase.DoCommand(command)
        End If
    End Sub

    ''' <summary>One entry per contact of the set: the action and the contact's name.</summary>
    Public Shared Sub LogContact(ByVal ds As ContactDS, ByVal action As String, ByVal manProcId As Guid)
        Dim logs As New LogsController()
        For Each row As ContactDS.ContactRow In ds.Contact.Rows
            Dim name = If(row.RowState = DataRowState.Deleted, String.Empty, row("ContactFullName").ToString())
            logs.AddLogsToRow(row, action, name, GartaroState.CurrentUser.Id, manProcId)
        Next
        logs.SaveLogsToDB(Nothing)
    End Sub

    ''' <summary>One entry for the contact of the row.</summary>
    Public Shared Sub LogContact(ByVal row As ContactDS.ContactRow, ByVal action As String, ByVal manProcId As Guid)
        Dim logs As New LogsController()
        logs.AddLogsToRow(row, action, row("ContactFullName").ToString(), GartaroState.CurrentUser.Id, manProcId)
        logs.SaveLogsToDB(Nothing)
    End Sub

End Class
End Namespace
