' Every way of changing the date ends in the CurrentDate setter: six arrow buttons and a
' DateTimePicker. The setter clamps the date to the range and raises CurrentDateChanged only on a
' real change. Each arrow goes through MoveTo, which raises that arrow's cancellable event before
' computing the target. ShowDate copies the date into the picker while _settingPicker is set, so
' the picker's own ValueChanged does not feed back.
Namespace CreditorClaims
''' <summary>
''' Picks the date the accounting balance is shown on: arrows to the first and last date, a month
''' and a day back and forward, and a calendar. The date stays within DateFirst..DateLast; each
''' arrow's event comes before the move, and a handler that sets Handled cancels it.
''' </summary>
Public Class DateNavigator
    Inherits UserControl

    Public Event CurrentDateChanged As EventHandler
    Public Event ToFirstDayClick As EventHandler(Of AccountHandledArgs)
    Public Event ToLastDayClick As EventHandler(Of AccountHandledArgs)
    Public Event PreviousMonthClick As EventHandler(Of AccountHandledArgs)
    Public Event NextMonthClick As EventHandler(Of AccountHandledArgs)
    Public Event PreviousDayClick As EventHandler(Of AccountHandledArgs)
    Public Event NextDayClick As EventHandler(Of AccountHandledArgs)
    Public Event ToDateClick As EventHandler

    Private ReadOnly _picker As New DateTimePicker With {.Format = DateTimePickerFormat.Short, .Dock = DockStyle.Fill}
    Private ReadOnly _toolTip As New ToolTip()
    Private ReadOnly _toFirst As Button = MakeButton("|<", DockStyle.Left)
    Private ReadOnly _previousMonth As Button = MakeButton("<<", DockStyle.Left)
    Private ReadOnly _previousDay As Button = MakeButton("<", DockStyle.Left)
    Private ReadOnly _toLast As Button = MakeButton(">|", DockStyle.Right)
    Private ReadOnly _nextMonth As Button = MakeButton(">>", DockStyle.Right)
    Private ReadOnly _nextDay As Button = MakeButton(">", DockStyle.Right)
    ''' <summary>
    ''' Starts at today without time. Later changes to DateFirst or DateLast do not re-clamp it;
    ''' only the next assignment does.
    ''' </summary>
    Private _currentDate As Date = Date.Now.Date
    ''' <summary>
    ''' True only while ShowDate writes the picker, so the resulting ValueChanged is ignored instead
    ''' of being assigned back.
    ''' </summary>
    Private _settingPicker As Boolean

    Public Property DateFirst As Date = Date.MinValue
    Public Property DateLast As Date = Date.MaxValue.Date

    Public Sub New()
        ' The picker is added first and the buttons dock from the last one added inward. So |< and
        ' >| end up outermost and the filling picker takes the middle.
        Controls.AddRange(New Control() {_picker, _previousDay, _previousMonth, _toFirst, _nextDay, _nextMonth, _toLast})
        Height = _picker.PreferredHeight
        ' Each handler passes the event's backing delegate (the event name plus "Event"). The
        ' target is a Func, so the new date is computed only if no handler cancels.
        AddHandler _toFirst.Click, Sub() MoveTo(ToFirstDayClickEvent, Function() DateFirst)
        ' AddMonths keeps the day within the month: one month back from 31 March gives 28 or 29
        ' February.
        AddHandler _previousMonth.Click, Sub() MoveTo(PreviousMonthClickEvent, Function() CurrentDate.AddMonths(-1))
        AddHandler _previousDay.Click, Sub() MoveTo(PreviousDayClickEvent, Function() CurrentDate.AddDays(-1))
        AddHandler _nextDay.Click, Sub() MoveTo(NextDayClickEvent, Function() CurrentDate.AddDays(1))
        AddHandler _nextMonth.Click, Sub() MoveTo(NextMonthClickEvent, Function() CurrentDate.AddMonths(1))
        AddHandler _toLast.Click, Sub() MoveTo(ToLastDayClickEvent, Function() DateLast)
        AddHandler _picker.DropDown, Sub() RaiseEvent ToDateClick(Me, EventArgs.Empty)
        ' Only the date part is kept. Because the value goes through CurrentDate, a day picked
        ' outside the range snaps to the nearer bound and the picker is redrawn.
        AddHandler _picker.ValueChanged, Sub() If Not _settingPicker Then CurrentDate = _picker.Value.Date
        ' Shows the starting date without raising CurrentDateChanged.
        ShowDate()
    End Sub

    Private Shared Function MakeButton(ByVal text As String, ByVal dock As DockStyle) As Button
        Return New Button With {.Text = text, .Dock = dock, .Width = 26, .FlatStyle = FlatStyle.Flat}
    End Function

    ''' <summary>The date shown; a date outside DateFirst..DateLast is moved to the nearer end.</summary>
    Public Property CurrentDate As Date
        Get
            Return _currentDate
        End Get
        Set(ByVal value As Date)
            If value < DateFirst Then value = DateFirst
            If value > DateLast Then value = DateLast
            ' For example, with DateFirst set to 1 January, a value of 15 December before it
            ' becomes 1 January. If that is already the current date, nothing is redrawn or
            ' raised.
            If value = _currentDate Then Return
            _currentDate = value
            ShowDate()
            RaiseEvent CurrentDateChanged(Me, EventArgs.Empty)
        End Set
    End Property

    Public Property ToFirstTooltipText As String
        Get
            Return _toolTip.GetToolTip(_toFirst)
        End Get
        Set(ByVal value As String)
            _toolTip.SetToolTip(_toFirst, value)
        End Set
    End Property

    Public Property ToLastTooltipText As String
        Get
            Return _toolTip.GetToolTip(_toLast)
        End Get
        Set(ByVal value As String)
            _toolTip.SetToolTip(_toLast, value)
        End Set
    End Property

    Private Sub MoveTo(ByVal handler As EventHandler(Of AccountHandledArgs), ByVal target As Func(Of Date))
        Dim args As New AccountHandledArgs()
        ' Every subscriber gets the same args object, so Handled set by any of them cancels the
        ' move.
        If handler IsNot Nothing Then handler(Me, args)
        If Not args.Handled Then CurrentDate = target()
    End Sub

    Private Sub ShowDate()
        _settingPicker = True
        Try
            ' DateTimePicker throws for values outside its own limits, and the default range is
            ' wider. Such a date stays in _currentDate while the picker keeps its previous value.
            If _currentDate >= DateTimePicker.MinimumDateTime AndAlso _currentDate <= DateTimePicker.MaximumDateTime Then _picker.Value = _currentDate
        Finally
            _settingPicker = False
        End Try
    End Sub

End Class
End Namespace
