Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

Namespace DocumentHeaderPreview
''' <summary>
''' Shows the letterhead that the header number headerIndex (1 for the first of the list, 0 for
''' none) gives for the manager: the lines HeaderBO lays out from the manager's data.
''' </summary>
Public Class FormHeaderPreview
    Inherits Form

    Public Sub New(manager As ManagerDS.ManagerRow, headerIndex As Integer)
        Dim headers = DocumentBO.GetHeaders().Document
        Dim data As New HeaderBO.GetManagerData() With {
            .ManagerName = String.Join(" ", {DBCommon.StringDBValue(manager, "lastname"), DBCommon.StringDBValue(manager, "firstname"), DBCommon.StringDBValue(manager, "middlename")}).Trim(),
            .ManagerAdress = DBCommon.StringDBValue(manager, "c_address"),
            .ManagerPhone = DBCommon.StringDBValue(manager, "phone"),
            .ManagerEmail = DBCommon.StringDBValue(manager, "email"),
            .ManagerMemberOf = DBCommon.StringDBValue(manager, "memberof")}
        Dim preview As New TextBox() With {.Multiline = True, .ReadOnly = True, .Dock = DockStyle.Fill, .ScrollBars = ScrollBars.Vertical}
        If headerIndex > 0 AndAlso headerIndex <= headers.Count Then
            preview.Text = HeaderBO.GetTableByDocumentId(headers(headerIndex - 1).document_id, data)
        End If
        Controls.Add(preview)
        Text = "Просмотр заголовка документов"
        ClientSize = New Size(500, 300)
        StartPosition = FormStartPosition.CenterParent
    End Sub
End Class
End Namespace
