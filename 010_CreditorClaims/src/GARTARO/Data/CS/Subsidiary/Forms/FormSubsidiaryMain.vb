' Window for a procedure's subsidiary-liability claims and their documents. The constructor loads
' the claims list from the procedure's subsidiary JSON column. Add and Edit pass a claim to the
' bridge's dialog. A non-Nothing result goes into the list, and the whole list is then written
' back and shown again. The documents page only forwards its buttons to the bridge.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Model.Procedures
Imports GARTARO.Data.CS.Subsidiary.Models

Namespace GARTARO.Data.CS.Subsidiary.Forms
''' <summary>
''' The subsidiary liability of a procedure: the claims against the controlling persons (kept as
''' JSON in ManagerProcedure.subsidiary, each edited in the bridge's dialog) and the documents,
''' requests and controlling persons' loading that the bridge opens.
''' </summary>
Public Class FormSubsidiaryMain
    Inherits Form

    Private ReadOnly _connection As IDbConnection
    Private ReadOnly _manProcId As Guid
    Private ReadOnly _bridge As ISubsidiaryBridge
    Private ReadOnly _subsidiaries As List(Of SubsidiaryInfo)
    Private ReadOnly _list As New ListBox With {.Dock = DockStyle.Fill}

    Public Sub New(ByVal connection As IDbConnection, ByVal manProcId As Guid, ByVal bridge As ISubsidiaryBridge, ByVal tab As SubsidiaryTabs)
        _connection = connection
        _manProcId = manProcId
        _bridge = bridge
        ' No row gives Nothing; a DBNull column becomes "" through ToString.
        Dim json = DataAccess.Fill(connection, New DataTable, "SELECT subsidiary FROM ManagerProcedure WHERE manproc_id = @p0", manProcId).Rows.Cast(Of DataRow)().Select(Function(r) r("subsidiary").ToString()).FirstOrDefault()
        ' Json.NET returns Nothing for "", so a procedure without saved claims starts with an
        ' empty list.
        _subsidiaries = If(Newtonsoft.Json.JsonConvert.DeserializeObject(Of List(Of SubsidiaryInfo))(If(json, "")), New List(Of SubsidiaryInfo))
        Text = "Субсидиарная ответственность"
        Size = New Size(640, 420)
        StartPosition = FormStartPosition.CenterParent
        Dim tabs As New TabControl With {.Dock = DockStyle.Fill}
        Dim claims As New TabPage("Требования к контролирующим лицам")
        claims.Controls.Add(_list)
        claims.Controls.Add(Buttons(New Button With {.Text = "Добавить"}, New Action(AddressOf AddSubsidiary), New Button With {.Text = "Изменить"}, New Action(AddressOf EditSubsidiary)))
        Dim documents As New TabPage("Документы")
        documents.Controls.Add(Buttons(New Button With {.Text = "Исковое заявление"}, New Action(Sub() _bridge.OpenDocumentForm(_manProcId, Me)),
                                       New Button With {.Text = "Запросы"}, New Action(Sub() _bridge.OpenPacketRequest(_manProcId, Me)),
                                       New Button With {.Text = "Контролирующие лица"}, New Action(Sub() _bridge.StartLoadControlPersons(_manProcId, Me))))
        tabs.TabPages.AddRange({claims, documents})
        ' The page index comes from the tab's value: Main 0 is the claims page, Documents 1 is the
        ' documents page.
        tabs.SelectedIndex = CInt(tab)
        Controls.Add(tabs)
        ShowSubsidiaries()
    End Sub

    ''' <summary>
    ''' Arguments come in pairs of button and Action; each button runs its action on click.
    ''' </summary>
    Private Shared Function Buttons(ByVal ParamArray buttonsAndHandlers() As Object) As FlowLayoutPanel
        Dim panel As New FlowLayoutPanel With {.Dock = DockStyle.Bottom, .AutoSize = True}
        For i = 0 To buttonsAndHandlers.Length - 1 Step 2
            Dim button = CType(buttonsAndHandlers(i), Button)
            Dim handler = CType(buttonsAndHandlers(i + 1), Action)
            button.AutoSize = True
            AddHandler button.Click, Sub() handler()
            panel.Controls.Add(button)
        Next
        Return panel
    End Function

    Private Sub ShowSubsidiaries()
        _list.Items.Clear()
        ' The list holds one row per claim in the same order, so a selected index also indexes
        ' _subsidiaries.
        _list.Items.AddRange(_subsidiaries.Select(Function(s) CObj(s.КонтролирующееЛицо & If(s.ДатаЗаявления.HasValue, " (" & s.ДатаЗаявления.Value.ToShortDateString() & ")", ""))).ToArray())
    End Sub

    Private Sub AddSubsidiary()
        ' Nothing from the bridge is taken as a cancelled dialog and changes nothing.
        Dim added = _bridge.OpenOldSubsidiaryForm(_manProcId, New SubsidiaryInfo(), Me)
        If added Is Nothing Then Return
        _subsidiaries.Add(added)
        Save()
    End Sub

    Private Sub EditSubsidiary()
        If _list.SelectedIndex < 0 Then Return
        Dim edited = _bridge.OpenOldSubsidiaryForm(_manProcId, _subsidiaries(_list.SelectedIndex), Me)
        If edited Is Nothing Then Return
        ' The returned claim replaces the old one at the same index.
        _subsidiaries(_list.SelectedIndex) = edited
        Save()
    End Sub

    Private Sub Save()
        ' The whole list is serialized and overwrites the column on each change, then the list is
        ' redrawn.
        DataAccess.Execute(_connection, "UPDATE ManagerProcedure SET subsidiary = @p0 WHERE manproc_id = @p1", Newtonsoft.Json.JsonConvert.SerializeObject(_subsidiaries), _manProcId)
        ShowSubsidiaries()
    End Sub
End Class
End Namespace
