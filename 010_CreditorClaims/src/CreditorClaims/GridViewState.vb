Imports GALRIRIX.Common.USettings
Imports GALRIRIX.GARTARO.UIBase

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

    ''' <summary>Views that show this data elsewhere are reloaded by the subclasses that have them.</summary>
    Public Overridable Sub RefreshRelatedViewsIfNeeded()
    End Sub

End Class
End Namespace
