' Builds a dialog whose kind list comes from the Kinds table and whose group list comes from the
' procedure's item groups. After OK the caller reads the file, kind and group through the three
' read-only properties. The kind is mapped back by position, so the combo box order must stay that
' of Kinds. OK closes the dialog only when the file exists and a group is chosen, unless debts are
' imported.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.KmImport

Namespace CreditorClaims
''' <summary>
''' The options of the inventory import from Excel: the file, the kind of the estate's objects it
''' holds and the group of the procedure's items they go to.
''' </summary>
Public Class FormImportKM
    Inherits Form

    Private ReadOnly _file As New TextBox With {.Width = 320}
    Private ReadOnly _kind As New ComboBox With {.Width = 320, .DropDownStyle = ComboBoxStyle.DropDownList}
    Private ReadOnly _group As New ComboBox With {.Width = 320, .DropDownStyle = ComboBoxStyle.DropDownList, .DisplayMember = "name"}

    ''' <summary>The kinds ImportController imports (the debts go to the debtors' list, not to a group).</summary>
    Private Shared ReadOnly Kinds As New Dictionary(Of typeKM, String) From {
        {typeKM.OS, "Основные средства"}, {typeKM.Material, "Материалы"}, {typeKM.DebtorDepts, "Дебиторская задолженность"}}

    Public Sub New(ByVal manProcId As Guid)
        Text = "Импорт данных инвентаризации"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        AutoSize = True
        AutoSizeMode = AutoSizeMode.GrowAndShrink
        ' Values and Keys of the same unchanged Dictionary enumerate in matching order.
        ' TypeKmForImport relies on this to map the selected index back to a typeKM.
        _kind.Items.AddRange(Kinds.Values.ToArray())
        _kind.SelectedIndex = 0
        _group.Items.AddRange(ItemGroupBO.GetList(manProcId).ItemGroup.Cast(Of Object)().ToArray())
        ' With no groups nothing is selected, so SelectItemAssistantGroup returns Nothing and OnOk
        ' accepts only the debts kind.
        If _group.Items.Count > 0 Then _group.SelectedIndex = 0
        Dim browse As New Button With {.Text = "...", .AutoSize = True}
        AddHandler browse.Click, AddressOf OnBrowse
        Dim ok As New Button With {.Text = "Импортировать", .AutoSize = True}
        AddHandler ok.Click, AddressOf OnOk
        Dim cancel As New Button With {.Text = "Отмена", .AutoSize = True, .DialogResult = DialogResult.Cancel}
        Dim layout As New TableLayoutPanel With {.ColumnCount = 3, .AutoSize = True, .Padding = New Padding(8)}
        ' The three columns fill row by row. Empty labels pad the second and third rows, and the
        ' last row puts the two buttons under the second and third columns.
        layout.Controls.AddRange({New Label With {.Text = "Файл Excel", .AutoSize = True}, _file, browse,
                                  New Label With {.Text = "Вид объектов", .AutoSize = True}, _kind, New Label,
                                  New Label With {.Text = "Группа", .AutoSize = True}, _group, New Label, New Label, ok, cancel})
        Controls.Add(layout)
        CancelButton = cancel
    End Sub

    Public ReadOnly Property SelectFileName As String
        Get
            Return _file.Text
        End Get
    End Property

    Public ReadOnly Property TypeKmForImport As typeKM
        Get
            ' SelectedIndex is set to 0 in the constructor and the list is DropDownList, so the
            ' index stays within Kinds.
            Return Kinds.Keys.ElementAt(_kind.SelectedIndex)
        End Get
    End Property

    Public ReadOnly Property SelectItemAssistantGroup As ItemGroupDS.ItemGroupRow
        Get
            Return CType(_group.SelectedItem, ItemGroupDS.ItemGroupRow)
        End Get
    End Property

    Private Sub OnBrowse(ByVal sender As Object, ByVal e As EventArgs)
        Using dialog As New OpenFileDialog With {.Filter = "Файлы Excel|*.xls;*.xlsx"}
            If dialog.ShowDialog(Me) = DialogResult.OK Then _file.Text = dialog.FileName
        End Using
    End Sub

    Private Sub OnOk(ByVal sender As Object, ByVal e As EventArgs)
        If Not IO.File.Exists(_file.Text) OrElse (_group.SelectedItem Is Nothing AndAlso TypeKmForImport <> typeKM.DebtorDepts) Then
            GALRIRIX.GARTARO.Common.Alert.Warning(Me, "Выберите файл Excel и группу объектов.")
            Return
        End If
        DialogResult = DialogResult.OK
    End Sub
End Class
End Namespace
