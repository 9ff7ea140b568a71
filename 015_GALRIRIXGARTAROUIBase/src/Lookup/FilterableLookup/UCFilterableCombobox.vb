' Narrows an editable combo box's list as the user types. DataSource copies the values into
' ItemsSource. OnPropertyChanged catches each change of Text and, when the change comes from
' typing, filters the default view by substring and opens the list. SetTextAndResetFilter sets the
' text from code without filtering, then clears the filter.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Data

Namespace Lookup.FilterableLookup
    ''' <summary>
    ''' An editable list of values (a transaction's categories): while the user types, it shows the
    ''' values that contain the text; its context menu asks for a new value (CreateItemClicked).
    ''' </summary>
    Public Class UCFilterableCombobox
        Inherits ComboBox

        ''' <summary>
        ''' Raised for every change of Text, both typed and set from code.
        ''' </summary>
        Public Event TextChanged As EventHandler
        Public Event CreateItemClicked As EventHandler

        Private _dataSource As IEnumerable
        Private _settingText As Boolean

        Public Sub New()
            IsEditable = True
            ' Off, so the combo box doesn't complete the typed text to the first matching item and
            ' overwrite what the user is writing.
            IsTextSearchEnabled = False
            StaysOpenOnEdit = True
            Dim createItem As New MenuItem With {.Header = "Добавить..."}
            AddHandler createItem.Click, Sub() RaiseEvent CreateItemClicked(Me, EventArgs.Empty)
            ContextMenu = New ContextMenu()
            ContextMenu.Items.Add(createItem)
        End Sub

        ''' <summary>The values to choose from.</summary>
        Public Property DataSource As IEnumerable
            Get
                Return _dataSource
            End Get
            Set(ByVal value As IEnumerable)
                _dataSource = value
                ' This is a snapshot list. Later changes to the caller's collection aren't shown
                ' until DataSource is set again, and the filter acts on this list's view, not the
                ' caller's collection.
                ItemsSource = If(value Is Nothing, Nothing, value.Cast(Of Object)().ToList())
            End Set
        End Property

        ''' <summary>Shows the text and all values again.</summary>
        Public Sub SetTextAndResetFilter(ByVal value As String)
            _settingText = True
            Try
                Text = value
            Finally
                _settingText = False
            End Try
            ApplyFilter(String.Empty)
        End Sub

        Private Sub ApplyFilter(ByVal value As String)
            If ItemsSource Is Nothing Then Return
            ' Empty text removes the predicate and shows every value. Otherwise, for example,
            ' "tax" keeps "Taxes" and "Land tax" with case ignored, and hides null items.
            CollectionViewSource.GetDefaultView(ItemsSource).Filter =
                If(String.IsNullOrEmpty(value), Nothing, New Predicate(Of Object)(Function(item) item IsNot Nothing AndAlso item.ToString().IndexOf(value, StringComparison.CurrentCultureIgnoreCase) >= 0))
        End Sub

        Protected Overrides Sub OnPropertyChanged(ByVal e As DependencyPropertyChangedEventArgs)
            MyBase.OnPropertyChanged(e)
            If e.Property IsNot TextProperty Then Return
            ' Keyboard focus marks a user edit. A change from a binding while unfocused, or one
            ' from SetTextAndResetFilter, only raises TextChanged.
            If Not _settingText AndAlso IsKeyboardFocusWithin Then
                ApplyFilter(Text)
                IsDropDownOpen = True
            End If
            RaiseEvent TextChanged(Me, EventArgs.Empty)
        End Sub

    End Class
End Namespace
