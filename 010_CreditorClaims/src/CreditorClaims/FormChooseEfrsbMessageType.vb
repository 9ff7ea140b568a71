' Loads the message-type and decision-type catalogs as JSON from the data service and filters both
' through Settings. If the request fails with a web error, the program's known types are used
' instead. The decision list shows only while the type coded "a" is selected. The button or a
' double-click stores the choice in the two Choosed properties, raises EfrsbTypeChoosed and closes
' with OK.
Imports gartaro.datamart

Namespace CreditorClaims
''' <summary>
''' Chooses the type of a message to the Fedresurs register (and, for a court act, the decision)
''' from the register's catalog that the data service gives; without the service, from the types
''' the program names itself. Settings limit the list to the procedure's types when ShowOnlyActual.
''' </summary>
Public Class FormChooseEfrsbMessageType
    Inherits Form

    Private ReadOnly _types As New ListBox With {.Dock = DockStyle.Fill, .DisplayMember = "Readable"}
    Private ReadOnly _decisions As New ListBox With {.Dock = DockStyle.Bottom, .Height = 120, .DisplayMember = "text", .Visible = False}

    Public Property Settings As EfrsbMessageTypeSettings
    Public Property Choosed_Efrsb_message_type As Efrsb_message_type
    Public Property Choosed_Efrsb_decision_type As Efrsb_decision_type

    Public Event EfrsbTypeChoosed(ByVal messageType As Efrsb_message_type, ByVal decisionType As Efrsb_decision_type)

    Public Sub New()
        Text = "Выбор типа сообщения ЕФРСБ"
        Size = New Size(560, 480)
        StartPosition = FormStartPosition.CenterParent
        Dim ok As New Button With {.Text = "Выбрать", .Dock = DockStyle.Bottom}
        AddHandler ok.Click, AddressOf OnChoose
        AddHandler _types.DoubleClick, AddressOf OnChoose
        ' This runs on every selection change, so picking another type hides the decision list
        ' again and OnChoose stops requiring a decision.
        AddHandler _types.SelectedIndexChanged, Sub() _decisions.Visible = _types.SelectedItem IsNot Nothing AndAlso CType(_types.SelectedItem, Efrsb_message_type).db_value = "a"
        ' The Fill list is added first so it is docked last and takes the space left above the
        ' decision list and the button.
        Controls.Add(_types)
        Controls.Add(_decisions)
        Controls.Add(ok)
    End Sub

    Protected Overrides Sub OnLoad(ByVal e As EventArgs)
        MyBase.OnLoad(e)
        Dim types As List(Of Efrsb_message_type)
        Dim decisions As New List(Of Efrsb_decision_type)
        Try
            Dim client As New Global.gartaro.datamart.Client(GALRIRIX.GARTARO.Common.Settings.Instance.DatamartAPILink)
            types = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of Efrsb_message_type))(client.Request("efrsb_message_types"))
            decisions = Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of Efrsb_decision_type))(client.Request("efrsb_decision_types"))
        Catch ex As Net.WebException
            ' Only a WebException leads here. The fallback drops code "a" and leaves decisions
            ' empty, so without the service the decision list never appears.
            types = Global.Interop.Efir.Controller.ControllerEFRSB.GetKnownMessageTypes().Where(Function(t) t.Key <> "a").Select(Function(t) New Efrsb_message_type With {.db_value = t.Key, .Readable = t.Value}).ToList()
        End Try
        ' A code passes when there are no settings or ShowOnlyActual is off; otherwise it must be
        ' in the given array.
        Dim fits = Function(code As String, codes As String()) Settings Is Nothing OrElse Not Settings.ShowOnlyActual OrElse codes.Contains(code)
        _types.Items.AddRange(types.Where(Function(t) fits(t.db_value, Settings?.actual)).ToArray())
        _decisions.Items.AddRange(decisions.Where(Function(d) fits(d.id, Settings?.actual_decision_type)).ToArray())
        If Settings IsNot Nothing AndAlso Not String.IsNullOrEmpty(Settings.CurrentProcedureName) Then Text &= " — " & Settings.CurrentProcedureName
    End Sub

    Private Sub OnChoose(ByVal sender As Object, ByVal e As EventArgs)
        ' With no type chosen, or with the decision list shown and nothing picked in it, the click
        ' is ignored and the dialog stays open.
        If _types.SelectedItem Is Nothing OrElse (_decisions.Visible AndAlso _decisions.SelectedItem Is Nothing) Then Return
        Choosed_Efrsb_message_type = CType(_types.SelectedItem, Efrsb_message_type)
        Choosed_Efrsb_decision_type = If(_decisions.Visible, CType(_decisions.SelectedItem, Efrsb_decision_type), Nothing)
        ' The event fires before DialogResult is set, so handlers get both chosen values before
        ' the form closes.
        RaiseEvent EfrsbTypeChoosed(Choosed_Efrsb_message_type, Choosed_Efrsb_decision_type)
        DialogResult = DialogResult.OK
    End Sub
End Class
End Namespace
