' Grid section for outgoing letters: the shared column and grouping tables define its layout, with
' send_date and then _mail_no as the descending sort columns, and the controller and state objects
' are the MailOut ones. LoadInterface puts a MailOutCellViewer on _mail_no, so the sortable key
' column shows each letter's mail_number text, and it puts a linked-image viewer on
' has_pinned_file. Each grid row is colored as it is added, based on its source MailOutRow. Before
' data loads, send_date gets a date-string comparer and declared_amount is right-aligned.
Imports System.ComponentModel
Imports GALRIRIX.GARTARO.Common
Imports GALRIRIX.Common.UI.Grids
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.Data.BO
Imports GALRIRIX.GARTARO.UIBase

Namespace MailViews
    Public Class MailOutView : Inherits CreditorClaims.GridSectionControl

#Region "Declarations"

        ''' <summary>
        ''' Shared by every instance and returned as is by DefaultGroups, so changing an entry
        ''' changes it for every MailOut view.
        ''' </summary>
        Private Shared m_groupingInfo As GroupingInfo() = _
        {
            New GroupingInfo("По адресату", "sender"),
            New GroupingInfo("По типу документа", "document_name")
        }

        ''' <summary>
        ''' Only send_date and _mail_no carry a sort direction, both descending; _mail_no is typed
        ''' as a char column and is displayed through MailOutCellViewer.
        ''' </summary>
        Private Shared m_columnsInfo As ColumnInfo() = _
        {
            New ColumnInfo("send_date", "Отправлено", 100, True, True, GridColumnTypes.DateColumn, Xceed.Grid.SortDirection.Descending, 0),
            New ColumnInfo("receipt_date", "Получено", 100, True, False, GridColumnTypes.DateColumn),
            New ColumnInfo("_mail_no", "№", 50, True, True, GridColumnTypes.CharColumn, Xceed.Grid.SortDirection.Descending, 1),
            New ColumnInfo("sender", "Кому", 300, True, True),
            New ColumnInfo("document_name", "Документ", 200, True, True),
            New ColumnInfo("sender_address", "Адрес доставки", 100, True, False),
            New ColumnInfo("is_return", "Возврат", 75, True, False, GridColumnTypes.BoolColumn),
            New ColumnInfo("post_track_number", "ШПИ", 100, True, True),
            New ColumnInfo("declared_amount", "Объявленная ценность, руб", 100, True, True, GridColumnTypes.CurrencyColumn),
            New ColumnInfo("_reply", "Ответ", 100, True, True),
            New ColumnInfo("notes", "Заметки", 100, True, False),
            New ColumnInfo("_include_in_registry", "В реестре", 75, True, True, GridColumnTypes.BoolColumn),
            New ColumnInfo("has_pinned_file", "Файл", 50, True, True, GridColumnTypes.BoolColumn),
            New ColumnInfo("include_report", "В мерах", 50, True, True, GridColumnTypes.BoolColumn),
            New ColumnInfo("include_report_other_data", "В иных сведениях", 50, True, True, GridColumnTypes.BoolColumn)
        }

#End Region

#Region "Properties"

        Public Overrides Property Controller() As IController
            Get
                ' The getter always returns the shared MailOutController instance, whatever value
                ' was assigned through the setter.
                Return Cases.MailOutController.MailOutControllerInstance
            End Get
            Set(ByVal value As IController)
                MyBase.Controller = value
            End Set
        End Property

        Protected Overrides ReadOnly Property CurrentState() As CreditorClaims.GridViewState
            Get
                ' A new MailOutPage wrapping this view is built on each read.
                Return New App.ClipboardParsing.MailOutPage(Me)
            End Get
        End Property

        Public Overrides ReadOnly Property ContentViewState() As CreditorClaims.GridViewState
            Get
                ' Assumes the base State is a MailOutPage; any other type makes CType throw.
                Return CType(State, App.ClipboardParsing.MailOutPage)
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
                Return "MailOut grid"
            End Get
        End Property

#End Region

#Region "Implementation"

        Protected Overrides Sub InitView()
            MyBase.InitView()
            ' Attached after the base initialization, so that row coloring applies to every row
            ' the grid adds from then on.
            AddHandler Me.ContentViewGrid.Grid.AddingDataRow, AddressOf OnAddingDataRow
        End Sub

        ''' <summary>
        ''' задает вид таблиц
        ''' </summary>
        Public Overrides Sub LoadInterface(ByVal m As Boolean)
            MyBase.LoadInterface(m)
            ' _mail_no is not checked for Nothing here, so that column must be present;
            ' has_pinned_file is optional.
            Me.ContentViewGrid.Grid.Columns("_mail_no").CellViewer = New MailOutCellViewer
            If Me.ContentViewGrid.Grid.Columns("has_pinned_file") IsNot Nothing Then
                Me.ContentViewGrid.Grid.Columns("has_pinned_file").CellViewer = New CreditorClaims.LinkedImageCellViewer
            End If
        End Sub

        ''' <summary>
        ''' устанавливает цвет текста для специальных строк
        ''' </summary>
        ''' <param name="sender">Источник события</param>
        ''' <param name="e">Аргументы добавления строки грида</param>
        Private Sub OnAddingDataRow(ByVal sender As Object, ByVal e As Xceed.Grid.AddingDataRowEventArgs)
            ' Takes the letter from the row's own source object, whatever the sorting or grouping.
            Dim m_Letter As MailOutDS.MailOutRow = CType(CType(e.DataRow.SourceObject, DataRowView).Row, MailOutDS.MailOutRow)
            ' The typed accessor needs a non-null is_return on the source row.
            If m_Letter.is_return Then
                e.DataRow.ForeColor = System.Drawing.Color.Red
            Else
                e.DataRow.ForeColor = System.Drawing.Color.Black
            End If
            ' Checked last, so a letter with a reply shows mid gray even when it was returned;
            ' is_return True together with a reply ends up gray, not red.
            If Not m_Letter.Is_replyNull Then e.DataRow.ForeColor = CreditorClaims.ColorPalette.MidGray
        End Sub

        ''' <summary>
        ''' добавляет сравнение для различных форматов дат
        ''' </summary>
        Protected Overrides Sub OnBeforeDataLoad()
            ' Each step is skipped when the grid lacks that column.
            If Me.ContentViewGrid.Grid.Columns("send_date") IsNot Nothing Then
                Me.ContentViewGrid.Grid.Columns("send_date").DataComparer = New CreditorClaims.DateStringComparer
            End If
            If Me.ContentViewGrid.Grid.Columns("declared_amount") IsNot Nothing Then
                Me.ContentViewGrid.Grid.Columns("declared_amount").HorizontalAlignment = Xceed.Grid.HorizontalAlignment.Right
            End If
        End Sub

#End Region

    End Class
End Namespace
