Namespace CreditorClaims
''' <summary>
''' The layout of the small dialogs built in code: their fields (contents) fill the dialog, the OK button given and a
''' Cancel button that closes it stand under them on the right and answer Enter and Esc.
''' </summary>
Public NotInheritable Class DialogLayout

    Private Sub New()
    End Sub

    Public Shared Sub AddButtons(ByVal dialog As Form, ByVal ok As Button, ByVal ParamArray contents As Control())
        Dim cancel As New Button With {.Text = "Отмена", .DialogResult = DialogResult.Cancel}
        Dim buttons As New FlowLayoutPanel With {.FlowDirection = FlowDirection.RightToLeft, .Dock = DockStyle.Bottom, .AutoSize = True}
        buttons.Controls.AddRange(New Control() {cancel, ok})
        dialog.Controls.AddRange(contents)
        dialog.Controls.Add(buttons)
        dialog.AcceptButton = ok
        dialog.CancelButton = cancel
    End Sub

    ''' <summary>A fixed dialog centred on its owner that takes the size of its fields.</summary>
    Public Shared Sub MakeFixedDialog(ByVal dialog As Form)
        dialog.FormBorderStyle = FormBorderStyle.FixedDialog
        dialog.MaximizeBox = False
        dialog.MinimizeBox = False
        dialog.StartPosition = FormStartPosition.CenterParent
        dialog.AutoSize = True
        dialog.AutoSizeMode = AutoSizeMode.GrowAndShrink
    End Sub

    ''' <summary>As AddButtons, in a fixed dialog (MakeFixedDialog) that the task bar doesn't show.</summary>
    Public Shared Sub Arrange(ByVal dialog As Form, ByVal layout As Control, ByVal ok As Button)
        MakeFixedDialog(dialog)
        dialog.ShowInTaskbar = False
        AddButtons(dialog, ok, layout)
    End Sub

    ''' <summary>The fields, each after its label, in a table with the OK button given and a Cancel button under them, as AddButtons.</summary>
    Public Shared Sub AddFieldsTable(ByVal dialog As Form, ByVal fields As IEnumerable(Of Tuple(Of String, Control)), ByVal ok As Button)
        Dim cancel As New Button With {.Text = "Отмена", .DialogResult = DialogResult.Cancel}
        Dim table As New TableLayoutPanel With {.ColumnCount = 2, .AutoSize = True, .Padding = New Padding(8)}
        For Each field In fields
            table.Controls.Add(New Label With {.Text = field.Item1, .AutoSize = True, .Padding = New Padding(0, 5, 0, 0)})
            table.Controls.Add(field.Item2)
        Next
        Dim buttons As New FlowLayoutPanel With {.AutoSize = True, .FlowDirection = FlowDirection.RightToLeft, .Dock = DockStyle.Fill}
        buttons.Controls.AddRange(New Control() {cancel, ok})
        table.Controls.Add(buttons)
        table.SetColumnSpan(buttons, 2)
        dialog.Controls.Add(table)
        dialog.AcceptButton = ok
        dialog.CancelButton = cancel
    End Sub

End Class
End Namespace
