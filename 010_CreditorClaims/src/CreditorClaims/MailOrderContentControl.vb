Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.Common.UI.Grids
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.UIBase

Namespace CreditorClaims

    ''' <summary>
    ''' Grid of the procedure's orders (the MailOther rows of document_type 4), as MailAgreementView.
    ''' </summary>
    Public Class MailOrderContentControl : Inherits GridSectionControl

        Private Shared m_groupingInfo As GroupingInfo() =
        {
            New GroupingInfo("По документу", "document_name")
        }

        Private Shared m_columnsInfo As ColumnInfo() =
        {
            New ColumnInfo("mail_number", "№", 50, True, True, Xceed.Grid.SortDirection.Ascending, 1),
            New ColumnInfo("send_date", "Дата", 100, True, True, GridColumnTypes.DateColumn, Xceed.Grid.SortDirection.Ascending, 0),
            New ColumnInfo("document_name", "Документ", 300, True, True),
            New ColumnInfo("notes", "Заметки", 100, True, False),
            New ColumnInfo("has_pinned_file", "Файл", 50, True, True, GridColumnTypes.BoolColumn)
        }

        Public Overrides Property Controller() As IController
            Get
                Return MailOrderController.MailOrderControllerInstance
            End Get
            Set(ByVal value As IController)
                MyBase.Controller = value
            End Set
        End Property

        Protected Overrides ReadOnly Property CurrentState() As GridViewState
            Get
                Return New Hashing.MailOtherPage(Me, MailOtherDS.document_enum.order)
            End Get
        End Property

        Public Overrides ReadOnly Property ContentViewState() As GridViewState
            Get
                Return CType(State, Hashing.MailOtherPage)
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
                Return "MailOrder grid"
            End Get
        End Property

        ''' <summary>Mail numbers sort integer by integer (MailNumberComparer), not as text.</summary>
        Protected Overrides Sub OnBeforeDataLoad()
            Me.ContentViewGrid.Grid.Columns("mail_number").DataComparer = New CourtRecords.MailNumberComparer
        End Sub

        Public Overrides Sub LoadInterface(ByVal m As Boolean)
            MyBase.LoadInterface(m)
            If Me.ContentViewGrid.Grid.Columns("has_pinned_file") IsNot Nothing Then
                Me.ContentViewGrid.Grid.Columns("has_pinned_file").CellViewer = New LinkedImageCellViewer
            End If
        End Sub

    End Class
End Namespace
