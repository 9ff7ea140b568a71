' Loads one item group by id and lets the user rename it. On OK the trimmed name is written back
' through ItemGroupBO.Update, and the dialog closes with OK only after that save succeeds.
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

Namespace CreditorClaims
''' <summary>The name of a group of the debtor's items (ItemGroup), as a search result opens it.</summary>
Public Class GroupDialog
    Inherits Form

    Private ReadOnly _data As ItemGroupDS
    Private ReadOnly _name As New TextBox With {.Width = 300}

    Public Sub New(ByVal managerId As Guid, ByVal groupId As Guid)
        _data = ItemGroupBO.GetById(groupId)
        If _data.ItemGroup.Count > 0 AndAlso Not _data.ItemGroup(0).IsnameNull() Then _name.Text = _data.ItemGroup(0).name
        Text = "Группа имущества"
        Dim layout As New TableLayoutPanel With {.ColumnCount = 2, .AutoSize = True, .Dock = DockStyle.Fill, .Padding = New Padding(8)}
        layout.Controls.Add(New Label With {.Text = "Наименование:", .AutoSize = True}) : layout.Controls.Add(_name)
        ' OK stays disabled when the id found no group, so OnOkClick can index row 0 without
        ' checking.
        Dim ok As New Button With {.Text = "OK", .Enabled = _data.ItemGroup.Count > 0}
        AddHandler ok.Click, AddressOf OnOkClick
        DialogLayout.Arrange(Me, layout, ok)
    End Sub

    Private Sub OnOkClick(sender As Object, e As EventArgs)
        ' A blank name saves nothing and leaves the dialog open. A failed update shows the error
        ' and also keeps it open.
        If String.IsNullOrWhiteSpace(_name.Text) Then Return
        Try
            _data.ItemGroup(0).name = _name.Text.Trim()
            ItemGroupBO.Update(_data)
            DialogResult = DialogResult.OK
        Catch ex As Exception
            Alert.ShowErrorBox(ex)
        End Try
    End Sub
End Class
End Namespace
