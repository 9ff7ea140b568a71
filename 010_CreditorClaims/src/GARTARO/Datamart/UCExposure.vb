' DataLoad fills the labels, the class list and the recipients control from the tab data, and
' DataSave writes them back into an object of the same kind. Category and stage are kept in the
' label Tags, so DataSave returns the raw values without the "Категория: " prefix. The classes are
' not edited here; DataSave writes back a copy of the loaded list.
Namespace gartaro.datamart
''' <summary>
''' The exposure tab of an estate object: its bidding category and stage, its classes in the
''' register and who may see it on the data service. StateChanged tells of each change the user makes.
''' </summary>
Public Class UCExposure
    Inherits UserControl

    Private ReadOnly CategoryLabel As New Label With {.AutoSize = True, .Dock = DockStyle.Top}
    Private ReadOnly StageLabel As New Label With {.AutoSize = True, .Dock = DockStyle.Top}
    Private ReadOnly ClassList As New ListBox With {.Dock = DockStyle.Top, .Height = 80}
    Private _classes As New List(Of Efrsb_property_class)
    Friend ReadOnly ucExposureRecipients As New UCExposureRecipients With {.Dock = DockStyle.Fill}

    Public Event StateChanged(ByVal action As String)

    Public Sub New()
        Controls.AddRange({ucExposureRecipients, ClassList, New Label With {.Text = "Классификация ЕФРСБ:", .AutoSize = True, .Dock = DockStyle.Top}, StageLabel, CategoryLabel})
        ' CheckedChanged also fires when DataLoad sets the boxes in code, so loading can raise
        ' StateChanged.
        AddHandler ucExposureRecipients.ToAllCheck.CheckedChanged, Sub() RaiseEvent StateChanged("ToAll")
        AddHandler ucExposureRecipients.ToSelectedCheck.CheckedChanged, Sub() RaiseEvent StateChanged("ToSelectedPro")
        ' ItemCheck fires before the check state changes, so a handler that reads CheckedItems
        ' there sees the old state.
        AddHandler ucExposureRecipients.RecipientList.ItemCheck, Sub() RaiseEvent StateChanged("SelectedPro")
    End Sub

    Public Sub DataLoad(ByVal data As Данные_вкладки_экспозиция_объекта_КМ)
        CategoryLabel.Text = "Категория: " & data.Категория
        StageLabel.Text = "Стадия: " & data.Стадия
        CategoryLabel.Tag = data.Категория
        StageLabel.Tag = data.Стадия
        ' A null classification becomes an empty list, so the AddRange below always has a list to
        ' read.
        _classes = If(data.КлассификацияЕФРСБ, New List(Of Efrsb_property_class))
        ClassList.Items.Clear()
        ClassList.Items.AddRange(_classes.Cast(Of Object).ToArray())
        ' A null recipients value loads a fresh default, which has nobody chosen.
        ucExposureRecipients.DataLoad(If(data.Круг_лиц_с_доступом, New ExposureRecipients))
    End Sub

    Public Sub DataSave(ByVal data As Данные_вкладки_экспозиция_объекта_КМ)
        data.Категория = CStr(CategoryLabel.Tag)
        data.Стадия = CStr(StageLabel.Tag)
        ' A copy is written so that later changes to data's list do not alter _classes.
        data.КлассификацияЕФРСБ = New List(Of Efrsb_property_class)(_classes)
        ucExposureRecipients.DataSave(data.Круг_лиц_с_доступом)
    End Sub
End Class
End Namespace
