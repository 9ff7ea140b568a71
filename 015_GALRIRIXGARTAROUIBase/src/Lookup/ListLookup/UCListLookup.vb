' Wraps a combo box that lists rows loaded from a LookupFilter, one entry per DataRow, each titled
' from a format string and a set of column names, with an optional last entry that opens a dialog
' for creating a new object. Init stores the filter and title settings and then fills the list
' through LoadItemsList, so no entries exist until an Init overload runs. When the user commits
' the create entry, the current rows are snapshotted and the dialog is shown. On OK the list is
' reloaded and the row missing from the snapshot is selected. Committed choices reach callers
' through Selected, while every index change, programmatic ones included, raises SelectChange.
Imports GALRIRIX.Common.UI.Grids

Namespace Lookup.ListLookup
    Public Class UCListLookup

#Region "Construct"

        ''' <summary>
        ''' Конструкор
        ''' </summary>
        Public Sub New()
            ' This call is required by the Windows Form Designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.
        End Sub

#End Region

#Region "Properties"

        Public ReadOnly Property SelectedItem As DataRow
            Get
                Return (CType(cbItemsList.SelectedItem, ListItemLookup)).Item
            End Get
        End Property

        Public ReadOnly Property ComboBox As ComboBox
            Get
                Return cbItemsList
            End Get
        End Property
#End Region

#Region "Public Event"

        Public Delegate Sub SelectedEventHandler(ByVal row As DataRow)
        ''' <summary>
        ''' Raised only from the SelectionChangeCommitted handler and carries the chosen entry's
        ''' row; a cancelled create dialog returns before it is raised.
        ''' </summary>
        Public Event Selected As SelectedEventHandler

        Public Delegate Sub SelectChangeEventHandler(ByVal sender As Object, ByVal e As EventArgs)
        ''' <summary>
        ''' Raised from the SelectedIndexChanged handler, so it also fires when Init, SetEmpty, a
        ''' list clear or the reload after a create changes the index.
        ''' </summary>
        Public Event SelectChange As SelectChangeEventHandler
#End Region

#Region "Fields"

        ''' <summary>
        ''' Supplies the rows, the columns used for default titles and for row matching, and the
        ''' create flag and dialog.
        ''' </summary>
        Private _lookupFilter As LookupFilter

        ''' <summary>
        ''' Snapshot of the data entries from before a reload; it is taken only after a create
        ''' dialog returns OK and stays Nothing until then.
        ''' </summary>
        Dim _lstItemsList As List(Of ListItemLookup)

        Private _formatTitle As String

        Private _columnsFormatTitle As String()

        ''' <summary>
        ''' Index last recorded by the SelectedIndexChanged handler, which a cancelled create dialog
        ''' restores; it starts at -1, meaning no selection.
        ''' </summary>
        Dim _selectedIndex As Integer = -1

#End Region

#Region "Public Methods"

        ''' <summary>
        ''' Инициализация объекта
        ''' </summary>
        ''' <param name="filter">Фильтр для выборки данных</param>
        ''' <param name="read_only">Возможность редактирования</param>
        ''' <param name="formatTitle">Элемент форматированной строки (в таком виде с форматированием {0} БИК {1})</param>
        ''' <param name="columnsFormatTitle">Перечисление имен колонок входящих в title</param>
        Public Sub Init(ByVal filter As LookupFilter, ByVal read_only As Boolean, ByVal formatTitle As String, ByVal columnsFormatTitle As String())
            Me._lookupFilter = filter
            _formatTitle = formatTitle
            _columnsFormatTitle = columnsFormatTitle
            ' DropDownList only lets the user pick entries, while DropDown also allows free
            ' typing, which OnTextChanged copies into Text.
            If read_only = True Then
                cbItemsList.DropDownStyle = ComboBoxStyle.DropDownList
            Else
                cbItemsList.DropDownStyle = ComboBoxStyle.DropDown
            End If

            ' The list is filled last, after the title settings it reads have been stored.
            LoadItemsList()
        End Sub

        ''' <summary>
        ''' Инициализация объекта: title - первая колонка фильтра
        ''' </summary>
        ''' <param name="sorted">Whether the list is kept in alphabetical order.</param>
        ''' <param name="selectedIndex">The entry chosen at first; -1 chooses none.</param>
        Public Sub Init(ByVal filter As LookupFilter, ByVal read_only As Boolean, ByVal formatTitle As String, ByVal columnsFormatTitle As String(), ByVal sorted As Boolean, ByVal selectedIndex As Integer)
            Init(filter, read_only, formatTitle, columnsFormatTitle)
            ' Sorting and the initial index are applied after the list is filled, so selectedIndex
            ' must lie between -1 and the entry count minus one, counting the create entry when
            ' there is one.
            cbItemsList.Sorted = sorted
            cbItemsList.SelectedIndex = selectedIndex
        End Sub

        Public Sub Init(ByVal filter As LookupFilter, ByVal read_only As Boolean)
            ' An empty column array makes LoadItemsList title each entry from the first filter
            ' column.
            Init(filter, read_only, String.Empty, New String() {})
        End Sub

        ''' <summary>
        ''' Очистить значение и тег
        ''' </summary>
        Public Sub SetEmpty()
            SetValue(String.Empty, Nothing)
            ' The index is reset after the text so that no entry stays selected; if the index
            ' changes, SelectChange is raised.
            cbItemsList.SelectedIndex = -1
        End Sub

        ''' <summary>
        ''' Устанавливает значение и отображаемый текст
        ''' </summary>
        ''' <param name="valueText">Отображаемый текст</param>
        Public Sub SetValue(ByVal valueText As String)
            SetValue(valueText, Nothing)
        End Sub

        ''' <summary>
        ''' Устанавливает значение и отображаемый текст
        ''' </summary>
        ''' <param name="valueText">Отображаемый текст</param>
        ''' <param name="valueTag">Тег</param>
        Public Sub SetValue(ByVal valueText As String, ByVal valueTag As Object)
            ' Tag belongs to this control, while the text goes into the combo box, and
            ' OnTextChanged copies it back to this control's Text.
            Tag = valueTag
            cbItemsList.Text = valueText
        End Sub

#End Region

#Region "Private Methods"

        ''' <summary>
        ''' Формирование items для выпадающего списка
        ''' </summary>
        Private Sub LoadItemsList()
            ' Clearing drops every entry, including any create entry, so the selection falls to -1
            ' before the reload.
            Me.cbItemsList.Items.Clear()
            For Each rowItem As DataRow In Me._lookupFilter.LoadData().Rows

                ' With no title columns given, only the first filter column feeds the format
                ' string, so Columns must then hold at least one column.
                If _columnsFormatTitle.Count = 0 Then
                    cbItemsList.Items.Add(New ListItemLookup(rowItem, New String() {_lookupFilter.Columns(0).FieldName}, _formatTitle))
                    Continue For
                End If

                cbItemsList.Items.Add(New ListItemLookup(rowItem, _columnsFormatTitle, _formatTitle))
            Next

            If Me._lookupFilter.IsCreateNewObject = True Then
                ' The create entry is added last and carries no row, and
                ' SelectItemAfterLoadItemsList depends on that position.
                Me.cbItemsList.Items.Add(New ListItemLookup(Nothing, Nothing, [String].Empty) With {.IsNewObject = True})
            End If
        End Sub

        ''' <summary>
        ''' Выбор нового элемента после создания добавленного элемента
        ''' </summary>
        Private Sub SelectItemAfterLoadItemsList()
            ' Selects the first data entry whose row differs from every snapshot row on at least
            ' one filter column, where two DBNull values count as equal. Example: snapshot rows A
            ' and B with reloaded rows A, B and C gives C, because only C has no match.
            For Each currentItem As ListItemLookup In From item As ListItemLookup In cbItemsList.Items Where item.IsNewObject = False
                If Not _lstItemsList.Any(Function(oldItem)
                                             Return Me._lookupFilter.Columns.All(Function(column)
                                                                                     If Not IsDBNull(oldItem.Item(column.FieldName)) AndAlso Not IsDBNull(currentItem.Item(column.FieldName)) Then
                                                                                         Return oldItem.Item(column.FieldName) = currentItem.Item(column.FieldName)
                                                                                     Else
                                                                                         Return IsDBNull(oldItem.Item(column.FieldName)) AndAlso IsDBNull(currentItem.Item(column.FieldName))
                                                                                     End If
                                                                                 End Function)
                                         End Function) Then
                    cbItemsList.SelectedItem = currentItem
                    Exit For
                End If
            Next

            ' If every row matched, the clear has left nothing selected; Count - 2 is then the
            ' last data entry before the create entry, so entries A, B, C and create give index 2.
            If cbItemsList.SelectedIndex = -1 Then
                cbItemsList.SelectedIndex = cbItemsList.Items.Count - 2
            End If
        End Sub

#End Region

#Region "Event Private"

        Private Function CreateListItems() As List(Of ListItemLookup)
            ' Must run before LoadItemsList, which clears the entries read here; the create entry
            ' is left out.
            Return (From item In cbItemsList.Items Where Not item.IsNewObject Select item).Cast(Of ListItemLookup)().ToList()
        End Function

        ''' <summary>
        ''' Список изменен
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        Private Sub OnSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbItemsList.SelectionChangeCommitted
            ' Handles SelectionChangeCommitted, which fires only for user choices, and returns
            ' when no entry is chosen.
            If cbItemsList.SelectedItem Is Nothing Then
                Return
            End If

            If CType(cbItemsList.SelectedItem, ListItemLookup).IsNewObject = True Then
                ' The filter supplies the dialog; when it returns none, nothing is reloaded and
                ' the flow goes on to raise Selected.
                Dim newForm As Form = _lookupFilter.CreateDialogNewObject()

                If (newForm Is Nothing = False) Then
                    ' The dialog is modal over this control and is disposed before its result is
                    ' acted on.
                    Dim newFormResult = newForm.ShowDialog(Me)
                    newForm.Dispose()
                    If newFormResult = DialogResult.OK Then
                        ' The order matters: snapshot first, then reload, then select the entry
                        ' that is new compared with the snapshot.
                        _lstItemsList = CreateListItems()
                        LoadItemsList()
                        SelectItemAfterLoadItemsList()
                    Else
                        ' On cancel the recorded index comes back and Selected is not raised.
                        cbItemsList.SelectedIndex = _selectedIndex
                        Return
                    End If
                End If

            End If

            RaiseEvent Selected((CType(cbItemsList.SelectedItem, ListItemLookup)).Item)
        End Sub

        ''' <summary>
        ''' Отрисовка строки в комбобоксе
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        Private Sub cbItemsList_DrawItem(ByVal sender As Object, ByVal e As System.Windows.Forms.DrawItemEventArgs) Handles cbItemsList.DrawItem

            ' The background and focus rectangle are drawn on every call, but text only when Index
            ' points at an entry rather than -1.
            e.DrawBackground()
            If e.Index >= 0 Then
                Dim lookUpItem As ListItemLookup = DirectCast(cbItemsList.Items(e.Index), ListItemLookup)
                ' The create entry is drawn underlined in blue like a link, and other entries use
                ' the fore colour of the draw state.
                If lookUpItem.IsNewObject = True Then
                    Using underlineFont As New Font(cbItemsList.Font, FontStyle.Underline)
                        e.Graphics.DrawString(lookUpItem.ToString(), underlineFont, Brushes.Blue, e.Bounds)
                    End Using
                Else
                    Using foreBrush As New SolidBrush(e.ForeColor)
                        e.Graphics.DrawString(lookUpItem.ToString(), cbItemsList.Font, foreBrush, e.Bounds)
                    End Using
                End If
            End If
            e.DrawFocusRectangle()
        End Sub

        ''' <summary>
        ''' При изменении выбранного элемента
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        Private Sub cbItemsList_SelectionChangeCommitted(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbItemsList.SelectedIndexChanged

            ' Handles SelectedIndexChanged, so it records every index, whether set by the user or
            ' by code.
            _selectedIndex = cbItemsList.SelectedIndex

            RaiseEvent SelectChange(sender, e)

        End Sub

        ''' <summary>
        ''' При изменении значения
        ''' </summary>
        ''' <param name="sender"></param>
        ''' <param name="e"></param>
        Private Sub OnTextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles cbItemsList.TextChanged
            ' Mirrors typed or assigned combo text into this control's Text.
            Me.Text = cbItemsList.Text
        End Sub

#End Region

    End Class
End Namespace
