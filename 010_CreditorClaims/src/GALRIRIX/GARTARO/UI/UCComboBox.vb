Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Data

Namespace GALRIRIX.GARTARO.UI
''' <summary>
''' A drop-down of ComboBoxItem entries bound to its state: the list is State.Items and the chosen
''' entry State.CurrentItem, so a choice raises the state's OnChangeCurrentItem.
''' </summary>
Public Class UCComboBox
    Inherits UserControl

    Private ReadOnly _comboBox As New ComboBox()

    Public Property State As UCComboBoxBaseState

    Public Sub New()
        _comboBox.SetBinding(ItemsControl.ItemsSourceProperty, New Binding("Items"))
        _comboBox.SetBinding(Selector.SelectedItemProperty, New Binding("CurrentItem") With {.Mode = BindingMode.TwoWay})
        Content = _comboBox
    End Sub

    ''' <summary>Shows the items; the current one is that of currentItemId, else the first.</summary>
    Public Sub Init(Of T As ComboBoxItem)(ByVal itemList As List(Of T), ByVal currentItemId As Guid)
        State = New UCComboBoxState(Of T)(itemList, currentItemId)
        DataContext = State
    End Sub

    ''' <summary>Loads the items again, the one at selectedIndex (-1: by the first id) current.</summary>
    Public Sub Refresh(ByVal itemList As IList, Optional ByVal selectedIndex As Integer = -1)
        State.LoadItems(itemList, selectedIndex)
    End Sub
End Class
End Namespace
