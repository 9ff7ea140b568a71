' Lists a procedure's register messages in a read-only grid. At construction it reads the JSON
' list of MessageData stored in the procedure's row and adds one row per message. The update
' button fetches a JSON list of the same shape from the data service and appends it through the
' same AddMessages. When paid features are off, the button only raises
' UpdateNotAvailableWarningShow, and the subscriber decides what to show.
Imports GALRIRIX.GARTARO.Data
Imports GARTARO.Data.CS.FedresursMessages.Model

Namespace GARTARO.Data.CS.FedresursMessages.FormsEfirMessageProperties
''' <summary>
''' The procedure's messages in the Fedresurs register: those the program posted (kept in
''' ManagerProcedure.fedresurs_message_json); the update asks the data service for the register's
''' messages under the licence, a paid service: without it the form raises UpdateNotAvailableWarningShow.
''' </summary>
Public Class FormEfirMessages
    Inherits Form

    Private ReadOnly _licenseId As String
    Private ReadOnly _showPaid As Boolean
    Private ReadOnly _grid As New DataGridView With {.Dock = DockStyle.Fill, .ReadOnly = True, .AllowUserToAddRows = False, .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}

    Public Event UpdateNotAvailableWarningShow()

    Public Sub New(ByVal connection As IDbConnection, ByVal manProcId As Guid, ByVal licenseId As String, ByVal showPaid As Boolean)
        _licenseId = licenseId
        _showPaid = showPaid
        Text = "Сообщения ЕФРСБ"
        Size = New Size(760, 420)
        StartPosition = FormStartPosition.CenterParent
        _grid.Columns.Add("type", "Тип сообщения")
        _grid.Columns.Add("number", "Номер")
        _grid.Columns.Add("date", "Дата публикации")
        _grid.Columns.Add("text", "Текст")
        ' FirstOrDefault yields Nothing when no row matches, and a database null gives an empty
        ' string through ToString; AddMessages accepts both.
        Dim json = DataAccess.Fill(connection, New DataTable, "SELECT fedresurs_message_json FROM ManagerProcedure WHERE manproc_id = @p0", manProcId).Rows.Cast(Of DataRow)().Select(Function(r) r(0).ToString()).FirstOrDefault()
        AddMessages(json)
        Dim update As New Button With {.Text = "Обновить с ЕФРСБ", .AutoSize = True, .Dock = DockStyle.Bottom}
        AddHandler update.Click, AddressOf OnUpdate
        Controls.Add(_grid)
        Controls.Add(update)
    End Sub

    Private Sub AddMessages(ByVal json As String)
        ' Nothing becomes an empty string; if deserialising gives Nothing, an empty list is used,
        ' so no rows are added.
        For Each posted In If(Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of MessageData))(If(json, "")), New List(Of MessageData))
            ' Entries without a Message are skipped.
            If posted.Message IsNot Nothing Then _grid.Rows.Add(posted.Message.MessageType, posted.Message.MessageNumber, posted.Message.PublishDate, posted.Message.EditedText)
        Next
    End Sub

    Private Sub OnUpdate(ByVal sender As Object, ByVal e As EventArgs)
        If Not _showPaid Then
            RaiseEvent UpdateNotAvailableWarningShow()
            Return
        End If
        Try
            ' The fetched rows are appended after those already shown, because the grid is not
            ' cleared. A Nothing licence is sent as an empty value, and it is escaped for the
            ' query string.
            AddMessages(New Global.gartaro.datamart.Client(GALRIRIX.GARTARO.Common.Settings.Instance.DatamartAPILink).Request("efrsb_messages?license=" & Uri.EscapeDataString(If(_licenseId, ""))))
        Catch ex As Net.WebException
            GALRIRIX.GARTARO.Common.Alert.Warning(Me, "Не удалось получить сообщения ЕФРСБ: " & ex.Message)
        End Try
    End Sub
End Class
End Namespace
