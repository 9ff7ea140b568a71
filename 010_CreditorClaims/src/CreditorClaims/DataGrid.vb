' Supplies the building blocks for the WinForms DataGrid screens: shared colours, brushes and
' product info, two custom column styles, a factory that assembles them, and a grid subclass that
' reroutes single clicks. GridColumnFactory creates a read-only DataGridTableStyle on a grid and
' adds BoolGridColumn or FormattedTextColumn instances to it. FormattedTextColumn raises an event
' before editing, painting, committing and storing a value, passing one of the Cell*EventArgs
' objects that handlers change in place to veto edits, restyle cells or rewrite values. Painting
' reads the shared BrushPalette brushes and treats the CurrencyManager's current position as the
' highlighted row.
Imports log4net

Namespace CreditorClaims

''' <summary>
''' Event data with public mutable fields; the constructor sets neutral starting values, e.g.
''' ExitCode stays -1 until a receiver assigns it.
''' </summary>
Public Class ProcessStartArgs
    Inherits EventArgs

    Public Message As String
    Public StartMode As ProcessStatus
    Public Attempts As Integer
    Public RetryCount As Integer
    Public ExitCode As Integer
    Public Elevated As Boolean

    Public Sub New()
        Message = String.Empty
        StartMode = ProcessStatus.StartProcess
        Attempts = 0
        RetryCount = 0
        ExitCode = -1
        Elevated = False
    End Sub

End Class

''' <summary>
''' Product-wide helpers; the Logger is obtained once from the log4net LogManager under this
''' module's type.
''' </summary>
Friend Module ProductInfo

    ''' <summary>
    ''' Объект для реализации журналирования в файл
    ''' </summary>
    Public Logger As ILog = log4net.LogManager.GetLogger(GetType(ProductInfo))

    ''' <summary>
    ''' Версия приложения.
    ''' </summary>
    Public ReadOnly Property ProductVersion() As String
        Get
            ' Joins the configured product version and the ProductRelease suffix with a single
            ' space.
            Return String.Format("{0} {1}", GALRIRIX.GARTARO.Common.Settings.Instance.PRODUCT_VERSION, ProductRelease)
        End Get
    End Property


    ''' <summary>
    ''' Версия приложения (полная).
    ''' </summary>
    Public ReadOnly Property ProductVersionFull() As String
        Get
            Return String.Format("{0} {1}", GALRIRIX.GARTARO.Common.Settings.Instance.PRODUCT_VERSION_FULL, ProductRelease)
        End Get
    End Property


    Public ReadOnly Property ProductRelease() As String
        Get
            Return "Про"
        End Get
    End Property

    ''' <summary>
    ''' Only delegates display to the shared alert helper; nothing is logged here.
    ''' </summary>
    Public Sub ShowError(ByVal ex As Exception)
        GALRIRIX.GARTARO.Common.Alert.ShowErrorBox(ex)
    End Sub

    Public ReadOnly Property IsTerminal As Boolean
        Get
            ' The OS check runs once; the result is cached in _IsTerminal for the rest of the
            ' process.
            If _IsTerminal Is Nothing Then
                Dim ver As Integer = GALRIRIX.GARTARO.Common.WinVersion.GetWindowsVersion()
                ' Any version code other than the four listed gives True, e.g. a code of 8; And
                ' does not short-circuit, but every operand is a plain comparison.
                _IsTerminal = (ver <> 7) And (ver <> 9) And (ver <> 10) And (ver <> 11)
                ' A server OS forces True whatever the version code was.
                If GALRIRIX.GARTARO.Common.WinVersion.IsServer() Then _IsTerminal = True
            End If
            Return _IsTerminal.Value
        End Get
    End Property
    ''' <summary>
    ''' Nothing means the value has not been computed yet.
    ''' </summary>
    Private _IsTerminal As Nullable(Of Boolean) = Nothing

End Module


''' <summary>
''' Shared fields that are not ReadOnly, so assigning one changes the colour for every later reader.
''' </summary>
Friend NotInheritable Class ColorPalette

    Public Shared Black As Color = Color.Black
    Public Shared ErrorRed As Color = Color.FromArgb(212, 59, 64)
    Public Shared AccentBlue As Color = Color.FromArgb(25, 134, 190)
    Public Shared DarkGray As Color = Color.DarkGray
    Public Shared White As Color = Color.White
    Public Shared LightGray As Color = Color.LightGray
    Public Shared MidGray As Color = Color.FromArgb(&H99, &H99, &H99)

    Public Sub New()
    End Sub

