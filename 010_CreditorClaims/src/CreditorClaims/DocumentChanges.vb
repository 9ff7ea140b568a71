Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

''' <summary>
''' The list of the templates an action of a procedure type holds (one line each), and the event
''' that tells every open list that the templates of an action changed.
''' </summary>
Public Class DocumentChanges
    Inherits FlowLayoutPanel

    Public Shared Event DocumentsChangeEvent As System.Action

    ''' <summary>Tells the open lists that templates were linked to an action, unlinked or deleted.</summary>
    Public Shared Sub RaiseDocumentsChanged()
        RaiseEvent DocumentsChangeEvent()
    End Sub

    Public Sub New()
        FlowDirection = FlowDirection.TopDown
        WrapContents = False
    End Sub

    ''' <summary>Shows the templates of the action; those of the builders' groups only with showAll.</summary>
    Public Sub Subscribe(ByVal procedureId As Guid, ByVal actionId As Guid, ByVal showAll As Boolean)
        Controls.Clear()
        Dim buildings As List(Of Guid) = DocumentGroupBO.DocumentsOnBuildings
        For Each document As DocumentDS.DocumentRow In DocumentBO.GetDocListByAction(procedureId, actionId).Document
            If showAll OrElse Not DocumentGroupValuesBO.GetByDocumentId(document.document_id).DocumentGroupValues.Any(Function(group) buildings.Contains(group.documentgroup_id)) Then
                Controls.Add(New Label With {.Text = document.name, .AutoSize = True})
            End If
        Next
    End Sub
End Class
