' Extends the WinForms DataGrid with columns whose look and editability are decided per cell by
' event handlers, a factory for read-only table styles and columns, and a grid that selects whole
' rows on click. FormattedTextColumn builds one of five EventArgs objects in Paint, Edit,
' SetColumnValueAtRow and Commit and raises it. It then reads back what handlers changed (brushes,
' font, text, read-only flag, value) before running or skipping the base behavior. Both column
' types compare CurrencyManager.Position with the painted row and give the current row a
' light-gray BrushPalette background. Call CreateTableStyle first, because the Add methods append
' to that style's GridColumnStyles.
Option Explicit On
Option Strict On

Imports System.Drawing

Imports System.Windows.Forms

Imports System.ComponentModel

''' <summary>
''' Defaults are no brush, no font, no text and base drawing on, so a SetCellFormat handler that
''' changes nothing leaves the cell drawn by DataGridTextBoxColumn.
''' </summary>
Public Class CellFormattingEventArgs
    Inherits System.EventArgs

    Private _column As Integer
    Private _row As Integer
    Private _textFont As Font
    Private _backBrush As Drawing.Brush
    Private _foreBrush As Drawing.Brush
    ''' <summary>
    ''' When a flag is True, FormattedTextColumn.Paint disposes the matching object in its Finally
    ''' after the cell is drawn. Leave the flags False for shared objects such as BrushPalette
    ''' brushes, or later paints would use disposed brushes.
    ''' </summary>
    Private _textFontDispose As Boolean
    Private _backBrushDispose As Boolean
    Private _foreBrushDispose As Boolean

    ''' <summary>
    ''' When this is False and neither TextFont nor Text is set, Paint draws nothing at all for the
    ''' cell, not even its background.
    ''' </summary>
    Private _useBaseClassDrawing As Boolean
    Private _currentCellValue As Object
    Private _source As CurrencyManager
    ''' <summary>
    ''' When set, this string is drawn in place of the cell value, and Format is not applied.
    ''' </summary>
    Private _text As String

    Public Sub New(ByVal row As Integer, ByVal col As Integer, ByVal cellValue As Object, ByVal src As CurrencyManager)
        _row = row
        _column = col
        _textFont = Nothing
        _backBrush = Nothing
        _foreBrush = Nothing
        _textFontDispose = False
        _backBrushDispose = False
        _foreBrushDispose = False
        _useBaseClassDrawing = True
        _currentCellValue = cellValue
        _source = src
        _text = Nothing
    End Sub

    Public ReadOnly Property Source() As CurrencyManager
        Get
            Return _source
        End Get
    End Property

    ''' <summary>
    ''' This is the column's position from GridColumnStyles.IndexOf, not a DataTable ordinal. Paint
    ''' keeps its own copy, so changing this in a handler has no effect on drawing.
    ''' </summary>
    Public Property Column() As Integer
        Get
            Return _column
        End Get
        Set(ByVal Value As Integer)
            _column = Value
        End Set
    End Property

    Public Property Row() As Integer
        Get
            Return _row
        End Get
        Set(ByVal Value As Integer)
            _row = Value
        End Set
    End Property

    Public Property TextFont() As Font
        Get
            Return _textFont
        End Get
        Set(ByVal Value As Font)
            _textFont = Value
        End Set
    End Property

    Public Property BackBrush() As Drawing.Brush
        Get
            Return _backBrush
        End Get
        Set(ByVal Value As Drawing.Brush)
            _backBrush = Value
        End Set
    End Property

    Public Property ForeBrush() As Drawing.Brush
        Get
            Return _foreBrush
        End Get
        Set(ByVal Value As Drawing.Brush)
            _foreBrush = Value
        End Set
    End Property

    Public Property TextFontDispose() As Boolean
        Get
            Return _textFontDispose
        End Get
        Set(ByVal Value As Boolean)
            _textFontDispose = Value
        End Set
    End Property

    Public Property BackBrushDispose() As Boolean
        Get
            Return _backBrushDispose
        End Get
        Set(ByVal Value As Boolean)
            _backBrushDispose = Value
        End Set
    End Property

    Public Property ForeBrushDispose() As Boolean
        Get
            Return _foreBrushDispose
        End Get
        Set(ByVal Value As Boolean)
            _foreBrushDispose = Value
        End Set
    End Property

    Public Property UseBaseClassDrawing() As Boolean
        Get
            Return _useBaseClassDrawing
        End Get
        Set(ByVal Value As Boolean)
            _useBaseClassDrawing = Value
        End Set
    End Property

    ''' <summary>
    ''' This holds the value read with GetColumnValueAtRow just before the event is raised.
    ''' </summary>
    Public ReadOnly Property CurrentCellValue() As Object
        Get
            Return _currentCellValue
        End Get
    End Property

    Public Property Text() As String
        Get
            Return _text
        End Get
        Set(ByVal Value As String)
            _text = Value
        End Set
    End Property

End Class

''' <summary>
''' ReadOnly starts True, so FormattedTextColumn aborts every edit unless a SetCellEditState handler
''' sets it to False. With no handler attached, its cells never enter edit mode.
''' </summary>
Public Class CellEditingEventArgs
    Inherits System.EventArgs

    Private _column As Integer
    Private _row As Integer
    Private _currentCellValue As Object
    Private _source As CurrencyManager
    Private _readOnly As Boolean

    Public Sub New(ByVal row As Integer, ByVal col As Integer, ByVal cellValue As Object, ByVal src As CurrencyManager)
        _row = row
        _column = col
        _currentCellValue = cellValue
        _source = src
        _readOnly = True
    End Sub

    Public ReadOnly Property Source() As CurrencyManager
        Get
            Return _source
        End Get
    End Property
    Public Property Column() As Integer
        Get
            Return _column
        End Get
        Set(ByVal Value As Integer)
            _column = Value
        End Set
    End Property

    Public Property Row() As Integer
        Get
            Return _row
        End Get
        Set(ByVal Value As Integer)
            _row = Value
        End Set
    End Property

    Public ReadOnly Property CurrentCellValue() As Object
        Get
            Return _currentCellValue
        End Get
    End Property

    Public Property [ReadOnly]() As Boolean
        Get
            Return _readOnly
        End Get
        Set(ByVal Value As Boolean)
            _readOnly = Value
        End Set
    End Property

End Class


''' <summary>
''' Value starts as the edit TextBox's text. Whatever a CellValueCommit handler leaves in it is
''' written back to the TextBox before the base Commit runs.
''' </summary>
Public Class CellCommitEventArgs
    Inherits System.EventArgs

    Private _column As Integer
    Private _row As Integer
    Private _source As CurrencyManager
    Private _value As String

    Public Sub New(ByVal row As Integer, ByVal col As Integer, ByVal src As CurrencyManager, ByVal value As String)
        _row = row
        _column = col
        _source = src
        _value = value
    End Sub

    Public ReadOnly Property Source() As CurrencyManager
        Get
            Return _source
        End Get
    End Property

    Public Property Column() As Integer
        Get
            Return _column
        End Get
        Set(ByVal Value As Integer)
            _column = Value
        End Set
    End Property

    Public Property Row() As Integer
        Get
            Return _row
        End Get
        Set(ByVal Value As Integer)
            _row = Value
        End Set
    End Property

    Public Property Value() As String
        Get
            Return _value
        End Get
        Set(ByVal Value As String)
            _value = Value
        End Set
    End Property


End Class


''' <summary>
''' A CellValueChanging handler may replace Value, and the replacement is what the base class stores
''' in the row.
''' </summary>
Public Class CellValueChangingEventArgs
    Inherits System.EventArgs

    Private _column As Integer
    Private _row As Integer
    Private _source As CurrencyManager
    Private _value As Object


    Public Sub New(ByVal row As Integer, ByVal col As Integer, ByVal src As CurrencyManager, ByVal value As Object)
        _row = row
        _column = col
        _source = src
        _value = value
    End Sub


    Public ReadOnly Property Source() As CurrencyManager
        Get
            Return _source
        End Get
    End Property


    Public Property Column() As Integer
        Get
            Return _column
        End Get
        Set(ByVal Value As Integer)
            _column = Value
        End Set
    End Property


    Public Property Row() As Integer
        Get
            Return _row
        End Get
        Set(ByVal Value As Integer)
            _row = Value
        End Set
    End Property


    Public Property Value() As Object
        Get
            Return _value
        End Get
        Set(ByVal Value As Object)
            _value = Value
        End Set
    End Property


End Class


''' <summary>
''' This is raised after the value is stored and carries no value. Handlers read the new value
''' through Source.
''' </summary>
Public Class CellValueChangedEventArgs
    Inherits System.EventArgs

    Private _column As Integer
    Private _row As Integer
    Private _source As CurrencyManager


    Public Sub New(ByVal row As Integer, ByVal col As Integer, ByVal src As CurrencyManager)
        _row = row
        _column = col
        _source = src
    End Sub


    Public ReadOnly Property Source() As CurrencyManager
        Get
            Return _source
        End Get
    End Property


    Public Property Column() As Integer
        Get
            Return _column
        End Get
        Set(ByVal Value As Integer)
            _column = Value
        End Set
    End Property


    Public Property Row() As Integer
        Get
            Return _row
        End Get
        Set(ByVal Value As Integer)
            _row = Value
        End Set
    End Property

End Class

''' <summary>
''' Edit always calls Abort, so the check box never changes through the grid, whatever ReadOnly
''' says.
''' </summary>
Public Class HighlightBoolColumn
    Inherits DataGridBoolColumn

    Protected Overrides Sub Edit(ByVal source As System.Windows.Forms.CurrencyManager, ByVal rowNum As Integer, ByVal bounds As System.Drawing.Rectangle, ByVal [readOnly] As Boolean, ByVal instantText As String, ByVal cellIsVisible As Boolean)
        Abort(rowNum)
    End Sub


    Protected Overrides Sub Paint(ByVal g As System.Drawing.Graphics, ByVal bounds As System.Drawing.Rectangle, ByVal source As System.Windows.Forms.CurrencyManager, ByVal rowNum As Integer, ByVal backBrush As System.Drawing.Brush, ByVal foreBrush As System.Drawing.Brush, ByVal alignToRight As Boolean)
        Try
            ' The Finally makes the base Paint run with whichever brushes are in place, even if
            ' reading Position throws.
            If source.Position = rowNum Then
                backBrush = BrushPalette.LightGrayBrush
                foreBrush = BrushPalette.DarkRedBrush
            End If

        Finally
            MyBase.Paint(g, bounds, source, rowNum, backBrush, foreBrush, alignToRight)
        End Try
    End Sub

End Class

Public Class FormattedTextColumn
    Inherits DataGridTextBoxColumn

    'Reinteprate the SetCellFormat event
    Public Event SetCellFormat As CellFormattingEventHandler

    'Reinteprate the SetCellEditState event
    Public Event SetCellEditState As CellEditingEventHandler

    'Reinteprate the CellValueCommit event
    Public Event CellValueCommit As CellCommitEventHandler

    'Attaching new event to get cell value
    Public Event CellValueChanging As CellValueChangingEventHandler

    Public Event CellValueChanged As CellValueChangedEventHandler

    Protected Overrides Sub Edit(ByVal source As System.Windows.Forms.CurrencyManager, ByVal rowNum As Integer, ByVal bounds As System.Drawing.Rectangle, ByVal [readOnly] As Boolean, ByVal instantText As String, ByVal cellIsVisible As Boolean)
        Dim col As Integer
        Dim editArgs As CellEditingEventArgs = Nothing

        ' The same IndexOf lookup is repeated in Paint, SetColumnValueAtRow and Commit. It needs
        ' the column to already belong to a DataGridTableStyle.
        col = DataGridTableStyle.GridColumnStyles.IndexOf(Me)
        editArgs = New CellEditingEventArgs(rowNum, col, GetColumnValueAtRow(source, rowNum), source)

        RaiseEvent SetCellEditState(Me, editArgs)
        If editArgs.ReadOnly Then
            Abort(rowNum)
        Else
            ' The base Edit runs only when a handler cleared ReadOnly, and it receives the grid's
            ' original readOnly argument unchanged.
            MyBase.Edit(source, rowNum, bounds, [readOnly], instantText, cellIsVisible)
        End If
    End Sub

    Protected Overrides Sub Paint(ByVal g As System.Drawing.Graphics, ByVal bounds As System.Drawing.Rectangle, ByVal source As System.Windows.Forms.CurrencyManager, ByVal rowNum As Integer, ByVal backBrush As System.Drawing.Brush, ByVal foreBrush As System.Drawing.Brush, ByVal alignToRight As Boolean)
        Dim col As Integer
        Dim formatArgs As CellFormattingEventArgs = Nothing

        col = DataGridTableStyle.GridColumnStyles.IndexOf(Me)
        formatArgs = New CellFormattingEventArgs(rowNum, col, GetColumnValueAtRow(source, rowNum), source)

        ' The event is raised on every paint of every cell, before any drawing, so handler choices
        ' apply to this paint only.
        RaiseEvent SetCellFormat(Me, formatArgs)

        Try
            Dim draw As Boolean
            Dim charWidth As Integer
            Dim cellFont As Font
            Dim visibleChars As Integer
            Dim cellText As String
            Dim alignFormat As StringFormat
            Dim ex As Exception

            draw = True

            ' On the current row the background is always light gray and any handler BackBrush is
            ' ignored. The foreground is the handler's ForeBrush, or DarkRedBrush if none is set.
            ' Other rows keep the grid's brushes unless a handler supplies one.
            If source.Position = rowNum Then
                backBrush = BrushPalette.LightGrayBrush

                If Not formatArgs.ForeBrush Is Nothing Then
                    foreBrush = formatArgs.ForeBrush
                Else
                    foreBrush = BrushPalette.DarkRedBrush
                End If
            Else
                If Not formatArgs.BackBrush Is Nothing Then
                    backBrush = formatArgs.BackBrush
                End If

                If Not formatArgs.ForeBrush Is Nothing Then
                    foreBrush = formatArgs.ForeBrush
                End If
            End If

            ' Setting a font or text switches to custom drawing. This path fills the background,
            ' draws text cut to what fits, and then turns off the base Paint.
            If Not formatArgs.TextFont Is Nothing OrElse Not formatArgs.Text Is Nothing Then
                g.FillRectangle(backBrush, bounds)

                Try
                    If formatArgs.TextFont Is Nothing Then
                        cellFont = DataGridTableStyle.DataGrid.Font
                    Else
                        cellFont = formatArgs.TextFont
                    End If

                    ' The width of one "c" in the cell font, rounded up, serves as the
                    ' per-character width for cutting the text.
                    charWidth = CInt(Fix(System.Math.Ceiling(g.MeasureString("c", cellFont, 20, StringFormat.GenericTypographic).Width)))
                    If formatArgs.Text Is Nothing Then
                        ' This uses String.Format without the column's FormatInfo, so the current
                        ' culture applies. For example, Format "N2" turns 1234.5 into "{0:N2}"
                        ' output with two decimals.
                        If Not Format = "" Then
                            'make text for draw
                            cellText = String.Format("{0:" & Format & "}", GetColumnValueAtRow(source, rowNum))
                        Else
                            ' A DBNull value gives an empty string here, and NullText is not used
                            ' on this path.
                            cellText = (GetColumnValueAtRow(source, rowNum)).ToString()
                        End If
                    Else
                        cellText = formatArgs.Text
                    End If

                    ' The Integer and Double Min yields a Double that CInt rounds to the nearest
                    ' whole number. With charWidth 7 and a width of 100, 100/7≈14.29 gives 14
                    ' characters; with a width of 104, 104/7≈14.86 gives 15. A shorter text keeps
                    ' its own length.
                    visibleChars = CInt(System.Math.Min(cellText.Length, bounds.Width / charWidth))

                    'need to left align text
                    Try
                        ' Left-aligned text is drawn at a point 2 px below the top. Other
                        ' alignments are drawn inside bounds with NoWrap.
                        If DataGridTableStyle.GridColumnStyles(col).Alignment = HorizontalAlignment.Left Then
                            g.DrawString(cellText.Substring(0, visibleChars), cellFont, foreBrush, bounds.X, bounds.Y + 2)
                        Else
                            alignFormat = New StringFormat(StringFormatFlags.NoWrap)
                            Try
                                Select Case DataGridTableStyle.GridColumnStyles(col).Alignment
                                    Case HorizontalAlignment.Center
                                        alignFormat.Alignment = StringAlignment.Center
                                    Case HorizontalAlignment.Right
                                        alignFormat.Alignment = StringAlignment.Far
                                End Select
                                g.DrawString(cellText.Substring(0, visibleChars), cellFont, foreBrush, bounds, alignFormat)
                            Finally
                                alignFormat.Dispose()
                            End Try
                        End If
                    Catch ex
                        ' Drawing errors are only written to the console. Errors while preparing
                        ' the font or text fall to the bare Catch below, which leaves just the
                        ' filled background.
                        Console.WriteLine(ex.Message.ToString())
                    End Try
                Catch
                    'there's an error, don't draw the text
                End Try


                ' The base Paint is skipped even if drawing the text failed, so the cell keeps
                ' only what was drawn above.
                draw = False
            End If

            If Not formatArgs.UseBaseClassDrawing Then
                draw = False
            End If

            If draw Then
                MyBase.Paint(g, bounds, source, rowNum, backBrush, foreBrush, alignToRight)
            End If
        Finally
            ' Disposal runs after all drawing, even when drawing throws, and touches only the
            ' objects whose Dispose flags a handler set.
            If Not formatArgs Is Nothing Then
                If formatArgs.BackBrushDispose Then
                    formatArgs.BackBrush.Dispose()
                End If

                If formatArgs.ForeBrushDispose Then
                    formatArgs.ForeBrush.Dispose()
                End If

                If formatArgs.TextFontDispose Then
                    formatArgs.TextFont.Dispose()
                End If
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Handlers see three steps in fixed order: CellValueChanging with the proposed value, then the
    ''' base store of the possibly replaced value, then CellValueChanged.
    ''' </summary>
    Protected Overrides Sub SetColumnValueAtRow(ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal value As Object)
        Dim col As Integer
        Dim changingArgs As CellValueChangingEventArgs = Nothing


        'Get column number
        col = DataGridTableStyle.GridColumnStyles.IndexOf(Me)

        'Raise the value changed event.
        changingArgs = New CellValueChangingEventArgs(rowNum, col, source, value)

        RaiseEvent CellValueChanging(Me, changingArgs)

        'Set value
        MyBase.SetColumnValueAtRow(source, rowNum, changingArgs.Value)

        Dim changedArgs As CellValueChangedEventArgs = Nothing
        changedArgs = New CellValueChangedEventArgs(rowNum, col, source)

        ' This is raised only if the base store did not throw.
        RaiseEvent CellValueChanged(Me, changedArgs)
    End Sub

    ''' <summary>
    ''' When the edit TextBox exists, a CellValueCommit handler can rewrite its text before the base
    ''' Commit reads it.
    ''' </summary>
    Protected Overrides Function Commit(ByVal dataSource As CurrencyManager, ByVal rowNum As Integer) As Boolean
        Dim commitArgs As CellCommitEventArgs = Nothing

        'notice that our editControl is from the base class ..
        If Not TextBox Is Nothing Then
            Dim col As Integer
            col = DataGridTableStyle.GridColumnStyles.IndexOf(Me)
            commitArgs = New CellCommitEventArgs(rowNum, col, dataSource, TextBox.Text)

            RaiseEvent CellValueCommit(Me, commitArgs)
            TextBox.Text = commitArgs.Value
        End If

        'call the base class method ..
        Return MyBase.Commit(dataSource, rowNum)
    End Function
End Class

''' <summary>
''' Every table style and column created here starts ReadOnly. The private constructor allows only
''' Shared use.
''' </summary>
Friend NotInheritable Class GridColumnFactory

    ''' <summary>
    ''' The style is linked to the grid both ways, through its DataGrid property and the grid's
    ''' TableStyles. The grid applies it to the table whose name equals mappingName.
    ''' </summary>
    Public Shared Function CreateTableStyle(ByVal ctlGrid As DataGrid, ByVal mappingName As String) As DataGridTableStyle
        ' Create a new table
        Dim tableStyle As DataGridTableStyle
        tableStyle = New DataGridTableStyle()

        tableStyle.MappingName = mappingName
        tableStyle.DataGrid = ctlGrid
        tableStyle.ReadOnly = True

        'Add the style to the DataGrid object
        ctlGrid.TableStyles.Add(tableStyle)

        Return tableStyle
    End Function

    ''' <summary>
    ''' Cell values equal to trueValue show as checked and values equal to falseValue as unchecked.
    ''' For example, pass 1 and 0 for an integer column. A null shows as empty.
    ''' </summary>
    Public Shared Function AddBoolColumn(ByVal style As DataGridTableStyle, ByVal name As String, ByVal mappingName As String, ByVal width As Integer, Optional ByVal trueValue As Object = True, Optional ByVal falseValue As Object = False) As HighlightBoolColumn
        Dim col As New HighlightBoolColumn

        With col
            col.TrueValue = trueValue
            col.FalseValue = falseValue

            col.HeaderText = name
            col.MappingName = mappingName
            col.NullText = ""
            col.Width = width

            col.ReadOnly = True
        End With

        style.GridColumnStyles.Add(col)
        Return col
    End Function

    ''' <summary>
    ''' An empty Format makes Paint fall back to ToString, and Left alignment selects its
    ''' point-based DrawString path.
    ''' </summary>
    Public Shared Function AddTextColumn(ByVal style As DataGridTableStyle, ByVal name As String, ByVal mappingName As String, ByVal width As Integer) As FormattedTextColumn
        ' Create a column with typed properties
        Dim col As New FormattedTextColumn()

        With col
            .Format = ""
            .FormatInfo = Nothing
            .Alignment = HorizontalAlignment.Left

            .HeaderText = name
            .MappingName = mappingName
            .NullText = ""
            .Width = width

            .ReadOnly = True
        End With

        ' Add the style to the DataGridTableStyle
        style.GridColumnStyles.Add(col)
        Return col
    End Function

    Private Sub New()
    End Sub

End Class


Public Class SelectableGrid
    Inherits DataGrid

    ''' <summary>
    ''' When False, every click goes straight to the standard DataGrid handling.
    ''' </summary>
    Public SelectRowsOnClick As Boolean

    Public Sub New()
        SelectRowsOnClick = True
    End Sub

    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim hitInfo As DataGrid.HitTestInfo

        hitInfo = Me.HitTest(New Point(e.X, e.Y))
        ' Moves over a row-resize border never reach the base class. Together with OnMouseDown,
        ' this keeps rows from being resized with the mouse.
        If hitInfo.Type = DataGrid.HitTestType.RowResize Then Return

        MyBase.OnMouseMove(e)
    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)
        Dim hitInfo As DataGrid.HitTestInfo

        hitInfo = Me.HitTest(New Point(e.X, e.Y))
        If hitInfo.Type = DataGrid.HitTestType.RowResize Then Return

        ' Only a single left click on a data cell (row and column both zero or more) is turned
        ' into a row selection. Double clicks, other buttons, headers and empty areas use the base
        ' behavior.
        If e.Button = Windows.Forms.MouseButtons.Left AndAlso e.Clicks = 1 AndAlso hitInfo.Column >= 0 AndAlso hitInfo.Row >= 0 AndAlso Me.SelectRowsOnClick Then
            SelectRow(hitInfo.Row)
        Else
            MyBase.OnMouseDown(e)
        End If
    End Sub

    ''' <summary>
    ''' The click is redirected to a point 2 px left of and 2 px below the top-left corner of the
    ''' row's first cell. The point is packed with NativeMethods.MakeLong.
    ''' </summary>
    Private Sub SelectRow(ByVal row As Integer)
        If (row >= 0) Then
            Dim lParam As Int32
            Dim cellBounds As Rectangle = MyBase.GetCellBounds(row, 0)
            lParam = NativeMethods.MakeLong(cellBounds.Left - 2, cellBounds.Top + 2)

            ' Flags start at 1 and add 8 when Control is held and 4 when Shift is held, so
            ' Ctrl+Shift gives 13. This keeps the held modifier keys in the synthesized messages.
            Dim flags As Integer = 1
            If (Control.ModifierKeys And Keys.Control) <> 0 Then
                flags = flags + 8
            End If
            If (Control.ModifierKeys And Keys.Shift) <> 0 Then
                flags = flags + 4
            End If

            ' Messages 513 and then 514 go through the base WndProc with the same flags and point,
            ' as one synthesized press-and-release.
            MyBase.WndProc(Message.Create(MyBase.Handle, 513, New IntPtr(flags), New IntPtr(lParam)))
            MyBase.WndProc(Message.Create(MyBase.Handle, 514, New IntPtr(flags), New IntPtr(lParam)))
            Return
        End If
    End Sub

End Class
