' Shows agreements in a grid section by supplying the base grid control with a default grouping, a
' column layout, a grid name, a controller and view-state objects. The layout lives in shared
' arrays, so all instances hand out the same objects. Before data loads, the mail_number column
' gets its own comparer. When the interface loads, the base setup runs first, and then the
' has_pinned_file column, if present, gets an image cell viewer.
Imports System.ComponentModel
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.Common.UI.Grids
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.UIBase

Namespace MailViews

    ''' <summary>
    ''' Grid of agreements, grouped by counterparty by default.
    ''' </summary>
    Public Class MailAgreementView : Inherits CreditorClaims.GridSectionControl

#Region "Declarations"

        ''' <summary>
        ''' DefaultGroups returns this shared array itself, not a copy, so changing an element
        ''' through the returned IList would change the grouping for every instance.
        ''' </summary>
        Private Shared m_groupingInfo As GroupingInfo() = _
        {
            New GroupingInfo("По контрагенту", "contact_name")
        }

        ''' <summary>
        ''' OnBeforeDataLoad and LoadInterface look columns up by the keys mail_number and
        ''' has_pinned_file, so renaming those keys here means changing those lookups too. Only
        ''' send_date and mail_number pass a sort direction.
        ''' </summary>
        Private Shared m_columnsInfo As ColumnInfo() = _
        {
            New ColumnInfo("contact_name", "Контрагент", 200, True, True),
            New ColumnInfo("document_name", "Предмет", 300, True, True),
            New ColumnInfo("mail_number", "№", 50, True, True, Xceed.Grid.SortDirection.Ascending, 1),
            New ColumnInfo("send_date", "Дата", 100, True, True, GridColumnTypes.DateColumn, Xceed.Grid.SortDirection.Ascending, 0),
            New ColumnInfo("notes", "Заметки", 100, True, False),
            New ColumnInfo("summ", "Сумма договора", 140, True, False, GridColumnTypes.CurrencyColumn),
            New ColumnInfo("has_pinned_file", "Файл", 50, True, True, GridColumnTypes.BoolColumn)
        }

#End Region

#Region "Properties"

        ''' <summary>
        ''' Get always returns the shared agreement controller, whatever was passed to Set.
        ''' </summary>
        Public Overrides Property Controller() As IController
            Get
                Return CreditorClaims.MailAgreementController.MailAgreementControllerInstance
            End Get
            Set(ByVal value As IController)
                MyBase.Controller = value
            End Set
        End Property

        Protected Overrides ReadOnly Property CurrentState() As CreditorClaims.GridViewState
            Get
                ' A new page object is built from this view on each read, unlike ContentViewState,
                ' which reuses the stored State.
                Return New Hashing.MailAgreementPage(Me)
            End Get
        End Property

        Public Overrides ReadOnly Property ContentViewState() As CreditorClaims.GridViewState
            Get
                ' CType throws InvalidCastException if State holds an object of another type, and
                ' gives Nothing when State is Nothing.
                Return CType(State, Hashing.MailAgreementPage)
            End Get
        End Property

        Public Overrides ReadOnly Property DefaultGroups() As System.Collections.IList
            Get
                Return m_groupingInfo
            End Get
        End Property

        Public Overrides ReadOnly Property DefaultColumns() As System.Collections.IList
            Get
                Return m_columnsInfo
            End Get
        End Property

        Public Overrides ReadOnly Property GridName() As String
            Get
                Return "MailAgreement grid"
            End Get
        End Property

#End Region

#Region "Implementation"

        ''' <summary>
        ''' задает сравнение номеров писем
        ''' </summary>
        Protected Overrides Sub OnBeforeDataLoad()
            ' mail_number then sorts by MailNumberComparer's integer-by-integer order instead of
            ' as plain text.
            Me.ContentViewGrid.Grid.Columns("mail_number").DataComparer = New CourtRecords.MailNumberComparer

        End Sub

        ''' <summary>
        ''' задает вид таблиц
        ''' </summary>
        Public Overrides Sub LoadInterface(ByVal m As Boolean)
            ' The base setup runs before the viewer is attached, so the column lookup below sees
            ' the grid as the base call left it.
            MyBase.LoadInterface(m)
            ' The column may be absent from the grid, so the viewer is attached only when it
            ' exists.
            If Me.ContentViewGrid.Grid.Columns("has_pinned_file") IsNot Nothing Then
                Me.ContentViewGrid.Grid.Columns("has_pinned_file").CellViewer = New CreditorClaims.LinkedImageCellViewer
            End If
        End Sub

#End Region

    End Class
End Namespace
