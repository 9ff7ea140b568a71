' DataLoad lists every organiser in Settings.recipients and ticks those whose id is in the given
' SelectedPro. DataSave reads the boxes and the ticked items back into the object it is given.
' Settings must be set before DataLoad, because the list is built only from it.
Namespace gartaro.datamart
''' <summary>
''' Who may see an exposed object: everyone, or the organisers checked in the list (the organisers
''' of Settings.recipients).
''' </summary>
Public Class UCExposureRecipients
    Inherits UserControl

    Friend ReadOnly ToAllCheck As New CheckBox With {.Text = "Всем пользователям витрины", .AutoSize = True, .Dock = DockStyle.Top}
    Friend ReadOnly ToSelectedCheck As New CheckBox With {.Text = "Выбранным организаторам торгов", .AutoSize = True, .Dock = DockStyle.Top}
    Friend ReadOnly RecipientList As New CheckedListBox With {.Dock = DockStyle.Fill, .CheckOnClick = True}

    Public Sub New()
        Controls.AddRange({RecipientList, ToSelectedCheck, ToAllCheck})
        ' The organiser list can be used only while "selected organisers" is ticked.
        AddHandler ToSelectedCheck.CheckedChanged, Sub() RecipientList.Enabled = ToSelectedCheck.Checked
    End Sub

    Public Property Settings As New Exposure_settings

    Public Sub DataLoad(ByVal recipients As ExposureRecipients)
        ToAllCheck.Checked = recipients.ToAll
        ToSelectedCheck.Checked = recipients.ToSelectedPro
        RecipientList.Enabled = recipients.ToSelectedPro
        RecipientList.Items.Clear()
        For Each recipient In Settings.recipients
            ' Matching is by id rather than by reference, so separately deserialised organisers
            ' still tick. A selected organiser missing from Settings.recipients is not shown and
            ' is dropped on the next DataSave.
            RecipientList.Items.Add(recipient, recipients.SelectedPro IsNot Nothing AndAlso recipients.SelectedPro.Any(Function(p) p.id = recipient.id))
        Next
    End Sub

    Public Sub DataSave(ByVal recipients As ExposureRecipients)
        recipients.ToAll = ToAllCheck.Checked
        recipients.ToSelectedPro = ToSelectedCheck.Checked
        ' The checked organisers are stored even when ToSelectedPro is unticked;
        ' ExposureRecipients.Empty then disregards them.
        recipients.SelectedPro = RecipientList.CheckedItems.Cast(Of ExposureRecipientPro)().ToList()
    End Sub
End Class
End Namespace
