' Lets the user pick a commitment record from a combo box that filters as text is typed and ends
' with an entry for creating a new record. PopulateData loads every commitment through
' CommitmentBO.GetAll, fills the visible list, compares it with the previous master list
' listFullItem to find the record added since the last load, rebuilds that list and appends the
' new-object entry, which ProcessSearch and txtSearch_TextChanged keep as the last item. Choosing
' that entry opens the dialog supplied by the LookupFilter; on OK the list is reloaded and the
' added record selected, otherwise the previous index is restored. callChangeSelectItem, set by
' keystrokes, decides whether a text change filters the list or widens it back.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.UIBase.Lookup

Namespace UI
Partial Public Class UCCommitment

    ''' <summary>
    ''' Supplies the dialog shown when the new-object entry is chosen; Init must set it before that
    ''' entry is picked.
    ''' </summary>
    Private m_filter As LookupFilter
    Private m_columnsTitle() As String
    ''' <summary>
    ''' When False, items built for the visible list by AddNewItem get an empty VoteText.
    ''' </summary>
    Private m_showVote As Boolean = True
    ''' <summary>
    ''' Holds the rows of the last load; PopulateData compares against it before rebuilding it, and
    ''' searches restore items from it.
    ''' </summary>
    Private listFullItem As New List(Of SelectCommitment)

    'Values process Select
    Private setFocus As Boolean = False
    Private frameHeight As Double
    ''' <summary>
    ''' True after a typed character or Back/Delete, False once the new-object entry is chosen;
    ''' txtSearch_TextChanged filters only while True.
    ''' </summary>
    Private callChangeSelectItem As Boolean = False

    'Fields for add new object
    Private newSelectItem As SelectCommitment = Nothing
    ''' <summary>
    ''' Index kept from the last selection change; restored when the dialog is cancelled.
    ''' </summary>
    Private selectItem As Integer = -1

    Public ReadOnly Property ComboBox As ComboBox
        Get
            Return cbSearch
        End Get
    End Property

    ''' <param name="showVote">Whether a commitment that does not vote says so ("не голосует") in the list.</param>
    Public Sub Init(columnsTitle() As String,
                    filter As LookupFilter, Optional showVote As Boolean = True)
        m_columnsTitle = columnsTitle
        m_filter = filter
        m_showVote = showVote
        PopulateData()
    End Sub

    Public Sub SetText(valueText As String)
        cbSearch.Text = valueText
        ' Exact, case-sensitive match on display text; the first match is selected and the list
        ' closed.
        Dim findItem As SelectCommitment = CType(cbSearch.Items.Cast(Of Object).Where(Function(line) cbSearch.Text = line.ToString()).Select(Function(line) line).FirstOrDefault, SelectCommitment)
        If Not IsNothing(findItem) Then
            cbSearch.SelectedItem = findItem
            cbSearch.IsDropDownOpen = False
        End If
    End Sub

    Private Sub PopulateData()
        Dim commitment As CommitmentDS = CommitmentBO.GetAll()
        cbSearch.Items.Clear()

        Dim row As DataView = commitment.Tables(0).DefaultView
        For Each drv As DataRowView In row
            AddNewItem(drv.Row)
        Next


        ' listFullItem still holds the previous load here, so the first visible item whose
        ' CommitmentName is absent from it is taken as the new record; e.g. old names A, B and new
        ' A, B, C give C, and on the first load the empty list makes it the first item.
        For Each i As SelectCommitment In cbSearch.Items
            Dim _selectItem As SelectCommitment = Me.listFullItem.Where(Function(line) i.CommitmentName = line.CommitmentName).FirstOrDefault
            If IsNothing(_selectItem) Then
                newSelectItem = i
                Exit For
            End If
        Next
        listFullItem.Clear()
        For Each drv As DataRowView In row
            AddToList(drv.Row)
        Next

        ' The new-object entry goes last; ProcessSearch and txtSearch_TextChanged remove the last
        ' item and re-append it, relying on this position.
        AddNewItem(Nothing)
        cbSearch.Focus()
        frameHeight = cbSearch.MaxDropDownHeight
    End Sub

    Private Sub AddNewItem(row As DataRow)
        If (row Is Nothing) Then
            cbSearch.Items.Add(New SelectCommitment With {.IsNewObject = True})
            Exit Sub
        Else
            Dim item As New SelectCommitment(row, m_columnsTitle)
            If Not m_showVote Then item.VoteText = String.Empty
            cbSearch.Items.Add(item)
        End If
    End Sub

    Private Sub AddToList(row As DataRow)
        listFullItem.Add(New SelectCommitment(row, m_columnsTitle))
    End Sub

    Private Sub ProcessSearch()
        Dim filter As String = Trim(txtSearch.Text.ToLower())
        For Each item As SelectCommitment In cbSearch.Items.Cast(Of Object).Select(Function(i) i).ToList
            ' The new-object entry survives this pass whatever the filter, and stays last.
            If Not (item.ToString().ToLower.Contains(filter)) AndAlso Not (item.IsNewObject) Then
                cbSearch.Items.Remove(item)
            End If
        Next
        ' Drops the new-object entry so restored items go before the fresh one appended at the
        ' end.
        cbSearch.Items.RemoveAt(cbSearch.Items.Count - 1)
        For Each line In listFullItem
            Dim flagAddItem As Boolean = True
            'Check exists item in Select
            flagAddItem = cbSearch.Items.Cast(Of Object).Where(Function(i) i.ToString() = line.ToString()).Select(Function(i) i).FirstOrDefault Is Nothing
            If line.ToString.ToLower.Contains(filter) Then
                If flagAddItem Then
                    cbSearch.Items.Add(line)
                End If
            End If
        Next
        AddNewItem(Nothing)
    End Sub

    Private Sub cbSearch_SelectionChanged(sender As Object, e As System.Windows.Controls.SelectionChangedEventArgs) Handles cbSearch.SelectionChanged
        If Not cbSearch.SelectedItem Is Nothing AndAlso CType(cbSearch.SelectedItem, SelectCommitment).IsNewObject Then
            callChangeSelectItem = False

            ' When no dialog is returned the block is skipped, so the entry stays selected and its
            ' index is stored below.
            Dim frmNewObject As Form = m_filter.CreateDialogNewObject()
            If Not frmNewObject Is Nothing Then
                Dim result As System.Windows.Forms.DialogResult = frmNewObject.ShowDialog()
                frmNewObject.Dispose()
                If result = System.Windows.Forms.DialogResult.OK Then
                    ' The reload replaces every item, so newSelectItem, taken from the fresh
                    ' items, is the one that can be selected; assigning it raises this handler
                    ' again for an ordinary item.
                    PopulateData()
                    cbSearch.SelectedItem = newSelectItem
                    newSelectItem = Nothing
                Else
                    ' Returns to the index held before the new-object entry was chosen and skips
                    ' the store below, so that index is kept; -1 leaves nothing selected.
                    cbSearch.SelectedIndex = selectItem
                    Exit Sub
                End If
            End If
        End If
        selectItem = cbSearch.SelectedIndex
    End Sub

    Private Sub cbSearch_Click(sender As Object, e As RoutedEventArgs)
        ' Keeps the list open only if the preceding mouse-down opened it.
        cbSearch.IsDropDownOpen = setFocus
    End Sub

    Private Sub cbSearch_PreviewMouseDown(sender As Object, e As MouseButtonEventArgs) Handles cbSearch.PreviewMouseDown
        If Not cbSearch.IsDropDownOpen AndAlso cbSearch.Items.Count > 0 Then
            cbSearch.IsDropDownOpen = True
            setFocus = True
        Else
            setFocus = False
        End If
    End Sub

    Private Sub cbSearch_PreviewTextInput(sender As Object, e As TextCompositionEventArgs) Handles cbSearch.PreviewTextInput
        callChangeSelectItem = True
    End Sub

    Private Sub cbSearch_PreviewKeyDown(ByVal sender As System.Object, ByVal e As System.Windows.Input.KeyEventArgs)
        ' Back and Delete produce no text input, so they are flagged here instead of in
        ' PreviewTextInput.
        If (e.Key = System.Windows.Input.Key.Back OrElse e.Key = System.Windows.Input.Key.Delete) Then
            callChangeSelectItem = True
        End If
    End Sub

    Private Sub txtSearch_TextChanged(sender As Object, e As TextChangedEventArgs)
        If (callChangeSelectItem) Then
            If Not cbSearch.SelectedItem Is Nothing AndAlso cbSearch.SelectedItem.ToString <> txtSearch.Text Then
                cbSearch.SelectedIndex = -1
            End If
            If cbSearch.SelectedItem Is Nothing Then
                ProcessSearch()
            End If
            If cbSearch.Items.Count = 0 Then
                cbSearch.MaxDropDownHeight = cbSearch.ActualHeight
            Else
                cbSearch.MaxDropDownHeight = frameHeight
                If Not cbSearch.IsDropDownOpen Then
                    cbSearch.IsDropDownOpen = True
                End If
            End If
        Else
            ' When the change did not follow a typed key, a list with no more items than
            ' listFullItem has been narrowed (the full list is those items plus the new-object
            ' entry), so it is widened back; e.g. 10 records give 11 items, and a search leaving 3
            ' plus the entry gives 4, which is at most 10.
            If cbSearch.Items.Count > 0 AndAlso cbSearch.Items.Count <= listFullItem.Count Then
                ' Removes the last item, the new-object entry, so restored items precede the one
                ' re-appended below.
                cbSearch.Items.RemoveAt(cbSearch.Items.Count - 1)
                For Each line In listFullItem
                    Dim flagAddItem As Boolean = True
                    'Check exists item in Select
                    flagAddItem = cbSearch.Items.Cast(Of Object).Where(Function(i) i.ToString() = line.ToString()).Select(Function(i) i).FirstOrDefault Is Nothing
                    If flagAddItem Then
                        cbSearch.Items.Add(line)
                    End If
                Next
                AddNewItem(Nothing)
            End If
        End If
    End Sub

End Class
End Namespace
