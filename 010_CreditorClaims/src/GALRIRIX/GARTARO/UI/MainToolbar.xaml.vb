' Code-behind for the main form's top toolbar. InitToolbar must run first: it builds
' MainToolbarState from the controller's GARTAROState, binds it as DataContext and initializes the
' child menus, and the rest of the class reads State and Procedures.State after that. Refresh
' queues work on the UI dispatcher that re-queries each child control, then recomputes the
' visibility of the messages, the report menu, the licence banner and the procedure-dependent
' controls. The banner shows trial time left, subscription end or tech-support end, and grows more
' opaque as the date nears. MainFormResize limits the procedure selector's width to the space the
' other toolbar parts leave.
Imports System.Windows
Imports System.Windows.Documents
Imports System.Windows.Threading
Imports GALRIRIX.GARTARO.Data
Imports GALRIRIX.GARTARO.UIBase
Imports CreditorClaims
Imports log4net

Namespace GALRIRIX.GARTARO.UI
Partial Public Class MainToolbar
    ''' <summary>
    ''' MARGIN_WIDTH is extra padding subtracted in GetFreeWidth. MAX_WIDTH is the upper bound for
    ''' the procedure selector's width in MainFormResize.
    ''' </summary>
    Private Const MARGIN_WIDTH As Double = 56
    Private Const MAX_WIDTH As Integer = 717

    ''' <summary>
    ''' Wraps the refresh lambda so it can be passed to Dispatcher.BeginInvoke.
    ''' </summary>
    Public Delegate Sub Invoker()
    Private Shared _opLog As ILog = Common.OptimizationLog.Log

    ''' <summary>
    ''' A ratio of zero or less falls back to 1. For example, a ratio of 1.5 gives ProcedureMaxWidth
    ''' 1500, and a ratio of 0 gives 1000.
    ''' </summary>
    Private _currentDPIRatio As Double = 1
    Private ReadOnly Property CurrentDPIRatio As Double
        Get
            Return If(_currentDPIRatio <= 0, 1, _currentDPIRatio)
        End Get
    End Property

    Private ReadOnly Property ProcedureMaxWidth As Double
        Get
            Return 1000 * CurrentDPIRatio
        End Get
    End Property

    Private _state As MainToolbarState
    Public ReadOnly Property State As MainToolbarState
        Get
            Return _state
        End Get
    End Property

    ''' <summary>
    ''' Until this runs, State is Nothing. The visibility updates at the end read Procedures.State,
    ''' so they come after Procedures.Init.
    ''' </summary>
    Public Sub InitToolbar(GARTAROController As MainForm2, dpiRatio As Double)
        _state = New MainToolbarState(GARTAROController.GARTAROState)
        Me._currentDPIRatio = dpiRatio
        ' Bindings in the toolbar's markup resolve against MainToolbarState from here on.
        DataContext = State
        ctlRegistryMailIn.Init()
        mainMenu.Init()
        userMenu.Init()
        EfirMenu.InitEfir()
        ArbitrMenu.InitArbitr()
        AUCommunityMenu.InitAUCommunity()
        ctlMessages.Init(GARTAROController)
        offlineMenu.Init()
        Procedures.Init()


        UpdateVisibleMsg()

        UpdateVisibleDemoInfo()

        UpdateReportPreviewButtonVisibility()
    End Sub

    Public Sub Refresh()

        ' BeginInvoke only queues the work, so Refresh returns at once and can be called from any
        ' thread; the body runs later on the toolbar's dispatcher thread.
        Me.Dispatcher.BeginInvoke(DispatcherPriority.Normal, New Invoker(
                        Sub()
                            SyncLock Me
                                ' An exception in any step is logged and skips every later step,
                                ' so the remaining controls keep their previous state.
                                Try
                                    _opLog.Info("Начали обновление интерфейса верхнего меню главной формы")
                                    State.Refresh()
                                    ctlRegistryMailIn.Refresh()
                                    ucManagerReportMenu.Refresh()
                                    userMenu.Refresh()
                                    EfirMenu.Refresh()
                                    mainMenu.Refresh()
                                    Procedures.Refresh()
                                    ctlMessages.Refresh()
                                    UpdateVisibleMsg()

                                    UpdateVisibleDemoInfo()

                                    offlineMenu.Refresh()

                                    UpdateReportPreviewButtonVisibility()

                                    ' The mail-in and BankroTech controls are shown only when the
                                    ' first procedure row exists and is not Nothing. Hidden keeps
                                    ' their layout space, whereas messages use Collapsed.
                                    If ProceduresList.Count > 0 AndAlso ProceduresList(0) IsNot Nothing Then
                                        Me.ctlRegistryMailIn.Visibility = Visibility.Visible
                                        Me.ctlUpdateDataFromBankroTech.Visibility = Visibility.Visible
                                    Else
                                        Me.ctlRegistryMailIn.Visibility = Visibility.Hidden
                                        Me.ctlUpdateDataFromBankroTech.Visibility = Visibility.Hidden
                                    End If
                                    _opLog.Info("Закончили обновление интерфейса верхнего меню главной формы")

                                Catch ex As Exception
                                    ProductInfo.Logger.Error("Error MainToolbar.Refresh", ex)
                                End Try

                            End SyncLock

                        End Sub))
    End Sub

    ''' <summary>
    ''' When Procedures.State is Nothing, the messages control keeps its current visibility.
    ''' Otherwise it collapses when there are no procedures at all.
    ''' </summary>
    Private Sub UpdateVisibleMsg()
        If Not Procedures.State Is Nothing Then
            If Procedures.State.AllProcedures.Count = 0 Then
                ctlMessages.Visibility = Visibility.Collapsed

            Else
                ctlMessages.Visibility = Visibility.Visible
            End If
        End If
    End Sub

    ''' <summary>
    ''' The report menu is visible only when the current procedure's ProcedureID equals one of the
    ''' six listed manager procedure types. It is hidden when the state is Nothing, when there are
    ''' no procedures, for any other type, or if reading the ID throws.
    ''' </summary>
    Private Sub UpdateReportPreviewButtonVisibility()
        If Not Procedures.State Is Nothing Then

            If Procedures.State.AllProcedures.Count = 0 Then
                Me.ucManagerReportMenu.Visibility = Visibility.Hidden

            Else
                Try
                    ' A CurrentProcedure of Nothing, or one that is not a ProcedureItem, throws
                    ' here and is caught below, which hides the menu.
                    Dim processType = CType(Procedures.State.CurrentProcedure, ProcedureItem).ProcedureID

                    If processType <> DBCommon.GetGuid(DBCommon.ManagerProcedureType.KDL) AndAlso
                   processType <> DBCommon.GetGuid(DBCommon.ManagerProcedureType.KDLP) AndAlso
                   processType <> DBCommon.GetGuid(DBCommon.ManagerProcedureType.KDCA) AndAlso
                   processType <> DBCommon.GetGuid(DBCommon.ManagerProcedureType.KDCA_AU) AndAlso
                   processType <> DBCommon.GetGuid(DBCommon.ManagerProcedureType.KDSA) AndAlso
                   processType <> DBCommon.GetGuid(DBCommon.ManagerProcedureType.ZDSA) Then
                        Me.ucManagerReportMenu.Visibility = Visibility.Hidden
                    Else
                        Me.ucManagerReportMenu.Visibility = Visibility.Visible
                    End If
                Catch ex As Exception
                    Me.ucManagerReportMenu.Visibility = Visibility.Hidden
                End Try
            End If
        Else
            Me.ucManagerReportMenu.Visibility = Visibility.Hidden
        End If
    End Sub

    ''' <summary>
    ''' Trial mode takes precedence, then subscription; otherwise the banner tracks the end of
    ''' technical support.
    ''' </summary>
    Private Sub UpdateVisibleDemoInfo()
        If StartupModule.PendingConfig.IsTrial Then
            UpdateVisibleDemoInfoForTrial()
        ElseIf LicenseChecker.UseSubscription() Then
            UpdateVisibleDemoInfoForSubscription()
        Else
            UpdateVisibleInfoDateTillEndTechSupport()
        End If

    End Sub

    ''' <summary>
    ''' In trial mode the label is always shown. With less than a day left it shows hours and
    ''' minutes: 0 d 3 h 7 min gives "03 час. 07 мин.", while 2 d 5 h gives "2 д.".
    ''' </summary>
    Private Sub UpdateVisibleDemoInfoForTrial()

        labelRemainingDaysDemo.Visibility = Visibility.Visible
        Dim ts As TimeSpan = GartaroState.MaxTrialDate.Subtract(DateTime.Now)

        If ts.Days < 1 Then
            labelRemainingDaysDemoLinkText.Text = "Демо версия, осталось: " + String.Format("{0:00} час. {1:00} мин.", ts.Hours, ts.Minutes)
        Else
            labelRemainingDaysDemoLinkText.Text = "Демо версия, осталось: " + String.Format("{0} д.", ts.Days)
        End If

        labelRemainingDaysDemoLink.NavigateUri = New Uri(LicenseChecker.LinkOrder())
    End Sub

    ''' <summary>
    ''' Uses a 7-day warning window. The text switches between "ends" and "ended" depending on
    ''' whether the date has already passed.
    ''' </summary>
    Private Sub UpdateVisibleInfoDateTillEndTechSupport()

        Dim deltaDays As Integer = 7
        ' Date.Parse reads the licence string with the current culture and throws FormatException
        ' if it cannot parse it; that exception is not caught in this method.
        Dim dateTechSupportEnd = Date.Parse(LicenseService.License.tech_support)
        Dim actions =
            $"Действие услуги ""Техническая поддержка"" {If(dateTechSupportEnd > Date.Now, $"заканчивается", $"закончилось")} {dateTechSupportEnd.ToShortDateString}"
        Dim typeOfLinkAction As String = "https://shop.example/buy/product/gartaro/update/"

        UpdateLabelRemainingDaysWithGrowingOpacity(deltaDays, dateTechSupportEnd, actions, typeOfLinkAction)

    End Sub

    Private Sub UpdateVisibleDemoInfoForSubscription()

        ' Subscriptions get a longer, 30-day warning window.
        Dim deltaDays As Integer = 30
        Dim dateTechSupportEnd = Date.Parse(LicenseService.License.subscription_date_end)
        Dim actions = $"ПАУ по подписке доступно до {dateTechSupportEnd.ToShortDateString}"
        Dim typeOfLinkAction = "https://shop.example/buy/product/gartaro/newSubscription/"

        UpdateLabelRemainingDaysWithGrowingOpacity(deltaDays, dateTechSupportEnd, actions, typeOfLinkAction)

    End Sub

    ''' <summary>
    ''' The banner changes only when endDate is at most deltaDays calendar days away, and past dates
    ''' count because they give a negative delta. For example, with deltaDays 7, an end 10 days away
    ''' leaves the label untouched, while an end 3 days away shows it.
    ''' </summary>
    Private Sub UpdateLabelRemainingDaysWithGrowingOpacity(deltaDays As Integer, endDate As Date, actions As String, typeOfLinkAction As String)

        Dim dateTemp As Date = endDate.Date

        Dim deltaBetweenStartAndEndDate As Integer = dateTemp.Subtract(Date.Now.Date).Days

        If deltaBetweenStartAndEndDate <= deltaDays Then
            labelRemainingDaysDemo.Visibility = Visibility.Visible
            labelRemainingDaysDemoLinkText.Text = actions

            ' Passes the original endDate, not the date-only value, so the opacity count also
            ' depends on the time of day.
            labelRemainingDaysDemo.Opacity = CalculateOpacityForSubscriptionLabel(deltaDays, endDate)

            labelRemainingDaysDemoLink.NavigateUri = New Uri(typeOfLinkAction)
        End If
    End Sub

    ''' <summary>
    ''' Ramps opacity linearly from 0.2 to 1.0 over the window, reaching 1.0 once 5 or fewer whole
    ''' days remain. With showLabelDay 30, maxDelta is 25, so 20 days left gives currentDelta 10 and
    ''' opacity 0.2 + 0.8/25*10 = 0.52. With showLabelDay 7, maxDelta is 2, so 7 days left gives
    ''' 0.2, 6 gives 0.6, and 5 or fewer gives 1.0.
    ''' </summary>
    Private Function CalculateOpacityForSubscriptionLabel(showLabelDay As Integer, endDateProperty As Date) As Double
        Dim minDeltaForMinOpacity As Integer = 5

        Dim minOpacity As Double = 0.2
        Dim maxOpacity As Double = 1.0
        Dim maxDelta As Integer = showLabelDay - minDeltaForMinOpacity

        Dim diffOpacity As Double = maxOpacity - minOpacity
        ' Days truncates toward zero, so an end date at midnight counts one fewer day once the
        ' current day has partly passed.
        Dim currentDelta = showLabelDay - endDateProperty.Subtract(Date.Now).Days
        Dim result As Double = diffOpacity / maxDelta * Math.Min(currentDelta, maxDelta)
        Dim resultOpacity As Double = minOpacity + result

        Return resultOpacity
    End Function

    ''' <summary>
    ''' Opens the link with the shell's default handler instead of letting the hyperlink navigate.
    ''' </summary>
    Private Sub labelRemainingDaysDemoLink_Click(sender As Object, e As Navigation.RequestNavigateEventArgs) Handles labelRemainingDaysDemoLink.RequestNavigate
        System.Diagnostics.Process.Start(e.Uri.ToString())
    End Sub

    ''' <summary>
    ''' Refreshes only the two menus that depend on access to the database, not the whole toolbar.
    ''' </summary>
    Public Sub RefreshAccessDB()
        mainMenu.Refresh()
        offlineMenu.Refresh()
    End Sub

    Public Sub OpenProceduresMenu()
        Procedures.ToggleProceduresMenu()
    End Sub

    ''' <summary>
    ''' Marking the event handled stops it from bubbling to parent elements.
    ''' </summary>
    Private Sub ManagerProps_Click(sender As Object, e As RoutedEventArgs)
        GARTAROBaseController.Instance.DoCommand("ManagerSettings")
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Free width is used only when it is positive and below MAX_WIDTH; both a negative width and a
    ''' wide one give MAX_WIDTH. For example, 1400 total minus 600 used minus 56 margin leaves 744,
    ''' which is capped to 717.
    ''' </summary>
    Public Sub MainFormResize(sender As Object, e As EventArgs)
        Dim freeWidth As Double = GetFreeWidth()

        If freeWidth > 0 AndAlso freeWidth < MAX_WIDTH Then
            Procedures.MaxWidth() = freeWidth
        Else
            Procedures.MaxWidth() = MAX_WIDTH
        End If
    End Sub

    ''' <summary>
    ''' Subtracts the widths of the sibling toolbar parts and the margin from the toolbar's own
    ''' width. The result can be negative.
    ''' </summary>
    Private Function GetFreeWidth() As Double
        Return (ActualWidth - (gridReport.ActualWidth + ctlMessages.ActualWidth + ucMainDebtorProps.ActualWidth +
                ucMainProcedureProps.ActualWidth + ManagerProps.ActualWidth + MARGIN_WIDTH))
    End Function

    ''' <summary>
    ''' Builds a new list on every read by projecting each procedure to its data row. It throws if
    ''' Procedures.State is Nothing.
    ''' </summary>
    Public ReadOnly Property ProceduresList As List(Of viewManagerProcedureListDS.ViewManagerProcedureListRow)
        Get
            Return Procedures.State.Procedures.Select(Function(item) item.Row).ToList()
        End Get
    End Property

End Class ' class MainToolbar


End Namespace
