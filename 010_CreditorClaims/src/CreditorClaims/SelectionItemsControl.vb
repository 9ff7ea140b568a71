' Shows data rows in a grid that has a leading boolean tick column, and reports which of the
' original rows were ticked. SelectionItemsControl copies the requested columns of the passed rows
' into a new DataTable, builds the grid column settings and binds that table.
' SelectionItemsController runs string commands that tick all rows, tick none, toggle the current
' row or fit column widths. SelectionItemsState tracks the grid's current row and maps ticked
' table rows back to the caller's rows by position. The state reads the bound table and the source
' rows that LoadItems sets.
Imports GALRIRIX.GARTARO.Analytics

Namespace CreditorClaims
Public Class SelectionItemsControl
    Implements GALRIRIX.Common.UI.Base.IView

    ''' <summary>
    ''' Name of the boolean tick column that LoadItems puts first in each table; the controller and
    ''' state read and write the tick through this name.
    ''' </summary>
    Public Const SelectColumnName As String = "is_select"

    Friend _gridSettings As GALRIRIX.Common.USettings.GridSettings
    ''' <summary>
    ''' Set by the first visibility change, so column fitting and clearing of the current row happen
    ''' once for this control instance.
    ''' </summary>
    Private m_sizeChanged As Boolean
    Private m_controller As SelectionItemsController
    ''' <summary>
    ''' Created in the constructor and bound to ListItems.Grid; the State setter can replace it.
    ''' </summary>
    Public _selectionState As SelectionItemsState

    ''' <summary>
    ''' Контроллер
    ''' </summary>
    Public Property Controller() As GALRIRIX.Common.UI.Base.IController Implements GALRIRIX.Common.UI.Base.IView.Controller
        Get
            Return m_controller
        End Get
        Set(value As GALRIRIX.Common.UI.Base.IController)
            m_controller = value
        End Set
    End Property

    ''' <summary>
    ''' Состояние
    ''' </summary>
    Public Property State() As GALRIRIX.Common.UI.Base.IState Implements GALRIRIX.Common.UI.Base.IView.State
        Get
            Return _selectionState
        End Get
        Set(value As GALRIRIX.Common.UI.Base.IState)
            _selectionState = value
        End Set
    End Property

    Public Sub New()
        InitializeComponent()
        ' The controller and state both take this control as their view, and the state also keeps
        ' the grid so Rows can read its data source.
        m_controller = New SelectionItemsController(Me)
        _selectionState = New SelectionItemsState(Me, Me.ListItems.Grid)

        GoogleAnalytics.Instance().SendScreen(Me.Text)
    End Sub

    Public Sub LoadItems(rows() As System.Data.DataRow, columns As ColumnDefinition())
        ' Kept so SelectionRows can return the caller's own rows rather than the copies held in
        ' the grid table.
        Me._selectionState._sourceRows = rows

        Dim dt As New System.Data.DataTable
        ' The tick column comes first, and every row starts unticked.
        dt.Columns.Add(SelectColumnName, GetType(System.Boolean))

        'Добавление колонок в таблицу
        For Each o As ColumnDefinition In columns
            dt.Columns.Add(o.Name, o.DataType)
        Next

        'Добавление строк в таблицу
        For Each rowData As DataRow In rows
            Dim newRow As DataRow = dt.NewRow()
            newRow(SelectColumnName) = False

            For Each o As ColumnDefinition In columns
                ' Each ColumnDefinition.Name must exist as a column of the source rows, or the
                ' DataRow indexer throws.
                newRow(o.Name) = rowData(o.Name)
            Next

            ' Rows are added in the same order as rows(), so table row i is a copy of rows(i);
            ' SelectionRows relies on this.
            dt.Rows.Add(newRow)
        Next

        'Описание типов колонок
        Dim arrColumns As New List(Of ColumnDefinition)
        ' The tick column gets an empty title and width 40, and its Boolean type makes CreateGrid
        ' build it as a checkbox column.
        arrColumns.Add(New ColumnDefinition(SelectColumnName, String.Empty, GetType(System.Boolean), 40))
        For Each o As ColumnDefinition In columns
            arrColumns.Add(o)
        Next

        CreateGrid(arrColumns.ToArray)
        Me.ListItems.DataLoad(_gridSettings, Me.m_controller, dt, True)

        For Each gridRow As Xceed.Grid.DataRow In Me.ListItems.Grid.DataRows
            ' Only the tick cell gets a Click handler, so clicks on other cells do not toggle the
            ' tick.
            Dim selectCell As Xceed.Grid.Cell = gridRow.Cells.Cast(Of Xceed.Grid.Cell)().FirstOrDefault(Function(c) c.FieldName = SelectColumnName)
            If selectCell IsNot Nothing Then
                AddHandler selectCell.Click, AddressOf SelectCurrentRow
            End If
        Next

        'Добавление выравнивания колонок
        AddHandler Me.ListItems.VisibleChanged, AddressOf SelectionItems_SizeChanged
    End Sub

    Private Sub SelectionItems_SizeChanged(sender As Object, e As System.EventArgs)
        If Not m_sizeChanged Then
            m_controller.DoCommand("ResizeCtrl")
            ' The grid's current row is cleared after fitting, so no row is current when the list
            ' is first shown.
            Me.ListItems.Grid.CurrentRow = Nothing
            m_sizeChanged = True
        End If
    End Sub

    Private Sub CreateGrid(columns() As ColumnDefinition)
        Me.ListItems.StartLoading()
        AddHandler Me.ListItems.Grid.CurrentRowChanged, AddressOf GridTitles_CurrentRowChanged

        ' A new settings object is built on each call; Boolean columns become checkbox columns,
        ' the others plain columns, each with the title and width from its definition.
        _gridSettings = New GALRIRIX.Common.USettings.GridSettings("ListItems", "", "", False)

        For Each o As ColumnDefinition In columns
            If o.DataType Is GetType(System.Boolean) Then
                GALRIRIX.Common.UI.Helpers.GridHelper.MakeBooleanColumn(_gridSettings, o.Name, o.Title, o.Width, True, True)
            Else
                GALRIRIX.Common.UI.Helpers.GridHelper.MakeColumn(_gridSettings, o.Name, o.Title, o.Width, True, True)
            End If
        Next

        Me.ListItems.EndLoading()
    End Sub

    Private Sub GridTitles_CurrentRowChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        ' Nothing is passed on as well, so IsSelected turns false when the grid has no current
        ' row.
        If Me.ListItems.Grid.CurrentRow Is Nothing Then
            Me._selectionState.CurrentRow = Nothing
            Exit Sub
        End If
        Me._selectionState.CurrentRow = CType(Me.ListItems.Grid.CurrentRow, Xceed.Grid.DataRow)
    End Sub

    Private Sub SelectCurrentRow(sender As Object, e As EventArgs)
        Me.m_controller.DoCommand(SelectionItemsController.SelectionCommands.SelectCurrentRowCommand)
    End Sub
End Class

''' <summary>
''' Runs commands against the state; each command runs under a wait cursor, and any exception is
''' shown in an error box instead of propagating.
''' </summary>
Public Class SelectionItemsController
    Inherits GALRIRIX.GARTARO.UIBase.GARTAROBaseController

    Public Sub New(ByVal view As GALRIRIX.Common.UI.Base.IView)
        MyBase.New(view)
    End Sub

    Public ReadOnly Property ParentControl() As SelectionItemsControl
        Get
            Return CType(View, SelectionItemsControl)
        End Get
    End Property

    Public ReadOnly Property SelectionItemsState() As SelectionItemsState
        Get
            Return CType(View.State, SelectionItemsState)
        End Get
    End Property

    Public Overrides Sub DoCommand(ByVal command As String)
        ParentControl.Cursor = Cursors.WaitCursor

        Try
            ' A command that matches no case does nothing.
            Select Case command
                Case "ResizeCtrl"
                    GALRIRIX.GARTARO.UIBase.BaseXceedListControl.SetXceedColumnWidth(ParentControl.ListItems.Grid, 4)
                Case SelectionCommands.SelectAllCommand
                    Me.SetAllRowsSelected(True)
                Case SelectionCommands.UnselectAllCommand
                    Me.SetAllRowsSelected(False)
                Case SelectionCommands.SelectCurrentRowCommand
                    Me.ToggleCurrentRowSelection()
            End Select
        Catch ex As Exception
            GALRIRIX.GARTARO.Common.Alert.ShowErrorBox(ex)
        Finally
            ' The Finally block restores the default cursor even when a command throws.
            ParentControl.Cursor = Cursors.Default
        End Try
    End Sub

    Protected Sub ToggleCurrentRowSelection()
        ' Does nothing when no grid row is current.
        If SelectionItemsState.IsSelected Then
            ' Flips the tick in the DataRow bound to the current grid row; for example, True
            ' becomes False.
            Dim is_select As Boolean = CType(SelectionItemsState.CurrentExpense(SelectionItemsControl.SelectColumnName), Boolean)
            SelectionItemsState.CurrentExpense(SelectionItemsControl.SelectColumnName) = Not is_select
        End If
    End Sub

    Protected Sub SetAllRowsSelected(ByVal selected As Boolean)
        ' Writes to every row of the bound table; the Contains check skips any row whose table has
        ' no tick column.
        For Each expenseRow In SelectionItemsState.Rows
            If expenseRow.Table.Columns.Contains(SelectionItemsControl.SelectColumnName) Then
                expenseRow.Item(SelectionItemsControl.SelectColumnName) = selected
            End If
        Next
    End Sub

    ''' <summary>
    ''' Command names shared by DoCommand and its callers; ResizeCtrl is matched as a literal string
    ''' instead.
    ''' </summary>
    Public Class SelectionCommands
        Public Const SelectAllCommand As String = "SelectAll"
        Public Const UnselectAllCommand As String = "UnselectAll"
        Public Const SelectCurrentRowCommand As String = "SelectCurrentRow"
    End Class

End Class

''' <summary>
''' Holds the grid's current row and derives the selection from the bound DataTable.
''' </summary>
Public Class SelectionItemsState
    Inherits GALRIRIX.Common.UI.Base.BaseState

    ''' <summary>
    ''' The caller's rows in load order; position i matches table row i.
    ''' </summary>
    Public _sourceRows() As System.Data.DataRow

    Public ReadOnly Property ParentControl() As SelectionItemsControl
        Get
            Return CType(View, SelectionItemsControl)
        End Get
    End Property

    Private m_currentRow As Xceed.Grid.DataRow
    Public Property CurrentRow() As Xceed.Grid.DataRow
        Get
            Return Me.m_currentRow
        End Get
        Set(value As Xceed.Grid.DataRow)
            Me.m_currentRow = value
        End Set
    End Property

    Public ReadOnly Property Rows() As System.Data.DataRow()
        Get
            ' Reads the grid's DataSource on every call, so it reflects the current ticks; the
            ' source must be a DataTable.
            Return CType(GridControl.DataSource, System.Data.DataTable).Rows.Cast(Of System.Data.DataRow)().ToArray()
        End Get
    End Property

    ''' <summary>
    ''' Needs a current row; ToggleCurrentRowSelection checks IsSelected before reading it.
    ''' </summary>
    Public ReadOnly Property CurrentExpense() As System.Data.DataRow
        Get
            ' The row the grid row is bound to, whatever the grid's sorting.
            Return CType(CurrentRow.SourceObject, System.Data.DataRowView).Row
        End Get
    End Property

    Public ReadOnly Property SelectionRows() As DataRow()
        Get
            Dim result As New List(Of DataRow)()
            ' Rows(i) rebuilds the array on each pass. For example, with three rows ticked False,
            ' True, True, the result is _sourceRows(1) and _sourceRows(2).
            For i As Integer = 0 To Rows.Length - 1
                If CBool(Rows(i)(SelectionItemsControl.SelectColumnName)) Then
                    result.Add(_sourceRows(i))
                End If
            Next
            Return result.ToArray()
        End Get
    End Property

    Public ReadOnly Property IsSelected() As Boolean
        Get
            Return Not (CurrentRow Is Nothing)
        End Get
    End Property

    ''' <summary>
    ''' Set once, by the constructor.
    ''' </summary>
    Private Property GridControl() As Xceed.Grid.GridControl

    Sub New(view As GALRIRIX.Common.UI.Base.IView, ByVal grid As Xceed.Grid.GridControl)
        MyBase.New(view)
        Me.GridControl = grid
    End Sub

End Class

''' <summary>
''' Describes one grid column: Name must match a column of the source rows, DataType sets the table
''' column type, and a Boolean type makes CreateGrid build a checkbox column.
''' </summary>
Public Class ColumnDefinition

    Public Name As String
    Public Title As String
    Public DataType As Type
    Public Width As Integer

    Sub New(columnName As String, ByVal columnTitle As String, ByVal columnType As Type,
                              ByVal columnWidth As Integer)
        Me.Name = columnName
        Me.Title = columnTitle
        Me.DataType = columnType
        Me.Width = columnWidth
    End Sub
End Class

End Namespace
