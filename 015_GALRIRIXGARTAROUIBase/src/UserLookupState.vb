' Holds the selection state of the user lookup form. The current grid row is stored here, and the
' selected user is read from the data row behind it. Each change of row raises a state-change
' event aimed at the form's toolbar, so it can update. IsSelected tells whether a row is current
' before CurrentUser is read.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.Common.UI.Base
Imports Xceed.Grid
Imports GALRIRIX.GARTARO.Data

Public Class UserLookupState
  Inherits BaseState

#Region "Properties"

  Public Sub New(view As IView)
    MyBase.New(view)
  End Sub

  Public ReadOnly Property ParentControl() As FormUserLookup
    Get
      Return CType(View, FormUserLookup)
    End Get
  End Property

  Public LastUserId As Long = -1

#Region "Properties CurrentModel"

  Private _CurrentRow As Xceed.Grid.DataRow

  Public Property CurrentRow() As Xceed.Grid.DataRow
    Get
      Return _CurrentRow
    End Get
    Set(value As Xceed.Grid.DataRow)
      _CurrentRow = value
      ' Raised on every set, including a set to the same row or to Nothing.
      RaiseStateChangedEvent("CurrentItemChanged_ToolBar", ParentControl.UserSelectorToolbar)
    End Set
  End Property

  ''' <summary>
  ''' The user is the row the grid row is bound to, whatever the grid's sorting.
  ''' </summary>
  Public ReadOnly Property CurrentUser() As GALRIRIX.GARTARO.Data.UserDS.UserRow
    Get
      ' Throws when no row is current, so check IsSelected first. The grid row must be bound
      ' through a DataRowView of a UserDS user row.
      Return CType(CType(CurrentRow.SourceObject, System.Data.DataRowView).Row, Data.UserDS.UserRow)
    End Get
  End Property

  Public ReadOnly Property IsSelected() As Boolean
    Get
      Return (CurrentRow IsNot Nothing)
    End Get
  End Property

#End Region

#End Region

End Class
