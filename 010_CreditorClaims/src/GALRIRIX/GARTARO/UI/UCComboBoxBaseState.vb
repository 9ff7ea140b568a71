' Base for combo-box view models: assigning CurrentItem flags the new item as current, notifies
' bindings and raises OnChangeCurrentItem. Subclasses decide how items are loaded and which one
' starts selected.
Namespace GALRIRIX.GARTARO.UI
Public MustInherit Class UCComboBoxBaseState
    Inherits NotifyPropertyChanged

    Public Event OnChangeCurrentItem As ChangeCurrentItem

    Private _currentItem As ComboBoxItem
    Public Overridable Property CurrentItem() As ComboBoxItem
        Get
            Return _currentItem
        End Get
        Set(ByVal VALUE As ComboBoxItem)
            _currentItem = VALUE
            If _currentItem IsNot Nothing Then
                _currentItem.SetIsCurrent(True)
            End If
            OnPropertyChanged("CurrentItem")
            RaiseEvent OnChangeCurrentItem()
        End Set
    End Property

    Public MustOverride Sub LoadItems(ByVal itemList As IList, Optional ByVal selectedIndex As Integer = -1)

End Class
End Namespace
