' Finds the creditor assembly that belongs to the current section of a manager's procedure and
' wraps it in an assembly adapter, and shows a grid of budget-settings expenses. AssemblySource
' looks up the manager-procedure record, picks the assembly id for the current section, and keeps
' the last adapter it built until the data source is cleared. ExpenseState holds the grid row the
' user is on and maps it back to its typed budget-settings data row. ExpenseListControl gives
' every column an ExpenseCellViewer, which sets alignment and indent per field.
Imports GALRIRIX.GARTARO.UIBase
Imports Xceed.Grid

Namespace CreditorClaims
Public Class AssemblySource
    Inherits AdapterDataView

    ''' <summary>
    ''' Holds the adapter built by the last read of Adapter; it is cleared by ClearDataSource and
    ''' set directly by SetCachedAdapter.
    ''' </summary>
    Private m_AssemblySourceCache As GALRIRIX.GARTARO.Model.Assembly.AssemblyAdapter

    Private m_NotClearCacheWhenRefresh As Boolean

    Public Sub New(ByVal view As IView)
        MyBase.New(view)
        m_AssemblySourceCache = Nothing
        Me.NotClearCacheWhenRefresh = False
    End Sub

#Region "Properties"
    ''' <summary>
    ''' Each read queries the data again and overwrites the cache, so the getter replaces any
    ''' adapter given to SetCachedAdapter.
    ''' </summary>
    Public Overrides ReadOnly Property Adapter As GALRIRIX.GARTARO.Model.Base.BaseAdapter
        Get
            Me.m_AssemblySourceCache = Me.AssemblyAdapter()
            Return Me.m_AssemblySourceCache
        End Get
    End Property


    Public ReadOnly Property AssemblySourceCache As GALRIRIX.GARTARO.Model.Assembly.AssemblyAdapter
        Get
            Return Me.m_AssemblySourceCache
        End Get
    End Property

    Public Property NotClearCacheWhenRefresh As Boolean
        Get
            Return m_NotClearCacheWhenRefresh
        End Get
        Set(value As Boolean)
            m_NotClearCacheWhenRefresh = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' The cached adapter survives a refresh only while NotClearCacheWhenRefresh is True.
    ''' </summary>
    Public Overrides Sub ClearDataSource()
        If Not Me.NotClearCacheWhenRefresh Then
            Me.m_AssemblySourceCache = Nothing
        End If
    End Sub

    Public Sub SetCachedAdapter(ByVal adapter As GALRIRIX.GARTARO.Model.Assembly.AssemblyAdapter)
        Me.m_AssemblySourceCache = adapter
    End Sub

    Private Function AssemblyAdapter() As GALRIRIX.GARTARO.Model.Assembly.AssemblyAdapter
        ' The manager id comes from the shared CreditorClaims.GartaroState, while the procedure
        ' and debtor ids come from this view's own state.
        Dim managerProcedureDS As GALRIRIX.GARTARO.Data.ManagerProcedureDS = GALRIRIX.GARTARO.Data.BO.ManagerProcedureBO.GetById(CreditorClaims.GartaroState.Manager_ID, Me.GARTAROState.ProcedureID, Me.GARTAROState.DebtorID)


        ' id собрания по данной секции
        Dim assId As Guid = Guid.Empty


        ' существует ли у данного сопровождения запись в ManagerProcedure
        If managerProcedureDS.ManagerProcedure.Count > 0 Then
            Dim mp As GALRIRIX.GARTARO.Data.ManagerProcedureDS.ManagerProcedureRow

            mp = managerProcedureDS.ManagerProcedure(0)

            ' выдергиваем id по величине Секции
            Select Case Me.GARTAROState.CurrentSection
                Case "AssemblyCreditorSection"
                    If Not mp.Isassembly_idNull Then assId = mp.assembly_id

                Case "AssemblyCommitteeCreditorSection"
                    If Not mp.Iscomm_assembly_idNull Then assId = mp.comm_assembly_id

                Case "AssemblyWorkerSection"
                    If Not mp.Isworker_assembly_idNull Then assId = mp.worker_assembly_id

                Case "AssemblyDevelopers"
                    If Not mp.Isbuilder_assembly_idNull Then assId = mp.builder_assembly_id
            End Select
        End If

        ' выбранный адаптер
        Dim selectedAdapter As GALRIRIX.GARTARO.Model.Assembly.AssemblyAdapter = Nothing

        ' The lookup runs even when assId is empty, so the result is used only when the id is set
        ' and a row came back.
        Dim assemblyDS As GALRIRIX.GARTARO.Data.AssemblyDS = GALRIRIX.GARTARO.Data.BO.AssemblyBO.GetByID(assId)
        If Not assId.Equals([Guid].Empty) AndAlso Not assemblyDS.Assembly.Count = 0 Then
            ' For a found assembly, the adapter is built from the manager-procedure id and the
            ' assembly's date and type instead of its id.
            selectedAdapter = New GALRIRIX.GARTARO.Model.Assembly.AssemblyAdapter(Me.GARTAROState.ManProcId, assemblyDS.Assembly(0).assembly_date, assemblyDS.Assembly(0).type)

        Else    'не определился ни Собрание, ни Комитет. 
            ' This covers both an unset id and an id with no assembly row. For example,
            ' AssemblyWorkerSection with a null worker_assembly_id ends up calling this
            ' constructor with Guid.Empty.
            selectedAdapter = New GALRIRIX.GARTARO.Model.Assembly.AssemblyAdapter(assId)
        End If

        Return selectedAdapter
    End Function
End Class

Public Class ExpenseState
    Inherits GALRIRIX.Common.UI.Base.BaseState

    ''' <summary>
    ''' Set by the owning view; CurrentExpense reads it and fails while it is Nothing.
    ''' </summary>
    Private m_currentRow As Xceed.Grid.DataRow

    Public ReadOnly Property ParentControl As ExpenseView
        Get
            Return CType(Me.View, ExpenseView)
        End Get
    End Property

    Public Property CurrentRow As Xceed.Grid.DataRow
        Get
            Return Me.m_currentRow
        End Get
        Set(value As Xceed.Grid.DataRow)
            Me.m_currentRow = value
        End Set
    End Property

    ''' <summary>
    ''' Throws if CurrentRow is unset or the grid is not bound to a BudgetSettingsDataTable. The
    ''' row is the one the grid row is bound to, whatever the grid's sorting or grouping.
    ''' </summary>
    Public ReadOnly Property CurrentExpense As GALRIRIX.GARTARO.Data.BudgetSettingsDS.BudgetSettingsRow
        Get
            Return CType(CType(Me.CurrentRow.SourceObject, System.Data.DataRowView).Row, GALRIRIX.GARTARO.Data.BudgetSettingsDS.BudgetSettingsRow)
        End Get
    End Property

    Public Sub New(ByVal view As IView)
        MyBase.New(view)

    End Sub

