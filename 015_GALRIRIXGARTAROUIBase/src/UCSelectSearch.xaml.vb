' Lets the user pick a DataRow from a combo box whose list narrows as text is typed into a search
' box. Init stores the DataSet, column names and format, then PopulateData fills both the visible
' list and the master list listFullItem with one SelectSearch per row of the first table, sorted
' by the first column. Each search-text change clears a selection whose text no longer matches
' and, with nothing selected, re-filters the visible list from the master list and raises
' TextChange. Selecting an item raises ChangeSelectItemEvent, and closing the dropdown with an
' item selected raises SelectItemCommit. The mouse-down and click handlers share setFocus to
' decide whether a click leaves the list open.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input

Partial Public Class UCSelectSearch

    ''' <summary>
    ''' Raised on each selection change to a non-null item, carrying that item's row; clearing the
    ''' selection raises nothing.
    ''' </summary>
    Public Event ChangeSelectItemEvent(ByVal row As DataRow)
    ''' <summary>
    ''' Raised after each re-filter, that is, on a search-text change that leaves no item selected.
    ''' </summary>
    Public Event TextChange()
    ''' <summary>Raised when the list closes on a chosen item.</summary>
    Public Event SelectItemCommit(ByVal row As DataRow)

    '--Variables for Group
    Private m_dsItemList As DataSet
    Private m_formatTitle As String
    ''' <summary>
    ''' The first entry is the sort column in PopulateData; the whole array and the format are
    ''' passed to each SelectSearch.
    ''' </summary>
    Private m_columnsTitle() As String
    ''' <summary>
    ''' Master copy of every loaded item, separate instances from those first put in the combo;
    ''' ProcessSearch restores items from here after the visible list was narrowed.
    ''' </summary>
    Private listFullItem As New List(Of SelectSearch)

    'Values process Select
    Private setFocus As Boolean = False
    ''' <summary>
    ''' Dropdown height captured at load, restored whenever the filtered list is non-empty.
    ''' </summary>
    Private frameHeight As Double

#Region "Properties"

    Public ReadOnly Property ComboBox As ComboBox
        Get
            Return cbSearch
        End Get
    End Property

#End Region

#Region "Functions Public"

    ''' <summary>
    ''' Must run before the search box is used, since PopulateData and ProcessSearch read these
    ''' fields; columnsTitle needs at least one entry.
    ''' </summary>
    Public Sub Init(dsItemList As DataSet,
                    formatTitle As String,
                    columnsTitle() As String)
        m_dsItemList = dsItemList
        m_formatTitle = formatTitle
        m_columnsTitle = columnsTitle

        PopulateData()
    End Sub

    ''' <summary>
    ''' Matching is exact and case-sensitive against each item's display text; the first match is
    ''' selected and the list closed, and with no match the text stays with the selection unchanged.
    ''' </summary>
    Public Sub SetText(valueText As String)
        cbSearch.Text = valueText
        For Each item As SelectSearch In cbSearch.Items
            If cbSearch.Text = item.ToString() Then
                cbSearch.SelectedItem = item
                cbSearch.IsDropDownOpen = False
                Exit Sub
            End If
        Next
    End Sub

    ''' <summary>
    ''' Selects the item whose row has this mail_id; an id not in the list leaves the selection as it is.
    ''' </summary>
    Public Sub SetMailId(mailId As Guid)
        For Each item As SelectSearch In cbSearch.Items
            ' Guid.Equals(Object) is true only for a boxed Guid of the same value, so a row whose
            ' mail_id is DBNull or a string never matches.
            If mailId.Equals(item.Item("mail_id")) Then
                cbSearch.SelectedItem = item
                Exit Sub
            End If
        Next
    End Sub

#End Region

