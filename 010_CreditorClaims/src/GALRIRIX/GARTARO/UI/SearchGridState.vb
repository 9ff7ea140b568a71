' Holds the search state for a grid control and applies it to that grid. The constructor gathers
' the searchable columns, then every change to IsSearch, SelectedColumn or SearchText calls
' DoSearchText. DoSearchText either asks the grid to search the chosen column or clears the
' result, then raises change notices for the match count and its text. The _is_loaded flag keeps
' property setters from touching the grid while the constructor is still loading columns.
Imports CreditorClaims
Imports GALRIRIX.GARTARO.UIBase
Imports Xceed.Grid

Namespace GALRIRIX.GARTARO.UI
Public Class SearchGridState : Inherits NotifyPropertyChanged

    Public Sub New(ByVal grid As BaseXceedListControl)
        _grid = grid
        LoadColumns()
        ' Set only after LoadColumns, whose SelectedColumn assignment would otherwise already call
        ' into the grid; the following call clears any search, since IsSearch starts False.
        _is_loaded = True
        DoSearchText()
    End Sub

    Private Sub LoadColumns()
        Dim list = New List(Of Column)
        Dim column_ As Column

        For Each column_ In _grid.Grid.Columns
            ' Only visible columns are offered, except the image_status and has_pinned_file
            ' fields.
            If column_.Visible And
                column_.FieldName <> "image_status" AndAlso
                column_.FieldName <> "has_pinned_file" Then
                list.Add(column_)
            End If
        Next

        Columns = list.ToArray()

        ' The default column is the widest one holding strings, falling back to the first column,
        ' or Nothing when no column qualifies.
        SelectedColumn = Columns.
            OrderByDescending(Function(u) u.Width).
            FirstOrDefault(Function(u) u.DataType Is GetType(System.String))
        If SelectedColumn Is Nothing Then
            SelectedColumn = Columns.FirstOrDefault()
        End If
    End Sub

    Public Property IsSearch() As Boolean
        Get
            Return _is_search
        End Get
        Set(ByVal value As Boolean)
            _is_search = value
            OnPropertyChanged("IsSearch")
            ' Each setter reruns DoSearchText, so setting several of them in a row searches once
            ' per assignment.
            DoSearchText()
        End Set
    End Property

    Public Property Columns() As Column()
        Get
            Return _columns
        End Get
        Set(ByVal value As Column())
            _columns = value
            OnPropertyChanged("Columns")
        End Set
    End Property

    Public Property SelectedColumn() As Column
        Get
            Return _selected_column
        End Get
        Set(ByVal value As Column)
            _selected_column = value
            OnPropertyChanged("SelectedColumn")
            DoSearchText()
        End Set
    End Property

    Public Property SearchText() As String
        Get
            Return _search_text
        End Get
        Set(ByVal value As String)
            _search_text = value
            OnPropertyChanged("SearchText")
            DoSearchText()
        End Set
    End Property

    Public ReadOnly Property SearchCount As Integer
        Get
            Dim count = 0

            ' Counts visible data rows. A row is taken back out when one of its AddNewRowViewer
            ' cells, indexed by the viewer with that cell, gives True, and Exit For keeps that to
            ' one subtraction per row.
            For Each row As Xceed.Grid.DataRow In Me._grid.Grid.DataRows.OfType(Of Xceed.Grid.DataRow)().
                  Where(Function(r) r.Visible)
                count += 1

                For Each cell As Cell In row.Cells.OfType(Of Cell)().
                      Where(Function(c) TypeOf c.CellViewer Is AddNewRowViewer)
                    If CType(cell.CellViewer, AddNewRowViewer)(cell) Then
                        count -= 1
                        Exit For
                    End If
                Next
            Next

            Return count
        End Get
    End Property

    Public ReadOnly Property SearchCountString() As String
        Get
            Return StatusCount(SearchCount)
        End Get
    End Property

    Private Sub DoSearchText()
        If _is_loaded Then
            If IsSearch Then
                _grid.DoSearchText(SearchText, SelectedColumn.FieldName)
            Else
                _grid.ClearSearchResult()
            End If
            ' Raised after either branch so bound displays re-read SearchCount and
            ' SearchCountString.
            Update()
        End If
    End Sub

    Public Sub Update()
        OnPropertyChanged("SearchCount")
        OnPropertyChanged("SearchCountString")
    End Sub

    Private Function GetCellValue(cell As Cell) As String
        Dim value As String

        If TypeOf cell.Value Is Boolean Then
            value = IIf(cell.Value, "ДА", "НЕТ")
        Else
            value = cell.GetTextToPaint
        End If

        Return value
    End Function

    Private ReadOnly Property StatusCount(count As Integer) As String
        Get
            Dim return_value As String
            Dim digits As String = count.ToString
            Dim countText As String = String.Format("{0} элемент", count)
            ' Russian plural for "элемент": a tens digit of 1 always takes "ов" (12 gives "12
            ' элементов"); otherwise the last digit decides, so 21 stays bare, 23 gets "a", and 25
            ' or 0 gets "ов".
            If ((digits.Length >= 2) AndAlso (digits(digits.Length - 2) = "1")) Then
                return_value = (countText & "ов")
            Else
                Select Case digits(digits.Length - 1)
                    Case "1"c
                        return_value = countText
                        Exit Select
                    Case "2"c, "3"c, "4"c
                        return_value = (countText & "a")
                        Exit Select
                    Case Else
                        return_value = (countText & "ов")
                        Exit Select
                End Select
            End If
            Return return_value
        End Get
    End Property

    Dim _is_loaded As Boolean = False
    Dim _grid As BaseXceedListControl

    Dim _is_search As Boolean
    Dim _columns() As Column
    Dim _selected_column As Column
    Dim _search_text As String
End Class
End Namespace
