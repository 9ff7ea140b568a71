' Shows the procedure's incoming mail as a grid. It defines the default columns and groups, takes
' its controller from MailInControllerHolder's shared instance and keeps its view state as a
' MailInPage. Before data loads, receipt dates get a comparer that orders them as dates. After the
' interface loads, the number column is drawn by MailNumberCellViewer and the file column by a
' linked image viewer. While rows are added, letters that have a reply are drawn in gray.
Imports System.ComponentModel
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.Common.UI.Grids
Imports GALRIRIX.GARTARO.SharpUtils
Imports GALRIRIX.GARTARO.UIBase
Imports GALRIRIX.GARTARO.Common.CS.UI.Content
Imports GALRIRIX.GARTARO.Common.CS.UI.Controls
Imports GALRIRIX.GARTARO.Common.CS
Namespace CreditorClaims
Public Class MailInGridView
    Inherits GridSectionControl

    Private Shared defaultGroupList As GroupingInfo() = New GroupingInfo() {
       New GroupingInfo("По адресату", "sender"),
       New GroupingInfo("По типу документа", "document_name")
    }
    ''' <summary>
    ''' Sorted descending by receipt date (index 0) and then by number (index 1), so the newest
    ''' letters come first.
    ''' </summary>
    Private Shared defaultColumnList As ColumnInfo() = New ColumnInfo() {
        New ColumnInfo("receipt_date", "Получено", 150, True, True, GridColumnTypes.DateTime, Xceed.Grid.SortDirection.Descending, 0),
        New ColumnInfo("send_date", "Отправлено", 100, True, False, GridColumnTypes.DateTime),
        New ColumnInfo("_mail_no", "№", 50, True, True, GridColumnTypes.String, Xceed.Grid.SortDirection.Descending, 1),
        New ColumnInfo("sender", "От кого", 300, True, True),
        New ColumnInfo("document_name", "Документ", 200, True, True),
        New ColumnInfo("_reply", "Ответ", 200, True, True),
        New ColumnInfo("notes", "Заметки", 100, True, False),
        New ColumnInfo("has_pinned_file", "Файл", 50, True, True, GridColumnTypes.Image),
        New ColumnInfo("include_report", "В мерах", 50, True, True, GridColumnTypes.Image),
        New ColumnInfo("include_report_other_data", "В иных сведениях", 50, True, True, GridColumnTypes.Image)
    }

    Public Overrides Property Controller As GALRIRIX.Common.UI.Base.IController
        Get
            ' The getter ignores the stored value and returns whatever controller
            ' MailInControllerHolder registered last; the setter still passes the value to the
            ' base.
            Return MailInControllerHolder.MailInControllerInstance
        End Get
        Set(value As GALRIRIX.Common.UI.Base.IController)
            MyBase.Controller = value
        End Set
    End Property

    Protected Overrides ReadOnly Property CurrentState As GridViewState
        Get
            Return New Global.App.Mail.MailInPage(Me)
        End Get
    End Property

    Public Overrides ReadOnly Property ContentViewState As GridViewState
        Get
            Return DirectCast(State, Global.App.Mail.MailInPage)
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultGroups As System.Collections.IList
        Get
            Return defaultGroupList
        End Get
    End Property

    Public Overrides ReadOnly Property DefaultColumns As System.Collections.IList
        Get
            Return defaultColumnList
        End Get
    End Property

    Public Overrides ReadOnly Property GridName As String
        Get
            Return "MailIn grid"
        End Get
    End Property

    Protected Overrides Sub OnBeforeDataLoad()
        ' Receipt dates are compared after parsing, not as text.
        MyBase.ContentViewGrid.Grid.Columns("receipt_date").DataComparer = New DateStringComparer()
    End Sub

    Protected Overrides Sub InitView()
        MyBase.InitView()
        ' The handler is attached once in InitView, so every row the grid adds passes through
        ' OnAddingDataRow.
        AddHandler MyBase.ContentViewGrid.Grid.AddingDataRow, AddressOf Me.OnAddingDataRow
    End Sub

    Public Overrides Sub LoadInterface(inOtherState As Boolean)
        MyBase.LoadInterface(inOtherState)
        ' The _mail_no cells show the row's mail_number instead of their own value.
        MyBase.ContentViewGrid.Grid.Columns("_mail_no").CellViewer = New MailNumberCellViewer()
        If MyBase.ContentViewGrid.Grid.Columns("has_pinned_file") IsNot Nothing Then
            MyBase.ContentViewGrid.Grid.Columns("has_pinned_file").CellViewer = New LinkedImageCellViewer()
        End If
    End Sub

    Private Sub OnAddingDataRow(sender As Object, e As Xceed.Grid.AddingDataRowEventArgs)
        Dim mailIn As GALRIRIX.GARTARO.Data.MailDS.MailInRow = DirectCast(CType(e.DataRow.SourceObject, DataRowView).Row, GALRIRIX.GARTARO.Data.MailDS.MailInRow)
        ' Each row is set to black first, so only letters whose reply field is filled turn gray.
        e.DataRow.ForeColor = System.Drawing.Color.Black
        If Not mailIn.Is_replyNull() Then
            e.DataRow.ForeColor = System.Drawing.Color.Gray
        End If
    End Sub

End Class

''' <summary>
''' Draws a cell with the mail_number of the MailInRow behind its grid row; the DirectCast requires
''' the grid row to be bound to a DataRowView over a MailInRow.
''' </summary>
Public Class MailNumberCellViewer
    Inherits ViewRowBase

    Public Overrides Function PaintCellValue(ev As Xceed.Grid.GridPaintEventArgs, c As Xceed.Grid.Cell) As Boolean
        Dim row As Xceed.Grid.DataRow = CType(c.ParentRow, Xceed.Grid.DataRow)
        Dim mailIn As GALRIRIX.GARTARO.Data.MailDS.MailInRow = DirectCast(CType(row.SourceObject, DataRowView).Row, GALRIRIX.GARTARO.Data.MailDS.MailInRow)
        MyBase.Paint(ev, c, mailIn.mail_number)
        Return True
    End Function

End Class

Public Class DateStringComparer
    Implements IComparer

    ''' <summary>
    ''' Both values are parsed with Date.TryParse in the current culture; a value that does not
    ''' parse stays Date.MinValue and so sorts before every real date.
    ''' </summary>
    Public Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
        Dim dx As Date = Date.MinValue
        Date.TryParse(x.ToString(), dx)
        Dim dy As Date = Date.MinValue
        Date.TryParse(y.ToString(), dy)
        Return dx.CompareTo(dy)
    End Function

End Class

End Namespace