#Region "Functions"

    Private Sub PopulateData()
        cbSearch.Items.Clear()
        Dim dvStatus As DataView = m_dsItemList.Tables(0).DefaultView
        ' Sorting the DefaultView ascending fixes the initial order, e.g. rows "Petrov", "Adams"
        ' load as "Adams", "Petrov".
        dvStatus.Sort = m_columnsTitle(0) & " ASC"
        For Each drv As DataRowView In dvStatus
            AddNewItem(drv.Row)
        Next

        cbSearch.Focus()
        frameHeight = cbSearch.MaxDropDownHeight
    End Sub

    Private Sub AddNewItem(row As DataRow)
        Me.listFullItem.Add(New SelectSearch(row, m_columnsTitle, m_formatTitle))
        cbSearch.Items.Add(New SelectSearch(row, m_columnsTitle, m_formatTitle))
    End Sub

    Private Sub ProcessSearch()
        Dim filter As String = Trim(txtSearch.Text.ToLower())
        ' Loops over a snapshot list so items can be removed from cbSearch.Items inside the loop;
        ' matching is a case-insensitive substring test, so an empty or blank filter keeps
        ' everything.
        For Each item As SelectSearch In cbSearch.Items.Cast(Of Object).Select(Function(i) i).ToList
            If Not (item.ToString().ToLower.Contains(filter)) Then
                cbSearch.Items.Remove(item)
            End If
        Next

        ' Restores matching master items that are not shown, comparing by display text, and
        ' appends them after those still listed; e.g. A, B, C filtered by "c" leaves C, and
        ' clearing the filter gives C, A, B.
        For Each lineFullItem As SelectSearch In Me.listFullItem
            Dim flagAddItem As Boolean = True
            'Check exists item in Select
            For Each itemSelect As SelectSearch In cbSearch.Items
                If itemSelect.ToString() = lineFullItem.ToString() Then
                    flagAddItem = False
                    Exit For
                End If
            Next
            If lineFullItem.ToString.ToLower.Contains(filter) Then
                If flagAddItem Then
                    cbSearch.Items.Add(lineFullItem)
                End If
            End If
        Next
    End Sub

    Private Sub txtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        ' Editing the text after a pick deselects the item, so a fresh search runs below.
        If Not cbSearch.SelectedItem Is Nothing AndAlso cbSearch.SelectedItem.ToString <> txtSearch.Text Then
            cbSearch.SelectedIndex = -1
        End If
        If cbSearch.SelectedItem Is Nothing Then
            ProcessSearch()
            RaiseEvent TextChange()
        End If
        ' An empty result shrinks the dropdown to the combo's own height; otherwise the saved
        ' height returns and the list opens so matches show while typing.
        If cbSearch.Items.Count = 0 Then
            cbSearch.MaxDropDownHeight = cbSearch.ActualHeight
        Else
            cbSearch.MaxDropDownHeight = frameHeight
            If Not cbSearch.IsDropDownOpen Then
                cbSearch.IsDropDownOpen = True
            End If
        End If
    End Sub

    Private Sub cbSearch_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles cbSearch.SelectionChanged
        If Not IsNothing(cbSearch.SelectedItem) Then
            RaiseEvent ChangeSelectItemEvent(CType(cbSearch.SelectedItem, SelectSearch).Item)
        End If
    End Sub

    Private Sub cbSearch_DropDownClosed(sender As Object, e As EventArgs) Handles cbSearch.DropDownClosed
        If Not IsNothing(cbSearch.SelectedItem) Then
            RaiseEvent SelectItemCommit(CType(cbSearch.SelectedItem, SelectSearch).Item)
        End If
    End Sub

    Private Sub cbSearch_Click(sender As Object, e As RoutedEventArgs)
        ' setFocus comes from the mouse-down just before this click: if that mouse-down opened the
        ' list the click keeps it open, otherwise the click closes it.
        If setFocus Then
            cbSearch.IsDropDownOpen = True
        Else
            cbSearch.IsDropDownOpen = False
        End If
    End Sub

    Private Sub cbSearch_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs) Handles cbSearch.PreviewMouseDown
        ' Opens only a closed list that has items, and records that for the following click.
        If Not cbSearch.IsDropDownOpen AndAlso cbSearch.Items.Count > 0 Then
            cbSearch.IsDropDownOpen = True
            setFocus = True
        Else
            setFocus = False
        End If
    End Sub

#End Region

End Class
