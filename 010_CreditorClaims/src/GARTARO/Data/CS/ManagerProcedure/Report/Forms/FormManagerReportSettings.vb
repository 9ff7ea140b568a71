' Builds one tab per entry of ManagerReportSettingHelper.SettingPrefixes and finds, by reflection,
' the Boolean settings whose names start with that entry's prefix followed by "Show". Each setting
' gets a check box that starts from its current value. _boxes links every box back to its setting.
' Nothing is written until OK, when OnOk copies every box into its setting and saves, so closing
' the dialog any other way discards the changes.
Imports GARTARO.Data.CS.ManagerProcedure.Report.Helpers
Imports AppSettings = GALRIRIX.GARTARO.Common.Settings

Namespace GARTARO.Data.CS.ManagerProcedure.Report.Forms
''' <summary>
''' The sections of the manager's report, per procedure type (a page per type's short name): a
''' box per setting ManReport&lt;type&gt;Show&lt;section&gt;Section. OK keeps the boxes in the user's settings.
''' </summary>
Public Class FormManagerReportSettings
    Inherits Form

    Private Shared ReadOnly SectionTitles As New Dictionary(Of String, String) From {
        {"ActionReport", "Сведения о мероприятиях"}, {"CompleteMeetings", "Проведённые собрания"}, {"CurrentClaims", "Текущие обязательства"},
        {"Expense", "Расходы"}, {"Mails", "Переписка"}, {"OtherData", "Иные сведения"}, {"Subsidiary", "Субсидиарная ответственность"},
        {"LivingWage", "Прожиточный минимум"}}
    ''' <summary>
    ''' Holds one entry per check box across all pages, so OnOk can write the boxes back without
    ''' knowing which tab they are on.
    ''' </summary>
    Private ReadOnly _boxes As New Dictionary(Of Reflection.PropertyInfo, CheckBox)

    Public Sub New()
        Dim tabs As New TabControl() With {.Dock = DockStyle.Fill}
        For Each type In ManagerReportSettingHelper.SettingPrefixes
            Dim page As New TabPage(type.Key)
            Dim boxes As New FlowLayoutPanel() With {.Dock = DockStyle.Fill, .FlowDirection = FlowDirection.TopDown}
            ' A procedure type with no matching Boolean setting still gets its tab, which is left
            ' empty.
            For Each setting In GetType(AppSettings).GetProperties().Where(Function(p) p.PropertyType Is GetType(Boolean) AndAlso p.Name.StartsWith(type.Value & "Show"))
                ' Strips the prefix and the 4 letters of "Show", then every "Section". For
                ' example, "ManReportKPShowExpenseSection" minus the 11-letter "ManReportKP" and
                ' "Show" leaves "ExpenseSection", which becomes "Expense".
                Dim section = setting.Name.Substring(type.Value.Length + 4).Replace("Section", "")
                ' A section with no entry in SectionTitles shows its bare name, so a new setting
                ' still gets a box.
                Dim box As New CheckBox() With {.AutoSize = True, .Checked = CBool(setting.GetValue(AppSettings.Instance)),
                                                .Text = If(SectionTitles.ContainsKey(section), SectionTitles(section), section)}
                _boxes.Add(setting, box)
                boxes.Controls.Add(box)
            Next
            page.Controls.Add(boxes)
            tabs.TabPages.Add(page)
        Next
        Dim btnOk As New Button() With {.Text = "OK"}
        AddHandler btnOk.Click, AddressOf OnOk
        Global.CreditorClaims.DialogLayout.AddButtons(Me, btnOk, tabs)
        Text = "Разделы отчёта арбитражного управляющего"
        ClientSize = New Size(420, 300)
        StartPosition = FormStartPosition.CenterParent
    End Sub

    Private Sub OnOk(sender As Object, e As EventArgs)
        For Each pair In _boxes
            ' Runs for every box on every tab, not only the visible one, before a single Save.
            pair.Key.SetValue(AppSettings.Instance, pair.Value.Checked)
        Next
        AppSettings.Instance.Save()
        ' Setting DialogResult on a modal form closes it, so the caller sees OK only after the
        ' settings are saved.
        DialogResult = DialogResult.OK
    End Sub
End Class
End Namespace
