Imports GALRIRIX.Common.USettings
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.UI
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.Filters.Interface
Imports GALRIRIX.Filters.UserDefined

Namespace CreditorClaims
''' <summary>
''' The state of a content view that shows a grid: its rows (DataSource, read by each subclass),
''' the column that identifies a row, the current and selected rows and the grid layout in use.
''' </summary>
Public Class GridViewState
    Inherits GALRIRIX.Common.UI.Base.BaseState

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
    End Sub

    ''' <summary>The program's state (that of the main window the controllers work on).</summary>
    Public ReadOnly Property GARTAROState As GartaroState
        Get
            Return CType(GARTAROBaseController.Instance.View.State, GartaroState)
        End Get
    End Property

    Public Overridable ReadOnly Property DataSource As DataTable
        Get
            Return Nothing
        End Get
    End Property

    Public Overridable Sub ClearDataSource()
    End Sub

    Public Overridable ReadOnly Property IndexColumnName As String
        Get
            Return String.Empty
        End Get
    End Property

    ''' <summary>The grid of the view.</summary>
    Public ReadOnly Property GridControl As BaseXceedListControl
        Get
            Dim grid = TryCast(View, GridSectionControl)
            Return If(grid Is Nothing, Nothing, grid.ContentViewGrid)
        End Get
    End Property

    Public Property CurrentRow As DataRow
    Public Property SelectedRows As IList
    Public Property CurrentGridSettings As GridSettings
    Public Property IsLoading As Boolean
    Public Property ApplyingSettings As Boolean
    Public Property SavedFilter As Boolean

    ''' <summary>The id (IndexColumnName) of the current row, Guid.Empty without one.</summary>
    Public ReadOnly Property CurrentIndex As Guid
        Get
            If CurrentRow Is Nothing OrElse String.IsNullOrEmpty(IndexColumnName) OrElse
               Not CurrentRow.Table.Columns.Contains(IndexColumnName) OrElse IsDBNull(CurrentRow(IndexColumnName)) Then Return Guid.Empty
            Return CType(CurrentRow(IndexColumnName), Guid)
        End Get
    End Property

#Region " Filters "
    ''' <summary>The filters the grid shows its rows by: the first (a predefined one or the user's own) and the second (predefined).</summary>
    Public Property CurrentFilter As FilterPair

    ''' <summary>The fields the grid's filters may test (Nothing: the grid has no filters).</summary>
    Public Overridable ReadOnly Property FilterSpec As FilterItemsSpecs
        Get
            Return Nothing
        End Get
    End Property

    Public Overridable ReadOnly Property PredefinedFilters As IList
        Get
            Return Nothing
        End Get
    End Property

    Public Overridable ReadOnly Property SecondPredefinedFilters As IList
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>The type under which UserFilter keeps the user's own filters of the grid.</summary>
    Public Overridable ReadOnly Property GARTAROFilterType As GARTAROFilterTypes
        Get
            Return Nothing
        End Get
    End Property

    ''' <summary>Whether the user may make filters of his own for the grid ("Новый фильтр").</summary>
    Public Overridable ReadOnly Property IsCreateFilter As Boolean
        Get
            Return True
        End Get
    End Property

    Public Overridable ReadOnly Property IsFirstFilterVisible As Boolean
        Get
            Return True
        End Get
    End Property

    ''' <summary>The filters of the first group in blocks (the views that split them override it).</summary>
    Public Overridable ReadOnly Property BlocksFilters As List(Of List(Of FilterSimple))
        Get
            Dim blocks As New List(Of List(Of FilterSimple))
            For Each block In {BlockFilters(PredefinedFilters), BlockFilters(CreatorFilters())}
                If block IsNot Nothing Then blocks.Add(block)
            Next
            Return blocks
        End Get
    End Property

    ''' <summary>The items of the first group of filters: the predefined, the user's own and "Новый фильтр".</summary>
    Public ReadOnly Property Filters As FilterSimple()
        Get
            Dim items As New List(Of FilterSimple)
            If PredefinedFilters Is Nothing Then Return items.ToArray()
            For Each block In {BlockFilters(PredefinedFilters), BlockFilters(CreatorFilters())}
                If block IsNot Nothing Then items.AddRange(block)
            Next
            If IsCreateFilter Then items.Add(New FilterSimpleNew())
            Return items.ToArray()
        End Get
    End Property

    Public ReadOnly Property SecondFilters As FilterSimple()
        Get
            If SecondPredefinedFilters Is Nothing Then Return New FilterSimple() {}
            Return SecondPredefinedFilters.Cast(Of NamedCustomDBFilter)().Select(Function(f) CType(New SecondFilterSimple(f.Name), FilterSimple)).ToArray()
        End Get
    End Property

    ''' <summary>The menu items of the filters given; Nothing when there are none.</summary>
    Protected Function BlockFilters(ByVal filterList As IList) As List(Of FilterSimple)
        If filterList Is Nothing OrElse filterList.Count = 0 Then Return Nothing
        Return filterList.Cast(Of NamedCustomDBFilter)().Select(Function(f) New FilterSimple(f.Name)).ToList()
    End Function

    Protected Function CreatFiltersDetault(ByVal filterList As IList) As List(Of FilterSimple)
        Return BlockFilters(filterList)
    End Function

    ''' <summary>The user's own filters of the grid.</summary>
    Protected Function CreatorFilters() As IList
        Return UserFilter.Instance.GetNamedCustomDBFilters(GARTAROFilterType.ToString())
    End Function

    Protected Function GetSecondPredefined() As IList
        Return SecondPredefinedFilters
    End Function

    ''' <summary>Sets the grid's filters to the first predefined ones.</summary>
    Public Sub InitFilters()
        CurrentFilter = New FilterPair()
        If PredefinedFilters IsNot Nothing AndAlso PredefinedFilters.Count > 0 Then CurrentFilter.First = New NamedCustomDBFilter(CType(PredefinedFilters(0), NamedCustomDBFilter))
        If SecondPredefinedFilters IsNot Nothing AndAlso SecondPredefinedFilters.Count > 0 Then CurrentFilter.Second = New NamedCustomDBFilter(CType(SecondPredefinedFilters(0), NamedCustomDBFilter))
    End Sub

    ''' <summary>Before the first reading of the rows: the grid's filters, when none is set yet.</summary>
    Protected Sub CheckFirstLoading()
        If CurrentFilter Is Nothing Then InitFilters()
    End Sub

    ''' <summary>
    ''' Shows the rows by the filter of the name (second: of the second group), once the user has
    ''' given the values its conditions leave open. False when there is no such filter or the
    ''' user cancels.
    ''' </summary>
    Public Function SelectFilter(ByVal name As String, ByVal second As Boolean) As Boolean
        CheckFirstLoading()
        Dim candidates As New ArrayList()
        If second Then
            If SecondPredefinedFilters IsNot Nothing Then candidates.AddRange(SecondPredefinedFilters)
        Else
            If PredefinedFilters IsNot Nothing Then candidates.AddRange(PredefinedFilters)
            Dim own = CreatorFilters()
            If own IsNot Nothing Then candidates.AddRange(own)
        End If
        Dim found = FilterLookup.FindFilterByName(name, candidates)
        If found Is Nothing Then Return False
        Dim filter As New NamedCustomDBFilter(found)
        ' A preset has all its conditions filled: only a filter that leaves some open asks for them.
        If filter.CustomItemCount > 0 AndAlso Not CustomFilterParams.ConfirmFilterDialog(filter, GARTAROState) Then Return False
        If second Then CurrentFilter.Second = filter Else CurrentFilter.First = filter
        ClearDataSource()
        Return True
    End Function
#End Region

    ''' <summary>Views that show this data elsewhere are reloaded by the subclasses that have them.</summary>
    Public Overridable Sub RefreshRelatedViewsIfNeeded()
    End Sub

End Class
End Namespace
