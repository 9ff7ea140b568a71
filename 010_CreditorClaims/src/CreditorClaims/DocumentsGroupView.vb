' Configures a grid section listing documents, grouped by the g_groupname column by default. Its
' columns come from one shared array, and each read of CurrentState creates a new
' DocumentsGroupState for this view.
Namespace CreditorClaims
    Public Class DocumentsGroupView
        Inherits GridSectionControl

        Public Sub New()

        End Sub

        ''' <summary>
        ''' Shared by every instance: document name at width 400 and group at width 300, both sorted
        ''' ascending.
        ''' </summary>
        Private Shared sortsCol As GALRIRIX.Common.UI.Grids.ColumnInfo() = {
          New GALRIRIX.Common.UI.Grids.ColumnInfo("dd_document_name", "Название документа", 400, True, True, Xceed.Grid.SortDirection.Ascending, 0), _
          New GALRIRIX.Common.UI.Grids.ColumnInfo("g_groupname", "Группа", 300, True, False, Xceed.Grid.SortDirection.Ascending, 1) _
      }

        ''' <summary>
        ''' Reads always return the shared ActionController instance; a value assigned is stored in
        ''' the base property but not returned here.
        ''' </summary>
        Public Overrides Property Controller() As GALRIRIX.Common.UI.Base.IController
            Get
                Return ActionController.ActionControllerInstance
            End Get
            Set(ByVal value As GALRIRIX.Common.UI.Base.IController)
                MyBase.Controller = value
            End Set
        End Property

        Protected Overrides ReadOnly Property CurrentState() As GridViewState
            Get
                Return New DocumentsGroupState(Me)
            End Get
        End Property


        Public Overrides ReadOnly Property ContentViewState() As GridViewState
            Get
                Return State
            End Get
        End Property

        Public Overrides ReadOnly Property DefaultGroups() As System.Collections.IList
            Get
                ' No default group list; grouping comes from DefaultGroupColumn instead.
                Return Nothing
            End Get
        End Property

        Public Overrides ReadOnly Property DefaultGroupColumn() As String
            Get
                Return "g_groupname"
            End Get
        End Property

        Public Overrides ReadOnly Property DefaultColumns() As System.Collections.IList
            Get
                ' Returns the shared array itself, so every view gets the same instance.
                Return sortsCol
            End Get
        End Property


        Public Overrides ReadOnly Property GridName() As String
            Get
                Return "DocumentsGroup grid"
            End Get
        End Property

    End Class
End Namespace
