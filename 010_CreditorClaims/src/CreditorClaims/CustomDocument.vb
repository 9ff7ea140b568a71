' Fills the form with a TemplateListView and loads its documents for the given procedure type and
' list mode. The form closes with OK as soon as the list raises DocumentSelectEvent, keeping the
' chosen document's id.
Namespace CreditorClaims
''' <summary>Picks a template from the template list of the procedure type; on OK DocumentID holds it.</summary>
Public Class CustomDocument
    Inherits Form

    Private ReadOnly _procedureId As Guid
    Private ReadOnly _mode As TemplateListView.DocumentListMode
    Private WithEvents _templateList As New TemplateListView() With {.Dock = DockStyle.Fill}

    Public Property DocumentID As Guid

    Public Sub New(ByVal procedureId As Guid, ByVal title As String, ByVal mode As TemplateListView.DocumentListMode)
        _procedureId = procedureId
        _mode = mode
        Controls.Add(_templateList)
        Text = If(String.IsNullOrEmpty(title), "Выбор шаблона документа", title)
        ClientSize = New Size(700, 500)
        StartPosition = FormStartPosition.CenterParent
    End Sub

    Protected Overrides Sub OnLoad(e As EventArgs)
        MyBase.OnLoad(e)
        ' Loading waits for OnLoad, after the base handlers, so the list is filled only when the
        ' dialog is actually shown.
        _templateList.LoadDocuments(_procedureId, _mode)
    End Sub

    Private Sub TemplateSelected(ByVal actionID As Guid, ByVal documentID As Guid) Handles _templateList.DocumentSelectEvent
        Me.DocumentID = documentID
        DialogResult = DialogResult.OK
    End Sub
End Class
End Namespace
