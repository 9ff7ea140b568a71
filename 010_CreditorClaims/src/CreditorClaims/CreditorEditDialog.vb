' Edits the registry number of one creditor line. The constructor fills the box with the caller's
' number. OK checks the text, reads the line again by its id, writes number_line and stores it
' through CreditorRegistryBO, then closes with DialogResult.OK.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO

Namespace CreditorClaims
''' <summary>The properties of a creditor's line in the registry: its number in the queue and part.</summary>
Public Class CreditorEditDialog
    Inherits Form

    Private ReadOnly _registryId As Guid
    Private ReadOnly txtNumberLine As New TextBox With {.Location = New Point(150, 12), .Width = 120}

    Public Sub New(ByVal registryId As Guid, ByVal queue As Byte, ByVal part As Byte, ByVal manProcId As Guid, ByVal numberLine As String)
        _registryId = registryId
        Text = "Свойства кредитора"
        FormBorderStyle = FormBorderStyle.FixedDialog
        StartPosition = FormStartPosition.CenterParent
        MinimizeBox = False : MaximizeBox = False
        ClientSize = New Size(290, 80)
        txtNumberLine.Text = numberLine
        Dim ok As New Button With {.Text = "OK", .Location = New Point(114, 45)}
        Dim cancel As New Button With {.Text = "Отмена", .Location = New Point(195, 45), .DialogResult = DialogResult.Cancel}
        AddHandler ok.Click, AddressOf OnOkClick
        Controls.AddRange(New Control() {New Label With {.Text = "Номер в реестре:", .Location = New Point(12, 15), .AutoSize = True}, txtNumberLine, ok, cancel})
        AcceptButton = ok
        CancelButton = cancel
    End Sub

    Private Sub OnOkClick(ByVal sender As Object, ByVal e As EventArgs)
        Dim number As Long
        ' Trim lets surrounding spaces pass, so " 12 " gives 12. Zero, negatives and text such as
        ' "1.5" or "3a" fail here, and the dialog stays open with nothing saved.
        If Not Long.TryParse(txtNumberLine.Text.Trim(), number) OrElse number <= 0 Then
            Alert.Warning(Me, "Номер в реестре должен быть целым положительным числом.")
            Return
        End If
        ' The line is read from storage by _registryId rather than taken from the caller.
        Dim ds = CreditorRegistryBO.GetById(_registryId)
        Dim row = ds.CreditorRegistry.FindByregistry_id(_registryId)
        row.number_line = number
        CreditorRegistryBO.Update(row, row, False, ds)
        ' This is reached only when Update returns without throwing. Setting DialogResult then
        ' closes the modal dialog.
        DialogResult = DialogResult.OK
    End Sub

End Class
End Namespace
