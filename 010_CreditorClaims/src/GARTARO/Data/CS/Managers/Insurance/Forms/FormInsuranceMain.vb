' The constructor loads CommonInsurance from the JSON and copies its list into a BindingList.
' Adding or removing grid rows therefore leaves the shared list alone until OK, although the rows
' are the same objects. OnFormClosed then refills the shared list in place. The caller reads
' CommonInsurance (List or GetJson) after ShowDialog returns OK, as ManagerInsuranceController
' does.
Imports System.ComponentModel
Imports GARTARO.Data.CS.Managers.Insurance.Models

Namespace GARTARO.Data.CS.Managers.Insurance.Forms
''' <summary>
''' Edits the manager's liability insurance contracts (insurer, number, from, to). The list comes
''' from the JSON, or, while that holds none, from the older name and number columns; on OK
''' CommonInsurance holds the edited list (rows with neither insurer nor number dropped).
''' </summary>
Public Class FormInsuranceMain
    Inherits Form

    Private ReadOnly _insurances As BindingList(Of ManagerInsurance)

    Public Sub New(insuranceJson As String, insuranceName As String, insuranceNumber As String)
        CommonInsurance.SetListJson(insuranceJson)
        _insurances = New BindingList(Of ManagerInsurance)(New List(Of ManagerInsurance)(CommonInsurance.List))
        ' The older columns are used only when the JSON gives no contract and at least one of name
        ' and number is filled.
        If _insurances.Count = 0 AndAlso Not (String.IsNullOrEmpty(insuranceName) AndAlso String.IsNullOrEmpty(insuranceNumber)) Then
            _insurances.Add(New ManagerInsurance() With {.Name = insuranceName, .Number = insuranceNumber})
        End If
        ' When the flag is set and there is still no row, a blank row makes the grid open on a new
        ' contract.
        If CommonInsurance.IsNullOrEmptyInsurance AndAlso _insurances.Count = 0 Then _insurances.Add(New ManagerInsurance())

        Dim grid As New DataGridView() With {.Dock = DockStyle.Fill, .AutoGenerateColumns = False, .AllowUserToAddRows = True,
                                             .AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.Fill}
        grid.Columns.Add(New DataGridViewTextBoxColumn() With {.DataPropertyName = "Name", .HeaderText = "Страховая компания", .FillWeight = 200})
        grid.Columns.Add(New DataGridViewTextBoxColumn() With {.DataPropertyName = "Number", .HeaderText = "Номер договора"})
        ' The dates are free text: IsValidOn recognises only dd.MM.yyyy, so any other form counts
        ' as no start or no end.
        grid.Columns.Add(New DataGridViewTextBoxColumn() With {.DataPropertyName = "DateStart", .HeaderText = "Действует с"})
        grid.Columns.Add(New DataGridViewTextBoxColumn() With {.DataPropertyName = "DateEnd", .HeaderText = "Действует по"})
        grid.DataSource = _insurances

        ' Because the button carries DialogResult.OK, clicking it closes the form, and
        ' OnFormClosed sees OK.
        Dim btnOk As New Button() With {.Text = "OK", .DialogResult = DialogResult.OK}
        Global.CreditorClaims.DialogLayout.AddButtons(Me, btnOk, grid)
        Text = "Договоры страхования ответственности"
        ClientSize = New Size(640, 300)
        StartPosition = FormStartPosition.CenterParent
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        If DialogResult = DialogResult.OK Then
            ' Clears and refills the existing list rather than replacing it, so anything holding
            ' CommonInsurance.List keeps seeing the result. A row with only dates is dropped, and
            ' on Cancel the list stays as the constructor loaded it.
            CommonInsurance.List.Clear()
            CommonInsurance.List.AddRange(_insurances.Where(Function(i) Not (String.IsNullOrEmpty(i.Name) AndAlso String.IsNullOrEmpty(i.Number))))
        End If
        MyBase.OnFormClosed(e)
    End Sub
End Class
End Namespace
