' Builds a two-column form of eight labelled text boxes from an AppealItem. When the form closes
' with OK, EditedAppeal is replaced by a new item read back from the boxes.
Imports GALRIRIX.GARTARO.Model.Procedures

Namespace CreditorClaims
''' <summary>
''' A complaint against the manager (AppealItem): who filed it, its content and article, its
''' examination and the decision. In view mode nothing can be changed. On OK EditedAppeal holds the values.
''' </summary>
Public Class AppealDialog
    Inherits Form

    Public EditedAppeal As AppealItem
    ''' <summary>
    ''' The boxes are kept in the same order as the pairs in the constructor, because OnFormClosed
    ''' reads them by index 0 to 7. Adding or moving a field means changing both places.
    ''' </summary>
    Private ReadOnly _fields As New List(Of KeyValuePair(Of String, TextBox))

    Public Sub New(isViewMode As Boolean, appeal As AppealItem)
        ' Nothing passed in gives an empty item, so the field reads below still work.
        EditedAppeal = If(appeal, New AppealItem())
        Dim layout As New TableLayoutPanel() With {.Dock = DockStyle.Fill, .ColumnCount = 2, .Padding = New Padding(8)}
        For Each pair In {New KeyValuePair(Of String, String)("Сведения о заявителе:", EditedAppeal.СведенияОЗаявителе), New KeyValuePair(Of String, String)("Содержание жалобы:", EditedAppeal.СодержаниеЖалобы),
                          New KeyValuePair(Of String, String)("Статья:", EditedAppeal.Статья), New KeyValuePair(Of String, String)("Сведения о рассмотрении:", EditedAppeal.СведенияОРассмотрении),
                          New KeyValuePair(Of String, String)("Дата рассмотрения:", EditedAppeal.ДатаРассмотрения), New KeyValuePair(Of String, String)("Номер документа по итогам:", EditedAppeal.НомерДокументаПоИтогам),
                          New KeyValuePair(Of String, String)("Принятое решение:", EditedAppeal.ПриятоеРешение), New KeyValuePair(Of String, String)("Сведения о пересмотре:", EditedAppeal.СведенияОПересмотре)}
            ' In view mode the boxes are read-only and OK is disabled, so the form can't close
            ' with OK and EditedAppeal stays the item passed in.
            Dim box As New TextBox() With {.Text = pair.Value, .Width = 320, .ReadOnly = isViewMode}
            layout.Controls.Add(New Label() With {.Text = pair.Key, .AutoSize = True, .Anchor = AnchorStyles.Left})
            layout.Controls.Add(box)
            _fields.Add(New KeyValuePair(Of String, TextBox)(pair.Key, box))
        Next
        Dim btnOk As New Button() With {.Text = "OK", .DialogResult = DialogResult.OK, .Enabled = Not isViewMode}
        DialogLayout.AddButtons(Me, btnOk, layout)
        Text = "Жалоба на действия арбитражного управляющего"
        ClientSize = New Size(520, 330)
        StartPosition = FormStartPosition.CenterParent
    End Sub

    Protected Overrides Sub OnFormClosed(e As FormClosedEventArgs)
        If DialogResult = DialogResult.OK Then
            ' A new AppealItem is built instead of changing the one passed in. Every field, the
            ' date included, is stored as the text that was typed.
            EditedAppeal = New AppealItem() With {.СведенияОЗаявителе = _fields(0).Value.Text, .СодержаниеЖалобы = _fields(1).Value.Text, .Статья = _fields(2).Value.Text,
                .СведенияОРассмотрении = _fields(3).Value.Text, .ДатаРассмотрения = _fields(4).Value.Text, .НомерДокументаПоИтогам = _fields(5).Value.Text,
                .ПриятоеРешение = _fields(6).Value.Text, .СведенияОПересмотре = _fields(7).Value.Text}
        End If
        MyBase.OnFormClosed(e)
    End Sub
End Class
End Namespace
