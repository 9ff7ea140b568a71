' Generic combo-box view model that keeps items of type T in an observable collection and picks
' the current one either by explicit index or by a remembered Guid.
Imports System.Collections.ObjectModel

Namespace GALRIRIX.GARTARO.UI
Public Class UCComboBoxState(Of T As ComboBoxItem)
    Inherits UCComboBoxBaseState

#Region "Declarations"
    ''' <summary>
    ''' This is assigned before LoadItems runs in the constructor, so the Id lookup in
    ''' SetCurrentItem can use it.
    ''' </summary>
    Private _currentItemId As Guid
#End Region

#Region "Properties"
    Public ReadOnly Property CurrentItemT() As T
        Get
            If CurrentItem IsNot Nothing Then
                Return CType(CurrentItem, T)
            End If
            Return Nothing
        End Get
    End Property

    Private _items As ObservableCollection(Of T)
    Public Property Items() As ObservableCollection(Of T)
        Get
            Return _items
        End Get
        Set(ByVal value As ObservableCollection(Of T))
            _items = value
        End Set
    End Property
#End Region

#Region "Constructor"
    Public Sub New(ByVal itemList As List(Of T), ByVal currentItemId As Guid)
        _currentItemId = currentItemId
        LoadItems(itemList)
    End Sub
#End Region

#Region "Procedures"
    Public Overrides Sub LoadItems(ByVal itemList As IList, Optional ByVal selectedIndex As Integer = -1)
        _items = New ObservableCollection(Of T)
        ' Each element of the untyped list is cast to T and reset to not current.
        For Each item As T In itemList
            item.SetIsCurrent(False)
            _items.Add(item)
        Next
        SetCurrentItem(selectedIndex)
        OnPropertyChanged("Items")
    End Sub

    Private Sub SetCurrentItem(Optional ByVal selectedIndex As Integer = -1)
        ' Example: with Ids A, B and C and a remembered B, the current item is B; an unknown Id
        ' falls back to A; an empty list leaves CurrentItem Nothing.
        If selectedIndex = -1 Then
            CurrentItem = _items.FirstOrDefault(Function(item As T) item.Id = _currentItemId)
            If CurrentItem Is Nothing AndAlso _items.Count > 0 Then
                CurrentItem = _items(0)
            End If
        Else
            ' An index outside the collection throws.
            CurrentItem = _items(selectedIndex)
        End If
    End Sub

    ''' <summary>
    ''' The CurrentItem setter only marks the new item, so this method recomputes the flag on every
    ''' item by comparing Ids.
    ''' </summary>
    Public Sub Refresh()
        If CurrentItem IsNot Nothing Then
            For Each item In _items
                item.SetIsCurrent(item.Id = CurrentItem.Id)
            Next
        End If
    End Sub
#End Region

End Class
End Namespace
