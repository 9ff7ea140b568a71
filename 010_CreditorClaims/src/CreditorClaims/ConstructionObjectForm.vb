' Edits the name and address of one construction-object row in a BuildingDS, for a new object when
' the id is empty and for an existing one otherwise. The constructor prepares the row and builds
' the controls, and OnOkClick checks the name, writes the trimmed values and saves through
' BuildingBO.Update before closing with OK.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

Namespace CreditorClaims
''' <summary>A construction object of the builder debtor (Building): its name and address; a new one (empty id) gets the next number.</summary>
Public Class ConstructionObjectForm
    Inherits Form

    Private ReadOnly _data As BuildingDS
    Private ReadOnly _row As BuildingDS.BuildingRow
    Private ReadOnly txtName As New TextBox With {.Location = New Point(100, 12), .Width = 360}
    Private ReadOnly txtAddress As New TextBox With {.Location = New Point(100, 40), .Width = 360}

    Public Sub New(ByVal manProcId As Guid, ByVal buildingId As Guid)
        ' An empty id adds a fresh row to a new data set. Nothing is saved until OK succeeds, so
        ' Cancel discards it.
        If buildingId = Guid.Empty Then
            _data = New BuildingDS()
            _row = _data.Building.NewBuildingRow()
            _row.building_id = Guid.NewGuid()
            _row.manproc_id = manProcId
            _row.number = BuildingBO.GetNextBuildingNumber(manProcId)
            ' The author is filled only when a user is signed in.
            If GartaroState.CurrentUser IsNot Nothing Then _row.author = GartaroState.CurrentUser.Id
            _data.Building.AddBuildingRow(_row)
        Else
            _data = BuildingBO.GetById(buildingId)
            _row = _data.Building(0)
            txtName.Text = DBCommon.StringDBValue(_row, "name")
            txtAddress.Text = DBCommon.StringDBValue(_row, "address")
        End If
        Text = "Объект строительства"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MinimizeBox = False : MaximizeBox = False
        ClientSize = New Size(475, 105)
        ' OK has no DialogResult of its own, so the form stays open until OnOkClick sets one after
        ' checking and saving.
        Dim ok As New Button With {.Text = "OK", .Location = New Point(304, 72)}
        Dim cancel As New Button With {.Text = "Отмена", .Location = New Point(385, 72), .DialogResult = DialogResult.Cancel}
        AddHandler ok.Click, AddressOf OnOkClick
        Controls.AddRange(New Control() {New Label With {.Text = "Название:", .Location = New Point(12, 15), .AutoSize = True}, txtName,
                                         New Label With {.Text = "Адрес:", .Location = New Point(12, 43), .AutoSize = True}, txtAddress, ok, cancel})
        AcceptButton = ok
        CancelButton = cancel
    End Sub

    Private Sub OnOkClick(ByVal sender As Object, ByVal e As EventArgs)
        ' A blank or whitespace-only name keeps the dialog open.
        If txtName.Text.Trim() = String.Empty Then
            Alert.Warning(Me, "Укажите название объекта строительства.")
            Return
        End If
        _row.name = txtName.Text.Trim()
        _row.address = txtAddress.Text.Trim()
        ' The full address is always just a copy of the trimmed address.
        _row.fulladdress = _row.address
        ' If Update throws, the next line is skipped and the dialog does not close with OK.
        BuildingBO.Update(_data)
        DialogResult = DialogResult.OK
    End Sub

End Class
End Namespace
