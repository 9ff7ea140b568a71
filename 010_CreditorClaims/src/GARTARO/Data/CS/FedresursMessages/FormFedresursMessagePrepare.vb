' Builds the message text for one procedure and shows it in an editable box; three buttons open
' the debtor, manager and procedure property dialogs through the bridge. The text is built at
' construction and again whenever a dialog returns a non-empty result, and each rebuild overwrites
' whatever the user typed. OK wraps the current text in a new MessageData and closes with
' DialogResult.OK, so the caller should read MessageData only after OK; until then it is Nothing.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GARTARO.Data.CS.FedresursMessages.Interfaces
Imports GARTARO.Data.CS.FedresursMessages.Model

Namespace GARTARO.Data.CS.FedresursMessages
''' <summary>
''' Prepares the message on the introduction of the procedure: the text built from the procedure's
''' data, which the manager edits; the debtor's, manager's and procedure's properties open through
''' the bridge and rebuild the text. OK leaves the message in MessageData.
''' </summary>
Public Class FormFedresursMessagePrepare
    Inherits Form

    Private ReadOnly _manProcId As Guid
    Private ReadOnly _bridge As IFedresursMessagePrepareBridge
    Private ReadOnly _text As New TextBox With {.Multiline = True, .Dock = DockStyle.Fill, .ScrollBars = ScrollBars.Vertical}

    Public Property MessageData As MessageData

    Public Sub New(ByVal ds As ManagerProcedureDS, ByVal bridge As IFedresursMessagePrepareBridge)
        ' Only the first ManagerProcedure row is used, so the dataset must hold at least one row.
        _manProcId = ds.ManagerProcedure(0).manproc_id
        _bridge = bridge
        Text = "Сообщение о введении процедуры"
        Size = New Size(720, 480)
        StartPosition = FormStartPosition.CenterParent
        Dim buttons As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True}
        ' Each entry makes one button: the key is its caption and the value is the bridge call it
        ' runs.
        For Each item In New Dictionary(Of String, Func(Of String)) From {
                {"Свойства должника", Function() _bridge.OpenDebtorProps(_manProcId)},
                {"Свойства АУ", Function() _bridge.OpenManagerProps(_manProcId)},
                {"Свойства процедуры", Function() _bridge.OpenManagerProcedureProps(_manProcId, String.Empty)}}
            Dim open = item.Value
            Dim button As New Button With {.Text = item.Key, .AutoSize = True}
            ' The bridge returns empty JSON on cancel, so cancelling keeps the user's edits, while
            ' saving a dialog rebuilds the text and discards them.
            AddHandler button.Click, Sub() If open() <> String.Empty Then BuildText()
            buttons.Controls.Add(button)
        Next
        Dim ok As New Button With {.Text = "Подать сообщение", .AutoSize = True}
        AddHandler ok.Click, AddressOf OnOk
        buttons.Controls.Add(ok)
        ' The fill box is added before the bottom panel, so the panel takes its strip first and
        ' the box fills the rest.
        Controls.Add(_text)
        Controls.Add(buttons)
        BuildText()
    End Sub

    Private Sub BuildText()
        ' The procedure is read again by its id on every call, not taken from the dataset given to
        ' the constructor.
        _text.Text = ManagerProcedureBO.GetProcedureMessageForEfir(ManagerProcedureBO.GetByManProcId(_manProcId).ManagerProcedure(0))
    End Sub

    Private Sub OnOk(ByVal sender As Object, ByVal e As EventArgs)
        ' Only Message is filled, with the edited text and the type. Procedure, Court and the
        ' stages stay Nothing, and MessageNumber and PublishDate stay empty.
        MessageData = New MessageData With {.Message = New Message With {.EditedText = _text.Text, .MessageType = "Сообщение о введении процедуры"}}
        DialogResult = DialogResult.OK
    End Sub
End Class
End Namespace