End Class

''' <summary>
''' Brushes are created once and reused by every paint call; they are never disposed here, so a
''' SetCellFormat handler must not return one of them with a Dispose flag set.
''' </summary>
Friend NotInheritable Class BrushPalette

    Friend Shared WhiteBrush As New SolidBrush(Color.White)
    Friend Shared DarkRedBrush As New SolidBrush(Color.DarkRed)

    Friend Shared LightGrayBrush As New SolidBrush(Color.LightGray)
    Friend Shared RedBrush As New SolidBrush(Color.Red)
    Friend Shared AccentBrush As New SolidBrush(ColorPalette.AccentBlue)

    Friend Shared GrayBrush As New SolidBrush(Color.Gray)
    Friend Shared DarkGreenBrush As New SolidBrush(Color.DarkGreen)
    ''' <summary>
    ''' The validation colour is read once, when the class is first used; later changes to it are
    ''' not picked up.
    ''' </summary>
    Friend Shared BadValueBrush As New SolidBrush(GALRIRIX.GARTARO.Common.Validation.ValidationContext.GetBadValueColor())

    Private Sub New()
    End Sub

End Class


''' <summary>
''' Filled by SetCellFormat handlers during Paint: supplying TextFont or Text makes the column draw
''' the text itself, UseBaseClassDrawing = False suppresses base drawing, and each Dispose flag asks
''' Paint to dispose the matching object after the cell is drawn.
''' </summary>
Public Class CellFormatEventArgs
    Inherits EventArgs

    Public Sub New(ByVal rowIndex As Integer, ByVal columnIndex As Integer, ByVal cellValue As Object, ByVal manager As CurrencyManager)
        Row = rowIndex
        Column = columnIndex
        TextFont = Nothing
        BackBrush = Nothing
        ForeBrush = Nothing
        TextFontDispose = False
        BackBrushDispose = False
        ForeBrushDispose = False
        Me.UseBaseClassDrawing = True
        CurrentCellValue = cellValue
        Source = manager
        Text = Nothing
    End Sub

    Public ReadOnly Property Source() As CurrencyManager

    Public Property Column() As Integer

    Public Property Row() As Integer

    Public Property TextFont() As Font

    Public Property BackBrush() As Brush

    Public Property ForeBrush() As Brush

    Public Property TextFontDispose() As Boolean

    Public Property BackBrushDispose() As Boolean

    Public Property ForeBrushDispose() As Boolean
    Public Property UseBaseClassDrawing() As Boolean

    Public ReadOnly Property CurrentCellValue As Object

    Public Property Text As String

End Class

''' <summary>
''' ReadOnly starts True, so a cell enters edit mode only when a handler sets it to False; with no
''' handler attached every cell stays read-only.
''' </summary>
Public Class CellEditStateEventArgs
    Inherits EventArgs

    Public Sub New(ByVal rowIndex As Integer, ByVal columnIndex As Integer, ByVal cellValue As Object, ByVal manager As CurrencyManager)
        Row = rowIndex
        Column = columnIndex
        CurrentCellValue = cellValue
        Source = manager
        [ReadOnly] = True
    End Sub

    Public ReadOnly Property Source() As CurrencyManager

    Public Property Column() As Integer

    Public Property Row() As Integer

    Public ReadOnly Property CurrentCellValue As Object

    Public Property [ReadOnly]() As Boolean
End Class

''' <summary>
''' Whatever Value holds after the handlers run is written back into the edit box before the base
''' commit.
''' </summary>
Public Class CellValueCommitEventArgs
    Inherits EventArgs

    Public Sub New(ByVal rowIndex As Integer, ByVal columnIndex As Integer, ByVal manager As CurrencyManager, ByVal newValue As String)
        Row = rowIndex
        Column = columnIndex
        Source = manager
        Value = newValue
    End Sub

    Public ReadOnly Property Source() As CurrencyManager

    Public Property Column() As Integer

    Public Property Row() As Integer

    Public Property Value() As String
End Class

''' <summary>
''' Value starts as the incoming value and is what actually gets stored, so a handler can substitute
''' it.
''' </summary>
Public Class CellValueChangingEventArgs
    Inherits EventArgs

    Public Sub New(ByVal rowIndex As Integer, ByVal columnIndex As Integer, ByVal manager As CurrencyManager, ByVal newValue As Object)
        Row = rowIndex
        Column = columnIndex
        Source = manager
        Value = newValue
    End Sub

    Public ReadOnly Property Source() As CurrencyManager

    Public Property Column() As Integer

    Public Property Row() As Integer

    Public Property Value() As Object
End Class

Public Class CellValueChangedEventArgs
    Inherits EventArgs

    Public Sub New(ByVal rowIndex As Integer, ByVal columnIndex As Integer, ByVal manager As CurrencyManager)
        Row = rowIndex
        Column = columnIndex
        Source = manager
    End Sub

    Public ReadOnly Property Source() As CurrencyManager

    Public Property Column() As Integer

    Public Property Row() As Integer
End Class

Public Class BoolGridColumn
    Inherits DataGridBoolColumn

    Protected Overrides Sub Edit(ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal bounds As Rectangle, ByVal isReadOnly As Boolean, ByVal instantText As String, ByVal cellIsVisible As Boolean)
        ' Every edit request is cancelled, so a cell of this column never enters edit mode.
        Abort(rowNum)
    End Sub

    Protected Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal backBrush As Brush, ByVal foreBrush As Brush, ByVal alignToRight As Boolean)
        Try
            ' The current row gets the highlight brushes; the Finally still calls the base paint
            ' if reading the position throws.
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

    Public Event SetCellFormat As ViewChangedHandler
    Public Event SetCellEditState As AccountChangedHandler
    Public Event CellValueCommit As ProcedureChangedHandler
    Public Event CellValueChanging As DocumentChangedHandler
    Public Event CellValueChanged As DebtorChangedHandler

    Protected Overrides Sub Edit(ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal bounds As Rectangle, ByVal isReadOnly As Boolean, ByVal instantText As String, ByVal cellIsVisible As Boolean)
        Dim e_args As CellEditStateEventArgs = Nothing
        ' The column index is found by position in the owning table style on each call, so the
        ' column must already belong to a DataGridTableStyle.
        Dim col As Integer = Me.DataGridTableStyle.GridColumnStyles.IndexOf(Me)

        e_args = New CellEditStateEventArgs(rowNum, col, Me.GetColumnValueAtRow(source, rowNum), source)
        ' All handlers share one argument object; the last one to set ReadOnly decides.
        RaiseEvent SetCellEditState(Me, e_args)

        If e_args.ReadOnly Then
            Abort(rowNum)
            Return
        End If

        MyBase.Edit(source, rowNum, bounds, isReadOnly, instantText, cellIsVisible)

    End Sub

    Protected Overrides Sub Paint(ByVal g As Graphics, ByVal bounds As Rectangle, ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal backBrush As Brush, ByVal foreBrush As Brush, ByVal alignToRight As Boolean)
        Dim e_args As CellFormatEventArgs = Nothing
        Dim col As Integer = Me.DataGridTableStyle.GridColumnStyles.IndexOf(Me)

        e_args = New CellFormatEventArgs(rowNum, col, Me.GetColumnValueAtRow(source, rowNum), source)
        ' Handlers fill e_args before any drawing; Text set here takes priority over the column
        ' Format.
        RaiseEvent SetCellFormat(Me, e_args)

        Try
            Dim baseClassDrawing As Boolean = True
            ' For the current row the background is always light gray and the handler's BackBrush
            ' is ignored; the foreground is the handler's brush, else dark red.
            If source.Position = rowNum Then
                backBrush = BrushPalette.LightGrayBrush
                If Not e_args.ForeBrush Is Nothing _
                Then
                    foreBrush = e_args.ForeBrush
                Else
                    foreBrush = BrushPalette.DarkRedBrush
                End If
            Else
                If Not e_args.BackBrush Is Nothing _
                    Then
                    backBrush = e_args.BackBrush
                End If
                If Not e_args.ForeBrush Is Nothing _
                    Then
                    foreBrush = e_args.ForeBrush
                End If
            End If

            ' Custom drawing happens only when a handler supplied a font or text; otherwise the
            ' base class paints with the brushes chosen above.
            If (Not e_args.TextFont Is Nothing) OrElse (Not e_args.Text Is Nothing) Then
                g.FillRectangle(backBrush, bounds)
                Try
                    Dim text_f As Font
                    If e_args.TextFont Is Nothing _
                    Then
                        text_f = DataGridTableStyle.DataGrid.Font
                    Else
                        text_f = e_args.TextFont
                    End If
                    ' Width of one glyph in the chosen font, rounded up, used to cap how many
                    ' characters fit in the cell.
                    Dim symb_width As Integer = CInt(Math.Ceiling(g.MeasureString("c", text_f, 20, System.Drawing.StringFormat.GenericTypographic).Width))
                    Dim text As String
                    If e_args.Text Is Nothing _
                    Then
                        If Format <> "" Then
                            ' Format is applied through composite formatting in the current
                            ' culture, e.g. Format "n" turns 1234.5 into "1,234.50" under an
                            ' English culture.
                            text = String.Format("{0:" & Format & "}", GetColumnValueAtRow(source, rowNum))
                        Else
                            ' If the cell value is Nothing, the exception lands in the outer empty
                            ' Catch and only the background is filled.
                            text = GetColumnValueAtRow(source, rowNum).ToString()
                        End If
                    Else
                        text = e_args.Text
                    End If
                    ' Truncation is by character count, not measured width: with bounds.Width 100
                    ' and symb_width 7 the quotient 14.29 is compared with the text length, and a
                    ' 20-character text is cut to CInt(14.29) = 14 characters.
                    Dim len_ As Integer = CInt(Math.Min(text.Length, bounds.Width / symb_width))
                    Try
                        ' Left alignment draws at the cell origin two pixels down without a layout
                        ' rectangle, so the text is not clipped to bounds.
                        If DataGridTableStyle.GridColumnStyles(col).Alignment = HorizontalAlignment.Left _
                    Then
                            g.DrawString(text.Substring(0, len_), text_f, foreBrush, bounds.X, bounds.Y + 2)
                        Else
                            ' Right and Center map to Far and Center; any other alignment keeps
                            ' the default near placement, and NoWrap keeps the text on one line.
                            Using drawFormat As New System.Drawing.StringFormat(StringFormatFlags.NoWrap)
                            Select Case DataGridTableStyle.GridColumnStyles(col).Alignment
                                Case HorizontalAlignment.Right
                                    drawFormat.Alignment = StringAlignment.Far
                                Case HorizontalAlignment.Center
                                    drawFormat.Alignment = StringAlignment.Center
                                Case Else
                            End Select
                            g.DrawString(text.Substring(0, len_), text_f, foreBrush, bounds, drawFormat)
                            End Using
                        End If
                    Catch ex As Exception
                        ' Drawing errors are only written to the console; painting carries on.
                        Console.WriteLine(ex.Message.ToString)
                    End Try
                Catch
                End Try
                ' Set even when drawing failed, so the base class does not paint over the filled
                ' background.
                baseClassDrawing = False
            End If

            ' A handler can turn off base drawing entirely, which leaves the cell unpainted if it
            ' supplied neither font nor text.
            If (Not e_args.UseBaseClassDrawing) Then
                baseClassDrawing = False
            End If

            If baseClassDrawing Then
                MyBase.Paint(g, bounds, source, rowNum, backBrush, foreBrush, alignToRight)
            End If
        Finally
            ' Disposal runs whether or not drawing succeeded; setting a Dispose flag hands
            ' ownership of that object to this method.
            If e_args IsNot Nothing _
            Then
                If e_args.BackBrushDispose _
                Then
                    e_args.BackBrush.Dispose()
                End If
                If e_args.ForeBrushDispose _
                Then
                    e_args.ForeBrush.Dispose()
                End If
                If e_args.TextFontDispose _
                Then
                    e_args.TextFont.Dispose()
                End If
            End If
        End Try
    End Sub

    Protected Overloads Overrides Sub SetColumnValueAtRow(ByVal source As CurrencyManager, ByVal rowNum As Integer, ByVal newValue As Object)
        Dim e_args As CellValueChangingEventArgs = Nothing
        Dim col As Integer = Me.DataGridTableStyle.GridColumnStyles.IndexOf(Me)

        e_args = New CellValueChangingEventArgs(rowNum, col, source, newValue)
        ' Handlers may replace e_args.Value; the base class stores that value, not newValue.
        RaiseEvent CellValueChanging(Me, e_args)

        MyBase.SetColumnValueAtRow(source, rowNum, e_args.Value)

        Dim e_args_2 As CellValueChangedEventArgs = Nothing
        e_args_2 = New CellValueChangedEventArgs(rowNum, col, source)
        ' Raised only after the store; the arguments carry row, column and source but no value.
        RaiseEvent CellValueChanged(Me, e_args_2)

    End Sub

    Protected Overrides Function Commit(ByVal source As CurrencyManager, ByVal rowNum As Integer) As Boolean
        ' With no edit box the base commit runs without raising CellValueCommit.
        If TextBox IsNot Nothing Then
            Dim e_args As CellValueCommitEventArgs = Nothing
            Dim col As Integer = Me.DataGridTableStyle.GridColumnStyles.IndexOf(Me)
            e_args = New CellValueCommitEventArgs(rowNum, col, source, TextBox.Text)
            RaiseEvent CellValueCommit(Me, e_args)
            ' The handler's Value replaces the typed text, so the base commit works on the
            ' rewritten string.
            TextBox.Text = e_args.Value
        End If
        Return MyBase.Commit(source, rowNum)
    End Function

End Class


Friend NotInheritable Class GridColumnFactory

    Private Sub New()
    End Sub

    ''' <summary>
    ''' The style is added to the grid's TableStyles before it is returned and applies to the data
    ''' member whose name equals mappingName; the whole table is read-only.
    ''' </summary>
    Public Shared Function CreateTableStyle(ByVal grid As DataGrid, ByVal mappingName As String) As DataGridTableStyle
        Dim tblStyle As New DataGridTableStyle

        tblStyle.MappingName = mappingName
        tblStyle.DataGrid = grid
        tblStyle.ReadOnly = True
        grid.TableStyles.Add(tblStyle)

        Return tblStyle
    End Function

    ''' <summary>
    ''' TrueValue and FalseValue let non-Boolean data drive the check state, e.g. 1 and 0 instead of
    ''' True and False.
    ''' </summary>
    Public Shared Function AddBoolColumn(ByVal tableStyle As DataGridTableStyle, ByVal headerText As String, ByVal mappingName As String, ByVal width As Integer, Optional ByVal trueValue As Object = True, Optional ByVal falseValue As Object = False) As BoolGridColumn
        Dim Clmn As New BoolGridColumn
        Clmn.TrueValue = trueValue
        Clmn.FalseValue = falseValue
        Clmn.HeaderText = headerText
        Clmn.MappingName = mappingName
        Clmn.NullText = ""
        Clmn.Width = width
        Clmn.ReadOnly = True
        tableStyle.GridColumnStyles.Add(Clmn)

        Return Clmn
    End Function

    Public Shared Function AddFormattedColumn(ByVal tableStyle As DataGridTableStyle, ByVal headerText As String, ByVal mappingName As String, ByVal width As Integer, Optional ByVal dbType As GALRIRIX.GARTARO.Data.DBCommon.DBTypeEnum = GALRIRIX.GARTARO.Data.DBCommon.DBTypeEnum.Any) As FormattedTextColumn
        Dim align As HorizontalAlignment
        Dim Clmn As New FormattedTextColumn
        Dim format As String = ""
        ' Format and alignment are chosen only for columns with positive width; with width 0 or an
        ' unlisted type, format stays empty and align keeps its default Left. E.g. a Currency
        ' column of width 80 gets format "n" and right alignment.
        If width > 0 Then
            Select Case dbType
                Case GALRIRIX.GARTARO.Data.DBCommon.DBTypeEnum.DateTime
                    format = "d"
                    align = HorizontalAlignment.Center
                Case GALRIRIX.GARTARO.Data.DBCommon.DBTypeEnum.Double
                    format = "n"
                    align = HorizontalAlignment.Right
                Case GALRIRIX.GARTARO.Data.DBCommon.DBTypeEnum.Currency
                    format = "n"
                    align = HorizontalAlignment.Right
                Case GALRIRIX.GARTARO.Data.DBCommon.DBTypeEnum.Int
                    format = "g"
                    align = HorizontalAlignment.Right
            End Select
        End If
        Clmn.Format = format
        ' Nothing leaves formatting to the current culture.
        Clmn.FormatInfo = Nothing
        Clmn.Alignment = align

        Clmn.HeaderText = headerText
        Clmn.MappingName = mappingName
        Clmn.NullText = ""
        Clmn.Width = width
        Clmn.ReadOnly = True
        tableStyle.GridColumnStyles.Add(Clmn)

        Return Clmn
    End Function

End Class


''' <summary>
''' Replaces the base handling of single left clicks on cells and of mouse input over row-resize
''' zones.
''' </summary>
Public Class ClickEditDataGrid
    Inherits DataGrid
    ''' <summary>
    ''' Public field; setting it to False returns single clicks to the base-class handling.
    ''' </summary>
    Public ClickEditEnabled As Boolean = True

    Protected Overrides Sub OnMouseMove(ByVal e As System.Windows.Forms.MouseEventArgs)

        ' Moves over a row-resize zone never reach the base class.
        Dim ht As DataGrid.HitTestInfo = HitTest(New Point(e.X, e.Y))
        If ht.Type <> DataGrid.HitTestType.RowResize _
        Then
            MyBase.OnMouseMove(e)
        End If

    End Sub

    Protected Overrides Sub OnMouseDown(ByVal e As System.Windows.Forms.MouseEventArgs)

        Dim ht As DataGrid.HitTestInfo = HitTest(New Point(e.X, e.Y))

        If (ht.Type <> DataGrid.HitTestType.RowResize) _
        Then
            ' Only a single left click on a data cell is rerouted; double clicks, other buttons
            ' and hits outside the cells fall through to the base handler.
            If (e.Button = MouseButtons.Left) AndAlso (e.Clicks = 1) AndAlso (ht.Column >= 0) AndAlso (ht.Row >= 0) AndAlso ClickEditEnabled _
            Then
                SimulateRowClick(ht.Row)
                Return
            End If
            MyBase.OnMouseDown(e)
        End If

    End Sub

    Private Sub SimulateRowClick(ByVal rowIndex As Integer)
        If rowIndex >= 0 Then
            ' The target point comes from column 0 of the clicked row, two pixels left of that
            ' cell and two down, whichever column was clicked.
            Dim rct As Rectangle = GetCellBounds(rowIndex, 0)
            Dim lngPos As Integer = GALRIRIX.GARTARO.Common.WinAPI.MakeLong(rct.Left - 2, rct.Top + 2)
            ' Modifier state is folded into the flags: 1 to start, plus 8 with Control and plus 4
            ' with Shift, so Ctrl+Shift gives 13.
            Dim keyFlags As Integer = 1
            If (Control.ModifierKeys And Keys.Control) <> 0 _
            Then
                keyFlags = keyFlags + 8
            End If
            If (Control.ModifierKeys And Keys.Shift) <> 0 _
            Then
                keyFlags = keyFlags + 4
            End If

            ' A pair of messages goes to the grid's own window handle with the same flags and
            ' packed position, in this order.
            GALRIRIX.GARTARO.Common.WinAPI.SendMessage(Me.Handle, &H201, keyFlags, lngPos)
            GALRIRIX.GARTARO.Common.WinAPI.SendMessage(Me.Handle, &H202, keyFlags, lngPos)
        End If
    End Sub


End Class

End Namespace
