' Serves as the shared base of the order and other-document grids. Each subclass passes its
' document type, grid name, groups and columns to the constructor once, and the overrides hand
' them back to the grid framework. The view state is a MailOtherPage built for that document type.
' Before data loads, the mail_number column gets its comparer; after the interface loads, the file
' column, if the grid has one, shows a linked image.
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.Common.UI.Grids
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.UIBase

Namespace CreditorClaims

    ''' <summary>
    ''' Grid of the procedure's MailOther rows of one document_type, as MailAgreementView; MailOrderContentControl and
    ''' MailOtherContentControl name the type, the grid, its groups and columns, and their controller.
    ''' </summary>
    Public MustInherit Class MailDocumentContentControl : Inherits GridSectionControl

        Private ReadOnly m_documentType As MailOtherDS.document_enum
        Private ReadOnly m_gridName As String
        Private ReadOnly m_groupingInfo As GroupingInfo()
        Private ReadOnly m_columnsInfo As ColumnInfo()

        ''' <summary>
        ''' The arrays are kept by reference; the subclasses pass their Shared arrays, so every
        ''' instance of a subclass returns the same lists.
        ''' </summary>
        Protected Sub New(ByVal documentType As MailOtherDS.document_enum, ByVal gridName As String, ByVal groupingInfo As GroupingInfo(), ByVal columnsInfo As ColumnInfo())
            m_documentType = documentType
            m_gridName = gridName
            m_groupingInfo = groupingInfo
            m_columnsInfo = columnsInfo
        End Sub

        Protected Overrides ReadOnly Property CurrentState() As GridViewState
            Get
                ' Built anew on each read, carrying this control and its document type.
                Return New Hashing.MailOtherPage(Me, m_documentType)
            End Get
        End Property

        Public Overrides ReadOnly Property ContentViewState() As GridViewState
            Get
                ' The cast throws an InvalidCastException if State holds a page of another type.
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
                Return m_gridName
            End Get
        End Property

        ''' <summary>Mail numbers sort integer by integer (MailNumberComparer), not as text.</summary>
        Protected Overrides Sub OnBeforeDataLoad()
            Me.ContentViewGrid.Grid.Columns("mail_number").DataComparer = New CourtRecords.MailNumberComparer
        End Sub

        Public Overrides Sub LoadInterface(ByVal withSelect As Boolean)
            MyBase.LoadInterface(withSelect)
            ' The file column may be absent from the grid, so its viewer is set only when the
            ' lookup finds it.
            If Me.ContentViewGrid.Grid.Columns("has_pinned_file") IsNot Nothing Then
                Me.ContentViewGrid.Grid.Columns("has_pinned_file").CellViewer = New LinkedImageCellViewer
            End If
        End Sub

    End Class
End Namespace
