' Code-behind for a grid's search bar: the constructor makes a SearchGridState the DataContext,
' and the buttons and methods only set that state's IsSearch and SearchText, which then run or
' clear the search themselves.
Imports GALRIRIX.GARTARO.UIBase
Imports Xceed.Grid


Namespace GALRIRIX.GARTARO.UI
Public Class SearchGrid
    Private ReadOnly Property State() As SearchGridState
        Get
            Return CType(DataContext, SearchGridState)
        End Get
    End Property

    Public Sub Update()
        State.Update()
    End Sub

    Public Sub New(ByVal grid As BaseXceedListControl)
        InitializeComponent()
        DataContext = New SearchGridState(grid)
    End Sub

    Private Sub ClickClose(sender As Object, e As Windows.RoutedEventArgs)
        State.IsSearch = False
    End Sub

    Sub BeginSearch(ByVal text As String)
        State.SearchText = text
        State.IsSearch = True
        ' The caret goes to the end so typing continues the given text, whereas ClickSearch
        ' selects all of it for overtyping.
        PART_SearchText.SelectionStart = PART_SearchText.Text.Length
        PART_SearchText.Focus()
    End Sub

    Private Sub ClickSearch(sender As Object, e As Windows.RoutedEventArgs)
        State.IsSearch = True
        PART_SearchText.SelectionStart = 0
        PART_SearchText.SelectionLength = PART_SearchText.Text.Length
        PART_SearchText.Focus()
    End Sub

    Sub RestoreSearch()
        ' Reapplies the stored text and refocuses only if a search was already open.
        If State.IsSearch Then BeginSearch(State.SearchText)
    End Sub

    ''' <summary>Clears the search text and closes the search, as its close button does.</summary>
    Sub ResetSearch()
        State.SearchText = String.Empty
        State.IsSearch = False
    End Sub
End Class
End Namespace