End Class

Public Class ExpenseCellViewer
    Inherits GALRIRIX.GARTARO.UIBase.ViewRowBase
    ''' <summary>
    ''' The indent applied to a cell that IsFirst reports as first in its row.
    ''' </summary>
    Public Const IndentFirst As Integer = 12

    Protected Overrides Sub Paint(ByVal e As Xceed.Grid.GridPaintEventArgs, ByVal cell As Xceed.Grid.Cell)
        Dim Indent As Integer = CInt(IIf(Me.IsFirst(cell), IndentFirst, 0))
        If cell.FieldName = NameOf(GALRIRIX.GARTARO.Data.BudgetSettingsDS.BudgetSettingsRow._name) Then
            ' A name cell is centred only on total rows. First throws if the row has no _is_total
            ' cell.
            If CBool(cell.ParentRow.Cells.Cast(Of Xceed.Grid.Cell).First(Function(c) c.FieldName = NameOf(GALRIRIX.GARTARO.Data.BudgetSettingsDS.BudgetSettingsRow._is_total)).Value) Then
                Me.PaintString(e, cell, Indent, Xceed.Grid.HorizontalAlignment.Center)
                Return
            End If
        End If
        ' The three expense amount columns are always centred, keeping the first-cell indent.
        If cell.FieldName = NameOf(GALRIRIX.GARTARO.Data.BudgetSettingsDS.BudgetSettingsRow.total_expense) OrElse cell.FieldName = NameOf(GALRIRIX.GARTARO.Data.BudgetSettingsDS.BudgetSettingsRow.real_expense) OrElse cell.FieldName = NameOf(GALRIRIX.GARTARO.Data.BudgetSettingsDS.BudgetSettingsRow.projected_expense) Then
            Me.PaintString(e, cell, Indent, Xceed.Grid.HorizontalAlignment.Center)
            Return
        End If
        If cell.FieldName = NameOf(GALRIRIX.GARTARO.Data.BudgetSettingsDS.BudgetSettingsRow.description) Then
            ' The description column uses a fixed indent of 5 in place of the first-cell indent.
            ' For example, a first description cell gets 5, not 12.
            Indent = 5
            Me.PaintString(e, cell, Indent, Xceed.Grid.HorizontalAlignment.Left)
        Else
            ' Other fields, including name cells on non-total rows, are drawn left-aligned. A
            ' first cell among them gets an indent of 12.
            Me.PaintString(e, cell, Indent, Xceed.Grid.HorizontalAlignment.Left)
            Return
        End If

    End Sub

End Class

Public Class ExpenseListControl
    Inherits GALRIRIX.GARTARO.UIBase.BaseXceedListControl

    Protected Overrides Sub SetCellViewers()
        ' Every column gets its own new viewer instance.
        For Each col As Xceed.Grid.Column In Me.Grid.Columns
            col.CellViewer = New ExpenseCellViewer
        Next
    End Sub

End Class
End Namespace
